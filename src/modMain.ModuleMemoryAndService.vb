Option Explicit On

Imports System.IO

Partial Public Module modMain

#Region "Module memory"
    ''' <summary>
    ''' True when the module keeps CRCs of its memory: it answers a read of its CRCs memory. A
    ''' module without them refuses that read.
    ''' </summary>
    Public Function CheckCRCsAviable(ByVal intModule As Integer) As Boolean
        If Modules Is Nothing OrElse Modules(intModule) Is Nothing Then Return False
        Return pCom.ReadMemory_EE(intModule, 0, clsCom.Sensor_MemType.CRCs) IsNot Nothing
    End Function

    ''' <summary>
    ''' The range the IR module's serial EEPROM is set to, from the marker in its first byte
    ''' (frmCalibrationIR.changeRange writes it): 0 = first range (&amp;HAA), 1 = second range
    ''' (&amp;H55), whose data are at the serial EEPROM's addresses; -1 = no serial EEPROM or no
    ''' marker, so only the first range in the virtual EEPROM.
    ''' </summary>
    Public Function checkSerialEE(ByVal intModule As Integer) As Integer
        Dim bytes() As Byte = pCom.Read4BFromSerEE(intModule, 0)
        If bytes Is Nothing Then Return -1
        Select Case bytes(5)
            Case &HAA : Return 0
            Case &H55 : Return 1
        End Select
        Return -1
    End Function

    ''' <summary>
    ''' Writes StatusLog.txt to the USB stick: the program, the analyser and every module found,
    ''' with its status reply and checksum state, and the errors set.
    ''' </summary>
    Public Sub CreateStatusLogOnPen()
        If Not bolPenDrive Then
            MyMsgBox(cDecisionIco.INFO, arrLang("frmIRinfo_001"), arrLang("frmExport_012"))
            Exit Sub
        End If
        Using sw As New StreamWriter(strActiveUSB & "StatusLog.txt", False)
            sw.WriteLine(Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & "  mPhoton_S " & Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString)
            sw.WriteLine("Serial: " & CStr(clsDataBase.mGetField(clsDataBase.TableName.Settings, "SET_SERIAL")))
            For i As Integer = 0 To Modules.Length - 1
                Dim m As ModulInfo = Modules(i)
                If m Is Nothing Then Continue For
                Dim strLine As String = "#" & i & " " & m.Name & " " & m.Firmware & " " & m.SerialNo
                If i > 0 Then
                    Dim status() As Byte = pCom.GetStatus(i)
                    If status Is Nothing Then
                        strLine &= "  status: ---"
                    Else
                        strLine &= "  status: " & BitConverter.ToString(status).Replace("-", " ")
                        If CheckCRCsAviable(i) Then strLine &= "  checksum: " & If(status(7) = 0, "OK", CStr(arrLang("mDecision_016")))
                    End If
                End If
                sw.WriteLine(strLine)
            Next
            For i As Integer = 0 To OtherErrors.Length - 1
                If OtherErrors(i) Then sw.WriteLine("Error: " & CType(i, Constans.Error_).ToString)
            Next
        End Using
    End Sub
#End Region

#Region "Service"
    ''' <summary>
    ''' Touch-screen calibration of the panel's system (coredll TouchCalibrate).
    ''' </summary>
    Public Sub ScreenCalibration()
        modWinAPI.TouchCalibrate()
    End Sub

    ''' <summary>
    ''' RS-232 transparent mode: the measuring CPU is left to the PC. While it is on, updateResults,
    ''' the sensor reads and the zeroing leave COM2 alone, and the TCP server passes the PC's
    ''' frames to the CPU. Switched on from a screen, it lasts until the operator closes the
    ''' window it shows; the TCP server switches it on and off itself.
    ''' </summary>
    Public Sub SetTransparentmode(ByVal bolOn As Boolean)
        bolRS232Transparent = bolOn
        If bolOn AndAlso Not (MainForm IsNot Nothing AndAlso MainForm.InvokeRequired) Then
            MyMsgBox(cDecisionIco.INFO, arrLang("mMenuStr_102"), arrLang("mMenuStr_102"))
            bolRS232Transparent = False
        End If
    End Sub
#End Region

End Module
