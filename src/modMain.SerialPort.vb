Option Explicit On

Partial Public Module modMain
    ''' <summary>
    ''' Runs one SerialPort property setter. Mono leaves the ReceivedBytesThreshold and DiscardNull
    ''' setters unimplemented; the port is then left as it is (nothing handles DataReceived, and
    ''' False is DiscardNull's default).
    ''' </summary>
    Public Sub SetPortProperty(ByVal setter As Action)
        Try
            setter()
        Catch ex As NotImplementedException
        End Try
    End Sub
End Module
