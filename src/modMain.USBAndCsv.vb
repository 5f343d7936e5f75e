Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Sessions and the devices plugged into the panel's USB: the length of a recorded session, the
''' USB stick, the USB-serial devices (Ixralor printer, analog-input module) and the service CSV
''' of the live results.
''' </summary>
Partial Public Module modMain

    ''' <summary>
    ''' Time from the session's start (S_DATE_CREATION) to its last result row; zero while it has
    ''' no results.
    ''' </summary>
    Public Function FindSessionTime(ByVal SessionID As Integer) As TimeSpan
        Dim Session As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.Session, "S_DATE_CREATION", "S_ID = @id", "", New Object() {"@id", SessionID})
        Dim Result As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.Result, "R_DATETIME", "R_SESSION_1 = @id", "R_ID DESC", New Object() {"@id", SessionID})
        If Session Is Nothing OrElse Result Is Nothing Then Return TimeSpan.Zero
        Return CDate(Result.Item("R_DATETIME")).Subtract(CDate(Session.Item("S_DATE_CREATION")))
    End Function

#Region "USB"
    ''' <summary>
    ''' Looks for the USB stick where the storage manager mounts it: the folder of its USB-disk
    ''' profile ("USB Disk" when the profile names none), read as clsResources.InitFolders reads the
    ''' hard-disk profile. A stick found gets the program's folder tree and the newer help.
    ''' </summary>
    Public Sub checkUSBDevice(ByVal state As Object)
        Dim strUSB As String = "\USB Disk\"
        Dim rkey As RegistryKey = Registry.LocalMachine.OpenSubKey("System\StorageManager\Profiles\USBHDProfile\", False)
        If Not rkey Is Nothing Then
            strUSB = "\" & CStr(rkey.GetValue("Folder", "USB Disk")) & "\"
            rkey.Close()
        End If

        If Directory.Exists(strUSB) Then
            strActiveUSB = strUSB
            modSynchronize.mStructureDataCheck(strActiveUSB)
            modSynchronize.mSynchronize_Help()
        Else
            strActiveUSB = ""
        End If
        ' Found once its folders are there; mStructureDataCheck drops a stick it cannot write on.
        bolPenDrive = strActiveUSB <> ""
    End Sub

    ''' <summary>
    ''' A USB-serial device came in: each active USB-serial port that no part of the program holds
    ''' yet (cOccupiedPorts) is opened. The FTDI driver numbers these ports from COM3 and the
    ''' printer's cable COM9 (clsResources.checkDrivers_FTDI; COM1 and COM2 are the panel's own),
    ''' so COM9 is the Ixralor printer; another port is the analog-input module when it answers its
    ''' status order.
    ''' </summary>
    Public Sub InitUSBDevice(ByVal state As Object)
        Dim rkActive As RegistryKey = Registry.LocalMachine.OpenSubKey("Drivers\Active", False)
        If rkActive Is Nothing Then Exit Sub
        For Each strKey As String In rkActive.GetSubKeyNames()
            Dim rkDriver As RegistryKey = rkActive.OpenSubKey(strKey)
            Dim strPort As String = CStr(rkDriver.GetValue("Name", "")).TrimEnd(":"c)
            rkDriver.Close()
            If Not strPort.StartsWith("COM") OrElse Val(strPort.Substring(3)) < 3 OrElse cOccupiedPorts.Contains(strPort) Then Continue For

            If strPort = "COM9" Then
                clsComIxralor.InitIxralor()
                cOccupiedPorts.Add(strPort, strPort)
            Else
                Dim AnaInsCom As New clsComAnaIns(strPort)
                AnaInsCom.getStatus()
                If clsComAnaIns.comError Or clsComAnaIns.intErrorCounter > 0 Then
                    AnaInsCom.Dispose()
                Else
                    pAnaInsCom = AnaInsCom
                    clsComAnaIns.bolAnaInsConnected = True
                    cOccupiedPorts.Add(strPort, strPort)
                    InitAnaInBlocks(pBuffers)
                End If
            End If
        Next
        rkActive.Close()
    End Sub

    ''' <summary>
    ''' A USB-serial device went: its port (the device name, e.g. "COM9:") is free again. The
    ''' periodic CheckCommError of the printer then drops the printer.
    ''' </summary>
    Public Sub FreeOccupiedPort(ByVal strDevName As String)
        Dim strPort As String = strDevName.TrimEnd(":"c)
        If cOccupiedPorts.Contains(strPort) Then cOccupiedPorts.Remove(strPort)
    End Sub
#End Region

    ''' <summary>
    ''' Service recording (L9 item 81): appends the last values of the measured blocks (those a
    ''' Result row holds) to the day's CSV file in the results folder, with a header line when the
    ''' file is new.
    ''' </summary>
    Public Sub saveResults2csv()
        Dim strFile As String = Constans.strResults_Path & "service_" & Date.Now.ToString("yyyyMMdd") & ".csv"
        Dim strHeader As String = "Time"
        Dim strLine As String = Date.Now.ToString("HH:mm:ss")
        Try
            For Each i As Integer In Enumerable.Range(0, 24).Concat({115})
                If pMeasureBlocks(i) Is Nothing Then Continue For
                strHeader &= ";" & getBlockName(i) & " [" & pMeasureBlocks(i).baseUnit.Name & "]"
                strLine &= ";" & (pBuffers.getLastValue(i) / 10 ^ pMeasureBlocks(i).baseUnit.DP).ToString(pMeasureBlocks(i).baseUnit.Format)
            Next
            Directory.CreateDirectory(Constans.strResults_Path)
            If Not File.Exists(strFile) Then File.AppendAllText(strFile, strHeader & vbCrLf)
            File.AppendAllText(strFile, strLine & vbCrLf)
        Catch ex As Exception
            Debug.WriteLine("saveResults2csv ex: " & ex.Message)
        End Try
    End Sub

End Module
