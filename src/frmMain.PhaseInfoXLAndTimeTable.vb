' Builds the multi-line status text for the current work mode and measurement phase, for display
' when the phase information has to be produced on the device itself. InfoFromPhase is the entry
' point: it switches on WorkMode and hands off to one builder per mode, three of which (3XL, XL
' and TimeTable) are defined here. Each of these builders switches on its own phase field and
' joins arrLang texts with the configured durations and a countdown to the phase end. The builders
' read form state (phase enums, cycle lengths, end times and the current "time" fields) without
' changing it, so that state must already be updated before they are called.
Imports System.Data.SqlServerCe
Imports System.Threading.Thread
Imports Microsoft.WindowsCE.Forms
Imports System.Drawing.Printing
Imports ImageLoader

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Metody dla aktualizacji informacji o danych podstawowych, wprowadzonych przez rêczne nakazanie zmiany trybu pracy z Idle lub Continous na inny tryb, w przypadku braku po³¹czenia bezprzewodowego z PC"
    ''' <summary>
    ''' Idle is the only mode answered directly with a single arrLang text. Any WorkMode not listed
    ''' falls to Case Else and gets the fixed marker "^^^" rather than an exception.
    ''' </summary>
    Private Function InfoFromPhase() As String
        Select Case WorkMode
            Case Constans.Work_Mode.Idle
                Return arrLang("mNaviInfo_035")
            Case Constans.Work_Mode.Continous
                Return ContNavIinfo()
            Case Constans.Work_Mode.Cyclic
                Return CyclicPhaseInfo()
            Case Constans.Work_Mode.DelayedCyclic
                Return DelayedCyclicPhaseInfo()
            Case Constans.Work_Mode.XL
                Return XLPhaseInfo()
            Case Constans.Work_Mode._3XL
                Return _3XLPhaseInfo()
            Case Constans.Work_Mode.TimeTable
                Return TimeTablePhaseInfo()
            Case Constans.Work_Mode.Emergency
                Return EmergencyPhaseInfo()
            Case Constans.Work_Mode.PLC
                Return PhaseInfo()
            Case Else
                Return "^^^"
        End Select
    End Function

    ''' <summary>
    ''' Each text opens with the cycle length in minutes. The stored value is divided by 60R, so it
    ''' is treated as seconds, and the result is a Double: 900 gives "15" and 90 gives "1.5", with
    ''' the decimal separator taken from the current culture.
    ''' </summary>
    Private Function _3XLPhaseInfo() As String
        Dim phInfo As String
        Dim ts As TimeSpan
        Select Case _3XLPhase
            Case Constans._3XLMeasurement.Defining
                phInfo = arrLang("mNaviInfo_027") & " " & (_3XLCycleLength / 60R).ToString & "'. " & arrLang("mNaviInfo_028") & vbNewLine

                phInfo = phInfo & arrLang("mNaviInfo_023") & vbNewLine

                phInfo = phInfo & arrLang("mNaviInfo_020")
            ' The _3XLCounter values 1 and 2 select their own waiting texts. Every other value,
            ' including 0 and values above 3, shares the third text.
            Case Constans._3XLMeasurement.WaitForStart
                If _3XLCounter = 1 Then
                    phInfo = arrLang("mNaviInfo_027") & " " & (_3XLCycleLength / 60R).ToString & "'. " & arrLang("mNaviInfo_029") & vbNewLine
                ElseIf _3XLCounter = 2 Then
                    phInfo = arrLang("mNaviInfo_027") & " " & (_3XLCycleLength / 60R).ToString & "'. " & arrLang("mNaviInfo_030") & vbNewLine
                Else
                    phInfo = arrLang("mNaviInfo_027") & " " & (_3XLCycleLength / 60R).ToString & "'. " & arrLang("mNaviInfo_031") & vbNewLine
                End If
                ' When no zeroing is required, an empty line takes the place of that text. This
                ' keeps the closing text on the third line in both cases.
                If bol3XLZeroRequired Then
                    phInfo = phInfo & arrLang("mNaviInfo_023") & vbNewLine
                Else
                    phInfo &= vbNewLine
                End If
                phInfo = phInfo & arrLang("mNaviInfo_020")
            Case Constans._3XLMeasurement.Zeroing
                phInfo = arrLang("mNaviInfo_027") & " " & (_3XLCycleLength / 60R).ToString & "'. " & arrLang("mNaviInfo_014") & (ZeroingTime / 60R).ToString & "'" & vbNewLine
                ' The remaining time is the zeroing end minus _3XLTime. Only the Minutes and
                ' Seconds components are printed, so a span of 1 h 05 min 30 s shows as 5'30''.
                ts = _3XLZeroingTimeEnd.Subtract(_3XLTime)
                phInfo = phInfo & arrLang("mNaviInfo_007") & " " & ts.Minutes.ToString & "'"
                ' Seconds under 10 get a leading zero, so 2 min 7 s reads 2'07'' rather than
                ' 2'7''.
                If ts.Seconds < 10 Then
                    phInfo = phInfo & "0" & ts.Seconds & "''" & vbNewLine
                Else
                    phInfo = phInfo & ts.Seconds & "''" & vbNewLine
                End If
                phInfo = phInfo & arrLang("mNaviInfo_002")
            Case Constans._3XLMeasurement.Measurement
                ' The counter is mapped differently here than in WaitForStart: counter 1 uses the
                ' text that WaitForStart used for its third wait. A counter outside 1–3 replaces
                ' the header with "&&&", but the countdown and footer are still appended after it.
                If _3XLCounter = 1 Then
                    phInfo = arrLang("mNaviInfo_027") & " " & (_3XLCycleLength / 60R).ToString & "'. " & arrLang("mNaviInfo_031") & vbNewLine
                ElseIf _3XLCounter = 2 Then
                    phInfo = arrLang("mNaviInfo_027") & " " & (_3XLCycleLength / 60R).ToString & "'. " & arrLang("mNaviInfo_032") & vbNewLine
                ElseIf _3XLCounter = 3 Then
                    phInfo = arrLang("mNaviInfo_027") & " " & (_3XLCycleLength / 60R).ToString & "'. " & arrLang("mNaviInfo_033") & vbNewLine
                Else
                    phInfo = "&&&"
                End If
                ts = _3XLMeasurementTimeEnd.Subtract(_3XLTime)
                phInfo = phInfo & arrLang("mNaviInfo_013") & " " & ts.Minutes.ToString & "'"
                If ts.Seconds < 10 Then
                    phInfo = phInfo & "0" & ts.Seconds & "''" & vbNewLine
                Else
                    phInfo = phInfo & ts.Seconds & "''" & vbNewLine
                End If
                phInfo = phInfo & arrLang("mNaviInfo_016")
            Case Constans._3XLMeasurement.WaitForEnd
                phInfo = arrLang("mNaviInfo_027") & " " & (_3XLCycleLength / 60R).ToString & "'. " & arrLang("mNaviInfo_034") & vbNewLine
                phInfo &= vbNewLine
                phInfo = phInfo & arrLang("mNaviInfo_025")
            ' An unknown 3XL phase returns at once with "()*", so no countdown is computed for it.
            Case Else
                Return "()*"
        End Select
        Return phInfo
    End Function

    ''' <summary>
    ''' This follows the same three-line layout as the 3XL builder, but it has no cycle counter and
    ''' no optional zeroing. WaitForStart therefore always shows the zeroing line.
    ''' </summary>
    Private Function XLPhaseInfo() As String
        Dim phInfo As String
        Dim ts As TimeSpan
        Select Case XLPhase
            Case Constans.XLMeasurement.WaitForStart
                phInfo = arrLang("mNaviInfo_021") & " " & (XLCycleLength / 60R).ToString & "'. " & arrLang("mNaviInfo_022") & vbNewLine

                phInfo = phInfo & arrLang("mNaviInfo_023") & vbNewLine

                phInfo = phInfo & arrLang("mNaviInfo_020")
            Case Constans.XLMeasurement.Zeroing
                phInfo = arrLang("mNaviInfo_021") & " " & (XLCycleLength / 60R).ToString & "'. " & arrLang("mNaviInfo_014") & (ZeroingTime / 60R).ToString & "'" & vbNewLine
                ' The countdown runs from XLTime to the stored phase end time. Only the minutes
                ' and seconds parts of the span are shown, with the seconds padded to two digits.
                ts = XLZeroingTimeEnd.Subtract(XLTime)
                phInfo = phInfo & arrLang("mNaviInfo_007") & " " & ts.Minutes.ToString & "'"
                If ts.Seconds < 10 Then
                    phInfo = phInfo & "0" & ts.Seconds & "''" & vbNewLine
                Else
                    phInfo = phInfo & ts.Seconds & "''" & vbNewLine
                End If
                phInfo = phInfo & arrLang("mNaviInfo_002")
            Case Constans.XLMeasurement.XLMeasurement
                phInfo = arrLang("mNaviInfo_021") & " " & (XLCycleLength / 60R).ToString & "'. " & arrLang("mNaviInfo_026") & vbNewLine
                ts = XLMeasurementTimeEnd.Subtract(XLTime)
                phInfo = phInfo & arrLang("mNaviInfo_013") & " " & ts.Minutes.ToString & "'"
                If ts.Seconds < 10 Then
                    phInfo = phInfo & "0" & ts.Seconds & "''" & vbNewLine
                Else
                    phInfo = phInfo & ts.Seconds & "''" & vbNewLine
                End If
                phInfo = phInfo & arrLang("mNaviInfo_016")
            Case Constans.XLMeasurement.WaitForEnd
                phInfo = arrLang("mNaviInfo_021") & " " & (XLCycleLength / 60R).ToString & "'. " & arrLang("mNaviInfo_024") & vbNewLine
                phInfo &= vbNewLine
                phInfo = phInfo & arrLang("mNaviInfo_025")
            ' An unknown phase is not returned early as in the 3XL builder. The marker is assigned
            ' and returned through the common Return below.
            Case Else
                phInfo = ")))"
        End Select
        Return phInfo
    End Function

    ''' <summary>
    ''' The durations come from TimeTableDB and not from form fields. Each key is built as
    ''' "T_PERIOD_M" plus TTMemorySet plus a suffix, so the memory set selects which stored zeroing
    ''' and measurement periods are read. For example, a set value of 2 reads
    ''' "T_PERIOD_M2_ZEROING_TIME_PERIOD".
    ''' </summary>
    Private Function TimeTablePhaseInfo() As String
        Dim phInfo As String
        Dim ts As TimeSpan
        Select Case TimeTablePhase
            Case Constans.TimeTableMeasurements.Zeroing
                ' Each stored period is divided by 60 to show minutes; for example, 300 gives 5.
                ' The header shows the zeroing and measurement minutes joined by "+", followed by
                ' the minutes of the phase that is currently running.
                phInfo = arrLang("mNaviInfo_036") & " " & (TimeTableDB("T_PERIOD_M" & TTMemorySet & "_ZEROING_TIME_PERIOD") / 60).ToString & "' +" & (TimeTableDB("T_PERIOD_M" & TTMemorySet & "_MEASURMENT_TIME") / 60).ToString & " . " & arrLang("mNaviInfo_014") & (TimeTableDB("T_PERIOD_M" & TTMemorySet & "_ZEROING_TIME_PERIOD") / 60).ToString & "'." & vbNewLine

                ts = TimeTableZeroingTimeEnd.Subtract(TimeTableTime)
                phInfo = phInfo & arrLang("mNaviInfo_007") & " " & ts.Minutes.ToString & "'"
                If ts.Seconds < 10 Then
                    phInfo = phInfo & "0" & ts.Seconds & "''" & vbNewLine
                Else
                    phInfo = phInfo & ts.Seconds & "''" & vbNewLine
                End If
                phInfo = phInfo & arrLang("mNaviInfo_002")
            Case Constans.TimeTableMeasurements.Measurements
                phInfo = arrLang("mNaviInfo_036") & " " & (TimeTableDB("T_PERIOD_M" & TTMemorySet & "_ZEROING_TIME_PERIOD") / 60).ToString & "' +" & (TimeTableDB("T_PERIOD_M" & TTMemorySet & "_MEASURMENT_TIME") / 60).ToString & " . " & arrLang("mNaviInfo_015") & (TimeTableDB("T_PERIOD_M" & TTMemorySet & "_MEASURMENT_TIME") / 60).ToString & "'." & vbNewLine

                ts = TimeTableMeasurementTimeEnd.Subtract(TimeTableTime)
                phInfo = phInfo & arrLang("mNaviInfo_013") & " " & ts.Minutes.ToString & "'"
                If ts.Seconds < 10 Then
                    phInfo = phInfo & "0" & ts.Seconds & "''" & vbNewLine
                Else
                    phInfo = phInfo & ts.Seconds & "''" & vbNewLine
                End If
                phInfo = phInfo & arrLang("mNaviInfo_016")
            ' Standby and BeforeStandby produce identical text. Instead of a countdown, they show
            ' the clock time at which the full cycle ends.
            Case Constans.TimeTableMeasurements.Standby, Constans.TimeTableMeasurements.BeforeStandby
                phInfo = arrLang("mNaviInfo_036") & " " & (TimeTableDB("T_PERIOD_M" & TTMemorySet & "_ZEROING_TIME_PERIOD") / 60).ToString & "' +" & (TimeTableDB("T_PERIOD_M" & TTMemorySet & "_MEASURMENT_TIME") / 60).ToString & " . " & arrLang("mNaviInfo_017") & vbNewLine

                ' The clock time is built by hand as H:MM:SS. The hour is not padded, while
                ' minutes and seconds are, so 7 h 5 min 9 s prints as 7:05:09.
                phInfo = phInfo & arrLang("mNaviInfo_018") & " " & TimeTableFullCycleTimeEnd.Hour.ToString & ":"
                If TimeTableFullCycleTimeEnd.Minute < 10 Then
                    phInfo = phInfo & "0" & TimeTableFullCycleTimeEnd.Minute.ToString & ":"
                Else
                    phInfo = phInfo & TimeTableFullCycleTimeEnd.Minute.ToString & ":"
                End If
                If TimeTableFullCycleTimeEnd.Second < 10 Then
                    phInfo = phInfo & "0" & TimeTableFullCycleTimeEnd.Second.ToString & vbNewLine
                Else
                    phInfo = phInfo & TimeTableFullCycleTimeEnd.Second.ToString & vbNewLine
                End If

                phInfo = phInfo & arrLang("mNaviInfo_016")
            ' An unknown timetable phase yields the fixed marker "&8(" through the common return.
            Case Else
                phInfo = "&8("
        End Select
        Return phInfo
    End Function
#End Region

End Class
