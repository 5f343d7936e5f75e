Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports mPhoton_S
Imports Xunit

''' <summary>
''' The network servers through their own listeners, reached from this machine (127.0.0.1) as a
''' client on the panel's network reaches them, and the network settings screen.
''' </summary>
Public Class NetworkTests
    Implements IDisposable

    Public Sub New()
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("Comm\PCI\E100CE51\Parms\TCPIP")
            key.SetValue("EnableDHCP", 0)
            key.SetValue("IpAddress", New String() {"127.0.0.1"})
            key.SetValue("Subnetmask", New String() {"255.0.0.0"})
            key.SetValue("DefaultGateway", New String() {"127.0.0.1"})
        End Using
        Modules = New ModulInfo(11) {}
        Modules(0) = New ModulInfo With {.SerialNo = "AB123456"}
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        clsDataBase.Dispose()
    End Sub

    ''' <summary>A client of the server on port intPort of this machine, once it listens (10 s at most).</summary>
    Private Shared Function Connect(ByVal intPort As Integer) As TcpClient
        Dim limit As Date = Date.Now.AddSeconds(10)
        Do
            Try
                Dim client As New TcpClient("127.0.0.1", intPort)
                client.GetStream().ReadTimeout = 10000
                Return client
            Catch ex As SocketException When Date.Now < limit
                Thread.Sleep(100)
            End Try
        Loop
    End Function

    ''' <summary>Sends one request and reads a reply of intLength bytes.</summary>
    Private Shared Function Ask(ByVal client As TcpClient, ByVal request As Byte(), ByVal intLength As Integer) As Byte()
        Dim stream As NetworkStream = client.GetStream()
        stream.Write(request, 0, request.Length)
        Dim reply(intLength - 1) As Byte
        Dim n As Integer
        Do While n < intLength
            Dim k As Integer = stream.Read(reply, n, intLength - n)
            If k = 0 Then Exit Do
            n += k
        Loop
        Return reply.Take(n).ToArray()
    End Function

    <Fact>
    Public Sub ServiceServerGivesStatusAndLiveBlock()
        results = Enumerable.Range(0, 320).Select(Function(i) CByte(i Mod 251)).ToArray()
        Serwerek = New MyTcpListener
        Serwerek.makeThreade(Nothing)
        Serwerek.startThreade()
        Try
            Using client As TcpClient = Connect(50505)
                Dim status As Byte() = Ask(client, {&H18}, 20)
                Assert.Equal(&H18, status(0))
                Assert.Equal("AB123456", Encoding.ASCII.GetString(status, 1, 8))
                Assert.Equal(New Byte() {&HC8, &H55}, status.Skip(9).Take(2))
                Assert.Equal(New Byte() {&H8}.Concat(results), Ask(client, {&H8}, 321))
            End Using
        Finally
            Serwerek.stopThreade()
        End Try
    End Sub

    <Fact>
    Public Sub ServiceServerTakesAndGivesFiles()
        MeasurementTests.StartMeasuring()
        IO.Directory.CreateDirectory(Constans.strData_Image_Path)
        Dim body As Byte() = {1, 2, 3, 4, 5}
        Serwerek = New MyTcpListener
        Serwerek.makeThreade(Nothing)
        Serwerek.startThreade()
        Try
            Using client As TcpClient = Connect(50505)
                Dim name As Byte() = Encoding.ASCII.GetBytes("pic.jpg")
                Assert.Equal(New Byte() {&H12, &HE5}, Ask(client, New Byte() {&H12, MyTcpListener.TransmitionType.Image}.Concat(name).Concat({0}).ToArray(), 2))
                ' A chunk has no reply; each read of the server is one order, so the next waits.
                client.GetStream().Write(New Byte() {&H13, 5, 0, 0, 0}.Concat(body).ToArray(), 0, 10)
                Thread.Sleep(500)
                Assert.Equal(New Byte() {&H17, &HE5}, Ask(client, {&H17}, 2))

                ' Found by its name, listed with the images, read back whole.
                Dim id As Byte() = Ask(client, New Byte() {&H10}.Concat(name).ToArray(), 9).Skip(1).Take(4).ToArray()
                Assert.Equal(Constans.FileType.Image, CType(clsDataBase.mGetRecord(clsDataBase.TableName.IndexFile, "I_NAME, I_TYPE", "I_ID=" & BitConverter.ToInt32(id, 0), "")("I_TYPE"), Constans.FileType))
                Assert.Equal(New Byte() {&H11}.Concat(id).Concat({&HE5, 5, 0, 0, 0, 0}), Ask(client, New Byte() {&H11}.Concat(id).ToArray(), 11))
                Assert.Equal(body, Ask(client, {&H15, 0, 0, 0, 0, 5, 0, 0, 0}, 15).Skip(9).Take(5))
                Ask(client, {&H17}, 2)
            End Using
        Finally
            Serwerek.stopThreade()
        End Try
    End Sub

    <Fact>
    Public Sub ModbusReadsBlocksAndWritesSettings()
        MeasurementTests.StartMeasuring()
        MeasurementTests.Pass(MeasurementTests.Reply(MeasurementTests.O2, MeasurementTests.CO))
        ActiveUserID = 1
        LoadOperatorSettings(ActiveUserID)
        Dim free As New TcpListener(IPAddress.Loopback, 0)
        free.Start()
        intTCPModbusPort = CType(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()
        SerwMODBUS = New MODBUSTcpListener
        SerwMODBUS.makeThreade(Nothing)
        SerwMODBUS.startThreade()
        Try
            Using client As TcpClient = Connect(intTCPModbusPort)
                ' FC3: 12 registers from 30000, blocks 0 to 5, each its average + 32768 and its unit's
                ' base unit (ppm for both) with the decimals; block 0 is O2 4.00 %, block 5 CO 100 ppm.
                Dim reply As Byte() = Ask(client, {0, 1, 0, 0, 0, 6, 1, 3, &H75, &H30, 0, 12}, 33)
                Assert.Equal(New Byte() {0, 1, 0, 0, 0, 27, 1, 3, 24}, reply.Take(9))
                Assert.Equal(New Byte() {&H81, &H90, Constans.UnitSS.ppm, 2, 0, 0, &HFF, &HFF}, reply.Skip(9).Take(8))
                Assert.Equal(New Byte() {&H80, 100, Constans.UnitSS.ppm, 0}, reply.Skip(29).Take(4))

                ' FC6 40241: the NO source (high byte) and the averaging time (low byte).
                Dim write As Byte() = {0, 2, 0, 0, 0, 6, 1, 6, &H9D, &H31, 1, 10}
                Assert.Equal(write, Ask(client, write, 12))

                ' FC3 40240: the fuel ID, in the high byte, where FC6 sets it.
                Assert.Equal(New Byte() {0, 3, 0, 0, 0, 5, 1, 3, 2, CByte(ActiveFuelID), 0}, Ask(client, {0, 3, 0, 0, 0, 6, 1, 3, &H9D, &H30, 0, 1}, 11))
                ' Two requests that arrive in one segment get a reply each.
                Dim replies As Byte() = Ask(client, {0, 4, 0, 0, 0, 6, 1, 3, &H9D, &H31, 0, 1, 0, 5, 0, 0, 0, 6, 1, 3, &H9D, &H31, 0, 1}, 22)
                Assert.Equal(New Byte() {0, 5, 0, 0, 0, 5, 1, 3, 2, 1, 10}, replies.Skip(11))
                ' A function the server lacks (FC16) gets the exception reply "illegal function".
                Assert.Equal(New Byte() {0, 6, 0, 0, 0, 3, 1, &H90, 1}, Ask(client, {0, 6, 0, 0, 0, 9, 1, 16, &H9D, &H31, 0, 1, 2, 1, 10}, 9))
                ' FC6 40245: the operator written (low byte) becomes the active one, and back.
                Dim selectOperator As Byte() = {0, 7, 0, 0, 0, 6, 1, 6, &H9D, &H35, 0, 2}
                Assert.Equal(selectOperator, Ask(client, selectOperator, 12))
                Assert.Equal(2, ActiveUserID)
                selectOperator(11) = 1
                Assert.Equal(selectOperator, Ask(client, selectOperator, 12))
                Assert.Equal(1, ActiveUserID)
            End Using
        Finally
            SerwMODBUS.stopThreade()
        End Try
        Assert.Equal(1, NOinNOxSource)
        Assert.Equal(10, AVRtime)
        Dim ps As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.PersonSettings, "*", "PS_ID=" & clsDataBase.mGetField(clsDataBase.TableName.Person, "P_SETTINGS", "P_ID=1", "").ToString, "")
        Assert.Equal(1, CInt(ps("PS_NO_IN_NOX_SOURCE")))
        Assert.Equal(CInt(UnitPressDiff), CInt(ps("PS_PRESS_DIFF_UNIT")))
        Assert.Equal(10, CInt(clsDataBase.mGetField(clsDataBase.TableName.Settings, "SET_TAVR", "SET_ID=1", "")))
    End Sub

    <Fact>
    Public Sub DiscoveryGetsSerialAndAddresses()
        SerwerUDP = New clsUDPserver
        SerwerUDP.makeThreade(Nothing)
        SerwerUDP.startThreade()
        Dim reply As Byte() = Nothing
        Using client As New UdpClient(New IPEndPoint(IPAddress.Loopback, 11000))
            client.Client.ReceiveTimeout = 2000
            ' The server binds its port on its own thread: the request is sent again until a reply comes.
            For i As Integer = 1 To 5
                client.Send(Encoding.ASCII.GetBytes("0123456789"), 10, New IPEndPoint(IPAddress.Loopback, 11001))
                Try
                    reply = client.Receive(Nothing)
                    Exit For
                Catch ex As SocketException
                End Try
            Next
        End Using
        SerwerUDP.stopThreade()
        Assert.Equal(New Byte() {&H55, &HAA}.Concat(Encoding.ASCII.GetBytes("AB123456")).Concat({127, 0, 0, 1, 255, 0, 0, 0, 127, 0, 0, 1}), reply)
    End Sub

    <Fact>
    Public Sub NetworkFormSavesWhatIsTyped()
        NewDiskWithDatabase()
        NoDialog(AddressOf frmMain.StartBase)
        Clock = New cClock
        StatusBar = New clsStatusBar
        numKeybord = New frmKeybordNum
        Dim frm As New frmNetworkSettings
        WhenShown(Of frmNetworkSettings)(
            Sub(f)
                Dim field = Function(strName As String) GetType(frmNetworkSettings).GetField(strName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
                TypeIn(Of frmKeybordNum)(CType(field("arrLabelIPtxt"), clsLabel2())(3), "5")
                TypeIn(Of frmKeybordNum)(CType(field("arrLabelBUSPorttxt"), clsLabel2), "1502")
                WhenShown(Of mDecisionWindow)(Sub(dlg) dlg.Close())
                Tap(f.Controls("btnSave"))
                f.Close()
            End Sub)

        ' A screen left open is closed after 30 s, so that the test fails instead of hanging.
        Using guard As New Windows.Forms.Timer With {.Interval = 30000}
            AddHandler guard.Tick, Sub() Application.OpenForms.Cast(Of Form)().ToList().ForEach(Sub(f) f.Close())
            guard.Start()
            frm.ShowDialog()
        End Using

        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("Comm\PCI\E100CE51\Parms\TCPIP")
            Assert.Equal({"127.0.0.5"}, CType(key.GetValue("IpAddress"), String()))
            Assert.Equal({"255.0.0.0"}, CType(key.GetValue("Subnetmask"), String()))
        End Using
        Assert.Equal(1502, intTCPModbusPort)
        Assert.Equal(1502, CInt(clsDataBase.mGetField(clsDataBase.TableName.Settings, "SET_MODBUS_PORT", "SET_ID=1", "")))
    End Sub
End Class
