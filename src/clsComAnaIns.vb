' Exchanges fixed seven-byte command frames with a device on a serial port. Each command method
' fills a frame, gives it and the port to a new MakeOrder, then starts and joins a thread running
' orderData, so the caller blocks until the exchange ends. orderData serializes exchanges on the
' shared oLockPort and records failures in the shared comError and intErrorCounter. CheckCommError
' later reads those to decide whether to drop the connection. The constructor configures the port
' through initPort and opens it before any command is sent.
Imports System.IO.Ports
Public Class clsComAnaIns
    ''' <summary>
    ''' Set by any exception while opening, closing or exchanging. Cleared by initPort and at the
    ''' start of each orderData, so it reflects only the latest exchange.
    ''' </summary>
    Public Shared comError As Boolean
    Public Shared bolAnaInsConnected As Boolean
    ''' <summary>
    ''' Rises by 1 for each failed or short exchange, and by 8 for each CheckCommError call made
    ''' while an order is pending. A complete answer resets it to 0.
    ''' </summary>
    Public Shared intErrorCounter As Integer
    ''' <summary>
    ''' True only while a command method waits in Join, so only a CheckCommError call from another
    ''' thread can see it set.
    ''' </summary>
    Private Shared bolOrderSended As Boolean
    Private testMode_ As Boolean
    Private Shared strPort_Name As String = ""
    Private Shared oLockPort As Object
    Private PortRS As SerialPort
    Public Enum AnaOutsValueType As Byte
        Promile = 0
        uA = 1
        mV = 2
        digs = 3
        FAULT = 4
    End Enum

    Public Property TestMode() As Boolean
        Get
            TestMode = Me.testMode_
        End Get
        Set(ByVal Value As Boolean)
            Me.testMode_ = Value
        End Set
    End Property

    ''' <summary>
    ''' With an empty port name, initPort returns early and PortRS stays Nothing. OpenPort's IsOpen
    ''' check then fails inside its Try, which sets comError instead of throwing.
    ''' </summary>
    Public Sub New(ByVal portName As String)
        strPort_Name = portName
        oLockPort = Nothing
        oLockPort = New Object
        Call initPort()

        OpenPort()

    End Sub

    ''' <summary>
    ''' Replaces any earlier port with a new, unopened one at 38400 baud, 8 data bits, even parity,
    ''' one stop bit and a 300 ms read timeout. Only the constructor follows this with OpenPort.
    ''' </summary>
    Public Sub initPort()
        If strPort_Name.Equals("") Then Exit Sub
        If Not (PortRS Is Nothing) Then
            PortRS.Dispose()
            PortRS = Nothing
        End If

        PortRS = New SerialPort
        PortRS.StopBits = StopBits.One
        PortRS.Parity = Parity.Even
        PortRS.Handshake = Handshake.None
        SetPortProperty(Sub() PortRS.ReceivedBytesThreshold = 8)
        PortRS.ReadTimeout = 300
        PortRS.BaudRate = 38400
        SetPortProperty(Sub() PortRS.DiscardNull = False)
        PortRS.DataBits = 8
        PortRS.RtsEnable = False
        PortRS.DtrEnable = False
        PortRS.PortName = strPort_Name
        intErrorCounter = 0
        comError = False
    End Sub

    Private Sub OpenPort()
        Try
            If Me.PortRS.IsOpen Then ClosePort()
            Me.PortRS.Open()
        Catch ex As Exception
            comError = True
        End Try
    End Sub

    Public Sub ClosePort()
        Try
            If Me.PortRS.IsOpen Then
                Me.PortRS.DiscardOutBuffer()
                Me.PortRS.DiscardInBuffer()
                Me.PortRS.Dispose()
                Me.PortRS.Close()
            End If
        Catch ex As Exception
            comError = True
        End Try
    End Sub

    ''' <summary>
    ''' Acts only while connected. A set comError disconnects at once. With an order stuck in
    ''' flight, the counter goes 8, 16, 24 on successive calls, and the fourth call disconnects
    ''' because only a value above 16 counts.
    ''' </summary>
    Public Shared Sub CheckCommError()
        If bolAnaInsConnected Then
            If comError Or intErrorCounter > 16 Then
                bolAnaInsConnected = False
                If Not (pAnaInsCom Is Nothing) Then
                    pAnaInsCom.Dispose()
                    pAnaInsCom = Nothing
                End If
                intErrorCounter = 0
                setAnaInsError()
                BeepLong()
            Else
                If bolOrderSended Then intErrorCounter = intErrorCounter + 8
            End If
        End If
    End Sub

#Region "Comands"
    Public Function getResult_uV(ByVal canal As Byte) As Array
        Dim newOrder(6) As Byte
        newOrder(0) = 1
        newOrder(1) = canal
        Dim orderAnswer As MakeOrder = New MakeOrder(newOrder, 7, PortRS)
        Dim thread As System.Threading.Thread = New System.Threading.Thread(AddressOf orderAnswer.orderData)
        bolOrderSended = True
        thread.Start()
        thread.Join()
        bolOrderSended = False
        ' A short answer leaves no data, so Nothing is returned for it.
        If Not (comError) Then
            Return orderAnswer.getData()
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The value is offset by 32768 and sent low byte first, so -32768 to 32767 becomes 0 to 65535.
    ''' For -100, the result is 32668 = &amp;H7F9C, giving bytes 156 then 127.
    ''' </summary>
    Public Function Zeroing(ByVal canal As Byte, ByVal value As Integer) As Boolean
        Dim newOrder(6) As Byte

        value += 32768

        newOrder(0) = 5
        newOrder(1) = canal
        newOrder(2) = value And &HFF
        newOrder(3) = (value >> 8) And &HFF
        newOrder(4) = 0
        newOrder(5) = 0
        newOrder(6) = 0
        Dim orderAnswer As MakeOrder = New MakeOrder(newOrder, 7, PortRS)
        Dim thread As System.Threading.Thread = New System.Threading.Thread(AddressOf orderAnswer.orderData)
        bolOrderSended = True
        thread.Start()
        thread.Join()
        bolOrderSended = False
        Dim result() As Byte = orderAnswer.getData()

        ' Success needs a full answer whose bytes 1 to 6 are all zero; byte 0 is not checked.
        ' comError or a short answer (Nothing) gives False.
        If Not (comError) And Not (result Is Nothing) Then
            For i As Integer = 1 To 6
                If result(i) <> 0 Then Return False
            Next
            Return True
        End If
        Return False
    End Function

    Public Function getStatus() As Object
        Dim newOrder(6) As Byte
        newOrder(0) = 9
        Dim orderAnswer As MakeOrder = New MakeOrder(newOrder, 7, PortRS)
        Dim thread As System.Threading.Thread = New System.Threading.Thread(AddressOf orderAnswer.orderData)
        bolOrderSended = True
        thread.Start()
        thread.Join()
        bolOrderSended = False
        If Not (comError) Then
            Return orderAnswer.getData()
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' True means only that no exception was raised during the exchange; the answer bytes are not
    ''' inspected. position must fit in a byte.
    ''' </summary>
    Public Function save1B(ByVal address As Integer, ByVal position As Integer, ByVal byte1 As Byte) As Boolean
        Dim newOrder(6) As Byte
        newOrder(0) = 16
        newOrder(1) = address And &HFF
        newOrder(2) = (address >> 8) And &HFF
        newOrder(3) = position
        newOrder(4) = byte1
        Dim orderAnswer As MakeOrder = New MakeOrder(newOrder, 7, PortRS)
        Dim thread As System.Threading.Thread = New System.Threading.Thread(AddressOf orderAnswer.orderData)
        bolOrderSended = True
        thread.Start()
        thread.Join()
        bolOrderSended = False
        If Not (comError) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function readMemoryEE(ByVal site As Integer, Optional ByVal memoryType As Byte = 0) As Array
        Dim newOrder(6) As Byte
        Dim siteLowByte As Byte = site And &HFF
        ' Unlike the low byte, this one is not masked, so site must stay within 0 to 65535. For
        ' example, site 300 gives bytes 44 and 1.
        Dim siteHighByte As Byte = site >> 8
        newOrder(0) = 17
        newOrder(1) = siteLowByte
        newOrder(2) = siteHighByte
        newOrder(3) = memoryType
        newOrder(4) = 0
        newOrder(5) = 0
        newOrder(6) = 0
        Dim orderAnswer As MakeOrder = New MakeOrder(newOrder, 7, PortRS)
        Dim thread As System.Threading.Thread = New System.Threading.Thread(AddressOf orderAnswer.orderData)
        bolOrderSended = True
        thread.Start()
        thread.Join()
        bolOrderSended = False
        If Not (comError) Then
            Return orderAnswer.getData()
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Carries one exchange: the frame, the port and a receive buffer of answerLen bytes. A short
    ''' answer replaces that buffer with Nothing, and each command creates a fresh instance.
    ''' </summary>
    Public Class MakeOrder
        Private orderBuf() As Byte
        Private answerBuf() As Byte
        Private timeout As Integer
        Private PortRS As SerialPort
#Region "Constructor"
        Public Sub New(ByVal orderBuf_() As Byte, ByVal answerLen As Integer, ByVal PortRS_ As System.IO.Ports.SerialPort)
            orderBuf = orderBuf_
            PortRS = PortRS_
            ReDim answerBuf(answerLen - 1)
            If answerLen > 40 Then timeout = 50
            If answerLen <= 40 Then timeout = 20
        End Sub
#End Region
#Region "Procedures"
        Public Sub orderData()
            SyncLock (oLockPort)
                Dim numError, numAnswer, leftAnswer As Integer
                Dim Excep As Exception
                Try
                    comError = False
                    PortRS.DiscardInBuffer()
                    PortRS.DiscardOutBuffer()
                    leftAnswer = answerBuf.Length
                    PortRS.Write(orderBuf, 0, orderBuf.Length)
                    Do
                        Try
                            ' If nothing has arrived yet, it waits 15 ms. Read then blocks up to
                            ' the 300 ms ReadTimeout, and each timeout counts toward the three
                            ' errors that end the loop.
                            If PortRS.BytesToRead < 1 Then
                                System.Threading.Thread.Sleep(15)
                            End If
                            ' Read may return only part of the answer. If 4 bytes come first, the
                            ' next Read asks for leftAnswer 3 bytes into indices 4 to 6.
                            numAnswer += PortRS.Read(answerBuf, numAnswer, leftAnswer)
                            leftAnswer = answerBuf.Length - numAnswer

                        Catch ex As Exception
                            numError += 1
                            Excep = Nothing
                        End Try
                    Loop While numError < 3 And numAnswer < answerBuf.Length

                    ' A short answer raises intErrorCounter and leaves no data.
                    If numAnswer <> answerBuf.Length Then
                        answerBuf = Nothing
                        intErrorCounter += 1
                        Exit Sub
                    End If
                    intErrorCounter = 0
                Catch ex As Exception
                    comError = True
                    intErrorCounter += 1
                Finally

                End Try
            End SyncLock
        End Sub

        Public Function getData() As Object
            Return answerBuf
        End Function
#End Region
    End Class


    ''' <summary>
    ''' Only IOException is swallowed; other exceptions from Close or Dispose reach the caller.
    ''' </summary>
    Public Sub Dispose()
        If Not (PortRS Is Nothing) Then
            Try
                PortRS.Close()
                PortRS.Dispose()
                PortRS = Nothing
            Catch ex As IO.IOException
            End Try
        End If
    End Sub

#End Region
    ''' <summary>
    ''' For each of eight channels i, when pMeasureBlocks(99 + i) exists, errors is set to 5 there
    ''' and at 107 + i. Together these cover entries 99 to 114.
    ''' </summary>
    Private Shared Sub setAnaInsError()
        For iAna As Integer = 0 To 7
            If Not (pMeasureBlocks(99 + iAna) Is Nothing) Then
                pMeasureBlocks(99 + iAna).errors = 5
                pMeasureBlocks(107 + iAna).errors = 5
            End If
        Next
    End Sub
End Class
