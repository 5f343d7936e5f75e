' Stand-in for the analog-input module (eight inputs) on its USB-serial line (clsComAnaIns): it
' sits on the other end of the port's pty pair and answers each 7-byte order with 7 bytes. The
' signals come from an input file, read again when it changes:
'   input <channel 0..7> <microvolts>
' Orders: 01 ch = the channel's signal in bytes 1..3 (+ 2^23, low byte first); 09 = status (the
' module answers, 09 then zeros); any other order is echoed.
'
' Usage: mono AnaIns.exe <pty> <input file>
'   <pty> is the end of the pair that is not the program's port (e.g. ./COM3).
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO

Module AnaIns
    Private dtInputWrite As DateTime
    Private arrSignals(7) As Integer

    Sub Main(ByVal args As String())
        Using fsIn As New FileStream(args(0), FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1),
              fsOut As New FileStream(args(0), FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
            Dim frame As New List(Of Byte)
            Dim buf(63) As Byte
            Dim n As Integer = fsIn.Read(buf, 0, buf.Length)
            While n > 0
                For i As Integer = 0 To n - 1
                    frame.Add(buf(i))
                Next
                While frame.Count >= 7
                    Dim reply As Byte() = Answer(frame.GetRange(0, 7).ToArray(), args(1))
                    frame.RemoveRange(0, 7)
                    fsOut.Write(reply, 0, 7)
                    fsOut.Flush()
                End While
                n = fsIn.Read(buf, 0, buf.Length)
            End While
        End Using
    End Sub

    Private Function Answer(ByVal f As Byte(), ByVal strInput As String) As Byte()
        Dim r As Byte() = CType(f.Clone(), Byte())
        Select Case f(0)
            Case 1
                LoadInput(strInput)
                Dim v As Integer = arrSignals(f(1) And 7) + &H800000
                r(1) = CByte(v And 255) : r(2) = CByte((v >> 8) And 255) : r(3) = CByte((v >> 16) And 255)
            Case 9
                Array.Clear(r, 1, 6)
        End Select
        Return r
    End Function

    Private Sub LoadInput(ByVal strInput As String)
        If Not File.Exists(strInput) OrElse File.GetLastWriteTimeUtc(strInput) = dtInputWrite Then Return
        dtInputWrite = File.GetLastWriteTimeUtc(strInput)
        Dim signals(7) As Integer
        For Each strLine As String In File.ReadAllLines(strInput)
            Dim t As String() = strLine.Split("#"c)(0).Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If t.Length = 3 AndAlso t(0) = "input" Then signals(Integer.Parse(t(1)) And 7) = Integer.Parse(t(2), CultureInfo.InvariantCulture)
        Next
        arrSignals = signals
    End Sub
End Module
