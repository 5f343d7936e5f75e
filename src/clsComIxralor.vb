' Sends byte sequences to a device over a serial port without reading replies. Each method builds
' a sequence and passes it to a MakeOrder, whose orderData runs on a thread the caller joins.
' orderData locks the shared PortRS, writes, then sleeps the given timeout and keeps sleeping
' until the output buffer drains. ResetIxralor opens the port and a Tmp.txt copy; it,
' ChangeFontIxralor, PrintLine and LineFeed also write their bytes into that copy, while the
' graphics and dot-line methods send only to the port. InitIxralor creates the instance on COM9,
' and CheckCommError disposes it when cOccupiedPorts lacks COM9 or errors accumulate.
Imports System.IO.Ports

Public Class clsComIxralor
    Public Shared comError As Boolean
    Public Shared bolIxralorConnected As Boolean
    Public Shared intErrorCounter As Integer
    ''' <summary>
    ''' Shared by all instances. Each constructor replaces it, and MakeOrder locks on it.
    ''' </summary>
    Private Shared WithEvents PortRS As SerialPort
    Private Shared lpPort As IntPtr
    Private PrintStream As IO.FileStream
    Private PrintWriter As IO.BinaryWriter
#Region "Procedures"
    ''' <summary>
    ''' Only configures the port: 19200 baud, 8 data bits, no parity, one stop bit and no read
    ''' timeout. It stays closed until ResetIxralor or ChangeFontIxralor calls OpenPort.
    ''' </summary>
    Public Sub New(ByVal portName As String)
        PortRS = New SerialPort
        PortRS.StopBits = StopBits.One
        PortRS.Parity = Parity.None
        PortRS.Handshake = Handshake.None
        SetPortProperty(Sub() PortRS.ReceivedBytesThreshold = 8)
        PortRS.ReadTimeout = -1
        PortRS.BaudRate = 19200
        SetPortProperty(Sub() PortRS.DiscardNull = False)
        PortRS.DataBits = 8
        PortRS.RtsEnable = False
        PortRS.DtrEnable = False
        PortRS.PortName = portName
        comError = False
    End Sub

    ''' <summary>
    ''' An already open port is closed before Open; any failure only sets comError.
    ''' </summary>
    Private Sub OpenPort()
        Try
            If PortRS.IsOpen Then ClosePort()
            PortRS.Open()
        Catch ex As Exception
            comError = True
        End Try
    End Sub

    Public Sub ClosePort()
        Try
            If PortRS.IsOpen Then
                PortRS.DiscardOutBuffer()
                PortRS.DiscardInBuffer()
                PortRS.Dispose()
                PortRS.Close()
            End If
        Catch ex As Exception
            comError = True
        End Try
    End Sub

    ''' <summary>
    ''' Disconnects when connected but cOccupiedPorts lacks COM9, or when comError is set and more
    ''' than 3 failures have accumulated. The counter is reset only here, so four failures spread
    ''' across successful prints still qualify once the latest exchange fails.
    ''' </summary>
    Public Shared Sub CheckCommError()
        If (bolIxralorConnected And Not (cOccupiedPorts.Contains("COM9"))) Or (comError And intErrorCounter > 3) Then
            bolIxralorConnected = False
            If Not (pIxralorCom Is Nothing) Then
                pIxralorCom.Dispose()
                pIxralorCom = Nothing
            End If
            intErrorCounter = 0
        End If
    End Sub

    ''' <summary>
    ''' The connected flag is set before construction and stays True if construction throws, because
    ''' the exception is swallowed.
    ''' </summary>
    Public Shared Sub InitIxralor()
        Try
            bolIxralorConnected = True
            pIxralorCom = New clsComIxralor("COM9")
        Catch ex As Exception
            Dim test As String = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Must run before PrintLine, LineFeed or ChangeFontIxralor, which all write through
    ''' PrintWriter. Each call starts Tmp.txt empty.
    ''' </summary>
    Public Sub ResetIxralor()
        ' Closes the writer from an earlier reset so the file can be deleted and recreated.
        If Not (PrintWriter Is Nothing) Then PrintWriter.Close()
        If IO.File.Exists(strIxralorTemplates_Path & "Tmp.txt") Then IO.File.Delete(strIxralorTemplates_Path & "Tmp.txt")
        PrintStream = IO.File.Create(strIxralorTemplates_Path & "Tmp.txt")
        PrintStream.Close()
        PrintStream = Nothing
        PrintStream = IO.File.OpenWrite(strIxralorTemplates_Path & "Tmp.txt")
        PrintWriter = New IO.BinaryWriter(PrintStream)
        PrintWriter.Flush()

        Dim newOrder(1) As Byte
        newOrder(0) = 27
        newOrder(1) = 64
        ' The port must be open before sending. When the write succeeds, the 2000 ms wait given to
        ' MakeOrder makes this call take at least two seconds.
        OpenPort()
        Dim charArr(newOrder.Length - 1) As Char
        PrintWriter.Write(newOrder)
        Dim orderAnswer As MakeOrder = New MakeOrder(newOrder, 2000)
        Dim thread As System.Threading.Thread = New System.Threading.Thread(AddressOf orderAnswer.orderData)
        thread.Start()
        thread.Join()
    End Sub

    Public Sub ChangeFontIxralor()
        Dim newOrder(2) As Byte
        newOrder(0) = 27
        newOrder(1) = 33
        newOrder(2) = 14
        OpenPort()
        Dim charArr(newOrder.Length - 1) As Char
        PrintWriter.Write(newOrder)
        Dim orderAnswer As MakeOrder = New MakeOrder(newOrder, 1500)
        Dim thread As System.Threading.Thread = New System.Threading.Thread(AddressOf orderAnswer.orderData)
        thread.Start()
        thread.Join()
    End Sub

    ''' <summary>
    ''' Does not open the port. With a closed port, Write throws inside orderData, which sets
    ''' comError and counts a failure.
    ''' </summary>
    Public Sub PrintLine(ByVal orderBuf_() As Byte)
        PrintWriter.Write(orderBuf_)
        Dim orderAnswer As MakeOrder = New MakeOrder(orderBuf_, 250)
        Dim thread As System.Threading.Thread = New System.Threading.Thread(AddressOf orderAnswer.orderData)
        thread.Start()
        thread.Join()
    End Sub

    ''' <summary>
    ''' Sends iNoOfLines bytes of 10; for example, 3 gives {10, 10, 10}. A count of 0 gives an empty
    ''' array, so no bytes go out, though the 250 ms wait still runs.
    ''' </summary>
    Public Sub LineFeed(ByVal iNoOfLines As Integer)
        Dim newOrder(iNoOfLines - 1) As Byte

        For i As Integer = 0 To iNoOfLines - 1
            newOrder(i) = 10
        Next
        PrintWriter.Write(newOrder)
        Dim orderAnswer As MakeOrder = New MakeOrder(newOrder, 250)
        Dim thread As System.Threading.Thread = New System.Threading.Thread(AddressOf orderAnswer.orderData)
        thread.Start()
        thread.Join()
    End Sub

    ''' <summary>
    ''' The header is 27, 42, 32 followed by a column count of Length / 3, low byte first. For
    ''' example, 1200 data bytes give a count of 400, sent as bytes 144 and 1. The array is one
    ''' element longer than header plus data, so a trailing 0 is sent too.
    ''' </summary>
    Public Sub PrintGraphicArea24sd(ByVal orderBuf_() As Byte)
        Dim newOrder(orderBuf_.Length + 5) As Byte
        newOrder(0) = 27
        newOrder(1) = 42
        newOrder(2) = 32
        ' Length should be a multiple of 3; otherwise the Double quotient is rounded when stored
        ' as a byte.
        newOrder(3) = (orderBuf_.Length / 3) Mod 256
        newOrder(4) = (orderBuf_.Length / 3) \ 256
        For i As Integer = 0 To orderBuf_.Length - 1
            newOrder(5 + i) = orderBuf_(i)
        Next
        Dim orderAnswer As MakeOrder = New MakeOrder(newOrder, 10)
        Dim thread As System.Threading.Thread = New System.Threading.Thread(AddressOf orderAnswer.orderData)
        thread.Start()
        thread.Join()
    End Sub

    Public Sub PrintGraphicArea24dd(ByVal orderBuf_() As Byte)
        Dim newOrder(orderBuf_.Length + 6) As Byte
        newOrder(0) = 27
        newOrder(1) = 42
        newOrder(2) = 33
        newOrder(3) = (orderBuf_.Length / 3) Mod 256
        newOrder(4) = (orderBuf_.Length / 3) \ 256
        Dim i As Integer
        For i = 0 To orderBuf_.Length - 1
            newOrder(5 + i) = orderBuf_(i)
        Next
        ' After the loop, i equals Length, so 10 and 13 fill the last two of the Length + 7
        ' elements. For 3 data bytes they land at indices 8 and 9.
        newOrder(5 + i) = 10
        newOrder(5 + i + 1) = 13
        Dim orderAnswer As MakeOrder = New MakeOrder(newOrder, 10)
        Dim thread As System.Threading.Thread = New System.Threading.Thread(AddressOf orderAnswer.orderData)
        thread.Start()
        thread.Join()
    End Sub

    ''' <summary>
    ''' Counts bytes rather than columns, so 300 data bytes give 44 then 1. The array has Length + 5
    ''' elements, which leaves one trailing 0 after the data.
    ''' </summary>
    Public Sub PrintGraphicArea(ByVal orderBuf_() As Byte)
        Dim newOrder(4 + orderBuf_.Length) As Byte
        newOrder(0) = 27
        newOrder(1) = 75
        newOrder(2) = orderBuf_.Length Mod 256
        newOrder(3) = orderBuf_.Length \ 256
        For i As Integer = 0 To orderBuf_.Length - 1
            newOrder(4 + i) = orderBuf_(i)
        Next
        Dim orderAnswer As MakeOrder = New MakeOrder(newOrder, 250)
        Dim thread As System.Threading.Thread = New System.Threading.Thread(AddressOf orderAnswer.orderData)
        thread.Start()
        thread.Join()
    End Sub

    ''' <summary>
    ''' Sends the three-byte sequence 27, 74, n here, and 27, 106, n in the method below. Both go
    ''' only to the port, with a 250 ms wait.
    ''' </summary>
    Public Sub MoveDotLinesForward(ByVal btNoOfLines As Byte)
        Dim newOrder(2) As Byte
        newOrder(0) = 27
        newOrder(1) = 74
        newOrder(2) = btNoOfLines
        Dim orderAnswer As MakeOrder = New MakeOrder(newOrder, 250)
        Dim thread As System.Threading.Thread = New System.Threading.Thread(AddressOf orderAnswer.orderData)
        thread.Start()
        thread.Join()
    End Sub

    Public Sub MoveDotLinesBackwards(ByVal btNoOfLines As Byte)
        Dim newOrder(2) As Byte
        newOrder(0) = 27
        newOrder(1) = 106
        newOrder(2) = btNoOfLines
        Dim orderAnswer As MakeOrder = New MakeOrder(newOrder, 250)
        Dim thread As System.Threading.Thread = New System.Threading.Thread(AddressOf orderAnswer.orderData)
        thread.Start()
        thread.Join()
    End Sub

    ''' <summary>
    ''' After this, PrintLine and LineFeed need ResetIxralor again.
    ''' </summary>
    Public Sub TurnOffIxralor()
        ' Needs an open PrintWriter, so calling this again before another ResetIxralor throws on
        ' Nothing.
        PrintWriter.Close()
        PrintWriter = Nothing
        If Not (PortRS Is Nothing) Then
            Try
                ClosePort()
            Catch ex As IO.IOException
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Also closes the text copy if it is still open.
    ''' </summary>
    Public Sub Dispose()
        If Not (PrintWriter Is Nothing) Then
            PrintWriter.Close()
            PrintWriter = Nothing
        End If
        If Not (PortRS Is Nothing) Then
            Try
                PortRS.Close()
                PortRS.Dispose()
            Catch ex As IO.IOException
            End Try
        End If
    End Sub

