' Answers UDP discovery requests on port 11001 from a background thread. Listen loops on a
' blocking Receive. When a datagram's ASCII text equals a fixed request string, it builds a
' 22-byte reply holding two fixed marker bytes, an eight-character serial number, and the IPv4
' address, subnet mask and gateway read from the registry. It sends that reply to the requester's
' address on port 11000. makeThreade must run before startThreade, and stopThreade closes the
' socket and ends the thread.
#Region "  Imports  "

Imports Microsoft.Win32
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

#End Region

Public Class clsUDPserver
#Region "  Uzivatelske deklarace  "

    ''' <summary>
    ''' Filled from the registry on every request. A value stored as a single string is wrapped in a
    ''' one-element array, and only element 0 goes into the reply.
    ''' </summary>
    Private IPaddr(), SubnetMask(), Gateway() As String

    Private DhcpEnabled As Integer

    Private receivingUdpClient As UdpClient = Nothing
    ''' <summary>
    ''' Shared, so every instance of the class sees and replaces the same listener thread.
    ''' </summary>
    Private Shared Thread_ListenTcp As Thread

    Private refreshMethod_ As Dlg_NoArgs

#End Region

#Region " UDP server "

    Public Sub Listen()
        Dim Sender As IPEndPoint = Nothing
        Try
            ' If binding port 11001 fails, for example because another socket holds it, the outer
            ' Catch logs and returns, and the thread ends without serving.
            receivingUdpClient = New UdpClient(11001)
            Sender = New IPEndPoint(IPAddress.Broadcast, 11001)

            While True
                Try
                    ' Receive blocks until a datagram arrives and overwrites Sender with the
                    ' remote endpoint, whose address is later used for the reply; the broadcast
                    ' value set above is never used as a destination.
                    Dim bytes() As Byte = receivingUdpClient.Receive(Sender)
                    Dim returnData As String = Encoding.ASCII.GetString(bytes, 0, bytes.Length)

                    ' Any other payload is ignored without a reply. A failure inside one request
                    ' is caught by the inner Catch, so the loop keeps listening.
                    If returnData = "0123456789" Then
                        ' Reply layout is 22 bytes: 0-1 fixed marker, 2-9 serial, 10-13 IP
                        ' address, 14-17 subnet mask, 18-21 gateway.
                        Dim SendBuff(21) As Byte
                        SendBuff(0) = &H55 : SendBuff(1) = &HAA 'test

                        Dim SerialNr() As Byte
                        ' The first module's serial is used when present; otherwise the value
                        ' comes from the Settings row with SET_ID 1, and an empty result becomes
                        ' eight x characters.
                        If Modules(0) Is Nothing OrElse Modules(0).SerialNo Is Nothing Then
                            Dim Serial_Nr As String = CStr(clsDataBase.mGetFieldBySQL("SELECT SET_SERIAL FROM Settings WHERE SET_ID=1", "SET_SERIAL"))
                            If Serial_Nr = "" Then Serial_Nr = "xxxxxxxx"
                            SerialNr = Encoding.ASCII.GetBytes(Serial_Nr)
                        Else
                            SerialNr = Encoding.ASCII.GetBytes(Modules(0).SerialNo)
                        End If
                        ' Exactly eight bytes are copied, so extra characters are dropped, and a
                        ' serial shorter than eight ASCII characters makes Array.Copy throw and
                        ' the request goes unanswered.
                        System.Array.Copy(SerialNr, 0, SendBuff, 2, 8)

                        Dim key As RegistryKey
                        ' OpenSubKey returns Nothing when the key is absent, so the first GetValue
                        ' then throws and no reply is sent; the Finally still runs and skips
                        ' Close.
                        key = Registry.LocalMachine.OpenSubKey("Comm\PCI\E100CE51\Parms\TCPIP\", True)
                        Try

                        DhcpEnabled = CInt(key.GetValue("EnableDHCP"))

                        ' EnableDHCP 0 means static settings, read from IpAddress, Subnetmask and
                        ' DefaultGateway; any other value reads the Dhcp-prefixed values instead.
                        If DhcpEnabled = 0 Then
                            If key.GetValueKind("IpAddress") = Microsoft.Win32.RegistryValueKind.MultiString Then
                                IPaddr = CType(key.GetValue("IpAddress"), String())
                            Else : ReDim IPaddr(0) : IPaddr(0) = CType(key.GetValue("IpAddress"), String)
                            End If
                            If key.GetValueKind("Subnetmask") = Microsoft.Win32.RegistryValueKind.MultiString Then
                                SubnetMask = CType(key.GetValue("Subnetmask"), String())
                            Else : ReDim SubnetMask(0) : SubnetMask(0) = CType(key.GetValue("Subnetmask"), String)
                            End If
                            If key.GetValueKind("DefaultGateway") = Microsoft.Win32.RegistryValueKind.MultiString Then
                                Gateway = CType(key.GetValue("DefaultGateway"), String())
                            Else : ReDim Gateway(0) : Gateway(0) = CType(key.GetValue("DefaultGateway"), String)
                            End If
                        Else
                            If key.GetValueKind("DhcpIPAddress") = Microsoft.Win32.RegistryValueKind.MultiString Then
                                IPaddr = CType(key.GetValue("DhcpIPAddress"), String())
                            Else : ReDim IPaddr(0) : IPaddr(0) = CType(key.GetValue("DhcpIPAddress"), String)
                            End If
                            If key.GetValueKind("DhcpSubnetMask") = Microsoft.Win32.RegistryValueKind.MultiString Then
                                SubnetMask = CType(key.GetValue("DhcpSubnetMask"), String())
                            Else : ReDim SubnetMask(0) : SubnetMask(0) = CType(key.GetValue("DhcpSubnetMask"), String)
                            End If
                            If key.GetValueKind("DhcpDefaultGateway") = Microsoft.Win32.RegistryValueKind.MultiString Then
                                Gateway = CType(key.GetValue("DhcpDefaultGateway"), String())
                            Else : ReDim Gateway(0) : Gateway(0) = CType(key.GetValue("DhcpDefaultGateway"), String)
                            End If
                        End If
                        Finally
                            If key IsNot Nothing Then key.Close()
                        End Try

                        ' GetAddressPart is called with positions 1 to 4 for each address. A
                        ' result outside 0 to 255 makes Convert.ToByte throw, which the inner
                        ' Catch reports.
                        SendBuff(10) = Convert.ToByte(GetAddressPart(IPaddr(0), 1))
                        SendBuff(11) = Convert.ToByte(GetAddressPart(IPaddr(0), 2))
                        SendBuff(12) = Convert.ToByte(GetAddressPart(IPaddr(0), 3))
                        SendBuff(13) = Convert.ToByte(GetAddressPart(IPaddr(0), 4))

                        SendBuff(14) = Convert.ToByte(GetAddressPart(SubnetMask(0), 1))
                        SendBuff(15) = Convert.ToByte(GetAddressPart(SubnetMask(0), 2))
                        SendBuff(16) = Convert.ToByte(GetAddressPart(SubnetMask(0), 3))
                        SendBuff(17) = Convert.ToByte(GetAddressPart(SubnetMask(0), 4))

                        SendBuff(18) = Convert.ToByte(GetAddressPart(Gateway(0), 1))
                        SendBuff(19) = Convert.ToByte(GetAddressPart(Gateway(0), 2))
                        SendBuff(20) = Convert.ToByte(GetAddressPart(Gateway(0), 3))
                        SendBuff(21) = Convert.ToByte(GetAddressPart(Gateway(0), 4))

                        Dim sendAddress As IPAddress = Sender.Address
                        ' The reply goes to the sender's address but on the fixed port 11000, not
                        ' the port the request came from.
                        Dim endSend As New IPEndPoint(sendAddress, 11000)

                        receivingUdpClient.Send(SendBuff, SendBuff.Length, endSend)
                    End If
                Catch ex As Exception
                    Debug.WriteLine("Exception in clsUDPserver.Listen().loop: " + vbCrLf + ex.ToString)
                End Try
            End While
        Catch ex As Exception
            Debug.WriteLine("Exception in clsUDPserver.Listen():" + vbCrLf + ex.ToString)
            Return
        Finally
            If receivingUdpClient IsNot Nothing Then
                receivingUdpClient.Close()
                receivingUdpClient = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Only creates the thread and does not start it. If creation fails, the shared field is left
    ''' Nothing, so startThreade needs a successful call here first.
    ''' </summary>
    Public Sub makeThreade(ByVal method As Dlg_NoArgs)
        Try
            refreshMethod_ = method

            Thread_ListenTcp = New Thread(AddressOf Listen)
            Thread_ListenTcp.IsBackground = True
            Thread_ListenTcp.Priority = ThreadPriority.BelowNormal
        Catch ex As Exception
            Thread_ListenTcp = Nothing
        End Try
    End Sub

    Public Sub startThreade()
        Thread_ListenTcp.Start()
    End Sub

    Public Sub stopThreade()
        ' Closing the client first makes a blocked Receive throw, so the thread is not stuck
        ' waiting. Abort then ends the loop, the Finally in Listen closes and clears the client,
        ' and Join waits for the thread to finish.
        If receivingUdpClient IsNot Nothing Then
            receivingUdpClient.Close()
        End If

        If Thread_ListenTcp IsNot Nothing Then
            Thread_ListenTcp.Abort()
            Thread_ListenTcp.Join()
            Thread_ListenTcp = Nothing
        End If
    End Sub

#End Region

End Class
