' Stand-in for the Ixralor receipt printer (ESC/P) on the USB-serial line COM9: it sits on the other
' end of COM9's pty pair and keeps every byte it receives, in order, at the end of a file (the
' paper). The program only writes to the printer, so nothing is answered.
'
' Usage: mono Ixralor.exe <pty> <paper file>
'   <pty> is the end of the pair that is not ./COM9.
Imports System.IO

Module Ixralor
    Sub Main(ByVal args As String())
        Using fsIn As New FileStream(args(0), FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1),
              fsPaper As New FileStream(args(1), FileMode.Append, FileAccess.Write, FileShare.ReadWrite, 1)
            Dim buf(511) As Byte
            Dim n As Integer = fsIn.Read(buf, 0, buf.Length)
            While n > 0
                fsPaper.Write(buf, 0, n)
                fsPaper.Flush()
                n = fsIn.Read(buf, 0, buf.Length)
            End While
        End Using
    End Sub
End Module