#End Region

    Public Class MakeOrder
        Private orderBuf() As Byte
        Private answerBuf() As Byte
        Private timeout As Integer
#Region "Constructor"
        Public Sub New(ByVal orderBuf_() As Byte, ByVal timeout_ As Integer)
            orderBuf = orderBuf_
            timeout = timeout_
        End Sub
#End Region
#Region "Procedures"
        Public Sub orderData()
            ' Locks the shared port object, so exchanges on the same port object run one at a
            ' time.
            SyncLock (clsComIxralor.PortRS)
                Try
                    clsComIxralor.comError = False
                    clsComIxralor.PortRS.DiscardInBuffer()
                    clsComIxralor.PortRS.DiscardOutBuffer()
                    clsComIxralor.PortRS.Write(orderBuf, 0, orderBuf.Length)
                    ' Gives the printer time to take the data, and waits until all of it has
                    ' left the output buffer.
                    System.Threading.Thread.Sleep(timeout)
                    ' Also stops once the port closes, so a closed port cannot keep the thread
                    ' waiting.
                    Do While clsComIxralor.PortRS.IsOpen AndAlso clsComIxralor.PortRS.BytesToWrite > 0
                        System.Threading.Thread.Sleep(timeout)
                    Loop
                    ' Discards only while the port is open, since discarding on a closed
                    ' SerialPort throws.
                    If clsComIxralor.PortRS.IsOpen Then
                        clsComIxralor.PortRS.DiscardOutBuffer()
                        clsComIxralor.PortRS.DiscardInBuffer()
                    End If

                Catch ex As Exception
                    clsComIxralor.comError = True
                    clsComIxralor.intErrorCounter += 1
                Finally

                End Try
            End SyncLock
        End Sub

        Public Function getData() As Object
            Return answerBuf
        End Function
#End Region
    End Class
End Class
