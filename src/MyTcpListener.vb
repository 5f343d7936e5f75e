Imports System
Imports System.Net.Sockets
Imports System.Net
Imports System.IO
Imports System.Threading
Imports mPhoton_S.GlobalVariables

Public Class MyTcpListener
    Private Thread_ListenTcp As Thread ' Daemon Thread to listen the Tcp port
    Private msg() As Byte
    Private server As TcpListener = Nothing
    Private refreshMethod_ As Dlg_NoArgs
    Private Soket As Socket
    Private AnswerLength As Integer
    Private bolStopThread As Boolean

    'Transmition
    Private binReader As BinaryReader = Nothing
    Private flStream As FileStream = Nothing
    Private binWriter As BinaryWriter = Nothing

    ' Remote Display
    Private wyTablica() As Byte

    ''' <summary>
    ''' Status bytes of the replies: those the boards answer with on COM2 (&amp;HE5 the CPU's
    ''' acknowledge, &amp;H3A a refused order), and &amp;H0A that heads a sensor's reply.
    ''' </summary>
    Public Enum SerialRespond As Byte
        DataReceived = &HE5
        DataSaved = &HA
        [Error] = &H3A
    End Enum

    ''' <summary>
    ''' Order codes that head the replies: the client's file orders and the sensor's memory
    ''' sub-orders they answer.
    ''' </summary>
    Public Enum SerialOrders As Byte
        Save1B_ToEE = &H10
        RequestToOpenFileToRead = &H11
        RequestToOpenFileToWrite = &H12
        SavePage_ToEE = &H13
        RequestForFilePart = &H15
        CloseFile = &H17
    End Enum

    ''' <summary>
    ''' The kind of a file the client sends (order &amp;H12), kept as the I_TYPE of its IndexFile
    ''' row, so each is the Constans.FileType that lists it.
    ''' </summary>
    Public Enum TransmitionType As Byte
        Image = Constans.FileType.Image
        Printouts = Constans.FileType.Printout
        Printscreen = Constans.FileType.PrintScreen
        Flesh_MCU = Constans.FileType.FirmwareBackup
        Language = Constans.FileType.LangFile
        Flesh_Photon = Constans.FileType.FlashBackup
        Templates = Constans.FileType.Tmpl_Other
        IxralorTemplates = Constans.FileType.Tmpl_Ixralor
    End Enum

    Public Function CloseFile() As Boolean
        Try
            If Not binReader Is Nothing Then
                binReader.Close()
                binReader = Nothing
            End If
            If Not binWriter Is Nothing Then
                binWriter.Flush()
                binWriter.Close()
                binWriter = Nothing
            End If
            If Not flStream Is Nothing Then
                flStream.Close()
                flStream = Nothing
            End If
            Return True
        Catch ex As Exception
            Debug.WriteLine("MyTcpListener.CloseFile Ex: " & ex.Message)
        End Try
        Return False
    End Function

    Public Function IsFileExist(ByVal strFileName As String) As Integer
        Dim tmpDataCollection As Microsoft.VisualBasic.Collection = Nothing
        Try
            tmpDataCollection = clsDataBase.mGetRecord(clsDataBase.TableName.IndexFile, "I_ID", "I_NAME = '" & Replace(strFileName, "'", "''") & "'", "")
            If Not tmpDataCollection Is Nothing Then   ' file alredy exits in the database
                IsFileExist = CInt(tmpDataCollection("I_ID"))
            Else
                IsFileExist = 0
            End If
        Catch ex As Exception
        End Try
    End Function

    Private Function HasParentSegment(ByVal strFileName As String) As Boolean
        For Each part As String In strFileName.Split(New Char() {"\"c, "/"c})
            If part.Length > 0 AndAlso part.Trim(New Char() {" "c, "."c}).Length = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function OpenFileToWrite(ByVal strFileName As String, ByVal btFileType As Byte) As Boolean
        Dim FilePath As String = ""
        Try
            If strFileName Is Nothing OrElse HasParentSegment(strFileName) Then
                Return False
            End If

            Select Case btFileType
                Case TransmitionType.Flesh_MCU
                Case TransmitionType.Flesh_Photon
                    FilePath = strData_Flash_Path & strFileName
                Case TransmitionType.Image
                    FilePath = strData_Image_Path & strFileName
                Case TransmitionType.Language
                    FilePath = strData_Language_Path & strFileName
                Case TransmitionType.Printouts
                    FilePath = strData_Printouts_Path & strFileName
                Case TransmitionType.Printscreen
                    FilePath = strData_Printscreen_Path & strFileName
                Case TransmitionType.Templates
                    FilePath = strData_Templates_Path & strFileName
                Case TransmitionType.IxralorTemplates
                    FilePath = strIxralorTemplates_Path & strFileName
            End Select

            If System.IO.File.Exists(FilePath) = True Then
                System.IO.File.Delete(FilePath)
            End If

            flStream = New FileStream(FilePath, FileMode.Create)
            binWriter = New BinaryWriter(flStream)
            binWriter.BaseStream.Seek(0, SeekOrigin.Begin)

            clsDataBase.mAddRecord(clsDataBase.TableName.IndexFile, "I_NAME, I_PATCH, I_TYPE, I_MODE", _
                    "'" & Replace(strFileName, "'", "''") & "', '" & Replace(FilePath, "'", "''") & "', " & btFileType & ", 1")

            Return True
        Catch ex As Exception
            Debug.WriteLine("MyTcpListener.OpenFileToWrite Ex: " & ex.Message)
            Return False
        End Try
    End Function

    Public Sub ContinueWriteFile(ByVal iSize As Integer, ByRef btBuffer() As Byte)
        binWriter.Write(btBuffer)
    End Sub

    Public Function OpenFile(ByVal iFileIDinDataBase As Integer) As Integer
        Dim tmpDataCollection As Microsoft.VisualBasic.Collection = Nothing
        OpenFile = 0
        Dim FilePath As String
        Try
            If iFileIDinDataBase = 0 Then 'open Data Base file
                FilePath = strDB_Path & "BaseSnapShot.sdf"
                System.IO.File.Copy(strDB_FilePath, FilePath, True)
                DoEvents()
            ElseIf iFileIDinDataBase = -1 Then ' open remote display file on Data Card
                FilePath = "RemoteSnapShot.jpg"
                MainForm.makeRemoteSnapShot(Nothing)
                binReader = New BinaryReader(GlobalVariables.snapShotStream)
                binReader.BaseStream.Seek(0, SeekOrigin.Begin)
                OpenFile = binReader.BaseStream.Length
                Return OpenFile
            Else
                tmpDataCollection = clsDataBase.mGetRecord(clsDataBase.TableName.IndexFile, "I_PATCH, I_MODE", _
                                                "I_ID = " & iFileIDinDataBase.ToString, "")
                FilePath = CStr(tmpDataCollection("I_PATCH"))
            End If

            If System.IO.File.Exists(FilePath) = True Then
                flStream = System.IO.File.OpenRead(FilePath)
                binReader = New BinaryReader(flStream)
                binReader.BaseStream.Seek(0, SeekOrigin.Begin)
                OpenFile = binReader.BaseStream.Length
            Else
                OpenFile = -1
            End If

        Catch ex As Exception
            OpenFile = -1
            Debug.WriteLine("MyTcpListener.OpenFile Ex: " & ex.Message)
        End Try
    End Function

    Public Function GetFileInfo(ByVal iFileIDinDataBase As Integer) As Microsoft.VisualBasic.Collection
        GetFileInfo = Nothing
        Try
            GetFileInfo = clsDataBase.mGetRecord(clsDataBase.TableName.IndexFile, "I_MODE, I_DATETIME, I_PATCH", _
                                            "I_ID = " & iFileIDinDataBase.ToString, "")
        Catch ex As Exception
            Debug.WriteLine("MyTcpListener.GetFileInfo ex: " & ex.Message)
        End Try
    End Function

    Public Sub ContinueReadFile(ByVal iSize As Integer, ByRef btBuffer() As Byte)
        btBuffer = binReader.ReadBytes(iSize)
    End Sub

    Public Function ReadFile(ByVal iPosition As Integer, ByVal iSize As Integer, ByRef btBuffer() As Byte) As Byte
        Try
            If binReader.BaseStream.Length >= iPosition + iSize Then
                binReader.BaseStream.Flush()
                binReader.BaseStream.Position = 0
                binReader.BaseStream.Seek(iPosition, SeekOrigin.Begin)
                btBuffer = binReader.ReadBytes(iSize)
                Return SerialRespond.DataReceived
            Else
                Return SerialRespond.Error
            End If

        Catch ex As Exception
            Debug.WriteLine("MyTcpListener.ReadFile ex: " & ex.Message)
        End Try
    End Function

    Public Function StatusPC104() As Byte()
        Dim bySend(19) As Byte
        bySend(0) = &H18
        If GlobalVariables.Modules(0) Is Nothing = False Then
            Dim tmpStr() As Byte = System.Text.Encoding.ASCII.GetBytes(GlobalVariables.Modules(0).SerialNo)
            Array.Copy(tmpStr, 0, bySend, 1, 8)
        End If
        bySend(9) = &HC8
        bySend(10) = IIf(GlobalVariables.bolRS232Transparent = True, &HAA, &H55)
        Return bySend
    End Function

    Private Function SetTransparent(ByVal onOff As Byte) As System.Array
        If onOff = &HAA Then
            SetTransparentmode(True)
        ElseIf onOff = &H55 Then
            SetTransparentmode(False)
        End If

        Dim bySend(1) As Byte
        bySend(0) = &H19
        bySend(1) = onOff

        Return bySend
    End Function

    Public Function ArrayToInt(ByVal arrTab() As Byte, ByVal iOffset As Integer) As Integer
        ArrayToInt = arrTab(iOffset) + arrTab(iOffset + 1) * 256 + arrTab(iOffset + 2) * 256 * 256 + (CInt(arrTab(iOffset + 3)) << 24)
    End Function

    Public Sub Listen()
        Dim command As Byte()
        Dim timer0 As Integer
        Dim timer1 As Integer
        Dim Stream As NetworkStream = Nothing
        Dim Port As Int32 = 50505
        Do
            Try
                Dim localAddr As IPAddress = IPAddress.Any

                server = New TcpListener(localAddr, Port)
                server.Start()

                Dim Data(1024) As Byte
                Dim cnt As Integer
                While bolStopThread = False
                    Dim client As TcpClient = server.AcceptTcpClient()
                    Stream = client.GetStream()
                    Soket = client.Client
                    cnt = 1
                    While cnt <> 0 'pętla główna
                        cnt = Stream.Read(Data, 0, Data.Length)

                        If cnt = 0 Then
                            Thread.Sleep(50) ' kończy akcję, bo jest sygnał 0 ( czyli nic nie idzie
                            Exit While
                        End If
                        Try
                            Select Case Data(0)
                                Case &H0  'Reset cpu
                                    pCom.Restart_CPU(False)
                                    ReDim msg(0)
                                    msg(0) = SerialRespond.DataReceived
                                Case &H1
                                    command = pCom.CPU_IR_GetResult(Data(1), True, Nothing)
                                    If command Is Nothing Then
                                        ReDim msg(0)
                                        msg(0) = SerialRespond.DataReceived
                                    Else
                                        ReDim msg(command.Length - 1)
                                        Array.Copy(command, 0, msg, 0, command.Length)
                                    End If
                                Case &H2
                                    ReDim msg(0)
                                    msg(0) = SerialRespond.DataReceived
                                Case &H3
                                    command = pCom.CPU_IR_ReadMem(Data(1), Data(2), _
                                                                                    Data(3), Data(4), True, Nothing)
                                    If command Is Nothing Then
                                        ReDim msg(0)
                                        msg(0) = SerialRespond.Error
                                    Else
                                        ReDim msg(command.Length - 1)
                                        Array.Copy(command, 0, msg, 0, command.Length)
                                    End If
                                Case &H4
                                    pCom.CPU_SaveByte(Data(1), Data(2), Data(3), Data(4), True, Nothing)
                                    ReDim msg(0)
                                    msg(0) = SerialRespond.DataReceived
                                Case &H5
                                    Dim tmp16b(15) As Byte
                                    Array.Copy(Data, 4, tmp16b, 0, tmp16b.Length)
                                    pCom.CPU_Save16B(Data(1), Data(2), Data(3), tmp16b, True, Nothing)
                                    ReDim msg(0)
                                    msg(0) = SerialRespond.DataReceived
                                Case &H6
                                    ReDim msg(0)
                                    If pCom.makeZeroing(Data(1), True, Nothing) = True Then
                                        msg(0) = SerialRespond.DataReceived
                                    Else
                                        msg(0) = SerialRespond.Error
                                    End If
                                Case &H7
                                    pCom.CPU_UnlockMem(True, Nothing)
                                    ReDim msg(0)
                                    msg(0) = SerialRespond.DataReceived
                                Case &H8
                                    If GlobalVariables.bolRS232Transparent = True Then
                                        Dim bySend(19) As Byte
                                        Array.Copy(Data, 0, bySend, 0, bySend.Length)
                                        command = pCom.CPU_IR_PC104order(bySend, True, Nothing)
                                        If command Is Nothing Then
                                            ReDim msg(0)
                                            msg(0) = SerialRespond.Error
                                        Else
                                            ReDim msg(command.Length - 1)
                                            Array.Copy(command, 0, msg, 0, command.Length)
                                        End If
                                    Else
                                        If GlobalVariables.results Is Nothing = False Then
                                            ReDim msg(GlobalVariables.results.Length)
                                            msg(0) = &H8

                                            For ii As Integer = 0 To GlobalVariables.results.Length - 1
                                                msg(ii + 1) = GlobalVariables.results(ii)
                                            Next
                                        Else
                                            ReDim msg(0)
                                            msg(0) = SerialRespond.DataReceived
                                        End If
                                    End If
                                Case &H9
                                    command = pCom.CPU_IR_Status(True, Nothing)
                                    If command Is Nothing Then
                                        ReDim msg(0)
                                        msg(0) = SerialRespond.Error
                                    Else
                                        ReDim msg(command.Length - 1)
                                        Array.Copy(command, 0, msg, 0, command.Length)
                                    End If
                                Case &HA 'Sensor command
                                    Select Case Data(2)
                                        Case &H0 'Reset sensor
                                            ReDim command(0)
                                            If pCom.Restart_Sens(Data(1), True, Nothing) = True Then
                                                command(0) = SerialRespond.DataReceived
                                            Else
                                                command(0) = SerialRespond.Error
                                            End If
                                        Case &H1 'GetResult_uVDig
                                            command = pCom.GetResult_uVDig(Data(1), Data(3), True, Nothing)
                                            If command Is Nothing Then
                                                ReDim command(0)
                                                command(0) = SerialRespond.Error
                                            End If
                                        Case &H2 'GetResult_Unit
                                            command = pCom.GetResult_Unit(Data(1), Data(3), True, Nothing)
                                            If command Is Nothing Then
                                                ReDim command(0)
                                                command(0) = SerialRespond.Error
                                            End If
                                        Case &H3 'GetResult_Mixed
                                            command = pCom.GetResult_Mixed(Data(1), Data(3), True, Nothing)
                                            If command Is Nothing Then
                                                ReDim command(0)
                                                command(0) = SerialRespond.Error
                                            End If
                                        Case &H4 'Set_CIPA
                                            command = pCom.Set_CIPA(Data(1), Data(3), Data(4), Data(5), Data(6), True, Nothing)
                                            If command Is Nothing Then
                                                ReDim command(0)
                                                command(0) = SerialRespond.Error
                                            End If
                                        Case &H5 'Sensor Zeroing
                                            ReDim command(0)
                                            If pCom.sensorZeroing(Data(1), Data(3), Data(4) + Data(5) * 256 - 32768, True, Nothing) = True Then
                                                command(0) = SerialRespond.DataReceived
                                            Else
                                                command(0) = SerialRespond.Error
                                            End If
                                        Case &H6 'OnePointsCalibration
                                            ReDim command(0)
                                            If pCom.onePointCalib(Data(1), Data(3), Data(4) + Data(5) * 256 - 32768, True, Nothing) = True Then
                                                command(0) = SerialRespond.DataReceived
                                            Else
                                                command(0) = SerialRespond.Error
                                            End If
                                        Case &H7 'TwoPointsCalibrationAp1
                                            ReDim command(0)
                                            If pCom.TwoPointCalib_1(Data(1), Data(3), Data(4) + Data(5) * 256 - 32768, True, Nothing) = True Then
                                                command(0) = SerialRespond.DataReceived
                                            Else
                                                command(0) = SerialRespond.Error
                                            End If

                                        Case &H8 'TwoPointsCalibrationAp2
                                            ReDim command(0)
                                            If pCom.TwoPointCalib_2(Data(1), Data(3), Data(4) + Data(5) * 256 - 32768, True, Nothing) = True Then
                                                command(0) = SerialRespond.DataReceived
                                            Else
                                                command(0) = SerialRespond.Error
                                            End If

                                        Case &H9 'Get State Of Sensor
                                            command = pCom.GetStatus(Data(1), True, Nothing)
                                            If command Is Nothing Then
                                                ReDim command(0)
                                                command(0) = SerialRespond.Error
                                            End If

                                        Case &HE
                                            command = pCom.Read4BFromSerEE(Data(1), Data(3) + Data(4) * 256, True, Nothing) 'numer modułu, Adres 
                                            If command Is Nothing Then
                                                ReDim command(0)
                                                command(0) = SerialRespond.Error
                                            End If

                                        Case &HF ' Save4BtoSerialEE
                                            ReDim command(8)
                                            ' #Module; n_L; n_H; Byte1; Byte2; Byte3; Byte4;
                                            If pCom.Save4BToSerialEE(Data(1), Data(3) + Data(4) * 256, Data(5), Data(6), Data(7), Data(8), True, Nothing) = True Then
                                                command(0) = SerialRespond.DataSaved
                                                command(1) = Data(1)
                                                command(2) = &HF
                                            Else
                                                command(0) = SerialRespond.Error
                                            End If

                                        Case &H10 'Save 1B EEPROM
                                            ReDim command(8)
                                            ' #Module; AdresL; AdresH; Byte1; CPU; 0; 0; 0;
                                            If pCom.Save1BToEE(Data(1), Data(3) + Data(4) * 256, _
                                                        Data(5), Data(6), clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing) = True Then
                                                command(0) = SerialRespond.DataSaved
                                                command(1) = Data(1)
                                                command(2) = SerialOrders.Save1B_ToEE '0x10
                                                command(6) = Data(6)
                                            Else
                                                command(0) = SerialRespond.Error
                                            End If
                                        Case &H11 'Read memory EEPROM
                                            command = pCom.ReadMemory_EE(Data(1), Data(3), Data(4), Data(5), 3, True, Nothing)
                                            If command Is Nothing Then
                                                ReDim command(0)
                                                command(0) = SerialRespond.Error
                                            End If
                                        Case &H12 'Save 2B Fram
                                            timer0 = Environment.TickCount
                                            command = pCom.Save2BToEE(Data(1), Data(3), Data(4), Data(5), Data(6), Data(7), True, Nothing)
                                            If command Is Nothing Then
                                                ReDim command(0)
                                                command(0) = SerialRespond.Error
                                            End If
                                            timer1 = Environment.TickCount - timer0
                                            Debug.WriteLine("Writing time: " & timer1.ToString)
                                        Case &H13 'Save page EEPROM
                                            ReDim command(8)
                                            ' #Module; AdresL; AdresH; Byte1; Byte2; Byte3; Byte4;
                                            If pCom.SavePageEE(Data(1), Data(3) + Data(4) * 256, Data(5), _
                                                                            Data(6), Data(7), Data(8), clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing) = True Then
                                                command(0) = SerialRespond.DataSaved
                                                command(1) = Data(1)
                                                command(2) = SerialOrders.SavePage_ToEE '0x13
                                                command(5) = Data(5)
                                                command(6) = Data(6)
                                                command(7) = Data(7)
                                                command(8) = Data(8)
                                            Else
                                                command(0) = SerialRespond.Error
                                            End If
                                        Case &H14 'Data for remote PC during measurements
                                            ReDim command(0)
                                            If pCom.RemoveZero(Data(1), Data(3), True, Nothing) = True Then
                                                command(0) = SerialRespond.DataReceived
                                            Else
                                                command(0) = SerialRespond.Error
                                            End If
                                        Case Else
                                            ReDim command(0)
                                            command(0) = SerialRespond.Error
                                    End Select

                                    ReDim msg(command.Length - 1)
                                    For ii As Integer = 0 To msg.Length - 1
                                        msg(ii) = command(ii)
                                    Next

                                Case &HB  'Zero canal
                                    ReDim msg(0)
                                    If pCom.CPU_IR_ZeroCanal(Data(1), Data(2), True, Nothing) = True Then
                                        msg(0) = SerialRespond.DataReceived
                                    Else
                                        msg(0) = SerialRespond.Error
                                    End If

                                Case &HC 'calibrate canal
                                    ReDim msg(0)
                                    If pCom.CPU_IR_CalibCanal(Data(1), Data(2), Data(3), Data(4), True, Nothing) = True Then
                                        msg(0) = SerialRespond.DataReceived
                                    Else
                                        msg(0) = SerialRespond.Error
                                    End If

                                Case &HD
                                    ReDim msg(0)
                                    If pCom.CPU_IR_SetClock(Data(1), Data(2), Data(3), Data(4), Data(5), Data(6), True, Nothing) = True Then
                                        msg(0) = SerialRespond.DataReceived
                                    Else
                                        msg(0) = SerialRespond.Error
                                    End If

                                Case &HF 'Send cipa pipa
                                    command = pCom.CPU_IR_CipaPipa(Data(1), Data(2), Data(3), Data(4), True, Nothing)
                                    If command Is Nothing Then
                                        ReDim msg(0)
                                        msg(0) = SerialRespond.Error
                                    Else
                                        ReDim msg(command.Length - 1)
                                        Array.Copy(command, 0, msg, 0, command.Length)
                                    End If

                                Case &H10 ' File Search
                                    ReDim msg(8)
                                    msg(0) = Data(0)
                                    Dim tmpStr As String = System.Text.Encoding.ASCII.GetString(Data, 1, cnt - 1).TrimEnd(Chr(0))
                                    Dim result As Integer
                                    result = IsFileExist(tmpStr)
                                    msg(1) = result And &HFF
                                    msg(2) = (result And &HFF00) >> 8
                                    msg(3) = (result And &HFF0000) >> 16
                                    msg(4) = (result And &HFF000000) >> 24
                                Case &H11 ' Open File
                                    Dim ifileNumber As Integer
                                    Dim iRespondMode As Integer

                                    ifileNumber = BitConverter.ToInt32(Data, 1)
                                    iRespondMode = OpenFile(ifileNumber)

                                    ReDim msg(10)
                                    msg(0) = SerialOrders.RequestToOpenFileToRead
                                    msg(1) = Data(1)
                                    msg(2) = Data(2)
                                    msg(3) = Data(3)
                                    msg(4) = Data(4)
                                    If iRespondMode = -1 Then
                                        msg(5) = SerialRespond.Error
                                    Else
                                        msg(5) = SerialRespond.DataReceived
                                    End If
                                    Array.Copy(BitConverter.GetBytes(iRespondMode), 0, msg, 6, 4)
                                Case &H12 ' Open file to write to DataBase
                                    Dim tmpFileName As String = ""
                                    Dim i As Integer = 2
                                    Dim result As Boolean
                                    Do
                                        tmpFileName &= Chr(Data(i))
                                        i += 1
                                    Loop Until Data(i) = 0

                                    ReDim msg(1)

                                    result = OpenFileToWrite(tmpFileName, Data(1))
                                    msg(0) = SerialOrders.RequestToOpenFileToWrite
                                    If result = True Then
                                        msg(1) = SerialRespond.DataReceived
                                    Else
                                        msg(1) = SerialRespond.Error
                                    End If

                                Case &H13
                                    Dim iSize As Integer = BitConverter.ToInt32(Data, 1)
                                    Dim btBuffer() As Byte
                                    ReDim btBuffer(iSize - 1)
                                    Array.Copy(Data, 5, btBuffer, 0, iSize)
                                    ContinueWriteFile(iSize, btBuffer)
                                Case &H14 'Set mouse click event point Data[1] + Data[2] * 256;  Data[3] + Data[4] * 256
                                    Dim ptMouseAt As POINTAPI
                                    modWinAPI.GetCursorPos(ptMouseAt)
                                    Dim mX As Integer = BitConverter.ToInt16(Data, 1)
                                    Dim mY As Integer = BitConverter.ToInt16(Data, 3)
                                    Dim mXdif As Integer = mX - ptMouseAt.X
                                    Dim mYdif As Integer = mY - ptMouseAt.Y

                                    modWinAPI.mouse_event(MouseEventFlags.LEFTDOWN Or MouseEventFlags.LEFTUP, mXdif / 2, mYdif / 2, 0, 0)
                                    ReDim msg(1)
                                    msg(0) = &H14
                                    msg(1) = SerialRespond.DataReceived
                                Case &H15
                                    Dim iposition As Integer
                                    Dim iSize As Integer
                                    Dim btBuffer() As Byte
                                    Dim btResult As Byte

                                    iposition = BitConverter.ToInt32(Data, 1)
                                    iSize = BitConverter.ToInt32(Data, 5)
                                    ReDim btBuffer(iSize - 1)
                                    btResult = ReadFile(iposition, iSize, btBuffer)
                                    ReDim msg(9 + btBuffer.Length) '8 + 2
                                    msg(0) = SerialOrders.RequestForFilePart
                                    msg(1) = Data(1)
                                    msg(2) = Data(2)
                                    msg(3) = Data(3)
                                    msg(4) = Data(4)
                                    msg(5) = Data(5)
                                    msg(6) = Data(6)
                                    msg(7) = Data(7)
                                    msg(8) = Data(8)
                                    If btResult = SerialRespond.DataReceived Then
                                        msg(8) = SerialRespond.DataReceived
                                        Array.Copy(btBuffer, 0, msg, 9, btBuffer.Length)
                                    Else
                                        msg(8) = SerialRespond.Error
                                    End If

                                Case &H16

                                Case &H17 ' CloseFile
                                    ReDim msg(1)
                                    msg(0) = SerialOrders.CloseFile
                                    If CloseFile() = True Then
                                        msg(1) = SerialRespond.DataReceived
                                    Else
                                        msg(1) = SerialRespond.Error
                                    End If

                                Case &H18 ' ReadStatus PC104
                                    msg = StatusPC104()
                                Case &H19
                                    msg = SetTransparent(Data(1))
                                Case &H1A 'Re-send Order
                                    Dim bySend(cnt - 3) As Byte
                                    Array.Copy(Data, 2, bySend, 0, bySend.Length)
                                    msg = pCom.ReSendOrder(Data(1), bySend, True, Nothing)

                                    If msg Is Nothing Then
                                        ReDim msg(1)
                                        msg(0) = &H1A
                                        msg(1) = SerialRespond.Error
                                    End If
                            End Select

                            If Not (msg Is Nothing) Then
                                Stream.Write(msg, 0, msg.Length)
                            End If
                            msg = Nothing
                        Catch ex As Exception
                            Debug.WriteLine("MyTcpListener.Listen in loop ex: " & ex.Message)
                            Exit While
                        End Try
                    End While

                    client.Close()
                End While

            Catch ex As Exception
                Debug.WriteLine("MyTcpListener.Listen ex: " & ex.Message)
            Finally
                If Not (Stream Is Nothing) Then
                    Stream.Close()
                End If
                If Not (server Is Nothing) Then
                    server.Stop()
                End If
            End Try
        Loop While bolStopThread = False

    End Sub

    'generuje jedna tablice, która zawrze wszytkie adresy kolejnych rejestrów do przeczytania
    ' ze sterownika PI
    Private Function PrzygotujRejestry(ByVal weAdrPierwszLo As Byte, ByVal weAdrPierwszHi As Byte, _
                            ByVal weIleLo As Byte, ByVal weIleHi As Byte) As Byte
        Dim n As Object
        Dim min As Integer
        Dim hex As Byte
        Dim i As Integer

        ' --- Ile rejestrów?
        min = weIleLo + 256 * weIleHi

        ' --- Utworzenie tablicy wynikowej [adr1hi, adr1lo, adr2hi, adr2lo ... ]
        ReDim wyTablica(2 * min - 1)

        hex = &HFF
        'generacja tablicy zawierajacej wszystkie adresy po kolei
        i = weAdrPierwszLo + 256 * weAdrPierwszHi ' typ Integer, nie Byte
        For n = 0 To min - 1
            wyTablica(2 * n) = (i + n) \ 256
            wyTablica(2 * n + 1) = (i + n) Mod 256
        Next n
        Return hex
    End Function

    'Tworzenie watku do pracy w tle
    'Create thread for work in background
    Public Sub makeThreade(ByVal method As Dlg_NoArgs)
        Try
            refreshMethod_ = method
            Me.Thread_ListenTcp = New Thread(AddressOf Listen)
            Me.Thread_ListenTcp.IsBackground = True
            Me.Thread_ListenTcp.Priority = ThreadPriority.BelowNormal
        Catch ex As Exception
        End Try

    End Sub

    'Startuje watek
    'Start thread
    Public Sub startThreade()
        Me.bolStopThread = False
        Me.Thread_ListenTcp.Start()
    End Sub

    'Stop watku
    'Stop thread
    Public Sub stopThreade()
        Me.bolStopThread = True
        If server Is Nothing = False Then
            server.Stop()
        End If
        If Soket IsNot Nothing Then Soket.Close()
    End Sub
End Class
