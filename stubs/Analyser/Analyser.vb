' Stand-in for the analyser's boards on the serial line COM2: the CPU/IR board with the sensor
' modules 1..11 behind it (module 10 also on its own route), the PC104 power/keyboard controller,
' the dryers (NDR, PDR), the heated probe (PVH), the digital-IO (DIO) and analog-output (ANO) modules.
' It sits on the other end of COM2's pty pair. The board a frame is for is the route the program
' set on the ISA latch: the native stand-in (stubs/native/panel.c) keeps it as one byte in the file
' named by PANEL_ROUTE_FILE (default ./COM2.route), read here when a frame arrives. Each frame is
' answered with the byte count the program waits for, from the state below and the input file.
'
' Usage: mono Analyser.exe <pty> <input file> [<log file>]
'   <pty> is the end of the pair that is not ./COM2. Every order is logged (time, route, request
'   bytes, reply) to the log file, or to stdout without one.
'
' Input file: one item a line, '#' starts a comment, numbers are decimal or 0x.. hex. Sensor codes
' and units are numbers or the names of Constans.SENSOR_CODE and Constans.UnitSS. The file is read
' again when it changes, so a value can be changed or a sensor taken out while the program runs.
'   key <0|1>                                  1: the power key is pressed (AW reply byte 1 = 0x55)
'   warmup <seconds>                           warm-up the CPU reports (reply bytes 13..14), counted
'                                              down from the start or from a change of this line
'   cpu <type> <fw major> <fw minor>           the CPU/IR board (always fitted): its status reply
'                                              is 09 type major minor 0 0 0 (zeros without this line)
'   module <n> <type> <fw major> <fw minor>    sensor module n fitted; its status reply is
'                                              0A n 09 type major minor 0 0(checksum right) 0
'   sensor <n> <channel> <code> <unit> <decimals> <value>
'                                              a sensor of module n (fitted by this line), channel
'                                              0..15: one record of the 320-byte reply, and the value
'                                              of the module's result orders. It fills the module's
'                                              EEPROM page 0x100 + 16 * channel: code, 0, unit, decimals.
'   crc <n> [<state>]                          module n keeps CRCs of its memory (it answers reads of
'                                              its CRCs memory, which others refuse); state: status
'                                              reply byte 7, 0 = memory checksum right
'   board <DIO|NDR|PDR|PVH|ANO> [status] [errors]   a fitted board; the others answer with zeros
'                                              (no module id), so the program finds them absent.
'   mem <CPU|n|board> <memType> <address> <byte>...   memory contents. For a sensor module the
'                                              address is a page of 4 bytes (EEPROM, SerialEE ...).
' What the program writes to a memory is kept and read back before the input file's bytes. A
' channel's signal is its sensor's value in its decimals (µV); the channel after an IR sensor's,
' without a line of its own, is that sensor's reference channel, which sees no gas (0 µV). A
' channel's zeroing (an IR sensor's with its reference channel's) and one-point calibration are
' kept in the module's EEPROM pages 256 + 16 * channel + 9 (zero: the signal then) and + 2, + 5
' (the gas value given, the signal then); the IR module's zero-signal memory (Termostat pages
' 65366 + 4 * channel) reads the zeros kept.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports mPhoton_S

Module Analyser
    ''' <summary>One sensor channel of the input file.</summary>
    Private Class SensorLine
        Public intModule, intChannel, intCode, intUnit, intDP As Integer
        Public dblValue As Double
    End Class

    Private strInputPath As String
    Private strRoutePath As String
    Private dtInputWrite As DateTime
    Private bolKeyPressed As Boolean
    Private intWarmup As Integer
    Private dtWarmupStart As DateTime = DateTime.Now
    Private lstSensors As New List(Of SensorLine)
    ''' <summary>Fitted CPU, modules ("1".."11") and boards, with their status bytes.</summary>
    Private dicFitted As New Dictionary(Of String, Integer())
    Private dicInputMem As New Dictionary(Of String, Byte)
    Private dicCRC As New Dictionary(Of String, Integer)
    Private ReadOnly dicWrittenMem As New Dictionary(Of String, Byte)
    Private twLog As TextWriter

    Sub Main(ByVal args As String())
        strInputPath = args(1)
        strRoutePath = If(Environment.GetEnvironmentVariable("PANEL_ROUTE_FILE"), "COM2.route")
        twLog = If(args.Length > 2, New StreamWriter(args(2), True) With {.AutoFlush = True}, Console.Out)
        LoadInput()
        Dim fsIn As New FileStream(args(0), FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1)
        Dim fsOut As New FileStream(args(0), FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
        Dim chunks As New BlockingCollection(Of Byte())
        Dim reader As New Thread(
            Sub()
                Dim buf(511) As Byte
                Dim n As Integer = fsIn.Read(buf, 0, buf.Length)
                While n > 0
                    Dim chunk(n - 1) As Byte
                    Array.Copy(buf, chunk, n)
                    chunks.Add(chunk)
                    n = fsIn.Read(buf, 0, buf.Length)
                End While
                Environment.Exit(0)
            End Sub)
        reader.IsBackground = True
        reader.Start()
        twLog.WriteLine("{0:HH:mm:ss.fff} listening on {1}", DateTime.Now, args(0))

        Do
            ' The program writes a whole frame at once and waits for its reply, so the bytes up to
            ' a few ms of silence are one frame.
            Dim frame As New List(Of Byte)(chunks.Take())
            Dim more As Byte() = Nothing
            While chunks.TryTake(more, 5)
                frame.AddRange(more)
            End While
            LoadInput()
            Dim route As Integer = -1
            If File.Exists(strRoutePath) Then route = File.ReadAllBytes(strRoutePath)(0)
            Dim reply As Byte() = Answer(route, frame.ToArray())
            If reply IsNot Nothing Then
                fsOut.Write(reply, 0, reply.Length)
                fsOut.Flush()
            End If
            twLog.WriteLine("{0:HH:mm:ss.fff} CS{1} > {2} < {3}", DateTime.Now, route, Hex(frame.ToArray()),
                            If(reply Is Nothing, "-", If(reply.Length > 16, reply.Length & " bytes", Hex(reply))))
        Loop
    End Sub

    Private Function Answer(ByVal route As Integer, ByVal f As Byte()) As Byte()
        Select Case route
            Case 0 : Return PC104(f)
            Case 1 : Return Board("DIO", &H94, f)
            Case 2 : Return AnaOuts(f)
            Case 3 : Return CPU(f)
            Case 4 : Return Sensor(10, f, 0)
            Case 5 : Return Board("NDR", &H80, f)
            Case 6 : Return Board("PDR", &H84, f)
            Case 7 : Return Board("PVH", &H88, f)
        End Select
        Return Nothing
    End Function

    ''' <summary>PC104 controller: 5-byte orders (AW, switch-off, backlight, beep, LED), echoed.</summary>
    Private Function PC104(ByVal f As Byte()) As Byte()
        Dim r As Byte() = Echo(f, 5)
        If f(0) = 0 Then r(1) = If(bolKeyPressed, &H55, 0)
        Return r
    End Function

    ''' <summary>
    ''' CPU/IR board. 9-byte frames starting 0A go to sensor module byte 1; a frame of 18 bytes or
    ''' more (the settings order, or a PC104 order passed through) gets the 320-byte measurement block.
    ''' </summary>
    Private Function CPU(ByVal f As Byte()) As Byte()
        If f.Length = 9 AndAlso f(0) = &HA Then Return Sensor(f(1), f, 2)
        If f.Length >= 18 AndAlso f(0) <> 4 Then Return Measurements()
        Select Case f(0)
            Case 0, 6, 7, &HB, &HC, &HD ' restart, zeroing, unlock, channel zero/calibration, clock
                Return New Byte() {&HE5}
            Case 1 ' one record
                Dim r(9) As Byte
                Array.Copy(Measurements(), 20 + 10 * Math.Min(CInt(f(1)), 29), r, 0, 10)
                Return r
            Case 3 ' read 16-byte blocks
                Dim r(16 * f(2) - 1) As Byte
                For i As Integer = 0 To r.Length - 1
                    r(i) = ReadMem("CPU", f(1), f(3) + 256 * f(4) + i)
                Next
                Return r
            Case 4 ' save one byte (5-byte frame) or 16 bytes (20-byte frame)
                For i As Integer = 4 To f.Length - 1
                    WriteMem("CPU", f(1), f(2) + 256 * f(3) + i - 4, f(i))
                Next
                Return New Byte() {&HE5}
            Case 9
                Dim s As Integer() = If(dicFitted.ContainsKey("CPU"), dicFitted("CPU"), New Integer(2) {})
                Return New Byte() {9, s(0), s(1), s(2), 0, 0, 0}
            Case &HF
                Return Echo(f, 5)
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The 320-byte reply: warm-up seconds left in bytes 13..14, then one 10-byte record a sensor
    ''' from byte 20: address (module * 16 + channel), 0, code, value + 32768 (LE), decimals + 1, unit.
    ''' </summary>
    Private Function Measurements() As Byte()
        Dim r(319) As Byte
        r(0) = 8
        Dim intLeft As Integer = Math.Max(0, intWarmup - CInt((DateTime.Now - dtWarmupStart).TotalSeconds))
        r(13) = intLeft And 255
        r(14) = (intLeft >> 8) And 255
        For k As Integer = 0 To Math.Min(lstSensors.Count, 30) - 1
            Dim s As SensorLine = lstSensors(k)
            Dim w As Integer = Raw(s) + 32768
            r(20 + 10 * k) = s.intModule * 16 + s.intChannel
            r(22 + 10 * k) = s.intCode
            r(23 + 10 * k) = w And 255
            r(24 + 10 * k) = (w >> 8) And 255
            r(25 + 10 * k) = s.intDP + 1
            r(26 + 10 * k) = s.intUnit
        Next
        Return r
    End Function

    ''' <summary>
    ''' A sensor module's order: sub-command at f(p), parameters after it (p = 2 in the CPU's 9-byte
    ''' frame, 0 in module 10's own 7-byte frame). The reply is the frame with the data filled in;
    ''' 3A in byte 0 refuses it (module not fitted, unknown channel or order).
    ''' </summary>
    Private Function Sensor(ByVal n As Integer, ByVal f As Byte(), ByVal p As Integer) As Byte()
        Dim r As Byte() = Echo(f, p + 7)
        Dim strModule As String = n.ToString()
        Dim intPage As Integer = r(p + 1) + 256 * r(p + 2)
        If Not dicFitted.ContainsKey(strModule) Then
            r(0) = &H3A
            Return r
        End If
        Select Case r(p)
            Case 1, 2, 3 ' result of a channel: raw (24 bits + 2^23) or in its unit (16 bits + 32768)
                Dim s As SensorLine = lstSensors.Find(Function(x) x.intModule = n AndAlso x.intChannel = r(p + 1))
                If s Is Nothing AndAlso Not IsReference(n, r(p + 1)) Then
                    r(0) = &H3A
                Else
                    Dim v As Integer = If(s Is Nothing, 0, Raw(s)) + If(r(p) = 1, &H800000, &H8000)
                    r(p + 1) = v And 255
                    r(p + 2) = (v >> 8) And 255
                    r(p + 3) = (v >> 16) And 255
                End If
            Case 9 ' status; byte p + 5 = 0: the module's memory checksum is right
                Dim s As Integer() = dicFitted(strModule)
                r(p + 1) = s(0)
                r(p + 2) = s(1)
                r(p + 3) = s(2)
                If dicCRC.ContainsKey(strModule) Then r(p + 5) = dicCRC(strModule)
            Case &HF ' 4 bytes to the serial EEPROM
                For i As Integer = 0 To 3
                    WriteMem(strModule, clsCom.Sensor_MemType.SerialEE, intPage * 4 + i, r(p + 3 + i))
                Next
            Case &H10 ' 1 byte at page, shift
                WriteMem(strModule, 0, intPage * 4 + r(p + 3), r(p + 4))
            Case &H12 ' 2 bytes at page, shift
                WriteMem(strModule, 0, intPage * 4 + r(p + 3), r(p + 4))
                WriteMem(strModule, 0, intPage * 4 + r(p + 3) + 1, r(p + 5))
            Case &H13 ' a whole page
                For i As Integer = 0 To 3
                    WriteMem(strModule, 0, intPage * 4 + i, r(p + 3 + i))
                Next
            Case 5, 6 ' zeroing, one-point calibration of a channel: signal + 2^23, value + 32768
                Dim s As SensorLine = lstSensors.Find(Function(x) x.intModule = n AndAlso x.intChannel = r(p + 1))
                If s Is Nothing Then
                    r(0) = &H3A
                Else
                    Dim intSignalPage As Integer = 256 + 16 * r(p + 1) + If(r(p) = 5, 9, 5)
                    Dim v As Integer = Raw(s) + &H800000
                    For i As Integer = 0 To 2
                        WriteMem(strModule, 0, intSignalPage * 4 + i, (v >> (8 * i)) And 255)
                        If r(p) = 5 AndAlso IsReference(n, s.intChannel + 1) Then WriteMem(strModule, 0, (intSignalPage + 16) * 4 + i, (&H800000 >> (8 * i)) And 255)
                    Next
                    If r(p) = 6 Then
                        WriteMem(strModule, 0, (intSignalPage - 3) * 4, r(p + 2))
                        WriteMem(strModule, 0, (intSignalPage - 3) * 4 + 1, r(p + 3))
                    End If
                End If
            Case &H11 ' read a page: serial EEPROM data after the address, other memories over it
                Dim intType As Integer = r(p + 3)
                If intType = clsCom.Sensor_MemType.CRCs AndAlso Not dicCRC.ContainsKey(strModule) Then r(0) = &H3A
                If intType = clsCom.Sensor_MemType.Termostat AndAlso (intPage = 65366 OrElse intPage = 65370) Then
                    intType = clsCom.Sensor_MemType.EEPROM
                    intPage = 256 + 16 * ((intPage - 65366) \ 4) + 9
                End If
                Dim intAt As Integer = If(intType = clsCom.Sensor_MemType.SerialEE, p + 3, p + 1)
                For i As Integer = 0 To 3
                    r(intAt + i) = ReadMem(strModule, intType, intPage * 4 + i)
                Next
            Case 0, 4, 7, 8, &HE, &H14 ' restart, CIPA, two-point calibration, serial read, zero removal
            Case Else
                r(0) = &H3A
        End Select
        Return r
    End Function

    ''' <summary>
    ''' Dryer, probe or digital-IO board (5-byte orders, echoed). Status 0 gives the module id, status 1
    ''' the status and error bytes; set-mode keeps setting n as a word at Settings (1) address 2n.
    ''' </summary>
    Private Function Board(ByVal strName As String, ByVal bytId As Byte, ByVal f As Byte()) As Byte()
        If Not dicFitted.ContainsKey(strName) Then Return New Byte(4) {}
        Dim r As Byte() = Echo(f, 5)
        Dim s As Integer() = dicFitted(strName)
        Select Case f(0)
            Case 0
                If f(1) = 0 Then
                    r(1) = bytId
                    r(4) = s(0)
                Else
                    r(1) = s(0)
                    r(2) = s(1)
                End If
            Case 1
                WriteMem(strName, 1, 2 * f(2), f(3))
                WriteMem(strName, 1, 2 * f(2) + 1, f(4))
            Case 5
                For i As Integer = 0 To 3
                    r(1 + i) = ReadMem(strName, f(1), f(2) + 256 * f(3) + i)
                Next
            Case 6
                WriteMem(strName, f(1), f(2) + 256 * f(3), f(4))
        End Select
        Return r
    End Function

    ''' <summary>Analog-output module (7-byte orders, echoed): status id 0x90, settings answered 1.</summary>
    Private Function AnaOuts(ByVal f As Byte()) As Byte()
        If Not dicFitted.ContainsKey("ANO") Then Return New Byte(6) {}
        Dim r As Byte() = Echo(f, 7)
        If f(0) = 9 Then r(1) = &H90
        If f(0) = 2 Then r(0) = 1
        Return r
    End Function

    Private Function Echo(ByVal f As Byte(), ByVal intLength As Integer) As Byte()
        Dim r(intLength - 1) As Byte
        Array.Copy(f, r, Math.Min(f.Length, intLength))
        Return r
    End Function

    Private Function Raw(ByVal s As SensorLine) As Integer
        Return CInt(Math.Round(s.dblValue * 10 ^ s.intDP))
    End Function

    ''' <summary>True for the reference channel of an IR sensor: the next channel, without a line of its own.</summary>
    Private Function IsReference(ByVal n As Integer, ByVal intChannel As Integer) As Boolean
        If lstSensors.Exists(Function(x) x.intModule = n AndAlso x.intChannel = intChannel) Then Return False
        Return lstSensors.Exists(Function(x) x.intModule = n AndAlso x.intChannel = intChannel - 1 AndAlso
                                     If([Enum].GetName(GetType(Constans.SENSOR_CODE), x.intCode), "").Contains("_IR"))
    End Function

    Private Sub WriteMem(ByVal strTarget As String, ByVal intType As Integer, ByVal intAddress As Integer, ByVal bytValue As Byte)
        dicWrittenMem(strTarget & ":" & intType & ":" & intAddress) = bytValue
    End Sub

    ''' <summary>
    ''' What the program wrote, else the input file's bytes, else for EEPROM page 0x100 + 16 *
    ''' channel of a module its sensor of that channel (code, 0, unit, decimals), else 0.
    ''' </summary>
    Private Function ReadMem(ByVal strTarget As String, ByVal intType As Integer, ByVal intAddress As Integer) As Byte
        Dim strKey As String = strTarget & ":" & intType & ":" & intAddress
        If dicWrittenMem.ContainsKey(strKey) Then Return dicWrittenMem(strKey)
        If dicInputMem.ContainsKey(strKey) Then Return dicInputMem(strKey)
        Dim s As SensorLine = lstSensors.Find(Function(x) x.intModule.ToString() = strTarget AndAlso intAddress \ 4 = &H100 + 16 * x.intChannel)
        If s IsNot Nothing AndAlso intType = 0 Then
            Return {s.intCode, 0, s.intUnit, s.intDP}(intAddress Mod 4)
        End If
        Return 0
    End Function

    ''' <summary>Reads the input file when it has changed; a file that fails to parse is logged and skipped.</summary>
    Private Sub LoadInput()
        Dim dtWrite As DateTime = File.GetLastWriteTimeUtc(strInputPath)
        If dtWrite = dtInputWrite Then Return
        dtInputWrite = dtWrite
        Try
            Dim sensors As New List(Of SensorLine)
            Dim fitted As New Dictionary(Of String, Integer())
            Dim mem As New Dictionary(Of String, Byte)
            Dim crc As New Dictionary(Of String, Integer)
            Dim bolKey As Boolean
            Dim intNewWarmup As Integer
            For Each strLine As String In File.ReadAllLines(strInputPath)
                Dim t As String() = strLine.Split("#"c)(0).Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If t.Length = 0 Then Continue For
                Select Case t(0).ToLowerInvariant()
                    Case "key" : bolKey = Num(t(1)) <> 0
                    Case "warmup" : intNewWarmup = Num(t(1))
                    Case "cpu", "module", "board"
                        Dim intFirst As Integer = If(t(0).ToLowerInvariant() = "cpu", 1, 2)
                        Dim s(2) As Integer
                        For i As Integer = 0 To Math.Min(2, t.Length - intFirst - 1)
                            s(i) = Num(t(intFirst + i))
                        Next
                        fitted(If(intFirst = 1, "CPU", t(1).ToUpperInvariant())) = s
                    Case "sensor"
                        sensors.Add(New SensorLine With {.intModule = Num(t(1)), .intChannel = Num(t(2)),
                            .intCode = Code(t(3), GetType(Constans.SENSOR_CODE)), .intUnit = Code(t(4), GetType(Constans.UnitSS)),
                            .intDP = Num(t(5)), .dblValue = Double.Parse(t(6), CultureInfo.InvariantCulture)})
                        If Not fitted.ContainsKey(t(1)) Then fitted(t(1)) = New Integer(2) {}
                    Case "crc" : crc(t(1)) = If(t.Length > 2, Num(t(2)), 0)
                    Case "mem"
                        Dim intScale As Integer = If(Char.IsDigit(t(1)(0)), 4, 1)
                        For i As Integer = 4 To t.Length - 1
                            mem(t(1).ToUpperInvariant() & ":" & Num(t(2)) & ":" & (Num(t(3)) * intScale + i - 4)) = Num(t(i))
                        Next
                End Select
            Next
            lstSensors = sensors
            dicFitted = fitted
            dicInputMem = mem
            dicCRC = crc
            bolKeyPressed = bolKey
            If intNewWarmup <> intWarmup Then dtWarmupStart = DateTime.Now
            intWarmup = intNewWarmup
            twLog.WriteLine("{0:HH:mm:ss.fff} input read: {1} sensors, key {2}", DateTime.Now, sensors.Count, If(bolKey, "pressed", "up"))
        Catch ex As Exception
            twLog.WriteLine("{0:HH:mm:ss.fff} input not read: {1}", DateTime.Now, ex.Message)
        End Try
    End Sub

    Private Function Num(ByVal s As String) As Integer
        If s.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then Return Convert.ToInt32(s.Substring(2), 16)
        Return Integer.Parse(s, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A number, or a member name of the enum (Constans.SENSOR_CODE, Constans.UnitSS).</summary>
    Private Function Code(ByVal s As String, ByVal tEnum As Type) As Integer
        If Char.IsDigit(s(0)) Then Return Num(s)
        Return Convert.ToInt32([Enum].Parse(tEnum, s, True))
    End Function

    Private Function Hex(ByVal bytes As Byte()) As String
        Return BitConverter.ToString(bytes).Replace("-", " ")
    End Function
End Module
