' Builds the localized status text for the current cyclic, continuous, emergency or mode phase.
' Each function switches on a phase field of the form and joins arrLang strings with times
' formatted as minutes' and seconds''. Remaining times come either from a TimeSpan between an end
' time and the current time, or from integer second counters taken from SecondsCounter. PhaseInfo
' also writes a Colors_Scheme value into AllErrors(0) for most phases, so calling it changes state
' as well as returning text.
Imports ImageLoader
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports Microsoft.WindowsCE.Forms
Imports System
Imports System.Data.SqlServerCe

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every handled phase starts with the same header: zeroing time plus measurement time over
    ''' full cycle time, in minutes with one decimal. Any other phase returns a fixed marker string
    ''' instead of cpi.
    ''' </summary>
    Private Function CyclicPhaseInfo() As String

        Dim cpi As String
        Select Case CyclicPhase

            Case Constans.Cyclic.WaitForStart

                ' Times are seconds divided by 60 with F1. For example, 90, 600 and 3600 give
                ' "1.5' +10.0/60.0".
                cpi = arrLang("mNaviInfo_012") & " " & (CyclicZeroingTime / 60).ToString("F1") & "' +" & (CyclicMeasurmentTime / 60).ToString("F1") & "/" & (CyclicFullCycleTime / 60).ToString("F1") & ". " & arrLang("mNaviInfo_019") & vbNewLine

                Dim CyclicFullCycleInterval As TimeSpan = CyclicZeroingTimeEnd.Subtract(CyclicTime)
                cpi &= vbNewLine
                cpi &= arrLang("mNaviInfo_020")

            Case Constans.Cyclic.Zeroing
                cpi = arrLang("mNaviInfo_012") & " " & (CyclicZeroingTime / 60).ToString("F1") & "' +" & (CyclicMeasurmentTime / 60).ToString("F1") & "/" & (CyclicFullCycleTime / 60).ToString("F1") & ". " & arrLang("mNaviInfo_014") & (CyclicZeroingTime / 60).ToString("F1") & "'." & vbNewLine

                ' Only the Minutes and Seconds parts of the interval are shown, so any whole hours
                ' left are not displayed.
                Dim iZeroingInterval As TimeSpan = CyclicZeroingTimeEnd.Subtract(CyclicTime)
                cpi &= arrLang("mNaviInfo_007") & " " & iZeroingInterval.Minutes.ToString & "'"
                ' Seconds are padded to two digits, so 4 min 7 s reads "4'07''".
                If (iZeroingInterval.Seconds < 10) Then
                    cpi &= "0" & iZeroingInterval.Seconds & "''" & vbNewLine
                Else
                    cpi &= iZeroingInterval.Seconds & "''" & vbNewLine
                End If

                cpi &= arrLang("mNaviInfo_002")

            Case Constans.Cyclic.Measurements
                cpi = arrLang("mNaviInfo_012") & " " & (CyclicZeroingTime / 60).ToString("F1") & "' +" & (CyclicMeasurmentTime / 60).ToString("F1") & "/" & (CyclicFullCycleTime / 60).ToString("F1") & ". " & arrLang("mNaviInfo_015") & (CyclicMeasurmentTime / 60).ToString("F1") & "'." & vbNewLine

                Dim CyclicFullCycleInterval As TimeSpan = CyclicMeasurementTimeEnd.Subtract(CyclicTime)
                cpi &= arrLang("mNaviInfo_013") & " " & CyclicFullCycleInterval.Minutes.ToString & "'"
                If (CyclicFullCycleInterval.Seconds < 10) Then
                    cpi &= "0" & CyclicFullCycleInterval.Seconds & "''" & vbNewLine
                Else
                    cpi &= CyclicFullCycleInterval.Seconds & "''" & vbNewLine
                End If
                cpi &= arrLang("mNaviInfo_016")

            ' Both standby phases show the clock time at which the full cycle ends, as H:MM:SS
            ' with the hour unpadded, e.g. 9:05:03.
            Case Constans.Cyclic.BeforeStandby, Constans.Cyclic.Standby
                cpi = arrLang("mNaviInfo_012") & " " & (CyclicZeroingTime / 60).ToString("F1") & "' +" & (CyclicMeasurmentTime / 60).ToString("F1") & "/" & (CyclicFullCycleTime / 60).ToString("F1") & ". " & arrLang("mNaviInfo_017") & vbNewLine

                cpi &= arrLang("mNaviInfo_018") & " " & CyclicFullCycleTimeEnd.Hour.ToString & ":"
                If (CyclicFullCycleTimeEnd.Minute < 10) Then
                    cpi &= "0" & CyclicFullCycleTimeEnd.Minute.ToString & ":"
                Else
                    cpi &= CyclicFullCycleTimeEnd.Minute.ToString & ":"
                End If
                If (CyclicFullCycleTimeEnd.Second < 10) Then
                    cpi &= "0" & CyclicFullCycleTimeEnd.Second.ToString & vbNewLine
                Else
                    cpi &= CyclicFullCycleTimeEnd.Second.ToString & vbNewLine
                End If
                cpi &= arrLang("mNaviInfo_016")

            Case Else
                Return "&8("
        End Select

        Return cpi

    End Function


    ''' <summary>
    ''' Gives continuous-mode text. Warming and measurement count down in whole seconds against
    ''' SecondsCounter, and zeroing uses a TimeSpan against ContinousTime. Any other phase gives an
    ''' empty string.
    ''' </summary>
    Private Function ContNavIinfo() As String

        Dim cpi As String
        Dim iZeroingInterval As TimeSpan
        Dim tempint As Integer

        Select Case ContinousPhase

            Case Constans.Continous.Warming
                ' F0 rounds the minutes here. PhaseInfo truncates with Int first, so 150 s shows
                ' "3" here but "2" there.
                cpi = arrLang("mNaviInfo_000") & " " & (WarmingTime / 60).ToString("F0") & "'" & vbNewLine


                ' With OtherErrors(11) set, the countdown becomes "---" and the closing
                ' mNaviInfo_004 line is left out.
                If OtherErrors(11) Then
                    cpi &= arrLang("mNaviInfo_003") & " " & "---"
                Else
                    ' Integer division and Mod split the seconds left: 125 gives "2'" then "05''".
                    tempint = (ContinousWarmingEnd - SecondsCounter)
                    cpi &= arrLang("mNaviInfo_003") & " " & CStr(tempint \ 60).ToString & "'"

                    tempint = tempint Mod 60
                    If tempint < 10 Then
                        cpi = cpi & "0" & tempint.ToString & "''" & vbNewLine
                    Else
                        cpi = cpi & tempint.ToString & "''" & vbNewLine
                    End If

                    cpi &= arrLang("mNaviInfo_004")
                End If
            Case Constans.Continous.Zeroing
                cpi = arrLang("mNaviInfo_006") & (ZeroingTime / 60).ToString("F0") & "'" & vbNewLine

                iZeroingInterval = ContinousZeroingTimeEnd.Subtract(ContinousTime)
                cpi &= arrLang("mNaviInfo_007") & " " & iZeroingInterval.Minutes & "'"
                If (iZeroingInterval.Seconds < 10) Then
                    cpi &= "0" & CStr(iZeroingInterval.Seconds) & "''" & vbNewLine
                Else
                    cpi &= CStr(iZeroingInterval.Seconds) & "''" & vbNewLine
                End If


                cpi &= arrLang("mNaviInfo_002")
            Case Constans.Continous.Measurements
                cpi = arrLang("mNaviInfo_008") & vbNewLine

                ' With either OtherErrors(8) or (9) set, the countdown is fixed at 0'0'' and no
                ' session line is added.
                If OtherErrors(8) Or OtherErrors(9) Then
                    cpi &= arrLang("mNaviInfo_009") & " " & "0'0''" & vbNewLine
                Else
                    tempint = (SecondsNextZeroing - SecondsCounter)
                    cpi &= arrLang("mNaviInfo_009") & " " & (tempint \ 60).ToString & "'"

                    tempint = tempint Mod 60
                    If tempint < 10 Then
                        cpi = cpi & "0" & tempint.ToString & "''" & vbNewLine
                    Else
                        cpi = cpi & tempint.ToString & "''" & vbNewLine
                    End If
                    ' A nonzero session_1ID chooses the mNaviInfo_011 line over mNaviInfo_010.
                    If session_1ID <> 0 Then
                        cpi &= arrLang("mNaviInfo_011")
                    Else
                        cpi &= arrLang("mNaviInfo_010")
                    End If
                End If
            Case Else
                cpi = ""
        End Select
        Return cpi
    End Function

    ''' <summary>
    ''' In the Active phase the first set flag among OtherErrors 15, 17 and 18, in that order, picks
    ''' the message. With none of them set, and in every other phase, the result is empty.
    ''' </summary>
    Private Function EmergencyPhaseInfo() As String
        Dim epi As String = ""
        Select Case EmergencyPhase

            Case Constans.Emergency.Idle
                epi = ""

            Case Constans.Emergency.Active
                If OtherErrors(15) Then
                    epi = arrLang("mDecision_132")
                ElseIf OtherErrors(17) Then
                    epi = arrLang("mDecision_135")
                ElseIf OtherErrors(18) Then
                    epi = arrLang("mDecision_131")
                End If
        End Select
        Return epi
    End Function

    ''' <summary>
    ''' Besides returning text, sets AllErrors(0) for each listed phase. Warming, zeroing and PLC
    ''' startup mark results as useless; the others use the default colour. The Case Else branch
    ''' returns "---" and leaves AllErrors(0) unchanged.
    ''' </summary>
    Private Function PhaseInfo() As String

        Dim temptime As Integer

        Dim cpi As String
        Select Case ModePhase

            Case Constans.Mode_Phase.PLC_Startup
                AllErrors(0) = Colors_Scheme.RESULTS_USELESS
                cpi = arrLang("mNaviInfo_039")

            Case Constans.Mode_Phase.PLC_Standby
                AllErrors(0) = Colors_Scheme.RESULTS_DEFAULT
                cpi = arrLang("mNaviInfo_040")

            Case Constans.Mode_Phase.PLC_Washing
                AllErrors(0) = Colors_Scheme.RESULTS_DEFAULT
                cpi = arrLang("mNaviInfo_041")

            Case Constans.Mode_Phase.PLC_PressTest
                AllErrors(0) = Colors_Scheme.RESULTS_DEFAULT
                cpi = arrLang("mNaviInfo_042") & vbNewLine
                ' The press test shows plain seconds, not minutes. It counts first to
                ' LeakageTestDelayTimeEnd, then to LeakageTestTimeEnd until LeakageTestEnded is
                ' set, and after that shows the mNaviInfo_045 line.
                If (SecondsCounter < LeakageTestDelayTimeEnd) Then
                    temptime = LeakageTestDelayTimeEnd - SecondsCounter
                    cpi &= arrLang("mNaviInfo_043") & " " & temptime.ToString & "s."
                Else
                    If (LeakageTestEnded = False) Then
                        temptime = LeakageTestTimeEnd - SecondsCounter
                        cpi &= arrLang("mNaviInfo_044") & " " & temptime.ToString & "s."
                    Else
                        cpi &= arrLang("mNaviInfo_045")
                    End If
                End If


            Case Constans.Mode_Phase.Warming
                ' Int truncates before formatting, so WarmingTime 150 shows 2'.
                cpi = arrLang("mNaviInfo_000") & " " & Int(WarmingTime / 60).ToString("F0") & "'" & vbNewLine
                If OtherErrors(11) Then
                    cpi &= arrLang("mNaviInfo_003") & " " & "---"
                Else
                    temptime = (ContinousWarmingEnd - SecondsCounter)
                    cpi &= arrLang("mNaviInfo_003") & " " & (temptime \ 60).ToString & "'"
                    'zdecydowalem, zeby z sekund zrobic minuty sekund (zaokraglanie w dol)
                    temptime = temptime Mod 60
                    If temptime < 10 Then
                        cpi = cpi & "0" & temptime.ToString & "''" & vbNewLine
                    Else
                        cpi = cpi & temptime.ToString & "''" & vbNewLine
                    End If

                    cpi = cpi & arrLang("mNaviInfo_004")
                End If
                AllErrors(0) = Colors_Scheme.RESULTS_USELESS


            Case Constans.Mode_Phase.Zeroing
                cpi = arrLang("mNaviInfo_006") & Int(ZeroingTime / 60).ToString("F0") & "'" & vbNewLine

                ' Zeroing here counts down with the integer TimeToZeroingEnd rather than a
                ' TimeSpan: 95 s left gives "1'35''".
                temptime = (TimeToZeroingEnd - SecondsCounter)
                cpi &= arrLang("mNaviInfo_007") & " " & Int(temptime / 60).ToString("F0") & "'"
                temptime = temptime Mod 60
                If temptime < 10 Then
                    cpi = cpi & "0" & temptime.ToString & "''" & vbNewLine
                Else
                    cpi = cpi & temptime.ToString & "''" & vbNewLine
                End If

                cpi = cpi & arrLang("mNaviInfo_002")
                AllErrors(0) = Colors_Scheme.RESULTS_USELESS

            Case Constans.Mode_Phase.Measurements


                cpi = arrLang("mNaviInfo_008") & vbNewLine

                If OtherErrors(8) Or OtherErrors(9) Then
                    cpi &= arrLang("mNaviInfo_009") & " " & "0'0''" & vbNewLine
                Else
                    temptime = (SecondsNextZeroing - SecondsCounter)
                    cpi &= arrLang("mNaviInfo_009") & " " & Int(temptime \ 60).ToString & "'"
                    temptime = temptime Mod 60
                    If temptime < 10 Then
                        cpi = cpi & "0" & temptime.ToString & "''" & vbNewLine
                    Else
                        cpi = cpi & temptime.ToString & "''" & vbNewLine
                    End If
                    If session_1ID <> 0 Then
                        cpi &= arrLang("mNaviInfo_011")
                    Else
                        cpi &= arrLang("mNaviInfo_010")
                    End If
                End If
                ' Measurements set the default colour after the text is built, whether or not the
                ' error branch ran.
                AllErrors(0) = Colors_Scheme.RESULTS_DEFAULT

            Case Else
                cpi = "---"

        End Select

        Return cpi

    End Function

End Class
