Imports System.IO

''' <summary>
''' Printing: printouts made from templates (frmPrintout) and receipts on the Ixralor printer.
''' </summary>
Partial Public Module modMain

    ''' <summary>
    ''' Opens the print window for a template type: results, a record sheet (intID is the record's
    ''' id), an image or screenshot (intID is its IndexFile row) or a stored printout.
    ''' </summary>
    Public Sub PrintOut(ByVal PrintType As Constans.FileType, Optional ByVal intID As Integer = 0)
        Dim frmPrint As New frmPrintout
        frmPrint.ShowDialog(PrintType, intID)
        frmPrint.Dispose()
    End Sub

#Region "Ixralor"
    ''' <summary>
    ''' Writes the receipt template of the Ixralor printer (IxralorTmplFull.tmp) when it is missing
    ''' or bolOverwrite: one printed line a text line, headed by the home company and the active
    ''' operator. When printing, "varTimestamp" becomes the date and time and the line "lpAvrValues"
    ''' the measured values.
    ''' </summary>
    Public Sub CreateIxralorTemplates(ByVal bolOverwrite As Boolean)
        Dim strFile As String = Constans.strIxralorTemplates_Path & Constans.strIxralorTmplFull_File
        If File.Exists(strFile) And Not bolOverwrite Then Exit Sub
        Dim strCompany As String = CStr(clsDataBase.mGetField(clsDataBase.TableName.Company, "C_NAME", "C_TYPE=1", ""))
        Dim colUser As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.Person, "P_FIRST_NAME, P_LAST_NAME", "P_ID=@id", "", New Object() {"@id", ActiveUserID})
        Dim strOperator As String = ""
        If Not colUser Is Nothing Then strOperator = colUser("P_FIRST_NAME") & " " & colUser("P_LAST_NAME")
        Try
            Directory.CreateDirectory(Constans.strIxralorTemplates_Path)
            File.WriteAllLines(strFile, {strCompany, strOperator, "varTimestamp", New String("-"c, 24), "lpAvrValues", New String("-"c, 24)})
        Catch ex As Exception
            Debug.WriteLine("CreateIxralorTemplates ex: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Prints the results shown (those of the archived session while one is shown) on the Ixralor
    ''' printer, in its font, line by line: from the user's template (IxralorTmplUser.tmp, sent over
    ''' the network) or else the default one.
    ''' </summary>
    Public Sub PrintOutIxralor()
        If pIxralorCom Is Nothing Then Exit Sub
        Dim strFile As String = Constans.strIxralorTemplates_Path & Constans.strIxralorTmplUser_File
        If Not File.Exists(strFile) Then
            strFile = Constans.strIxralorTemplates_Path & Constans.strIxralorTmplFull_File
            CreateIxralorTemplates(False)
        End If
        Dim buf As clsBuffers = IIf(bolArchiveSession, pBuffers_tmp, pBuffers)
        Dim encPrinter As Text.Encoding = Text.Encoding.GetEncoding("iso-8859-1")
        Dim lstLines As New List(Of String)
        For Each strLine As String In File.ReadAllLines(strFile)
            If strLine.Trim() <> "lpAvrValues" Then
                lstLines.Add(strLine.Replace("varTimestamp", Date.Now.ToString("dd.MM.yyyy HH:mm:ss")))
                Continue For
            End If
            For Each n As Integer In Enumerable.Range(0, 24).Concat(Enumerable.Range(56, 43)).Concat(Enumerable.Range(115, 4))
                If pMeasureBlocks_tmp(n) Is Nothing Then Continue For
                Dim strValue As String = "---"
                With pMeasureBlocks_tmp(n)
                    If buf.getLastAvrValue(n) <> -32768 Then strValue = (buf.getLastAvrValue(n) / 10 ^ .baseUnit.DP).ToString(.baseUnit.Format)
                    lstLines.Add(getBlockName(n).PadRight(10) & strValue.PadLeft(9) & " " & .baseUnit.Name)
                End With
            Next
        Next

        pIxralorCom.ResetIxralor()
        pIxralorCom.ChangeFontIxralor()
        For Each strLine As String In lstLines
            pIxralorCom.PrintLine(encPrinter.GetBytes(strLine))
            pIxralorCom.LineFeed(1)
        Next
        pIxralorCom.LineFeed(3)
        pIxralorCom.TurnOffIxralor()
    End Sub
#End Region

End Module
