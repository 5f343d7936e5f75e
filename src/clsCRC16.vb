Option Explicit On

''' <summary>
''' Restore of a sensor module's memory from its backup in the flash folder: the module's 1024
''' EEPROM pages of 4 bytes (4096 bytes, page 0 first); a .bf (factory) or .br (current) backup
''' carries the CRC-16 of those bytes after them (2 bytes, low byte first).
''' </summary>
Public Class clsCRC16
    Private Const MEMORY_SIZE As Integer = 4096

    ''' <summary>
    ''' CRC-16/CCITT (polynomial &amp;H1021, start &amp;HFFFF).
    ''' </summary>
    Private Shared Function CRC16(ByVal data() As Byte, ByVal count As Integer) As Integer
        Dim crc As Integer = &HFFFF
        For i As Integer = 0 To count - 1
            crc = crc Xor (CInt(data(i)) << 8)
            For b As Integer = 0 To 7
                If (crc And &H8000) <> 0 Then crc = ((crc << 1) Xor &H1021) And &HFFFF Else crc = (crc << 1) And &HFFFF
            Next
        Next
        Return crc
    End Function

    ''' <summary>
    ''' Checks the backup, writes it page by page into the module, then restarts the module. A
    ''' backup of the wrong size or with a wrong CRC is not written.
    ''' </summary>
    Public Shared Sub RestoreModuleMemory_new(ByVal intModule As Integer, ByVal strPath As String)
        Dim bytes() As Byte = IO.File.ReadAllBytes(strPath)
        Dim bolOK As Boolean
        If bytes.Length = MEMORY_SIZE + 2 Then
            bolOK = CRC16(bytes, MEMORY_SIZE) = (bytes(MEMORY_SIZE) Or (CInt(bytes(MEMORY_SIZE + 1)) << 8))
        Else
            bolOK = bytes.Length = MEMORY_SIZE
        End If
        If bolOK Then
            If QuestionBoxYN(arrLang("frmCalibPdif_012"), arrLang("frmCalibPdif_017")) <> Constans.Answer.YES Then Exit Sub
            Dim dlgProgress As New mDecisionWindow(cDecisionWindow.PROGRESS, cDecisionIco.SANDGLASS, arrLang("mDecision_121"), arrLang("mDecision_124") & vbCrLf & "(" & Modules(intModule).Name & ")", False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            dlgProgress.ProgressMin = 0
            dlgProgress.ProgressMax = MEMORY_SIZE \ 4
            dlgProgress.Show()
            For intPage As Integer = 0 To MEMORY_SIZE \ 4 - 1
                Dim page(3) As Byte
                Array.Copy(bytes, intPage * 4, page, 0, 4)
                bolOK = pCom.Save4BToEE(CByte(intModule), intPage, page)
                If Not bolOK Then Exit For
                dlgProgress.ProgressValue += 1
            Next
            dlgProgress.Close()
            dlgProgress.Dispose()
            pCom.Restart_Sens(CByte(intModule), True, Nothing)
        End If
        If bolOK Then
            BeepTriple()
        Else
            MyMsgBox(cDecisionIco.EXCLAMATION, arrLang("mDecision_016"), arrLang("frmCalibPdif_018"))
        End If
    End Sub
End Class
