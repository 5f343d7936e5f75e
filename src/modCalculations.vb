' Turns the raw sensor records that the analyser CPU leaves in the shared results byte array into
' per-block values, then derives combustion, flow and emission figures from them and drives the
' analogue outputs, the digital I/O and the result database. InitMeasureBlocks, or its test
' variant, builds pMeasureBlocks and their buffers from the modules it finds, and
' InitDependsBlocks adds computed blocks only where their inputs exist. Each cycle, updateResults
' decodes results, applies pressure, cross-gas and toxic compensation, ages blocks that stopped
' reporting, updates analogue inputs, outputs and digital I/O, and then queues
' updateDependsResults on the thread pool. updateDependsResults recomputes the derived blocks in a
' fixed order, so each one reads inputs already written in the same pass. Throughout, an errors
' count above 4 marks a block as failed, 6 is the value written for a hard failure, and -32768 is
' the value that stands for a missing result.
Option Explicit On
Imports System.Threading

Public Module modCalculations

    ''' <summary>
    ''' Angle step for the sine waves that updateResults_TEST synthesises; it grows by one on every
    ''' test pass.
    ''' </summary>
    Dim intAngelCount As Integer = 5
    ''' <summary>
    ''' Counts test records since the last zeroing, and updateResults_TEST writes 0 for the first
    ''' five of them. Starting at 10 means no zero records are written at start-up.
    ''' </summary>
    Dim intZeroingCount As Integer = 10

    ''' <summary>
    ''' Step counter for the scripted sequence updateResults_TEST plays on block 30: alternating 25
    ''' and 26 for steps 0–19, a rising ramp, a five-step failure, a falling ramp, and then a
    ''' restart.
    ''' </summary>
    Dim test As Integer = 0

    ''' <summary>
    ''' Per-mille correction curves. Correct_CO2byCH4 indexes POPR_CO2 by the CH4 percentage, and
    ''' Correct_CH4byCO2 indexes POPR_CH4 by the CO2 percentage. Entry k covers 10 × k percent of
    ''' the other gas, and values between entries are interpolated.
    ''' </summary>
    Public POPR_CO2() As Integer = {0, 15, 29, 42, 54, 65, 75, 84, 92, 99, 105, 110}
    ''' <summary>
    ''' With twelve entries, an index of 11 has no right-hand neighbour and reuses the last entry.
    ''' From 120 % of the indexing gas upward, the index runs past the end of the table.
    ''' </summary>
    Public POPR_CH4() As Integer = {0, 12, 22, 32, 42, 50, 58, 64, 70, 76, 80, 84}

    ''' <summary>
    ''' Pressure signals indexed by flow: entry i is the signal expected at flow i × 10. FindFlow
    ''' searches it for a measured signal and FindPressFromFlow reads it the other way. Both
    ''' interpolate linearly inside one 10-unit step, so the entries must not decrease.
    ''' </summary>
    Private arrPumpFlow As Integer() = {0, 0, 1, 2, 4, 5, 7, 8, 10, 12, 14, 17, 19, 21, 24, 27, 29, 32, 35, 38, 41, _
                                        44, 47, 50, 54, 57, 61, 64, 68, 71, 75, 79, 83, 87, 90, 95, 99, 103, 107, _
                                        111, 115, 120, 124, 129, 133, 138, 142, 147, 152, 157, 161, 166, 171, 176, _
                                        181, 186, 191, 196, 202, 207, 212, 217, 223, 228, 234, 239, 245, 250, 256, _
                                        262, 267, 273, 279, 285, 291, 296, 302, 308, 314, 320, 327, 333, 339, 345, _
                                        351, 358, 364, 370, 377, 383, 390, 396, 403, 409, 416, 423, 429, 436, 443, _
                                        450, 456, 463, 470, 477, 484, 491, 498, 505, 512, 519, 527, 534, 541, 548, _
                                        556, 563, 570, 578, 585, 593, 600, 608, 615, 623, 630, 638, 646, 653, 661, _
                                        669, 677, 684, 692, 700, 708, 716, 724, 732, 740, 748, 756, 764, 772, 781, _
                                        789, 797, 805, 813, 822, 830, 839, 847, 855, 864, 872, 881, 889, 898, 906, _
                                        915, 924, 932, 941, 950, 959, 967, 976, 985, 994, 1003, 1012, 1021, 1030, _
                                        1039, 1048, 1057, 1066, 1075, 1084, 1093, 1102, 1111, 1121, 1130, 1139, _
                                        1149, 1158, 1167, 1177, 1186, 1195, 1205, 1214, 1224, 1233, 1243, 1252, _
                                        1262, 1272, 1281, 1291}

    ''' <summary>
    ''' Set for the whole of StoreResultsInDB, so a second call arriving meanwhile returns at once.
    ''' It is cleared in that method's Finally.
    ''' </summary>
    Private bolStoringResults As Boolean
    ''' <summary>
    ''' The last relative pressure deviation computed by SensIR_OnePointPressComp. It is kept at
    ''' module level, but only that call reads it.
    ''' </summary>
    Private sngPressComp_factor As Single
    ''' <summary>
    ''' Multiplier applied to Pflow in FindFlow. UpdateFlowFactor recomputes it from one reference
    ''' flow and signal; 1 leaves the raw signal unchanged.
    ''' </summary>
    Public sngFlowCalibFactor As Single = 1

    ''' <summary>
    ''' The CO2 and CH4 channel values after pressure compensation but before the cross-correction
    ''' in updateResults, kept for other code to read.
    ''' </summary>
    Public CO2ToCorr As Integer
    Public CH4ToCorr As Integer
    ''' <summary>
    ''' Cross-sensitivity coefficients for CompensateSO2, CompensateNO and CompensateCO, applied in
    ''' per mille of the interfering gas in ppm. Each gas has a TOX1 and a TOX2 value, picked by the
    ''' channel number passed in.
    ''' </summary>
    Public smTOX1_SO2Comp As Integer
    Public smTOX2_SO2Comp As Integer
    Public smTOX1_NOComp As Integer
    Public smTOX2_NOComp As Integer
    Public smTOX1_COComp As Integer
    Public smTOX2_COComp As Integer

    ''' <summary>
    ''' Target units for the ChangeUnit calls throughout this module. initUnits sets each one's
    ''' decimal places, and those DP values set the scale of every conversion that uses them.
    ''' </summary>
    Friend uPPM As Unit
    Friend uProc As Unit
    Friend uProc2DP As Unit
    Friend uKelwin As Unit
    Friend uCelc As Unit
    Friend uPa As Unit
    Friend uhPa As Unit
    Friend uMg_m3 As Unit
    Friend uFreeUnit As Unit


    ''' <summary>
    ''' Must run before any calculate_* or compensation call, because those calls read these units'
    ''' DP. InitMeasureBlocks calls it from its Finally, so outside test mode it runs even when
    ''' module discovery fails.
    ''' </summary>
    Friend Sub initUnits()
        Dim temp As Unit

        uPPM = getUnit(UNITS.PPM, temp)
        uPPM.DP = 0

        uProc = getUnit(UNITS.PROC, temp)
        uProc.DP = 1

        ' uProc2DP starts from the percent unit and then takes two decimals. updateDependsResults
        ' uses it to send CO2 to the CPU as percent × 100.
        uProc2DP = uProc
        uProc2DP.DP = 2

        uKelwin = getUnit(UNITS.KELWIN, temp)
        uKelwin.DP = 1

        uCelc = getUnit(UNITS.CELC, temp)
        uCelc.DP = 1

        uPa = getUnit(UNITS.PA, temp)
        uPa.DP = 1

        uhPa = getUnit(UNITS.HPA, temp)
        uhPa.DP = 1

        uMg_m3 = getUnit(UNITS.MG_M3, temp)
        uMg_m3.DP = 1

        uFreeUnit = getUnit(UNITS.FREE_UNIT, temp)
        uFreeUnit.DP = 0
    End Sub

    ''' <summary>
    ''' Fills block 98, the CO2 figure the other calculations use. With a measured CO2 channel
    ''' (block 1) it passes the value through and copies that block's errors. Otherwise it derives
    ''' CO2 from O2 as Fuel_CO2max × (1 − O2/20.95). Example: O2 raw 500 at DP 2 is 5 %, and
    ''' Fuel_CO2max 11.7 then gives 8.907 %, stored as 891 if block 98 has DP 2.
    ''' </summary>
    Friend Function calculate_CO2(ByVal CO2 As Integer, ByVal O2 As Integer, ByVal measureBlocks As measurementBlock()) As Integer
        If Not measureBlocks(1) Is Nothing Then
            measureBlocks(98).errors = measureBlocks(1).errors
            Return CO2
        Else
            measureBlocks(98).errors = measureBlocks(0).errors
            ' O2 failure propagates here: block 98 inherits block 0's errors and, above 4, returns
            ' the missing-value marker instead of computing.
            If measureBlocks(98).errors > 4 Then Return -32768

            Dim fltO2 As Single = O2 / Math.Pow(10, measureBlocks(0).baseUnit.DP)
            Return GlobalVariables.Fuel_CO2max * (1 - fltO2 / 20.95F) * Math.Pow(10, measureBlocks(98).baseUnit.DP)
        End If
    End Function

    ''' <summary>
    ''' Relative ppm: converts the gas to ppm, multiplies by lambda, and removes lambda's decimal
    ''' places using block 93's DP. Example: 200 ppm with lambda raw 150 at DP 2 (1.50) gives 300.
    ''' Only block 93's errors and the -32768 marker are checked here, so callers check the gas
    ''' block's errors first.
    ''' </summary>
    Friend Function calculate_Rel_ppm(ByVal block As Integer, ByVal gas As Integer, _
                                        ByVal lambda As Integer, ByVal measureBlocks As measurementBlock()) As Integer

        If measureBlocks(93).errors > 4 Or gas = -32768 Then Return -32768
        'Xrel[ppm]= rel x lambda = (abs[mg]/(m x lambda))x lambda

        Dim fltX As Single = modMain.ChangeUnit(gas, measureBlocks(block).baseUnit, uPPM)

        Return fltX * lambda / Math.Pow(10, measureBlocks(93).baseUnit.DP)
    End Function

    ''' <summary>
    ''' Converts a mass value to the reference O2 level: rel = (20.95 − O2 reference) / (20.95 − O2
    ''' measured). The comparisons with 2095 and bO2Level × 100 treat O2 as hundredths of a percent.
    ''' Example: reference 3 % and measured 1000 (10.00 %) give 1795/1095 ≈ 1.64, so 100 becomes
    ''' 164. O2 that is negative, at or above 2095, or from a failed block yields -32768.
    ''' </summary>
    Friend Function calculate_Rel_mg(ByVal gas_abs_mg As Integer, ByVal bO2Level As Byte, _
                                    ByVal buf As clsBuffers) As Integer
        Dim O2_proc As Single
        Dim rel As Single
        'rel = (20.95-O2)/(20.95-O2pomiar)
        Dim O2 As Integer = buf.getLastAvrValue(0)

        Dim intMax As Object = 5

        O2_proc = ChangeUnit_noDP(O2, buf.measureBlocks(0).baseUnit, uProc)

        If O2_proc < 0 Or O2_proc >= 2095 Or buf.measureBlocks(0).errors > 4 Then Return -32768

        rel = (2095 - (bO2Level * 100)) / (2095 - O2_proc)

        ' A factor above 5, meaning measured O2 close to ambient, is rejected as a failure. A
        ' factor below 1, when measured O2 is under the reference, is raised to 1, so a positive
        ' value is never scaled down.
        If rel > intMax Then Return -32768
        If rel < 1 Then rel = 1

        Return rel * gas_abs_mg
    End Function

    ''' <summary>
    ''' Fills block 57. With an NO2 channel (block 10), the result is NO + NO2 in ppm, using the
    ''' averaged entry at iValueIndex for both. With NO alone, NO is scaled up by
    ''' GlobalVariables.NOinNOx, the NO share in percent, so 95 ppm at a share of 95 gives 100. An
    ''' input with more than 4 errors marks block 57 failed.
    ''' </summary>
    Friend Function calculate_NOx(ByVal buf As clsBuffers, ByVal iValueIndex As Integer, ByVal bNOinNOx As Byte) As Integer
        If Not buf.measureBlocks(10) Is Nothing Then
            '2ch NO2
            '0 za ch6: NO2
            '1 za ch6: NO i NO2
            '2 za ch6: NOx
            If buf.measureBlocks(6).errors > 4 Or buf.measureBlocks(10).errors > 4 Then
                buf.measureBlocks(57).errors = 6
                Return -32768
            End If

            Dim NO As Object = modMain.ChangeUnit(buf.getAvrValue(6, iValueIndex), buf.measureBlocks(6).baseUnit, uPPM)
            Dim NO2 As Object = modMain.ChangeUnit(buf.getAvrValue(10, iValueIndex), buf.measureBlocks(10).baseUnit, uPPM)

            Return NO + NO2
        Else
            '1ch NO
            If buf.measureBlocks(6).errors > 4 Then
                buf.measureBlocks(57).errors = 6
                Return -32768
            End If

            Dim NO As Object = modMain.ChangeUnit(buf.getAvrValue(6, iValueIndex), buf.measureBlocks(6).baseUnit, uPPM)

            ' A zero share would divide by zero, so 0 is returned instead.
            If GlobalVariables.NOinNOx = 0 Then Return 0

            Return (NO / GlobalVariables.NOinNOx) * 100
        End If
    End Function

    ''' <summary>
    ''' Mass concentration: ppm × factor × 10^dp, where dp is the target block's decimal places.
    ''' Example: CO 100 ppm with factor 1.25 and dp 1 gives 1250, read as 125.0. Callers in this
    ''' module leave masBlock at 255, so the error flag below is written only when the array has
    ''' more than 255 slots.
    ''' </summary>
    Friend Function calculate_Mas(ByVal block As Integer, ByVal gas As Integer, _
                                  ByVal factor As Single, ByVal dp As Integer, _
                                  ByVal measureBlocks As measurementBlock(), Optional ByVal masBlock As Integer = 255) As Integer

        If measureBlocks(block).errors > 4 Then
            If masBlock > 0 And masBlock < measureBlocks.Length Then
                If Not measureBlocks(masBlock) Is Nothing Then measureBlocks(masBlock).errors = 6
            End If

            Return -32768
        End If

        Dim X As Single = modMain.ChangeUnit(gas, measureBlocks(block).baseUnit, uPPM)

        Return X * factor * Math.Pow(10, dp)
    End Function

    ''' <summary>
    ''' Picks the ambient temperature source according to MainTambSens. Analyser and Dryer each use
    ''' one source and fail if it is absent. The "First" settings fall back to the other source,
    ''' where it is present, when the preferred one is absent or has 4 or more errors, a stricter
    ''' limit than the "&gt; 4" used elsewhere. Block 16 copies the errors of the chosen source. A
    ''' setting outside these four returns 0 and leaves block 16's errors as they were.
    ''' </summary>
    Friend Function calculate_Tamb(ByVal TambPhoton As Integer, ByVal TambDryer As Integer, _
                                    ByVal measureBlocks As measurementBlock()) As Integer
        Select Case GlobalVariables.MainTambSens
            Case Constans.Main_Temp_Sens.Analyser
                If measureBlocks(28) Is Nothing Then
                    measureBlocks(16).errors = 6

                    Return -32768
                Else
                    measureBlocks(16).errors = measureBlocks(28).errors

                    Return TambPhoton
                End If
            Case Constans.Main_Temp_Sens.Dryer
                If measureBlocks(29) Is Nothing Then
                    measureBlocks(16).errors = 6

                    Return -32768
                Else
                    measureBlocks(16).errors = measureBlocks(29).errors

                    Return TambDryer
                End If
            Case Constans.Main_Temp_Sens.AnalyserFirst
                If Not measureBlocks(28) Is Nothing AndAlso (measureBlocks(28).errors < 4 OrElse measureBlocks(29) Is Nothing) Then
                    measureBlocks(16).errors = measureBlocks(28).errors

                    Return TambPhoton
                Else
                    measureBlocks(16).errors = measureBlocks(29).errors

                    Return TambDryer
                End If
            Case Constans.Main_Temp_Sens.DryerFirst
                If Not measureBlocks(29) Is Nothing AndAlso (measureBlocks(29).errors < 4 OrElse measureBlocks(28) Is Nothing) Then
                    measureBlocks(16).errors = measureBlocks(29).errors

                    Return TambDryer
                Else
                    measureBlocks(16).errors = measureBlocks(28).errors

                    Return TambPhoton
                End If
        End Select
    End Function

    ''' <summary>
    ''' Picks the gas temperature for block 17 by MainTgasSens. The sources are the analyser sensor
    ''' (block 30) and the dryer sensor (block 31), with the same four modes and fallback rule as
    ''' calculate_Tamb. Block 17 takes the errors of the chosen source. A mode outside the four
    ''' returns 0 and leaves block 17's errors unchanged.
    ''' </summary>
    Friend Function calculate_Tgas(ByVal TgasPhoton As Integer, ByVal TgasDryer As Integer, _
                                     ByVal measureBlocks As measurementBlock()) As Integer
        Select Case GlobalVariables.MainTgasSens
            Case Constans.Main_Temp_Sens.Analyser
                If measureBlocks(30) Is Nothing Then
                    measureBlocks(17).errors = 6

                    Return -32768
                Else
                    measureBlocks(17).errors = measureBlocks(30).errors

                    Return TgasPhoton
                End If
            Case Constans.Main_Temp_Sens.Dryer
                If measureBlocks(31) Is Nothing Then
                    measureBlocks(17).errors = 6

                    Return -32768
                Else
                    measureBlocks(17).errors = measureBlocks(31).errors

                    Return TgasDryer
                End If
            Case Constans.Main_Temp_Sens.AnalyserFirst
                If Not measureBlocks(30) Is Nothing AndAlso (measureBlocks(30).errors < 4 OrElse measureBlocks(31) Is Nothing) Then
                    measureBlocks(17).errors = measureBlocks(30).errors

                    Return TgasPhoton
                Else
                    measureBlocks(17).errors = measureBlocks(31).errors

                    Return TgasDryer
                End If
            Case Constans.Main_Temp_Sens.DryerFirst
                If Not measureBlocks(31) Is Nothing AndAlso (measureBlocks(31).errors < 4 OrElse measureBlocks(30) Is Nothing) Then
                    measureBlocks(17).errors = measureBlocks(31).errors

                    Return TgasDryer
                Else
                    measureBlocks(17).errors = measureBlocks(30).errors

                    Return TgasPhoton
                End If
        End Select
    End Function

    ''' <summary>
    ''' Pitot-type flow. It computes frakcja = (T / 293 K) × (101325 Pa / Pabs) × |Pdiff|, and the
    ''' result is PitotFactor × 1.291 × √frakcja, scaled by block 88's DP. Example: 293 K, 101325 Pa
    ''' and Pdiff 100 Pa give √100 = 10, so 12.91 × PitotFactor, stored as 129 at one decimal with a
    ''' factor of 1.
    ''' </summary>
    Friend Function calculate_Flow(ByVal Tgas As Integer, ByVal Pdiff As Double, _
                                     ByVal measureBlocks As measurementBlock(), ByVal Pabs As Integer) As Integer
        Dim Pabspa As Single
        Dim frakcja As Double
        Dim dzielnik As Single
        Dim Tgask As Single

        ' Outside test mode, a failed Pdiff (block 14) or gas temperature (block 17) stops the
        ' calculation. Test mode skips these checks and pins Tgas to 177 in block 17's raw units.
        If Not GlobalVariables.TestMode Then
            If measureBlocks(14).errors > 4 Or measureBlocks(17).errors > 4 Or _
                Tgas = -32768 Or Pdiff = -32768 Then
                measureBlocks(88).errors = 6
                Return -32768
            End If
        Else
            Tgas = 177
        End If

        ' Without an absolute pressure, the standard 101325 Pa is assumed, so the density
        ' correction becomes 1.
        If Pabs = -32768 Then
            Pabspa = 101325
        Else
            Pabspa = modMain.ChangeUnit(Pabs, measureBlocks(15).baseUnit, uPa)
        End If

        Tgask = modMain.ChangeUnit(Tgas, measureBlocks(17).baseUnit, uKelwin)
        ' Taking the absolute value makes a reversed differential pressure give the same positive
        ' flow.
        dzielnik = Math.Abs(Pdiff)

        measureBlocks(88).errors = 0

        frakcja = (Tgask / 293) * (101325 / Pabspa) * dzielnik

        ' frakcja is NaN only when an input is NaN or an infinite term meets zero. One such case
        ' is Pabs converting to 0 Pa while Pdiff is 0; it is reported as a failure.
        If Double.IsNaN(frakcja) = True Then
            measureBlocks(88).errors = 6

            Return -32768
        End If

        Return (GlobalVariables.PitotFactor * 1.291 * Math.Sqrt(frakcja)) * Math.Pow(10, measureBlocks(88).baseUnit.DP)
    End Function

    ''' <summary>
    ''' Computes the gas pressure (Pabs plus the installation pressure from block 39) into
    ''' GlobalVariables.GasPress and block 119. A failed Pabs gives -32768. A failed block 39 falls
    ''' back to Pabs alone without flagging block 119. The IR pressure compensations in
    ''' updateResults read GasPress before the queued updateDependsResults calls this, so they use
    ''' the value left by an earlier pass.
    ''' </summary>
    Public Function calculate_GasPress(ByVal Pabs As Integer, ByVal Pgas As Integer, _
                                       ByVal measureBlocks As measurementBlock()) As Integer
        If measureBlocks(15).errors > 4 Or Pabs = -32768 Then
            measureBlocks(119).errors = 6
            GlobalVariables.GasPress = -32768
        Else
            If measureBlocks(39).errors > 4 Or Pgas = -32768 Then
                GlobalVariables.GasPress = Pabs
                measureBlocks(119).errors = 0
            Else
                measureBlocks(119).errors = 0
                GlobalVariables.GasPress = Pabs + Pgas
            End If
        End If

        Return GlobalVariables.GasPress
    End Function

    ''' <summary>
    ''' Lambda into block 93, using the configured equation. BY_O2 uses 20.95 / (20.95 − O2 %); any
    ''' other type uses Fuel_CO2max / CO2 %. Example: O2 5.00 % gives 20.95/15.95 ≈ 1.313, stored as
    ''' 131 at two decimals. A missing or failed source, or a CO2 of zero, fails the block.
    ''' </summary>
    Friend Function calculate_Lambda(ByVal CO2 As Integer, ByVal O2 As Integer, _
                                     ByVal _Fuel_CO2max As Single, ByVal measureBlocks As measurementBlock()) As Integer
        Dim lambda As Single = 0

        Select Case GlobalVariables.LambdaEquationType
            Case Constans.LambdaCompute.BY_O2
                If measureBlocks(0) Is Nothing OrElse O2 = 20.95F OrElse measureBlocks(0).errors > 4 Then
                    measureBlocks(93).errors = 6
                    Return -32768
                End If

                lambda = 20.95F / (20.95F - O2 / (Math.Pow(10, measureBlocks(0).baseUnit.DP)))
            Case Else
                If measureBlocks(98) Is Nothing OrElse CO2 = 0 OrElse measureBlocks(98).errors > 4 Then
                    measureBlocks(93).errors = 6
                    Return -32768
                End If

                lambda = _Fuel_CO2max / (CO2 / (Math.Pow(10, measureBlocks(98).baseUnit.DP)))
        End Select

        ' Values above 10, or not positive, fail the block rather than being clamped.
        If lambda > 10 Or lambda <= 0 Then
            measureBlocks(93).errors = 6
            Return -32768
        End If

        ' Errors are cleared only after a plausible result, so block 93 keeps 6 through any
        ' failing pass.
        measureBlocks(93).errors = 0
        Return lambda * Math.Pow(10, measureBlocks(93).baseUnit.DP)
    End Function

    ''' <summary>
    ''' Share of CO in the total: Fuel_Alpha × CO / (CO + CO2) × 100, computed on the raw buffer
    ''' values. The percent conversions serve only the check that at least one input is positive.
    ''' Example: CO 50, CO2 950 and alpha 0.5 give 2.5, which the conversion to Integer rounds half
    ''' to even, to 2.
    ''' </summary>
    Friend Function calculate_SCO(ByVal CO As Integer, ByVal CO2 As Integer, ByVal _Fuel_Alpha As Single, _
                                  ByVal measureBlocks As measurementBlock()) As Integer
        Dim _COinprocent As Single = modMain.ChangeUnit(CO, measureBlocks(5).baseUnit, uProc)
        Dim _CO2inProcent As Single = modMain.ChangeUnit(CO2, measureBlocks(98).baseUnit, uProc)

        ' Both values at zero would make CO + CO2 zero. The check also fails when both are
        ' negative.
        If measureBlocks(5).errors > 4 Or measureBlocks(98).errors > 4 Or _
            (_COinprocent <= 0 And _CO2inProcent <= 0) Then
            measureBlocks(90).errors = 6
            Return -32768
        End If

        measureBlocks(90).errors = 0
        Return _Fuel_Alpha * CO / (CO + CO2) * 100
    End Function

    ''' <summary>
    ''' ETA = 1000 − SL on raw values, so at one decimal 1000 reads as 100.0 %. Example: SL 85 gives
    ''' 915. calculate_SL caps SL at 1000, and only SL's error state is checked here.
    ''' </summary>
    Friend Function calculate_ETA(ByVal SL As Integer, ByVal measureBlocks As measurementBlock()) As Integer
        If measureBlocks(89).errors > 4 Then
            measureBlocks(91).errors = 6
            Return -32768
        End If

        measureBlocks(91).errors = 0
        Return 1000 - SL
    End Function

    ''' <summary>
    ''' ETA1 = ETA − SCO on the raw buffer values. It fails if either input block has failed.
    ''' </summary>
    Friend Function calculate_ETA1(ByVal ETA As Integer, ByVal SCO As Integer, ByVal measureBlocks As measurementBlock()) As Integer
        If measureBlocks(91).errors > 4 Or measureBlocks(90).errors > 4 Then
            measureBlocks(92).errors = 6
            Return -32768
        End If

        measureBlocks(92).errors = 0
        Return ETA - SCO
    End Function

    ''' <summary>
    ''' Ratio of CO to CO2, both in ppm, × 1000. Example: CO 100 ppm against CO2 100000 ppm (10 %)
    ''' gives 1. A zero in either value returns 0 with no error, so a zero CO2 never reaches the
    ''' division.
    ''' </summary>
    Friend Function calculate_ToxicIndex(ByVal CO As Integer, ByVal CO2 As Integer, ByVal measureBlocks As measurementBlock()) As Integer
        Dim _CO2 As Single
        Dim _CO As Object = modMain.ChangeUnit(CO, measureBlocks(5).baseUnit, uPPM)
        _CO2 = modMain.ChangeUnit(CO2, measureBlocks(98).baseUnit, uPPM)

        If measureBlocks(5).errors > 4 Or measureBlocks(98).errors > 4 Then
            measureBlocks(95).errors = 6
            Return -32768
        End If

        If _CO2 = 0 Or _CO = 0.0 Then
            measureBlocks(95).errors = 0
            Return 0
        End If

        measureBlocks(95).errors = 0
        Return (_CO / _CO2) * 1000
    End Function

    ''' <summary>
    ''' Stack loss: (Tgas − Tamb) / 10 × (A1 / CO2 % + B), scaled by block 89's DP and capped at
    ''' 1000. Example: 1800 and 200 give 160; CO2 10 % with A1 0.66 and B 0.009 gives 0.075; the
    ''' product 12 is stored as 120 at one decimal. A zero CO2, or gas colder than ambient, returns
    ''' 0 without error.
    ''' </summary>
    Friend Function calculate_SL(ByVal Tgas As Integer, ByVal Tamb As Integer, ByVal CO2 As Integer, _
                                 ByVal _Fuel_A1 As Single, ByVal _Fuel_B As Single, ByVal measureBlocks As measurementBlock()) As Integer
        Dim _Tgas As Object = Tgas - Tamb
        Dim _CO2 As Object = modMain.ChangeUnit(CO2, measureBlocks(98).baseUnit, uProc)
        _Tgas /= 10

        If measureBlocks(17).errors > 4 Or measureBlocks(16).errors > 4 Or measureBlocks(98).errors > 4 Then
            measureBlocks(89).errors = 6
            Return -32768
        End If

        If _CO2 = 0 Or _Tgas < 0 Then
            measureBlocks(89).errors = 0
            Return 0
        End If

        measureBlocks(89).errors = 0
        Dim res As Object = (_Tgas * (_Fuel_A1 / _CO2 + _Fuel_B)) * Math.Pow(10, measureBlocks(89).baseUnit.DP)

        ' The cap keeps calculate_ETA's 1000 − SL from going negative.
        If res > 1000 Then Return 1000

        Return res
    End Function

    '---------------------------------------------------------------------------
    Public Function FindFlow() As Integer
        ' Turns the calibrated pump signal into a flow. It searches arrPumpFlow from the top for
        ' the last entry below the signal and interpolates: flow = i × 10 + 10 × (p − t[i]) /
        ' (t[i+1] − t[i]). Example: p = 100 lies between t[36] = 99 and t[37] = 103, giving 360 +
        ' 2.5 = 362.5, returned as 362. A signal above the top entry, or at or below 0, yields
        ' -32768.
        Dim sngGasFlow As Single = -32768

        Try
            ' Pflow is the raw pump signal that updateResults stores from the PFlow sensor; the
            ' calibration factor rescales it before the lookup.
            Dim pPflow As Single = Pflow * sngFlowCalibFactor

            For i As Integer = arrPumpFlow.Length - 1 To 0 Step -1
                If arrPumpFlow(i) < pPflow Then
                    ' If the top entry is already below the signal, the flow lies beyond the
                    ' table.
                    If i = arrPumpFlow.Length - 1 Then Return -32768

                    'oblicz odleg od wsp 1
                    sngGasFlow = (pPflow - (arrPumpFlow(i))) * 10
                    'oblicz rn  pomidzy 1 a 2
                    sngGasFlow /= (arrPumpFlow(i + 1) - (arrPumpFlow(i)))
                    'dodaj wsp 1
                    sngGasFlow += (i * 10)

                    Return CType(sngGasFlow, Integer)
                End If
            Next

        Catch ex As Exception
            Debug.WriteLine("EX: FindFlow: Pflow: " & Pflow.ToString & ", sngFlowCalibFactor: " & sngFlowCalibFactor & vbNewLine & "ex: " & ex.Message & vbNewLine & "[" & ex.StackTrace & "]")
        End Try

        ' Reached when no entry lies below the signal or an exception occurred; it returns the
        ' initial -32768.
        Return CType(sngGasFlow, Integer)
    End Function

    ''' <summary>
    ''' Sets the calibration factor so that a measured refSignal maps onto the known flow refFlow:
    ''' factor = table signal at refFlow / refSignal. Example: refFlow 362 expects 99.8, so a
    ''' reading of 100 gives 0.998. FindFlow then sees 99.8 for that reading and returns 362.
    ''' </summary>
    Public Sub UpdateFlowFactor(ByVal refFlow As Integer, ByVal refSignal As Integer)
        sngFlowCalibFactor = FindPressFromFlow(refFlow) / refSignal
    End Sub

    ''' <summary>
    ''' Inverse of FindFlow: takes table entry Int(flow / 10) and adds the matching fraction of the
    ''' step to the next entry. Example: 362 uses t[36] = 99 and t[37] = 103, giving 99 + 2 × 4 / 10
    ''' = 99.8. A negative flow, or one past the table, returns 0. An exception, as when the last
    ''' index has no next entry, returns 1.
    ''' </summary>
    Private Function FindPressFromFlow(ByVal intFlow As Integer) As Object
        Try
            Dim powL As Integer = Int(intFlow / 10)
            Dim fromFlow As Integer = powL * 10
            If powL < 0 OrElse powL >= arrPumpFlow.Length Then Return 0

            Dim fGasFlow As Integer = arrPumpFlow(powL)
            Dim res As Single = ((intFlow - fromFlow) * (arrPumpFlow(powL + 1) - fGasFlow)) / 10
            Return fGasFlow + res
        Catch ex As Exception
            Debug.WriteLine("EX: FindFlow: intFlow: " & intFlow.ToString & vbNewLine & "ex: " & ex.Message & vbNewLine & "[" & ex.StackTrace & "]")
        End Try

        Return 1
    End Function
    '---------------------------------------------------------------------------

    Friend Function SensIR_OnePointPressComp(ByVal GasValue As Integer, ByVal CalibPress As Integer) As Integer
        If GlobalVariables.GasPress = 0 Or GlobalVariables.GasPress = -32768 Or _
            GasValue = -32768 Then
            Return -32768
        End If

        sngPressComp_factor = (CalibPress - GlobalVariables.GasPress) / GlobalVariables.GasPress
        ' When the two pressures are equal, the reading is returned without going through floating
        ' point.
        If sngPressComp_factor = 0 Then Return GasValue

        Return GasValue + GasValue * sngPressComp_factor * 1
    End Function

    ''' <summary>
    ''' Multi-point pressure calibration from the block's arrPressSignals table. Column 0 of rows 1
    ''' to intMaxCalibPts_CO2comp holds each calibration point's pressure. Row 0 of each gas column
    ''' holds the value that column stands for, and the other cells hold measured signals. Each gas
    ''' column's signal is first interpolated to the current GasPress, then the reading S is placed
    ''' between two neighbouring columns and its value interpolated from row 0.
    ''' </summary>
    Friend Function SensIR_MultiPointPressCalib(ByVal S As Integer, ByVal blockNo As Integer) As Integer
        ' probka, numer bloku pomiarowego)
        If GlobalVariables.pMeasureBlocks(blockNo) Is Nothing Or S = -32768 Then
            GlobalVariables.pMeasureBlocks(blockNo).errors = 6
            Return -32768
        End If

        Dim SCORR As Integer
        Dim GasHigh As Integer
        Dim GasLow As Integer

        With GlobalVariables.pMeasureBlocks(blockNo)
            ' Finds the first calibration point whose pressure is not below GasPress. The bracket
            ' is that point and the one before it, or points 1 and 2 when it is the first.
            ' Example: points at 900, 1000 and 1100 with GasPress 1050 give points 2 and 3.
            For index As Integer = 1 To .intMaxCalibPts_CO2comp
                If .arrPressSignals(index, 0) < GlobalVariables.GasPress Then Continue For

                GasLow = index - 1
                GasHigh = index

                If GasLow < 1 Then
                    GasLow = 1
                    GasHigh = index + 1
                End If

                Exit For
            Next

            ' If no point reached GasPress, the pressure is above them all, and the last two
            ' points are used to extrapolate.
            If GasLow = 0 And GasHigh = 0 Then
                GasHigh = .intMaxCalibPts_CO2comp
                GasLow = GasHigh - 1
            End If

            ' ss1 and ss are the offsets of GasPress and of the low point from the high point, and
            ' their ratio is the weight. In the example, −50 / −100 puts each signal halfway
            ' between the two points. Two points at equal pressure make ss zero, and the
            ' conversion of the result then throws into the Catch.
            Dim ss1 As Integer = GlobalVariables.GasPress - .arrPressSignals(GasHigh, 0)
            Dim ss As Integer = .arrPressSignals(GasLow, 0) - .arrPressSignals(GasHigh, 0)

            Try
                'S1
                Dim SH0 As Integer = .arrPressSignals(GasHigh, 1) + ((.arrPressSignals(GasLow, 1) - .arrPressSignals(GasHigh, 1)) / ss) * ss1

                Dim index As Integer = 2
                Dim SH As Integer

                ' Walks the gas columns upward, keeping the previous column's signal in SH0, until
                ' S is below the current column's signal or the last column is reached. For this
                ' to bracket S, the signals must rise across the columns.
                Do
                    SH = .arrPressSignals(GasHigh, index) + ((.arrPressSignals(GasLow, index) - .arrPressSignals(GasHigh, index)) / ss) * ss1

                    If S < SH Or index = .intMaxCalibGases_CO2comp Then Exit Do

                    SH0 = SH

                    index += 1
                Loop While index <= .intMaxCalibGases_CO2comp

                'interpolacja
                SCORR = .arrPressSignals(0, index - 1) + ((.arrPressSignals(0, index) - .arrPressSignals(0, index - 1)) / (SH - SH0)) * (S - SH0)
                ' Readings below the lowest gas signal can extrapolate negative; they are clamped
                ' to 0.
                If SCORR < 0 Then SCORR = 0

                GlobalVariables.pMeasureBlocks(blockNo).errors = 0
            Catch ex As Exception
                ' Any arithmetic or index failure in the interpolation marks the block failed for
                ' this reading.
                SCORR = -32768
                GlobalVariables.pMeasureBlocks(blockNo).errors = 6
            End Try
        End With

        Return SCORR
    End Function

    ''' <summary>
    ''' Removes the CH4 cross-sensitivity from CO2. CH4 % / 10 indexes POPR_CO2, interpolated
    ''' between neighbours, and the result is the per mille of CO2 to subtract. Example: CH4 25 % →
    ''' 2.5 → 29 + (42 − 29) × 0.5 = 35.5, so CO2 raw 4000 loses 142 and becomes 3858. A negative
    ''' CH4 counts as 0, and CH4 must stay below 120 % to keep the index inside the table. Both
    ''' channels must be in percent, or CO2 is returned unchanged.
    ''' </summary>
    Public Function Correct_CO2byCH4(ByVal CO2 As Integer) As Integer
        ' -32768 is the missing-value marker and passes through uncorrected.
        If CO2 = -32768 Then Return CO2

        ' Without both the CO2 channel (block 1) and the CH4 channel (block 2), there is nothing
        ' to correct against.
        If GlobalVariables.pMeasureBlocks(1) Is Nothing OrElse _
            GlobalVariables.pMeasureBlocks(2) Is Nothing Then Return CO2
        If GlobalVariables.pMeasureBlocks(1).baseUnit.PhotonCode <> UNITS.PROC OrElse _
           GlobalVariables.pMeasureBlocks(2).baseUnit.PhotonCode <> UNITS.PROC Then Return CO2

        ' LastClearResult is the CH4 reading decoded in this cycle's first pass of updateResults,
        ' before any compensation of CH4 itself.
        Dim PCH4 As Single = GlobalVariables.pMeasureBlocks(2).LastClearResult / Math.Pow(10, GlobalVariables.pMeasureBlocks(2).baseUnit.DP) / 10
        Dim Calpha As Single
        Dim CO2corr As Single
        Dim step1 As Integer
        Dim step2 As Integer
        Dim base As Integer

        ' A reading just below zero, as after zeroing, is taken as 0.
        If PCH4 < 0 Then PCH4 = 0
        step1 = Int(PCH4)
        PCH4 -= step1
        base = POPR_CO2(step1)
        step1 += 1
        ' At the last table entry there is no next value, so the curve is held flat instead of
        ' interpolated.
        If step1 < POPR_CO2.Length Then step2 = POPR_CO2(step1) Else step2 = base
        Calpha = base + (step2 - base) * PCH4

        ' Calpha is in per mille of CO2 and is subtracted from it; a result below 0 is clamped to
        ' 0.
        CO2corr = Calpha * CO2 / 1000

        CO2 -= CO2corr
        If CO2 < 0 Then CO2 = 0

        Return CO2
    End Function

    ''' <summary>
    ''' Mirrors Correct_CO2byCH4 with the roles swapped: CO2 % / 10 indexes POPR_CH4, and the
    ''' interpolated per-mille value is taken off CH4. Example: CO2 12 % gives 1.2, so 12 + (22 −
    ''' 12) × 0.2 = 14 ‰, and CH4 raw 5000 becomes 4930. A negative CO2 counts as 0. A CO2 of 120 %
    ''' or more indexes past the table and throws to the caller.
    ''' </summary>
    Public Function Correct_CH4byCO2(ByVal CH4 As Integer) As Integer
        If CH4 = -32768 Then Return CH4

        If GlobalVariables.pMeasureBlocks(1) Is Nothing OrElse _
                   GlobalVariables.pMeasureBlocks(2) Is Nothing Then Return CH4
        If GlobalVariables.pMeasureBlocks(1).baseUnit.PhotonCode <> UNITS.PROC OrElse _
           GlobalVariables.pMeasureBlocks(2).baseUnit.PhotonCode <> UNITS.PROC Then Return CH4

        ' Uses the CO2 channel's decoded reading from this cycle, not its CH4-corrected value, so
        ' the two corrections never feed on each other.
        Dim PCO2 As Single = GlobalVariables.pMeasureBlocks(1).LastClearResult / Math.Pow(10, GlobalVariables.pMeasureBlocks(1).baseUnit.DP) / 10
        Dim Calpha As Single
        Dim CH4corr As Single
        Dim step1 As Integer
        Dim step2 As Integer
        Dim base As Integer

        If PCO2 < 0 Then PCO2 = 0
        step1 = Int(PCO2)
        PCO2 -= step1

        base = POPR_CH4(step1)
        step1 += 1
        If step1 < POPR_CH4.Length Then step2 = POPR_CH4(step1) Else step2 = base
        Calpha = base + (step2 - base) * PCO2

        CH4corr = Calpha * CH4 / 1000

        CH4 -= CH4corr
        If CH4 < 0 Then CH4 = 0

        Return CH4
    End Function

    ''' <summary>
    ''' Removes SO2 cross-sensitivity from an electrochemical channel, using the SO2 IR channel
    ''' (block 7): it subtracts coefficient × SO2 ppm / 1000. Example: coefficient 20 and SO2 500
    ''' ppm take 10 off the value. The value comes back unchanged when it is not positive or the SO2
    ''' IR reading is unusable, and a result below 0 becomes 0.
    ''' </summary>
    Public Function CompensateSO2(ByVal GasToCompensate As Integer, ByVal ToxCanal As Byte) As Integer
        If GasToCompensate <= 0 _
        OrElse GlobalVariables.pMeasureBlocks(7) Is Nothing _
        OrElse GlobalVariables.pMeasureBlocks(7).SensorCode <> Constans.SENSOR_CODE.SO2_IR _
        OrElse GlobalVariables.pMeasureBlocks(7).errors > 4 _
        OrElse GlobalVariables.pMeasureBlocks(7).LastClearResult <= 0 Then Return GasToCompensate

        Dim coS As Single
        ' ToxCanal is the low nibble of the block's address, passed in by updateResults. 6 selects
        ' the TOX1 coefficient, and every other value selects TOX2.
        coS = If(ToxCanal = 6, smTOX1_SO2Comp, smTOX2_SO2Comp)
        coS *= modMain.ChangeUnit(GlobalVariables.pMeasureBlocks(7).LastClearResult, GlobalVariables.pMeasureBlocks(7).baseUnit, uPPM)
        coS /= 1000

        GasToCompensate -= coS
        If GasToCompensate < 0 Then GasToCompensate = 0

        Return GasToCompensate
    End Function

    ''' <summary>
    ''' Same scheme as CompensateSO2, using the NO IR channel (block 6) and the NO coefficients.
    ''' updateResults applies SO2, NO and CO compensation in that order, each one on the previous
    ''' result.
    ''' </summary>
    Public Function CompensateNO(ByVal GasToCompensate As Integer, ByVal ToxCanal As Byte) As Integer
        If GasToCompensate <= 0 _
        OrElse GlobalVariables.pMeasureBlocks(6) Is Nothing _
        OrElse GlobalVariables.pMeasureBlocks(6).SensorCode <> Constans.SENSOR_CODE.NO_IR _
        OrElse GlobalVariables.pMeasureBlocks(6).errors > 4 _
        OrElse GlobalVariables.pMeasureBlocks(6).LastClearResult <= 0 Then Return GasToCompensate

        Dim coS As Single
        coS = If(ToxCanal = 6, smTOX1_NOComp, smTOX2_NOComp)
        coS *= modMain.ChangeUnit(GlobalVariables.pMeasureBlocks(6).LastClearResult, GlobalVariables.pMeasureBlocks(6).baseUnit, uPPM)
        coS /= 1000

        GasToCompensate -= coS
        If GasToCompensate < 0 Then GasToCompensate = 0

        Return GasToCompensate
    End Function

    ''' <summary>
    ''' Same scheme, using the CO IR channel (block 5) and the CO coefficients; it is the last of
    ''' the three compensations.
    ''' </summary>
    Public Function CompensateCO(ByVal GasToCompensate As Integer, ByVal ToxCanal As Byte) As Integer
        If GasToCompensate <= 0 _
        OrElse GlobalVariables.pMeasureBlocks(5) Is Nothing _
        OrElse GlobalVariables.pMeasureBlocks(5).SensorCode <> Constans.SENSOR_CODE.CO_IR _
        OrElse GlobalVariables.pMeasureBlocks(5).errors > 4 _
        OrElse GlobalVariables.pMeasureBlocks(5).LastClearResult <= 0 Then Return GasToCompensate

        Dim coS As Single
        coS = If(ToxCanal = 6, smTOX1_COComp, smTOX2_COComp)
        ' The interfering gas comes from its decoded reading (LastClearResult) converted to ppm,
        ' not from its buffered value.
        coS *= modMain.ChangeUnit(GlobalVariables.pMeasureBlocks(5).LastClearResult, GlobalVariables.pMeasureBlocks(5).baseUnit, uPPM)
        coS /= 1000

        GasToCompensate -= coS
        If GasToCompensate < 0 Then GasToCompensate = 0

        Return GasToCompensate
    End Function

    ''' <summary>
    ''' Builds the block table from the connected hardware. It asks the CPU for its status, polls
    ''' modules 1 to 11, reads each module's sensor code from EEPROM, and creates the block that
    ''' code maps to, with address module × 16. Then it adds the PVH, derived and analogue-output
    ''' blocks and loads module data in the background. Outside test mode, the Finally part runs
    ''' even when discovery threw: it loads units and per-block display units and publishes
    ''' pMeasureBlocks_tmp.
    ''' </summary>
    Public Sub InitMeasureBlocks()
        ' While results is Nothing, updateResults leaves its decoding loop at once, so no old
        ' records are decoded while blocks are rebuilt.
        GlobalVariables.results = Nothing
        If Not Sensors Is Nothing Then Sensors.Clear()
        Sensors = New ArrayList(11)
        intSensorsCount = 0

        ' Test mode uses its own fixed layout and returns before the Try, so initUnits and the
        ' display-unit load below are not run on this path.
        If TestMode = True Then
            InitMeasureBlocks_TEST() ' komenda do inicjacji na sztywno, na podstawie firmware.
            Return
        End If

        Try
            Dim block As Integer = 0
            Dim sensorsCount As Integer = 0
            Dim tmp_value As Integer = 0
            Dim raw_size As Integer = 12

            Dim _CPUresult() As Byte = pCom.CPU_IR_Status(True, Nothing)
            If Not _CPUresult Is Nothing Then
                AddModule(0, _CPUresult, -1, Constans.Module_Type.CPU) 'moduC97E CPU

                For i As Integer = 1 To 11

                    Dim _result() As Byte = pCom.GetStatus(CByte(i), True, Nothing)
                    If _result Is Nothing Then Continue For

                    AddModule(i, _result, -1, Constans.Module_Type.CPU)
                    ' The module number goes in the high nibble of the address. updateResults
                    ' recovers it with address >> 4 when it drops a silent sensor.
                    Dim j As Integer = (i * 16)

                    ' Reads 3 bytes at EEPROM offset 256. Byte 3 of the reply is the sensor code,
                    ' and bytes 5 and 6 go into the block constructor.
                    Dim result() As Byte = pCom.ReadMemory_EE(CByte(i), 256, 0, 3, True, Nothing)

                    If result Is Nothing Then Continue For

                    Dim tmpBlock As Integer = getBlockNo(result(3))
                    ' A sensor code that maps to 255 or outside the array is skipped. So is a
                    ' block already taken by an earlier module, so the lowest-numbered module
                    ' wins.
                    If tmpBlock <> 255 AndAlso tmpBlock < pMeasureBlocks.Length AndAlso pMeasureBlocks(tmpBlock) Is Nothing Then
                        pMeasureBlocks(tmpBlock) = New measurementBlock(tmpBlock, j, result(5), CInt(result(6)), result(3))
                        pBuffers.CreateBuffer(tmpBlock, False)

                        sensorsCount += 1
                        AddSensorOnList(j, tmpBlock, result(3))
                    End If
                Next
            End If

            ' The PVH check runs first so that its temperature blocks exist when InitDependsBlocks
            ' derives block 17. Derived blocks exist before the analogue outputs test whether
            ' their source block is present.
            CheckPVHModule(Nothing)
            InitDependsBlocks(pBuffers)
            InitAnaoutsBlocks(pBuffers)

            CheckSensors()
            ' The modules' own data (calibration pressure, compensations, flow factor) is read
            ' into their blocks in the background.
            ThreadPool.QueueUserWorkItem(AddressOf pCom.updateSensorsData_th)
        Catch ex As Exception

        Finally
            initUnits()

            Dim rec As Collection
            Dim sSQL As String = ""

            ' Display units are stored as SET_BLOCK<n>_UNIT fields of the Settings record. Blocks
            ' without such a field keep their current display unit.
            rec = clsDataBase.mGetRecord(clsDataBase.TableName.Settings, "*", "", "")
            For i As Integer = 0 To pMeasureBlocks.Length - 1
                If pMeasureBlocks(i) Is Nothing Then Continue For

                sSQL = "SET_BLOCK" & i & "_UNIT"

                If Not rec Is Nothing AndAlso rec.Contains(sSQL) Then pMeasureBlocks(i).displayUnit = modMain.getUnit(CInt(rec.Item(sSQL)), pMeasureBlocks(i).baseUnit)
            Next

            ' Arrays are reference types, so pMeasureBlocks_tmp now names the same array, and
            ' changes through either name show through the other.
            pMeasureBlocks_tmp = pMeasureBlocks
        End Try
    End Sub

    ''' <summary>
    ''' Hard-wired block layout for test mode: fixed gas, pressure and temperature blocks with their
    ''' buffers and sensor-list entries, followed by the derived and analogue-output blocks and the
    ''' display units.
    ''' </summary>
    Private Sub InitMeasureBlocks_TEST()
        Dim tmp_block As Integer = 0
        Dim i As Integer

        AddModule(0, Nothing, -1, Constans.Module_Type.CPU) 'moduC97E

        pMeasureBlocks(0) = New measurementBlock(0, 1, 1, 2, 3)
        pBuffers.CreateBuffer(0, False)

        i = 1
        AddModule(i, Nothing, -1, Constans.Module_Type.SensMulti1) 'module97E
        AddSensorOnList(1, 0, 3)

        pMeasureBlocks(1) = New measurementBlock(1, 7, 1, 2, 5)
        pBuffers.CreateBuffer(1, False)

        i = 2
        AddModule(i, Nothing, -1, Constans.Module_Type.SensIR4) 'modul_multi1..4
        AddSensorOnList(7, 1, 5)

        pMeasureBlocks(2) = New measurementBlock(2, 10, 1, 2, 6)
        pBuffers.CreateBuffer(2, False)

        i = 3
        AddModule(i, Nothing, -1, Constans.Module_Type.SensIR4)
        AddSensorOnList(10, 2, 6)

        pMeasureBlocks(6) = New measurementBlock(5, 41, 0, 0, 4)
        pBuffers.CreateBuffer(6, False)

        i = 4
        AddModule(i, Nothing, -1, Constans.Module_Type.SensIR4)
        AddSensorOnList(41, 6, 7)

        pMeasureBlocks(7) = New measurementBlock(7, 17, 0, 0, 8)
        pBuffers.CreateBuffer(7, False)

        i = 5
        AddModule(i, Nothing, -1, Constans.Module_Type.SensIR4)
        AddSensorOnList(17, 7, 8)


        pMeasureBlocks(8) = New measurementBlock(8, 166, 0, 0, 13)
        pBuffers.CreateBuffer(8, False)

        i = 10
        AddModule(i, Nothing, -1, Constans.Module_Type.SensMulti1)
        AddSensorOnList(166, 8, 13)

        pMeasureBlocks(14) = New measurementBlock(14, 3, 8, 2, 18)
        pBuffers.CreateBuffer(14, False)

        pMeasureBlocks(15) = New measurementBlock(15, 3, 6, 1, 19)
        pBuffers.CreateBuffer(15, False)

        pMeasureBlocks(28) = New measurementBlock(28, 11, 2, 1, 20)
        pBuffers.CreateBuffer(28, False)

        pMeasureBlocks(30) = New measurementBlock(30, 29, 2, 1, 21)
        pBuffers.CreateBuffer(30, False)

        Try

            InitDependsBlocks(pBuffers)
            InitAnaoutsBlocks(pBuffers)

            pMeasureBlocks_tmp = pMeasureBlocks

            Dim rec As Collection
            Dim tmpUnit As Unit
            Dim sSQL As String = ""

            rec = clsDataBase.mGetRecord(clsDataBase.TableName.Settings, "*", "", "")
            For i = 0 To pMeasureBlocks.Length - 1
                If pMeasureBlocks(i) Is Nothing Then Continue For

                sSQL = "SET_BLOCK" & i & "_UNIT"

                If Not rec Is Nothing AndAlso rec.Contains(sSQL) Then pMeasureBlocks(i).displayUnit = modMain.getUnit(CInt(rec.Item(sSQL)), pMeasureBlocks(i).baseUnit)
            Next

            ' 320 bytes cover the 30 ten-byte records that updateResults reads from offset 20 to
            ' 310, including each record's last byte at offset +6.
            results = New Byte(319) {}

            ' Only these four units are set on the test path; uProc2DP, uCelc, uhPa, uMg_m3 and
            ' uFreeUnit stay as they were.
            uPPM = getUnit(UNITS.PPM, tmpUnit)
            uPPM.DP = 0
            uProc = getUnit(UNITS.PROC, tmpUnit)
            uProc.DP = 1
            uKelwin = getUnit(UNITS.KELWIN, tmpUnit)
            uKelwin.DP = 1
            uPa = getUnit(UNITS.PA, tmpUnit)
            uPa.DP = 1
        Catch ex As Exception
            Debug.WriteLine("TestMode init error: " & vbNewLine & vbTab & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds computed blocks whose inputs exist and leaves existing ones alone, so it is safe to
    ''' call again whenever a new block appears; updateResults and CheckPVHModule both do so.
    ''' Creation order matters because each test looks at blocks made earlier in the same call. So
    ''' 98 comes before 93, 93 before the relative blocks, 16 and 17 before 88 and 89, 89 before 91,
    ''' and 90 and 91 before 92.
    ''' </summary>
    Friend Sub InitDependsBlocks(ByVal buf As clsBuffers)
        ' Block 119, the gas pressure, exists only with an installation pressure channel (block
        ' 39).
        If buf.measureBlocks(119) Is Nothing And buf.measureBlocks(39) IsNot Nothing Then 'cinienie w instalacji
            buf.measureBlocks(119) = New measurementBlock(119, 255, 6, 1, 255) : buf.CreateBuffer(119, False)
        End If

        ' Block 98 is the CO2 every combustion figure uses. When block 1 exists, it copies block
        ' 1's units, address, name and range. Otherwise calculate_CO2 computes it from O2 (block
        ' 0), and it takes block 0's units.
        If buf.measureBlocks(98) Is Nothing Then
            If Not buf.measureBlocks(1) Is Nothing Then
                buf.measureBlocks(98) = New measurementBlock(98, 255, 1, 0, 255) : buf.CreateBuffer(98, True)

                buf.measureBlocks(98).baseUnit = buf.measureBlocks(1).baseUnit
                buf.measureBlocks(98).displayUnit = buf.measureBlocks(1).displayUnit
                buf.measureBlocks(98).address = buf.measureBlocks(1).address
                buf.measureBlocks(98).CalibGasName = buf.measureBlocks(1).CalibGasName
                buf.measureBlocks(98).MeasureRange = buf.measureBlocks(1).MeasureRange
            ElseIf Not buf.measureBlocks(0) Is Nothing Then
                buf.measureBlocks(98) = New measurementBlock(98, 255, 255, 0, 255) : buf.CreateBuffer(98, True)

                buf.measureBlocks(98).baseUnit = buf.measureBlocks(0).baseUnit
                buf.measureBlocks(98).displayUnit = buf.measureBlocks(0).displayUnit
            End If
        End If

        ' Lambda needs CO2 (block 98) or O2 (block 0), depending on the equation chosen at run
        ' time, so either one is enough here.
        If buf.measureBlocks(93) Is Nothing And (Not buf.measureBlocks(98) Is Nothing Or Not buf.measureBlocks(0) Is Nothing) Then 'lambda
            buf.measureBlocks(93) = New measurementBlock(93, 255, 255, 2, 255) : buf.CreateBuffer(93, True)
        End If

        ' Three computed blocks follow each gas channel in the same pattern: mass at +0, mass at
        ' reference O2 at +1 (needs block 0) and relative ppm at +2 (needs lambda block 93). For
        ' block 5 these are 58, 59 and 60.
        If Not buf.measureBlocks(5) Is Nothing Then
            If buf.measureBlocks(58) Is Nothing Then
                'masa
                buf.measureBlocks(58) = New measurementBlock(58, 255, 16, 1, 255) : buf.CreateBuffer(58, True)
                buf.measureBlocks(58).CalibGasName = buf.measureBlocks(5).CalibGasName
            End If

            If buf.measureBlocks(59) Is Nothing AndAlso Not buf.measureBlocks(0) Is Nothing Then
                '%ppm O2
                buf.measureBlocks(59) = New measurementBlock(59, 255, 16, 1, 255) : buf.CreateBuffer(59, True)
                buf.measureBlocks(59).CalibGasName = buf.measureBlocks(5).CalibGasName
            End If

            If buf.measureBlocks(60) Is Nothing AndAlso Not buf.measureBlocks(93) Is Nothing Then
                'rel
                buf.measureBlocks(60) = New measurementBlock(60, 255, 0, 0, 255) : buf.CreateBuffer(60, True)
                buf.measureBlocks(60).CalibGasName = buf.measureBlocks(5).CalibGasName
            End If
        End If

        ' Block 6 also gets the NOx chain: 57 (ppm from calculate_NOx), 85 (mass), 86 (reference
        ' O2) and 87 (relative).
        If Not buf.measureBlocks(6) Is Nothing Then
            If buf.measureBlocks(61) Is Nothing Then
                'masa
                buf.measureBlocks(61) = New measurementBlock(61, 255, 16, 1, 255) : buf.CreateBuffer(61, True)
                buf.measureBlocks(61).CalibGasName = buf.measureBlocks(6).CalibGasName
            End If

            If buf.measureBlocks(62) Is Nothing AndAlso Not buf.measureBlocks(0) Is Nothing Then
                '%ppm O2
                buf.measureBlocks(62) = New measurementBlock(62, 255, 16, 1, 255) : buf.CreateBuffer(62, True)
                buf.measureBlocks(62).CalibGasName = buf.measureBlocks(6).CalibGasName
            End If

            If buf.measureBlocks(63) Is Nothing AndAlso Not buf.measureBlocks(93) Is Nothing Then
                'rel
                buf.measureBlocks(63) = New measurementBlock(63, 255, 0, 0, 255) : buf.CreateBuffer(63, True)
                buf.measureBlocks(63).CalibGasName = buf.measureBlocks(6).CalibGasName
            End If

            'NO2
            If buf.measureBlocks(57) Is Nothing Then 'ppm
                buf.measureBlocks(57) = New measurementBlock(57, 255, 0, 0, 255) : buf.CreateBuffer(57, True)
            End If

            If buf.measureBlocks(85) Is Nothing Then
                'masa
                buf.measureBlocks(85) = New measurementBlock(85, 255, 16, 1, 255) : buf.CreateBuffer(85, True)
            End If

            If buf.measureBlocks(86) Is Nothing AndAlso Not buf.measureBlocks(0) Is Nothing Then
                '%ppm O2
                buf.measureBlocks(86) = New measurementBlock(86, 255, 16, 1, 255) : buf.CreateBuffer(86, True)
            End If

            If buf.measureBlocks(87) Is Nothing AndAlso Not buf.measureBlocks(93) Is Nothing Then
                'rel
                buf.measureBlocks(87) = New measurementBlock(87, 255, 0, 0, 255) : buf.CreateBuffer(87, True)
            End If
        End If

        ' Block 10 feeds blocks 64–66. When block 10 is present, calculate_NOx also adds it into
        ' block 57.
        If Not buf.measureBlocks(10) Is Nothing Then
            If buf.measureBlocks(64) Is Nothing Then
                'masa
                buf.measureBlocks(64) = New measurementBlock(64, 255, 16, 1, 255) : buf.CreateBuffer(64, True)
                buf.measureBlocks(64).CalibGasName = buf.measureBlocks(10).CalibGasName
            End If

            If buf.measureBlocks(65) Is Nothing AndAlso Not buf.measureBlocks(0) Is Nothing Then
                '%ppm O2
                buf.measureBlocks(65) = New measurementBlock(65, 255, 16, 1, 255) : buf.CreateBuffer(65, True)
                buf.measureBlocks(65).CalibGasName = buf.measureBlocks(10).CalibGasName
            End If

            If buf.measureBlocks(66) Is Nothing AndAlso Not buf.measureBlocks(93) Is Nothing Then
                'rel
                buf.measureBlocks(66) = New measurementBlock(66, 255, 0, 0, 255) : buf.CreateBuffer(66, True)
                buf.measureBlocks(66).CalibGasName = buf.measureBlocks(10).CalibGasName
            End If
        End If

        ' Block 11 feeds blocks 76–78. Unlike the other channels, its +1 and +2 blocks get a
        ' suffix added to the calibration gas name.
        If Not buf.measureBlocks(11) Is Nothing Then
            If buf.measureBlocks(76) Is Nothing Then
                'masa
                buf.measureBlocks(76) = New measurementBlock(76, 255, 16, 1, 255) : buf.CreateBuffer(76, True)
                buf.measureBlocks(76).CalibGasName = buf.measureBlocks(11).CalibGasName
            End If

            If buf.measureBlocks(77) Is Nothing AndAlso Not buf.measureBlocks(0) Is Nothing Then
                '%ppm O2
                buf.measureBlocks(77) = New measurementBlock(77, 255, 16, 1, 255) : buf.CreateBuffer(77, True)
                buf.measureBlocks(77).CalibGasName = buf.measureBlocks(11).CalibGasName & "rel"
            End If

            If buf.measureBlocks(78) Is Nothing AndAlso Not buf.measureBlocks(93) Is Nothing Then
                'rel
                buf.measureBlocks(78) = New measurementBlock(78, 255, 0, 0, 255) : buf.CreateBuffer(78, True)
                buf.measureBlocks(78).CalibGasName = buf.measureBlocks(11).CalibGasName & "u"
            End If
        End If

        ' In the same pattern, block 7 feeds 67–69, block 8 feeds 70–72 and block 9 feeds 73–75.
        If Not buf.measureBlocks(7) Is Nothing Then
            If buf.measureBlocks(67) Is Nothing Then
                'masa
                buf.measureBlocks(67) = New measurementBlock(67, 255, 16, 1, 255) : buf.CreateBuffer(67, True)
                buf.measureBlocks(67).CalibGasName = buf.measureBlocks(7).CalibGasName
            End If

            If buf.measureBlocks(68) Is Nothing AndAlso Not buf.measureBlocks(0) Is Nothing Then
                '%ppm O2
                buf.measureBlocks(68) = New measurementBlock(68, 255, 16, 1, 255) : buf.CreateBuffer(68, True)
                buf.measureBlocks(68).CalibGasName = buf.measureBlocks(7).CalibGasName
            End If

            If buf.measureBlocks(69) Is Nothing AndAlso Not buf.measureBlocks(93) Is Nothing Then
                'rel
                buf.measureBlocks(69) = New measurementBlock(69, 255, 0, 0, 255) : buf.CreateBuffer(69, True)
                buf.measureBlocks(69).CalibGasName = buf.measureBlocks(7).CalibGasName
            End If
        End If

        If Not buf.measureBlocks(8) Is Nothing Then
            If buf.measureBlocks(70) Is Nothing Then
                'masa
                buf.measureBlocks(70) = New measurementBlock(70, 255, 16, 1, 255) : buf.CreateBuffer(70, True)
                buf.measureBlocks(70).CalibGasName = buf.measureBlocks(8).CalibGasName
            End If

            If buf.measureBlocks(71) Is Nothing AndAlso Not buf.measureBlocks(0) Is Nothing Then
                '%ppm O2
                buf.measureBlocks(71) = New measurementBlock(71, 255, 16, 1, 255) : buf.CreateBuffer(71, True)
                buf.measureBlocks(71).CalibGasName = buf.measureBlocks(8).CalibGasName
            End If

            If buf.measureBlocks(72) Is Nothing AndAlso Not buf.measureBlocks(93) Is Nothing Then
                'rel
                buf.measureBlocks(72) = New measurementBlock(72, 255, 0, 0, 255) : buf.CreateBuffer(72, True)
                buf.measureBlocks(72).CalibGasName = buf.measureBlocks(8).CalibGasName
            End If
        End If

        If Not buf.measureBlocks(9) Is Nothing Then
            If buf.measureBlocks(73) Is Nothing Then
                'masa
                buf.measureBlocks(73) = New measurementBlock(73, 255, 16, 1, 255) : buf.CreateBuffer(73, True)
                buf.measureBlocks(73).CalibGasName = buf.measureBlocks(9).CalibGasName
            End If

            If buf.measureBlocks(74) Is Nothing AndAlso Not buf.measureBlocks(0) Is Nothing Then
                '%ppm O2
                buf.measureBlocks(74) = New measurementBlock(74, 255, 16, 1, 255) : buf.CreateBuffer(74, True)
                buf.measureBlocks(74).CalibGasName = buf.measureBlocks(9).CalibGasName
            End If

            If buf.measureBlocks(75) Is Nothing AndAlso Not buf.measureBlocks(93) Is Nothing Then
                'rel
                buf.measureBlocks(75) = New measurementBlock(75, 255, 0, 0, 255) : buf.CreateBuffer(75, True)
                buf.measureBlocks(75).CalibGasName = buf.measureBlocks(9).CalibGasName
            End If
        End If

        ' Block 17 takes its decimal places from the analyser gas temperature (block 30) if
        ' present, otherwise from the dryer one (block 31). updateDependsBlocks keeps them in step
        ' afterwards.
        If buf.measureBlocks(17) Is Nothing Then 'Temp Gas
            Dim bTemp As measurementBlock

            If Not buf.measureBlocks(30) Is Nothing Then
                bTemp = buf.measureBlocks(30)
            Else
                bTemp = buf.measureBlocks(31)
            End If

            If Not bTemp Is Nothing Then
                buf.measureBlocks(17) = New measurementBlock(17, 255, 2, bTemp.baseUnit.DP, 255) : buf.CreateBuffer(17, False)
            End If
        End If

        ' Ambient temperature needs either source, block 28 or block 29.
        If buf.measureBlocks(16) Is Nothing AndAlso (Not buf.measureBlocks(28) Is Nothing Or Not buf.measureBlocks(29) Is Nothing) Then 'Temp Ambient
            buf.measureBlocks(16) = New measurementBlock(16, 255, 2, 1, 255) : buf.CreateBuffer(16, False)
        End If

        ' Flow needs differential pressure (block 14) and gas temperature (block 17). Stack loss
        ' below needs CO2 plus ambient and gas temperature.
        If buf.measureBlocks(88) Is Nothing Then 'przepyw
            If Not buf.measureBlocks(14) Is Nothing And Not buf.measureBlocks(17) Is Nothing Then
                buf.measureBlocks(88) = New measurementBlock(88, 255, 10, 1, 255) : buf.CreateBuffer(88, True)
            End If
        End If

        If buf.measureBlocks(89) Is Nothing Then '-% SL
            If Not buf.measureBlocks(98) Is Nothing And Not buf.measureBlocks(16) Is Nothing And Not buf.measureBlocks(17) Is Nothing Then
                buf.measureBlocks(89) = New measurementBlock(89, 255, 1, 1, 255) : buf.CreateBuffer(89, True)
            End If
        End If

        If buf.measureBlocks(91) Is Nothing Then '-% ETA
            If Not buf.measureBlocks(89) Is Nothing Then
                buf.measureBlocks(91) = New measurementBlock(91, 255, 1, 1, 255) : buf.CreateBuffer(91, True)
            End If
        End If

        ' SCO and the toxic index both need CO (block 5) and CO2 (block 98).
        If Not buf.measureBlocks(98) Is Nothing And Not buf.measureBlocks(5) Is Nothing Then
            If buf.measureBlocks(90) Is Nothing Then '%SCO
                buf.measureBlocks(90) = New measurementBlock(90, 255, 1, 2, 255) : buf.CreateBuffer(90, True)
            End If

            If buf.measureBlocks(95) Is Nothing Then 'CO Toxic index
                buf.measureBlocks(95) = New measurementBlock(95, 255, 255, 3, 255) : buf.CreateBuffer(95, True)
            End If
        End If

        If buf.measureBlocks(92) Is Nothing Then '(-% ETA1)
            If Not buf.measureBlocks(90) Is Nothing And Not buf.measureBlocks(91) Is Nothing Then
                buf.measureBlocks(92) = New measurementBlock(92, 255, 1, 1, 255) : buf.CreateBuffer(92, True)
            End If
        End If

        ' Block 115 feeds blocks 116–118 in the per-gas pattern.
        If Not buf.measureBlocks(115) Is Nothing Then
            If buf.measureBlocks(116) Is Nothing Then
                'masa
                buf.measureBlocks(116) = New measurementBlock(116, 255, 16, 1, 255) : buf.CreateBuffer(116, True)
                buf.measureBlocks(116).CalibGasName = buf.measureBlocks(115).CalibGasName
            End If

            If buf.measureBlocks(117) Is Nothing AndAlso Not buf.measureBlocks(0) Is Nothing Then
                '%ppm O2
                buf.measureBlocks(117) = New measurementBlock(117, 255, 16, 1, 255) : buf.CreateBuffer(117, True)
                buf.measureBlocks(117).CalibGasName = buf.measureBlocks(115).CalibGasName
            End If

            If buf.measureBlocks(118) Is Nothing AndAlso Not buf.measureBlocks(93) Is Nothing Then
                'rel
                buf.measureBlocks(118) = New measurementBlock(118, 255, 0, 0, 255) : buf.CreateBuffer(118, True)
                buf.measureBlocks(118).CalibGasName = buf.measureBlocks(115).CalibGasName
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds blocks 37 and 38 only when a Peltier dryer is fitted; blocks that already exist are
    ''' kept.
    ''' </summary>
    Friend Sub InitMeasureBlocks_Dryer(ByVal buf As clsBuffers)
        If Not IsPeltierDryer Then Return

        If buf.measureBlocks(37) Is Nothing Then 'polozenie
            buf.measureBlocks(37) = New measurementBlock(37, 255, 2, 2, 255) : buf.CreateBuffer(37, False)
        End If

        If buf.measureBlocks(38) Is Nothing Then 'polozenie
            buf.measureBlocks(38) = New measurementBlock(38, 255, 2, 2, 255) : buf.CreateBuffer(38, False)
        End If
    End Sub

    ''' <summary>
    ''' Inicjalizacyjny odczyt ustawie moduu AnaOuts.
    ''' Utworzenie obiektw dla buforw wyjc analogowych.
    ''' </summary>
    ''' <param name="buf"></param>
    ''' <remarks></remarks>
    Friend Sub InitAnaoutsBlocks(ByVal buf As clsBuffers)
        ' Rebuilds all sixteen analogue-output blocks, 40–55, from the active user's
        ' AnaOutSettings row, creating that row first if it is missing. Each output's range type
        ' is written to the module, and LED bit i is lit when the output's source block exists.
        ' Any exception marks the output module as disconnected.
        If Not IsAnaOutsConnected Then Return
        If Not ActiveUserID >= 0 Then Return

        Dim rec As Collection = Nothing
        Try

            Dim rangeType As Integer

            ' The row is keyed by user with AO_SID = 0. The value mAddRecord returns is used as
            ' AO_ID to read the new row back.
            rec = clsDataBase.mGetRecord(clsDataBase.TableName.AnaOutSettings, "*", "AO_UID=" & ActiveUserID & " AND AO_SID=0", "")

            If rec Is Nothing Then
                Dim tmp As Integer = clsDataBase.mAddRecord(clsDataBase.TableName.AnaOutSettings, "AO_UID,AO_SID", ActiveUserID & ",0")
                rec = clsDataBase.mGetRecord(clsDataBase.TableName.AnaOutSettings, "*", "AO_ID=" & tmp, "")
            End If

            ' InitAnaInBlocks locks the same array, so the two rebuilds never interleave.
            SyncLock buf.measureBlocks
                For i As Integer = 0 To 15
                    Dim iBufNo As Integer = 40 + i

                    ' A program shutdown stops the rebuild at once; the Finally still clears rec.
                    If bolWylaczProgram = True Then Exit Sub
                    ' Clearing the slot first makes the following test true, so every output is
                    ' rebuilt on each call.
                    buf.measureBlocks(iBufNo) = Nothing

                    If buf.measureBlocks(iBufNo) Is Nothing Then
                        Dim AnaOut As AnaOutsBlock = buf.measureBlocks(iBufNo)

                        ' Settings columns are named by block number, AO_40_… to AO_55_…, not by
                        ' output index.
                        rangeType = CType(rec("AO_" & iBufNo & "_RANGE_TYPE"), Integer)

                        AnaOut = New AnaOutsBlock(40 + i, i, CType(rec("AO_" & iBufNo & "_SOURCE"), Integer), CType(rec("AO_" & iBufNo & "_MINRANGE"), Integer), _
                                                  CType(rec("AO_" & iBufNo & "_MAXRANGE"), Integer), rangeType)
                        AnaOut.WhenError = CType(rec("AO_" & iBufNo & "_WHEN_ERROR"), Byte)
                        AnaOut.WhenVentilation = CType(rec("AO_" & iBufNo & "_WHEN_VENTILATION"), Byte)

                        ' Outputs 0–7 are currents in µA: range type 0 spans 0–20 mA, and any
                        ' other type spans 4–20 mA (4000 + 16000). Outputs 8–15 are voltages in
                        ' mV: type 0 spans 0–10 V, and any other type 0–5 V.
                        If i < 8 Then 'prady
                            AnaOut.baseUnit = getUnit("uA")
                            AnaOut.displayUnit = getUnit("mA")
                            AnaOut.displayUnit.DP = 2

                            If rangeType = 0 Then 'offset-0
                                AnaOut.OutputMinSignal = 0 '0mA; [uA]
                                AnaOut.OutputSignalRange = 20000 '20mA; [uA]
                            Else 'offset-4
                                AnaOut.OutputMinSignal = 4000 '4mA; [uA]
                                AnaOut.OutputSignalRange = 16000 '16mA; [uA]
                            End If
                        Else 'napiecia
                            AnaOut.baseUnit = getUnit("mV")
                            AnaOut.displayUnit = getUnit("V")
                            AnaOut.displayUnit.DP = 2

                            AnaOut.OutputMinSignal = 0 '0V; [mV]
                            If rangeType = 0 Then 'offset-0
                                AnaOut.OutputSignalRange = 10000  '10V; [mV]
                            Else
                                AnaOut.OutputSignalRange = 5000  '5V; [mV]
                            End If
                        End If

                        ' Four outputs share each port: 0–3 on port 22, 4–7 on 23, 8–11 on 24 and
                        ' 12–15 on 25, with i Mod 4 as the channel within the port.
                        Dim AOport As Integer = 22
                        If i < 4 Then
                            AOport = 22
                        ElseIf i < 8 Then
                            AOport = 23
                        ElseIf i < 12 Then
                            AOport = 24
                        ElseIf i < 16 Then
                            AOport = 25
                        End If

                        If Not IsAnaOutsConnected Then Return

                        pCom.Save1BToEE(0, AOport, CByte(i Mod 4), CByte(rangeType), clsCom.TRANSMISSION_ROUTE.CS2_CT_ANO, True, Nothing)

                        ' An output whose source block does not exist is driven to 0 digits and
                        ' its LED turned off. updateAnaOuts also skips such outputs.
                        If Not pMeasureBlocks(AnaOut.SourceIndex) Is Nothing Then
                            AnaOut_LedsOn = AnaOut_LedsOn Or 2 ^ (i Mod 16)
                        Else
                            pCom.AnaOuts_SetAnaout(CByte(i), 0, Constans.ANAOUTS_VALUE_UNIT.digs, False, Nothing)
                            AnaOut_LedsOn = AnaOut_LedsOn And (Not 2 ^ (i Mod 16))
                        End If

                        buf.CreateBuffer(iBufNo, True)
                        buf.measureBlocks(iBufNo) = AnaOut
                    End If
                Next

                ' The 16 LED bits go out as the low and high bytes of the on and blink masks, in
                ' one call after all outputs are set.
                pCom.AnaOuts_Settings(0, CByte(AnaOut_LedsOn And &HFFUI), CByte(AnaOut_LedsBlink And &HFFUI), CByte(AnaOut_LedsOn >> 8 And &HFFUI), CByte(AnaOut_LedsBlink >> 8 And &HFFUI), False, Nothing)
            End SyncLock
        Catch ex As Exception
            Debug.WriteLine("Ex: InitAnaoutsBlocks():" & vbNewLine & _
                               ex.Message)
            ' Any failure, including a missing settings column, disables the output module, and
            ' updateAnaOuts then buffers -32768 instead of writing.
            IsAnaOutsConnected = False
        Finally
            If Not rec Is Nothing Then rec.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for the thread pool: rebuilds the analogue inputs and then the analogue outputs,
    ''' whose sources may include the new input blocks.
    ''' </summary>
    Friend Sub InitAnaInBlocks(ByVal state As Object)
        InitAnaInBlocks(pBuffers)
        InitAnaoutsBlocks(pBuffers)
    End Sub

    Friend Sub InitAnaInBlocks(ByVal buf As clsBuffers)
        ' Rebuilds the eight analogue inputs in pairs: block 99 + i holds the raw µV reading and
        ' block 107 + i the scaled value in the user variable's unit. A missing settings row is
        ' first created with defaults: the variable whose unit is 'mA' (else ID 1), signal and
        ' value 0–20, type 1, tilt 1 and shift 0. rec is not read again after that insert, so on
        ' that first call the scaled blocks keep the AnaInBlock constructor's settings.
        If Not clsComAnaIns.bolAnaInsConnected Then Return
        If Not ActiveUserID >= 0 Then Return

        Dim rec As Collection = Nothing
        Dim rec2 As Collection = Nothing

        rec = clsDataBase.mGetRecord(clsDataBase.TableName.AnaInSettings, "*", "AI_UID=" & ActiveUserID & " AND AI_SID=0", "")

        If rec Is Nothing Then
            Dim fields, values As String
            Dim varUnit As Collection
            Dim varID As Integer

            fields = "AI_UID"
            values = ActiveUserID

            varUnit = clsDataBase.mGetRecord(clsDataBase.TableName.UserVariables, "*", "UV_UNIT='mA'", "")
            If Not varUnit Is Nothing Then
                varID = CInt(varUnit("UV_ID"))
            Else
                varID = 1
            End If

            For i As Integer = 0 To 7
                fields &= ",AI_VAR_ID_" & i & ",AI_SIGNAL_MIN_" & i & ",AI_SIGNAL_MAX_" & i & ",AI_VALUE_MIN_" & i & ",AI_VALUE_MAX_" & i & _
                        ",AI_TYPE_" & i & ",AI_TILT_" & i & ",AI_SHIFT_" & i

                values &= ",'" & varID & "','0','20','0','20','1','1','0'"
            Next

            clsDataBase.mAddRecord(clsDataBase.TableName.AnaInSettings, fields, values)
        End If

        SyncLock buf.measureBlocks
            For i As Integer = 0 To 7
                Dim bloknazwa As String = clsDataBase.NazwaWgBloku(99 + i)

                ' A shutdown stops the rebuild; channels already rebuilt stay as they are.
                If bolWylaczProgram = True Then Exit Sub
                ' Cleared first, so every channel is rebuilt on each call.
                buf.measureBlocks(99 + i) = Nothing

                If buf.measureBlocks(99 + i) Is Nothing Then
                    Dim AnaIn As AnaInBlock = buf.measureBlocks(99 + i)

                    AnaIn = New AnaInBlock(99 + i, i, "uV", 0, 0)
                    buf.CreateBuffer(99 + i, False)

                    buf.measureBlocks(99 + i) = AnaIn

                    AnaIn = New AnaInBlock(107 + i, i, "mA", 3, 1)

                    If Not rec Is Nothing Then
                        ' The user variable row gives the scaled block its unit name, decimal
                        ' places and names. Tilt, shift and sensor code come from the
                        ' AnaInSettings row.
                        rec2 = clsDataBase.mGetRecord(clsDataBase.TableName.UserVariables, "*", "UV_ID=" & rec("AI_VAR_ID_" & i), "")

                        If Not rec2 Is Nothing Then
                            AnaIn.baseUnit.Name = rec2("UV_UNIT")
                            AnaIn.baseUnit.DP = CInt(rec2("UV_ACCURACY"))
                            AnaIn.name = CStr(rec2("UV_SHORT_NAME"))
                            AnaIn.CalibGasName = CStr(rec2("UV_NAME"))

                            AnaIn.Tilt = CSng(rec("AI_TILT_" & i))
                            AnaIn.Shift = CSng(rec("AI_SHIFT_" & i))
                            AnaIn.SensorCode = CType(CByte(rec("AI_TYPE_" & i)), Constans.SENSOR_CODE)

                            ' The display unit is set from the base unit only after the base unit
                            ' has been customised.
                            AnaIn.displayUnit = AnaIn.baseUnit
                        End If
                    End If

                    buf.CreateBuffer(107 + i, True)

                    buf.measureBlocks(107 + i) = AnaIn
                End If
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Polls the PVH module. While it is not yet known, a status reply whose byte 1 is 136
    ''' identifies it: cached settings are reset, bit 0 of EEPROM byte 30 is set, and the module is
    ''' restarted and its blocks created. While it is known, each call reads status and sends any
    ''' changed hose temperature, pump, second pump and valve settings. The third failed status read
    ''' in a row drops the module.
    ''' </summary>
    Public Sub CheckPVHModule(ByVal state As Object)
        If Not IsPVHModul Then
            Dim res() As Byte = pCom.GSS_Status(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, 0, True, Nothing)

            If Not res Is Nothing AndAlso res(1) = 136 Then
                ' These values make the comparisons below see a change unless the requested
                ' setting happens to equal them, so the settings are sent on the next poll.
                PVHData.HoseTemp = -1
                PVHData.ValvesState = 255
                PVHData.HoseFilterTemp = -1
                PVHData.PumpEfficiency = 255
                PVHData.PumpEfficiency2 = 255
                Dim bPowerSetting As Byte

                res = pCom.GSS_ReadMemory(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, 30, clsCom.DryerMemoType.EEPROM, True, Nothing)
                ' If the read fails, bPowerSetting stays 0, so only bit 0 is written.
                If Not res Is Nothing Then bPowerSetting = res(1)

                pCom.GSS_WriteMemory(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, 30, clsCom.DryerMemoType.EEPROM, CByte(bPowerSetting Or 1), True, Nothing)
                pCom.GSS_Restart(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, True, Nothing)

                IsPVHModul = True
                InitPVHMeasureBlocks(pBuffers)
                InitDependsBlocks(pBuffers)
                pCom.GSS_SetMode(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, clsCom.DryerMode.PDR_Manual, 255, 0, True, Nothing)
            End If
        End If


        If IsPVHModul Then
            Dim res() As Byte = pCom.GSS_Status(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, 1, True, Nothing)
            Dim resByte38 As Byte

            If Not res Is Nothing Then
                PVHData.PVHCommErrors = 0

                PVHData.PVHStatus = res(1)
                PVHData.PVHErrors = res(2)

                ' The hose temperature goes out with a +32768 offset, the same offset the readings
                ' carry. It is also resent while the status lacks the OKHose bit, even when
                ' unchanged.
                If PVHData.HoseTemp <> PVHData.HoseTemp_new Or ((PVHData.PVHStatus And Constans.PVH_MODULE_STATUS.OKHose) <> Constans.PVH_MODULE_STATUS.OKHose) Then
                    ' The cached value is updated only when the send succeeds, so a failed send is
                    ' retried on the next poll; the pump and valve settings below work the same
                    ' way.
                    If pCom.GSS_SetMode(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, clsCom.DryerMode.PDR_Manual, 0, PVHData.HoseTemp_new + 32768, True, Nothing) Then PVHData.HoseTemp = PVHData.HoseTemp_new
                End If

                ' A stop from a digital input overrides the requested pump setting with 0 on every
                ' poll.
                If StopPumpByDIn = True Then
                    PVHData.PumpEfficiency = 0

                    PVHData.PumpEfficiency2 = 0
                    pCom.GSS_SetMode(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, clsCom.DryerMode.PDR_Manual, 2, 0, True, Nothing)
                Else
                    If PVHData.PumpEfficiency <> PVHData.PumpEfficiency_new Then
                        ' Pump efficiency in percent is scaled to 0–12000 for the module; 50 %
                        ' sends 6000.
                        Dim b As Integer = 12000 * PVHData.PumpEfficiency_new / 100
                        If pCom.GSS_SetMode(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, clsCom.DryerMode.PDR_Manual, 2, b, True, Nothing) Then PVHData.PumpEfficiency = PVHData.PumpEfficiency_new
                    End If

                    ' The second pump is compared with the setting read back from the module
                    ' (settings byte 8), not with the cached value, so it is resent until the
                    ' module reports it. A failed read counts as 0.
                    res = pCom.GSS_ReadMemory(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, 8, clsCom.DryerMemoType.Settings, True, Nothing)
                    If Not res Is Nothing Then resByte38 = res(1)

                    If resByte38 <> PVHData.PumpEfficiency2_new Then
                        Dim sent As Boolean = pCom.GSS_SetPump2(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, PVHData.PumpEfficiency2_new, 0, True, Nothing)
                        PVHData.PumpEfficiency2 = PVHData.PumpEfficiency2_new
                    End If
                End If

                If PVHData.ValvesState <> PVHData.ValvesState_new Then
                    If pCom.GSS_SetMode(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, clsCom.DryerMode.PDR_Manual, 3, PVHData.ValvesState_new, True, Nothing) Then PVHData.ValvesState = PVHData.ValvesState_new
                End If
            Else
                PVHData.PVHCommErrors += 1
            End If

            ' The module is dropped after the third failed status read in a row. The next call to
            ' CheckPVHModule looks for it again.
            If PVHData.PVHCommErrors > 2 Then
                IsPVHModul = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates the PVH temperature blocks if they are missing: gas 31, ambient 29, and 27, 35 and
    ''' 36. With flgPdifFromPVDrv set, blocks 14, 15 and 0 are recreated in pMeasureBlocks, so
    ''' updateGSSBlocks can feed differential pressure and O2 from PVHData.
    ''' </summary>
    Friend Sub InitPVHMeasureBlocks(ByVal buf As clsBuffers)
        If Not IsPVHModul Or buf Is Nothing Then Return

        If buf.measureBlocks(31) Is Nothing Then
            buf.measureBlocks(31) = New measurementBlock(31, 255, 2, 1, 255) : buf.CreateBuffer(31, False) 'T gazu
        End If

        If buf.measureBlocks(29) Is Nothing Then
            buf.measureBlocks(29) = New measurementBlock(29, 255, 2, 1, 255) : buf.CreateBuffer(29, False) 'T otoczenia
        End If

        If buf.measureBlocks(27) Is Nothing Then
            buf.measureBlocks(27) = New measurementBlock(27, 255, 2, 1, 255) : buf.CreateBuffer(27, False) 'T komory
        End If

        If buf.measureBlocks(35) Is Nothing Then
            buf.measureBlocks(35) = New measurementBlock(35, 255, 2, 1, 255) : buf.CreateBuffer(35, False) 'T wa
        End If

        If buf.measureBlocks(36) Is Nothing Then
            buf.measureBlocks(36) = New measurementBlock(36, 255, 2, 1, 255) : buf.CreateBuffer(36, False) 'T filtra
        End If

        If flgPdifFromPVDrv Then
            pMeasureBlocks(14) = New measurementBlock(14, 3, 6, 3, 18)
            pBuffers.CreateBuffer(14, False)

            pMeasureBlocks(15) = New measurementBlock(15, 3, 6, 1, 19)
            pBuffers.CreateBuffer(15, False)

            pMeasureBlocks(0) = New measurementBlock(0, 1, 1, 2, 3)
            pBuffers.CreateBuffer(0, False)
        End If
    End Sub

    ''' <summary>
    ''' Keeps block 17's decimal places equal to those of its source temperature block, each time
    ''' updateResults decodes a record for block 30 or 31.
    ''' </summary>
    Public Sub updateDependsBlocks(ByVal blockNo As Byte)
        Select Case blockNo
            Case 30
                If Not pMeasureBlocks(17) Is Nothing Then pMeasureBlocks(17).baseUnit.DP = pMeasureBlocks(30).baseUnit.DP
            Case 31
                If Not pMeasureBlocks(17) Is Nothing Then pMeasureBlocks(17).baseUnit.DP = pMeasureBlocks(31).baseUnit.DP
        End Select
    End Sub

    ''' <summary>
    ''' W petli odczytywane s wyniki z Results() i dopisywane do poszczeglnych blokw pomiarowych przez funkcj AddValueToBuffer().
    ''' Po wyczerpaniu wynikw ze strukturz, jesli w miedzyczasie uaktualnily sie wartosci warunkow, przeliczane s wartosi wyliczeniowe.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub updateResults()
        ' Decodes results as 10-byte records from offset 20 up to 310. Each record holds the
        ' address (byte 0), sensor code (2), value low byte (3) and high byte (4), DP + 1 (5) and
        ' unit code (6). Values carry a +32768 offset; for example, bytes E8 83 give 33768, stored
        ' as 1000.
        Dim tmp_block As Integer = 0
        Dim tmp_value As Integer = 0
        Dim i As Integer
        Dim sAppErr As String = ""

        If bolRS232Transparent Then Return
        ' In test mode, updateResults_TEST first writes simulated records into results, and the
        ' loop below decodes them like real ones.
        If TestMode Then updateResults_TEST()
        i = 20

        Do
            Try
                If results Is Nothing Then Exit Do


                ' An address byte of 0 marks the end of the records.
                If results(i) = Nothing Then Exit Do

                tmp_block = getBlockNo(results(i + 2))
                ' A block number outside the array skips the record. A block seen for the first
                ' time is created here, and its derived blocks are added right after.
                If tmp_block < pMeasureBlocks.Length Then
                    If pMeasureBlocks(tmp_block) Is Nothing Then
                        pMeasureBlocks(tmp_block) = New measurementBlock(tmp_block, results(i), results(i + 6), results(i + 5) - 1, results(i + 2))
                        pBuffers.CreateBuffer(tmp_block, False)
                        InitDependsBlocks(pBuffers)
                    End If

                    AddModule(0, Nothing, results(i), Constans.Module_Type.CPU)
                    AddSensorOnList(New Integer() {results(i), tmp_block, results(i + 2)})

                    pMeasureBlocks(tmp_block).updated = True
                    pMeasureBlocks(tmp_block).errors = 0

                    ' The value is a 16-bit little-endian number with a +32768 offset. A raw 0,
                    ' which would decode to −32768, is flagged as an error.
                    tmp_value = CInt(results(i + 4)) << 8 Or results(i + 3)
                    If tmp_value = 0 Then
                        pMeasureBlocks(tmp_block).errors = 6
                    End If

                    tmp_value -= 32768
                    pMeasureBlocks(tmp_block).LastClearResult = tmp_value


                    ' Byte 5 carries DP + 1. Records whose address is 193 use it as the DP
                    ' directly and always reload the unit.
                    If pMeasureBlocks(tmp_block).baseUnit.DP <> results(i + 5) - 1 Then pMeasureBlocks(tmp_block).baseUnit.DP = results(i + 5) - 1

                    If results(i) = 193 Then pMeasureBlocks(tmp_block).baseUnit.DP = results(i + 5)

                    If pMeasureBlocks(tmp_block).baseUnit.PhotonCode <> results(i + 6) Then pMeasureBlocks(tmp_block).baseUnit = modMain.getUnit(results(i + 6), pMeasureBlocks(tmp_block).baseUnit)
                    If results(i) = 193 Then pMeasureBlocks(tmp_block).baseUnit = modMain.getUnit(results(i + 6), pMeasureBlocks(tmp_block).baseUnit)

                    updateDependsBlocks(tmp_block)
                End If

            Catch ex As Exception
                Debug.WriteLine("EX: updateResults_1: [block: " & tmp_block.ToString & ", value: " & tmp_value & vbNewLine & "ex: " & ex.Message & vbNewLine & "[" & ex.StackTrace & "]")
                writeLog("EX: updateResults_1: [block: " & tmp_block.ToString & ", value: " & tmp_value & vbNewLine & "ex: " & ex.Message & vbNewLine & "[" & ex.StackTrace & "]")
            End Try

            i += 10
        Loop While i <= 310

        Dim nWpetli As Integer

        Try
            ' Second pass over the blocks fed by modules (address other than 255). A block with no
            ' record this cycle ages: its errors rise by 1, up to 5, and its last value is
            ' repeated, except for block 14, which gets no entry. On the next silent cycle after
            ' that, -32768 is stored and the sensor and module entries are removed. Blocks that
            ' reported are compensated by sensor type and then buffered.
            For nWpetli = 0 To pMeasureBlocks.Length - 1
                If pMeasureBlocks(nWpetli) Is Nothing OrElse pMeasureBlocks(nWpetli).address = 255 Then Continue For
                If pMeasureBlocks(nWpetli).updated = False Then
                    If pMeasureBlocks(nWpetli).errors < 5 Then
                        pMeasureBlocks(nWpetli).errors += 1
                        tmp_value = pBuffers.getLastValue(nWpetli)
                        If nWpetli <> 14 Then pBuffers.AddValueToBuffer(nWpetli, tmp_value)
                    Else
                        pMeasureBlocks(nWpetli).errors = 5
                        pBuffers.AddValueToBuffer(nWpetli, -32768)
                        Dim id As Object = SensorOnList(nWpetli)

                        ' A non-negative id is taken as the sensor's position in Sensors, and the
                        ' module slot is found from the high nibble of the address.
                        If id > -1 Then
                            Modules(pMeasureBlocks(nWpetli).address >> 4) = Nothing
                            Sensors.RemoveAt(id)
                            intSensorsCount -= 1
                        End If
                    End If
                Else
                    tmp_value = pMeasureBlocks(nWpetli).LastClearResult

                    ' A decoded -32768 comes from a raw 0, which the first pass already flagged;
                    ' it is not buffered.
                    If tmp_value = -32768 Then
                        pMeasureBlocks(nWpetli).errors = 6
                        Continue For
                    End If

                    Select Case pMeasureBlocks(nWpetli).SensorCode
                        Case Constans.SENSOR_CODE.O2_ELCH, Constans.SENSOR_CODE.O2_MOX, Constans.SENSOR_CODE.O2_PMAG
                            ' With bolPullUpO2Result set, O2 above 2070 is raised to 2095, the
                            ' 20.95 figure used elsewhere at two decimals. The value then goes to
                            ' the CPU as its O2 setting.
                            If tmp_value > 2070 And bolPullUpO2Result Then tmp_value = 2095 'pomaga uzyska wartosc max w %
                            pCom.CPU_IR_SetSettings(-1, -1, -1, -1, -1, -1, -1, -1, -1, tmp_value, -1)
                        Case Constans.SENSOR_CODE.CO_IR, Constans.SENSOR_CODE.CH4_IR, Constans.SENSOR_CODE.CmHn_IR, _
                             Constans.SENSOR_CODE.NO_IR, Constans.SENSOR_CODE.NO2_IR, Constans.SENSOR_CODE.SO2_IR, _
                             Constans.SENSOR_CODE.CO2_IR, Constans.SENSOR_CODE.CO2_IR_Ext, _
                             Constans.SENSOR_CODE.NH3_ELCH, Constans.SENSOR_CODE.H2S_ELCH

                            ' Only readings within the sensor's MeasureRange are compensated;
                            ' above it, the raw value is buffered as it is.
                            If tmp_value <= pMeasureBlocks(nWpetli).MeasureRange Then
                                ' PressCompensType &HAA selects single-point compensation and &H5A
                                ' multi-point; any other value means no pressure compensation.
                                Select Case pMeasureBlocks(nWpetli).PressCompensType
                                    Case &HAA : tmp_value = SensIR_OnePointPressComp(tmp_value, pMeasureBlocks(nWpetli).CalibPress)
                                    Case &H5A : tmp_value = SensIR_MultiPointPressCalib(tmp_value, nWpetli)
                                    Case Else : 'brak kompensacji cinienia
                                End Select

                                'dekoderowanoe wartoci CO2 przez CH4 i odwrotnie
                                If pMeasureBlocks(nWpetli).SensorCode = Constans.SENSOR_CODE.CO2_IR Then
                                    ' CO2 and CH4 correct each other after pressure compensation.
                                    ' The value before correction is kept in CO2ToCorr or
                                    ' CH4ToCorr.
                                    CO2ToCorr = tmp_value
                                    tmp_value = Correct_CO2byCH4(tmp_value)
                                ElseIf pMeasureBlocks(nWpetli).SensorCode = Constans.SENSOR_CODE.CH4_IR Then
                                    CH4ToCorr = tmp_value
                                    tmp_value = Correct_CH4byCO2(tmp_value)
                                End If
                            End If

                        ' NH3_ELCH is also listed in the IR group above. Select Case takes the
                        ' first match, so that code never reaches this toxic compensation.
                        Case Constans.SENSOR_CODE.NO_ELCH, Constans.SENSOR_CODE.SO2_ELCH, Constans.SENSOR_CODE.NO2_ELCH, Constans.SENSOR_CODE.Sens2EC_AUX, _
                             Constans.SENSOR_CODE.CO_ELCH, Constans.SENSOR_CODE.CH4_CAT, Constans.SENSOR_CODE.CO2_EC, Constans.SENSOR_CODE.NH3_ELCH

                            'KOMPENSACJA GAZGW TOKSYCZNYCH
                            tmp_value = CompensateSO2(tmp_value, CByte(pMeasureBlocks(nWpetli).address And 15))
                            tmp_value = CompensateNO(tmp_value, CByte(pMeasureBlocks(nWpetli).address And 15))
                            tmp_value = CompensateCO(tmp_value, CByte(pMeasureBlocks(nWpetli).address And 15))
                            'KONIEC - KOMPENSACJA GAZGW TOKSYCZNYCH

                        Case Constans.SENSOR_CODE.Pabs : Pabs = tmp_value
                        ' Pressure, ambient temperature and pump signals are also copied to
                        ' globals that other code reads; for example, FindFlow reads Pflow.
                        Case Constans.SENSOR_CODE.TambPhoton : AmbientTemp = tmp_value
                        Case Constans.SENSOR_CODE.Flow
                        Case CType(34, Constans.SENSOR_CODE)
                        Case Constans.SENSOR_CODE.PFlow : Pflow = tmp_value
                        Case CType(133, Constans.SENSOR_CODE)
                            ' A negative flow reading is stored as 0, both in the buffer and in
                            ' the global.
                            If tmp_value < 0 Then tmp_value = 0
                            GasFlow = tmp_value
                        Case CType(134, Constans.SENSOR_CODE) : Pflow2 = tmp_value
                        Case CType(135, Constans.SENSOR_CODE)
                            If tmp_value < 0 Then tmp_value = 0
                            GasFlow2 = tmp_value
                        Case CType(136, Constans.SENSOR_CODE)
                        Case Else
                            'kalibracja manualna, nie ma nic do roboty, zbiera tylko dane.
                    End Select

                    pBuffers.AddValueToBuffer(nWpetli, tmp_value)
                End If

                ' Cleared after buffering, so the next cycle can see whether the block reported
                ' again.
                pMeasureBlocks(nWpetli).updated = False
            Next
        Catch ex As Exception
            Debug.WriteLine("EX: updateResults_2: [block: " & tmp_block.ToString & ", value: " & tmp_value & ", NrWpetli=" & nWpetli & vbNewLine & "ex: " & ex.Message & vbNewLine & "[" & ex.StackTrace & "]")
            writeLog("EX: updateResults_2: [block: " & tmp_block.ToString & ", value: " & tmp_value & ", NrWpetli=" & nWpetli & vbNewLine & "ex: " & ex.Message & vbNewLine & "[" & ex.StackTrace & "]")
        End Try

        ' Analogue inputs, outputs and digital I/O are updated on this thread. The derived results
        ' go to the thread pool, so they can still be running when the next updateResults starts.
        Try
            sAppErr = "updateAnaIn"
            updateAnaIn()
            sAppErr = "updateAnaOuts"
            updateAnaOuts()
            sAppErr = "3"
            updateDigtIOs()
            sAppErr = "4"
            ThreadPool.QueueUserWorkItem(AddressOf updateDependsResults)

        Catch ex As Exception
            Debug.WriteLine("EX: updateResults_3: [block: " & tmp_block.ToString & ", value: " & tmp_value & vbNewLine & "ex: " & ex.Message & vbNewLine & "[" & ex.StackTrace & "]")
            writeLog("EX: updateResults_3: [block: " & tmp_block.ToString & ", value: " & tmp_value & vbNewLine & "ex: " & ex.Message & vbNewLine & "[" & ex.StackTrace & "]")
        End Try
    End Sub

    ''' <summary>
    ''' Thread-pool callback: refreshes the PVH-fed blocks, recomputes every derived block, and then
    ''' clears bolSensorsZeroed. Any exception is logged, and the rest of the pass is dropped.
    ''' </summary>
    Private Sub updateDependsResults(ByVal state As Object)
        Try
            updateGSSBlocks()
            updateDependsResults()

            If pBuffers.bolSensorsZeroed Then pBuffers.bolSensorsZeroed = False
        Catch ex As Exception
            Dim sError As Object = "EX: updateDependsBlocks_th2: " & vbNewLine & vbTab & ex.Message
            Debug.WriteLine(sError)
            writeLog(sError)
        End Try
    End Sub


    ''' <summary>
    ''' Moves the PVH module's readings from PVHData into their blocks. Without the module, each
    ''' block ages like a silent sensor, repeating its last value with one more error. With the
    ''' module, 0 or 65535 is a failed reading (stored as -32768 with errors 6), and any other raw
    ''' value has the 32768 offset removed.
    ''' </summary>
    Private Sub updateGSSBlocks()
        Dim result As Integer
        If Not pMeasureBlocks(31) Is Nothing Then 'Temp Gas
            If Not IsPVHModul Then
                pMeasureBlocks(31).errors += 1
                pBuffers.AddValueToBuffer(31, pBuffers.getLastValue(31))
            Else
                result = PVHData.TGas

                If result = 0 Or result = UShort.MaxValue Then
                    pMeasureBlocks(31).errors = 6
                    pBuffers.AddValueToBuffer(31, -32768)
                Else
                    pMeasureBlocks(31).errors = 0
                    pBuffers.AddValueToBuffer(31, result - 32768)
                End If
            End If
        End If

        If Not pMeasureBlocks(29) Is Nothing Then 'Temp Ambient
            If Not IsPVHModul Then
                ' Ambient temperature stops repeating at 6 errors and stores -32768 from then on,
                ' while the other temperatures keep counting.
                If pMeasureBlocks(29).errors < 6 Then
                    pMeasureBlocks(29).errors += 1
                    pBuffers.AddValueToBuffer(29, pBuffers.getLastValue(29))
                Else
                    pBuffers.AddValueToBuffer(29, -32768)
                End If
            Else
                result = PVHData.TAmb

                If result = 0 Or result = UShort.MaxValue Then
                    pMeasureBlocks(29).errors = 6
                    pBuffers.AddValueToBuffer(29, -32768)
                Else
                    pMeasureBlocks(29).errors = 0
                    pBuffers.AddValueToBuffer(29, result - 32768)
                End If
            End If
        End If

        If Not pMeasureBlocks(27) Is Nothing Then 'Temp komory pomiarowej
            If Not IsPVHModul Then
                pMeasureBlocks(27).errors += 1
                pBuffers.AddValueToBuffer(27, pBuffers.getLastValue(27))
            Else
                result = PVHData.TComp

                If result = 0 Or result = UShort.MaxValue Then
                    pMeasureBlocks(27).errors = 6
                    pBuffers.AddValueToBuffer(27, -32768)
                Else
                    pMeasureBlocks(27).errors = 0
                    pBuffers.AddValueToBuffer(27, result - 32768)
                End If
            End If
        End If

        ' Differential pressure and O2 come from the PVH module only in test mode or when
        ' flgPdifFromPVDrv is set; otherwise they arrive in results.
        If TestMode Or flgPdifFromPVDrv Then
            If Not pMeasureBlocks(14) Is Nothing Then 'Pdiff
                If Not IsPVHModul And TestMode = False Then
                    pMeasureBlocks(14).errors += 1
                    pBuffers.AddValueToBuffer(14, pBuffers.getLastValue(14))
                Else
                    result = PVHData.Pdiff

                    If result = 0 Or result = UShort.MaxValue Then
                        pMeasureBlocks(14).errors = 6
                        pBuffers.AddValueToBuffer(14, -32768)
                    Else
                        pMeasureBlocks(14).errors = 0
                        pBuffers.AddValueToBuffer(14, result - 32768)
                    End If


                    Debug.WriteLine(result - 32768)

                End If

                ' Test mode ends with a fixed Pdiff of 1234, whatever was read above.
                If TestMode Then
                    pMeasureBlocks(14).errors = 0
                    pBuffers.AddValueToBuffer(14, 1234)
                End If
            End If

            If Not pMeasureBlocks(0) Is Nothing Then 'O2Parox
                If Not IsPVHModul And TestMode = False Then
                    pMeasureBlocks(0).errors += 1
                    pBuffers.AddValueToBuffer(0, pBuffers.getLastValue(0))
                Else
                    result = PVHData.O2Parox

                    If result = 0 Or result = UShort.MaxValue Then
                        pMeasureBlocks(0).errors = 6
                        pBuffers.AddValueToBuffer(0, -32768)
                        ' The CPU below gets -32768, the failure marker, for 65535 as for 0.
                        result = 0
                    Else
                        pMeasureBlocks(0).errors = 0
                        ' A negative O2 is clamped to 0 before it is buffered and sent.
                        If result - 32768 < 0 Then result = 32768
                        pBuffers.AddValueToBuffer(0, result - 32768)
                    End If
                End If
                ' The CPU receives the same O2 value as block 0, or -32768 when the reading
                ' failed.
                pCom.CPU_IR_SetSettings(-1, -1, -1, -1, -1, -1, -1, -1, -1, result - 32768, -1)
            End If
        End If

        ' Test mode pins absolute pressure to raw 155 and gas temperature to raw 177.
        If TestMode Then
            If Not pMeasureBlocks(15) Is Nothing Then
                pMeasureBlocks(15).errors = 0
                pBuffers.AddValueToBuffer(15, 155)
            End If
            If Not pMeasureBlocks(17) Is Nothing Then
                pMeasureBlocks(17).errors = 0
                pBuffers.AddValueToBuffer(17, 177)
            End If
        End If

        If Not pMeasureBlocks(35) Is Nothing Then 'Temp. Wa
            If Not IsPVHModul Then
                pMeasureBlocks(35).errors += 1
                pBuffers.AddValueToBuffer(35, pBuffers.getLastValue(35))
            Else
                result = PVHData.THose

                If result = 0 Or result = UShort.MaxValue Then
                    pMeasureBlocks(35).errors = 6
                    pBuffers.AddValueToBuffer(35, -32768)
                Else
                    pMeasureBlocks(35).errors = 0
                    pBuffers.AddValueToBuffer(35, result - 32768)
                End If
            End If
        End If

        If Not pMeasureBlocks(36) Is Nothing Then 'Temp filtra
            If Not IsPVHModul Then
                pMeasureBlocks(36).errors += 1
                pBuffers.AddValueToBuffer(36, pBuffers.getLastValue(36))
            Else
                result = PVHData.TFilter

                If result = 0 Or result = UShort.MaxValue Then
                    pMeasureBlocks(36).errors = 6
                    pBuffers.AddValueToBuffer(36, -32768)
                Else
                    pMeasureBlocks(36).errors = 0
                    pBuffers.AddValueToBuffer(36, result - 32768)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Jesli wymagane odzyskiwane s bloki przeliczeniowe i zwykle wyliczeniowe
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub updateDependsResults()

        ' Recomputes all derived blocks from the latest values, in an order that matters. CO2 (98)
        ' comes before lambda (93), and lambda before the relative blocks. Mass comes before
        ' reference O2, 57 before 85–87, and temperatures 16 and 17 before flow and stack loss. SL
        ' comes before ETA, and ETA and SCO before ETA1. A changed fuel first reloads its
        ' parameters and resets the buffer parameters.
        If FuelIDOld <> ActiveFuelID Then
            loadFuelParams()
            pBuffers.SetParameters(255, 255, 255, 255, 255, 255)
        End If

        If Not pMeasureBlocks(98) Is Nothing Then
            Dim co2 As Integer
            If Not pMeasureBlocks(1) Is Nothing Then
                co2 = calculate_CO2(pBuffers.getLastAvrValue(1), 0, pMeasureBlocks)
                pBuffers.AddValueToBuffer(98, co2)
            Else
                co2 = calculate_CO2(0, pBuffers.getLastAvrValue(0), pMeasureBlocks)
                pBuffers.AddValueToBuffer(98, co2)
            End If

            ' The CPU gets CO2 in percent × 100 (two decimals), so 8.91 % is sent as 891, or a
            ' fixed zero level when SendCO2ZeroLevel is set. It gets -32768 when CO2 has failed or
            ' no CO2 block exists.
            If pMeasureBlocks(98).errors > 4 Then
                pCom.CPU_IR_SetSettings(-1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -32768)
            Else
                Dim sngRes As Single

                If SendCO2ZeroLevel Then
                    sngRes = Int(CO2ZeroLevel * 100)
                Else
                    sngRes = modMain.ChangeUnit(co2, pMeasureBlocks(98).baseUnit, uProc2DP) * 100
                End If

                pCom.CPU_IR_SetSettings(-1, -1, -1, -1, -1, -1, -1, -1, -1, -1, CInt(sngRes))
            End If
        Else
            pCom.CPU_IR_SetSettings(-1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -32768)
        End If

        If Not pMeasureBlocks(93) Is Nothing Then
            ' Lambda receives the averages of block 98 and block 0; calculate_Lambda picks which
            ' one it uses.
            pBuffers.AddValueToBuffer(93, calculate_Lambda(pBuffers.getLastAvrValue(98), pBuffers.getLastAvrValue(0), Fuel_CO2max, pMeasureBlocks))
        End If

        If Not pMeasureBlocks(58) Is Nothing Then
            ' Mass blocks copy their source's errors and store -32768 if the source has failed.
            ' The factors are 1.25 for blocks 5 and 115, 1.34 for 6, 2.056 for 57, 10 and 11, 2.86
            ' for 7, 1.521 for 8 and 0.09 for 9.
            pMeasureBlocks(58).errors = pMeasureBlocks(5).errors

            If pMeasureBlocks(5).errors > 4 Then
                pBuffers.AddValueToBuffer(58, -32768)
            Else
                pBuffers.AddValueToBuffer(58, calculate_Mas(5, pBuffers.getLastAvrValue(5), 1.25, pMeasureBlocks(58).baseUnit.DP, pMeasureBlocks))
            End If
        End If

        If Not pMeasureBlocks(59) Is Nothing Then
            pMeasureBlocks(59).errors = pMeasureBlocks(58).errors

            ' A reference-O2 block fails if the conversion fails, if O2 has failed or if its mass
            ' block has failed. O2Level is the reference O2 in whole percent, multiplied by 100
            ' inside calculate_Rel_mg.
            Dim value As Integer = calculate_Rel_mg(pBuffers.getLastAvrValue(58), O2Level, pBuffers)

            If value = -32768 Or pMeasureBlocks(0).errors > 4 Or _
                pMeasureBlocks(58).errors > 4 Then
                pMeasureBlocks(59).errors = 6
                pBuffers.AddValueToBuffer(59, -32768)
            Else
                pBuffers.AddValueToBuffer(59, value)
            End If
        End If

        If Not pMeasureBlocks(60) Is Nothing Then
            ' Relative blocks copy lambda's errors, and they fail if either lambda or the gas has
            ' failed.
            pMeasureBlocks(60).errors = pMeasureBlocks(93).errors

            If pMeasureBlocks(93).errors > 4 Or pMeasureBlocks(5).errors > 4 Then
                pMeasureBlocks(60).errors = 6
                pBuffers.AddValueToBuffer(60, -32768)
            Else
                pBuffers.AddValueToBuffer(60, calculate_Rel_ppm(5, pBuffers.getLastAvrValue(5), _
                                                                pBuffers.getLastAvrValue(93), pMeasureBlocks))
            End If
        End If

        If Not pMeasureBlocks(61) Is Nothing Then
            pMeasureBlocks(61).errors = pMeasureBlocks(6).errors

            If pMeasureBlocks(6).errors > 4 Then
                pBuffers.AddValueToBuffer(61, -32768)
            Else
                pBuffers.AddValueToBuffer(61, calculate_Mas(6, pBuffers.getLastAvrValue(6), 1.34, pMeasureBlocks(61).baseUnit.DP, pMeasureBlocks))
            End If
        End If

        If Not pMeasureBlocks(62) Is Nothing Then
            pMeasureBlocks(62).errors = pMeasureBlocks(61).errors

            Dim value As Integer = calculate_Rel_mg(pBuffers.getLastAvrValue(61), O2Level, pBuffers)

            If value = -32768 Or pMeasureBlocks(0).errors > 4 Or _
                pMeasureBlocks(61).errors > 4 Then
                pMeasureBlocks(62).errors = 6
                pBuffers.AddValueToBuffer(62, -32768)
            Else
                pBuffers.AddValueToBuffer(62, value)
            End If
        End If

        If Not pMeasureBlocks(63) Is Nothing Then
            pMeasureBlocks(63).errors = pMeasureBlocks(93).errors

            If pMeasureBlocks(93).errors > 4 Or pMeasureBlocks(6).errors > 4 Then
                pMeasureBlocks(63).errors = 6
                pBuffers.AddValueToBuffer(63, -32768)
            Else
                pBuffers.AddValueToBuffer(63, calculate_Rel_ppm(6, pBuffers.getLastAvrValue(6), _
                                                                pBuffers.getLastAvrValue(93), pMeasureBlocks))
            End If
        End If

        If Not pMeasureBlocks(57) Is Nothing Then 'NO - ppm
            pMeasureBlocks(57).errors = pMeasureBlocks(6).errors

            ' NOx reads the entry at the last index of block 6's averaged buffer, for both NO and
            ' NO2.
            pBuffers.AddValueToBuffer(57, calculate_NOx(pBuffers, pBuffers.getSize_AvrValueBuf(6) - 1, NOinNOx))
        End If

        If Not pMeasureBlocks(85) Is Nothing Then 'NO - masa
            pMeasureBlocks(85).errors = pMeasureBlocks(57).errors

            If pMeasureBlocks(57).errors > 4 Then
                pBuffers.AddValueToBuffer(85, -32768)
            Else
                pBuffers.AddValueToBuffer(85, calculate_Mas(57, pBuffers.getLastAvrValue(57), 2.056, pMeasureBlocks(85).baseUnit.DP, pMeasureBlocks))
            End If
        End If

        If Not pMeasureBlocks(86) Is Nothing Then 'NO - mg/M3
            pMeasureBlocks(86).errors = pMeasureBlocks(85).errors

            Dim value As Integer = calculate_Rel_mg(pBuffers.getLastAvrValue(85), O2Level, pBuffers)

            If value = -32768 Or pMeasureBlocks(0).errors > 4 Or _
                pMeasureBlocks(85).errors > 4 Then
                pMeasureBlocks(86).errors = 6
                pBuffers.AddValueToBuffer(86, -32768)
            Else
                pBuffers.AddValueToBuffer(86, value)
            End If
        End If

        If Not pMeasureBlocks(87) Is Nothing Then 'NO - ppm
            pMeasureBlocks(87).errors = pMeasureBlocks(57).errors

            If pMeasureBlocks(93).errors > 4 Or pMeasureBlocks(57).errors > 4 Then
                pMeasureBlocks(87).errors = 6
                pBuffers.AddValueToBuffer(87, -32768)
            Else
                pBuffers.AddValueToBuffer(87, calculate_Rel_ppm(57, pBuffers.getLastAvrValue(57), _
                                                                pBuffers.getLastAvrValue(93), pMeasureBlocks))
            End If
        End If


        If Not pMeasureBlocks(64) Is Nothing Then
            pMeasureBlocks(64).errors = pMeasureBlocks(10).errors

            If pMeasureBlocks(10).errors > 4 Then
                pBuffers.AddValueToBuffer(64, -32768)
            Else
                pBuffers.AddValueToBuffer(64, calculate_Mas(10, pBuffers.getLastAvrValue(10), 2.056, pMeasureBlocks(64).baseUnit.DP, pMeasureBlocks))
            End If
        End If

        If Not pMeasureBlocks(65) Is Nothing Then
            pMeasureBlocks(65).errors = pMeasureBlocks(64).errors

            Dim value As Integer = calculate_Rel_mg(pBuffers.getLastAvrValue(64), O2Level, pBuffers)

            If value = -32768 Or pMeasureBlocks(0).errors > 4 Or _
                pMeasureBlocks(64).errors > 4 Then
                pMeasureBlocks(65).errors = 6
                pBuffers.AddValueToBuffer(65, -32768)
            Else
                pBuffers.AddValueToBuffer(65, value)
            End If
        End If

        If Not pMeasureBlocks(66) Is Nothing Then
            pMeasureBlocks(66).errors = pMeasureBlocks(93).errors

            If pMeasureBlocks(93).errors > 4 Or pMeasureBlocks(10).errors > 4 Then
                pMeasureBlocks(66).errors = 6
                pBuffers.AddValueToBuffer(66, -32768)
            Else
                pBuffers.AddValueToBuffer(66, calculate_Rel_ppm(10, pBuffers.getLastAvrValue(10), _
                                                                pBuffers.getLastAvrValue(93), pMeasureBlocks))
            End If
        End If


        If Not pMeasureBlocks(76) Is Nothing Then
            pMeasureBlocks(76).errors = pMeasureBlocks(11).errors

            If pMeasureBlocks(11).errors > 4 Then
                pBuffers.AddValueToBuffer(76, -32768)
            Else
                pBuffers.AddValueToBuffer(76, calculate_Mas(11, pBuffers.getLastAvrValue(11), 2.056, pMeasureBlocks(76).baseUnit.DP, pMeasureBlocks))
            End If
        End If

        If Not pMeasureBlocks(77) Is Nothing Then
            pMeasureBlocks(77).errors = pMeasureBlocks(76).errors

            Dim value As Integer = calculate_Rel_mg(pBuffers.getLastAvrValue(76), O2Level, pBuffers)

            If value = -32768 Or pMeasureBlocks(0).errors > 4 Or _
                pMeasureBlocks(76).errors > 4 Then
                pMeasureBlocks(77).errors = 6
                pBuffers.AddValueToBuffer(77, -32768)
            Else
                pBuffers.AddValueToBuffer(77, value)
            End If
        End If

        If Not pMeasureBlocks(78) Is Nothing Then
            pMeasureBlocks(78).errors = pMeasureBlocks(93).errors

            If pMeasureBlocks(93).errors > 4 Or pMeasureBlocks(11).errors > 4 Then
                pMeasureBlocks(78).errors = 6
                pBuffers.AddValueToBuffer(78, -32768)
            Else
                pBuffers.AddValueToBuffer(78, calculate_Rel_ppm(11, pBuffers.getLastAvrValue(11), _
                                                                pBuffers.getLastAvrValue(93), pMeasureBlocks))
            End If
        End If

        If Not pMeasureBlocks(67) Is Nothing Then
            pMeasureBlocks(67).errors = pMeasureBlocks(7).errors

            If pMeasureBlocks(7).errors > 4 Then
                pBuffers.AddValueToBuffer(67, -32768)
            Else
                pBuffers.AddValueToBuffer(67, calculate_Mas(7, pBuffers.getLastAvrValue(7), 2.86, pMeasureBlocks(67).baseUnit.DP, pMeasureBlocks))
            End If
        End If

        If Not pMeasureBlocks(68) Is Nothing Then
            pMeasureBlocks(68).errors = pMeasureBlocks(67).errors

            Dim value As Integer = calculate_Rel_mg(pBuffers.getLastAvrValue(67), O2Level, pBuffers)

            If value = -32768 Or pMeasureBlocks(0).errors > 4 Or _
                pMeasureBlocks(67).errors > 4 Then
                pMeasureBlocks(68).errors = 6
                pBuffers.AddValueToBuffer(68, -32768)
            Else
                pBuffers.AddValueToBuffer(68, value)
            End If
        End If

        If Not pMeasureBlocks(69) Is Nothing Then
            pMeasureBlocks(69).errors = pMeasureBlocks(93).errors

            If pMeasureBlocks(93).errors > 4 Or pMeasureBlocks(7).errors > 4 Then
                pMeasureBlocks(69).errors = 6
                pBuffers.AddValueToBuffer(69, -32768)
            Else
                pBuffers.AddValueToBuffer(69, calculate_Rel_ppm(7, pBuffers.getLastAvrValue(7), _
                                                                pBuffers.getLastAvrValue(93), pMeasureBlocks))
            End If
        End If


        If Not pMeasureBlocks(70) Is Nothing Then
            pMeasureBlocks(70).errors = pMeasureBlocks(8).errors

            If pMeasureBlocks(8).errors > 4 Then
                pBuffers.AddValueToBuffer(70, -32768)
            Else
                pBuffers.AddValueToBuffer(70, calculate_Mas(8, pBuffers.getLastAvrValue(8), 1.521, pMeasureBlocks(70).baseUnit.DP, pMeasureBlocks))
            End If
        End If

        If Not pMeasureBlocks(71) Is Nothing Then
            pMeasureBlocks(71).errors = pMeasureBlocks(70).errors

            Dim value As Integer = calculate_Rel_mg(pBuffers.getLastAvrValue(70), O2Level, pBuffers)

            If value = -32768 Or pMeasureBlocks(0).errors > 4 Or _
                pMeasureBlocks(70).errors > 4 Then
                pMeasureBlocks(71).errors = 6
                pBuffers.AddValueToBuffer(71, -32768)
            Else
                pBuffers.AddValueToBuffer(71, value)
            End If
        End If

        If Not pMeasureBlocks(72) Is Nothing Then
            pMeasureBlocks(72).errors = pMeasureBlocks(93).errors

            If pMeasureBlocks(93).errors > 4 Or pMeasureBlocks(8).errors > 4 Then
                pMeasureBlocks(72).errors = 6
                pBuffers.AddValueToBuffer(72, -32768)
            Else
                pBuffers.AddValueToBuffer(72, calculate_Rel_ppm(8, pBuffers.getLastAvrValue(8), _
                                                                pBuffers.getLastAvrValue(93), pMeasureBlocks))
            End If
        End If


        If Not pMeasureBlocks(73) Is Nothing Then
            pMeasureBlocks(73).errors = pMeasureBlocks(9).errors

            If pMeasureBlocks(9).errors > 4 Then
                pBuffers.AddValueToBuffer(73, -32768)
            Else
                pBuffers.AddValueToBuffer(73, calculate_Mas(9, pBuffers.getLastAvrValue(9), 0.09, pMeasureBlocks(73).baseUnit.DP, pMeasureBlocks))
            End If
        End If

        If Not pMeasureBlocks(74) Is Nothing Then
            pMeasureBlocks(74).errors = pMeasureBlocks(73).errors

            Dim value As Integer = calculate_Rel_mg(pBuffers.getLastAvrValue(73), O2Level, pBuffers)

            If value = -32768 Or pMeasureBlocks(0).errors > 4 Or _
                pMeasureBlocks(73).errors > 4 Then
                pMeasureBlocks(74).errors = 6
                pBuffers.AddValueToBuffer(74, -32768)
            Else
                pBuffers.AddValueToBuffer(74, value)
            End If
        End If

        If Not pMeasureBlocks(75) Is Nothing Then
            pMeasureBlocks(75).errors = pMeasureBlocks(93).errors

            If pMeasureBlocks(93).errors > 4 Or pMeasureBlocks(9).errors > 4 Then
                pMeasureBlocks(75).errors = 6
                pBuffers.AddValueToBuffer(75, -32768)
            Else
                pBuffers.AddValueToBuffer(75, calculate_Rel_ppm(9, pBuffers.getLastAvrValue(9), _
                                                                pBuffers.getLastAvrValue(93), pMeasureBlocks))
            End If
        End If

        ' Gas and ambient temperature use the last, not the averaged, values of both sources. With
        ' no analyser block, 0 is passed for it, and the configured mode decides whether that
        ' value is used.
        If Not pMeasureBlocks(17) Is Nothing Then 'Temp Gas
            If Not pMeasureBlocks(30) Is Nothing Then
                pBuffers.AddValueToBuffer(17, calculate_Tgas(pBuffers.getLastValue(30), pBuffers.getLastValue(31), pMeasureBlocks))
            Else
                pBuffers.AddValueToBuffer(17, calculate_Tgas(0, pBuffers.getLastValue(31), pMeasureBlocks))
            End If
        End If

        If Not pMeasureBlocks(16) Is Nothing Then 'Temp Ambient
            If Not pMeasureBlocks(28) Is Nothing Then
                pBuffers.AddValueToBuffer(16, calculate_Tamb(pBuffers.getLastValue(28), pBuffers.getLastValue(29), pMeasureBlocks))
            Else
                pBuffers.AddValueToBuffer(16, calculate_Tamb(0, pBuffers.getLastValue(29), pMeasureBlocks))
            End If
        End If

        If Not pMeasureBlocks(88) Is Nothing Then
            Dim Tgas As Integer
            Dim Pdiff As Double
            Dim Pabs As Integer

            ' Differential pressure is converted to Pa before calculate_Flow; Tgas and Pabs go in
            ' raw and are converted inside.
            Tgas = pBuffers.getLastValue(17)
            Pdiff = modMain.ChangeUnit(pBuffers.getLastValue(14), pMeasureBlocks(14).baseUnit, uPa)
            Pabs = pBuffers.getLastValue(15)

            pBuffers.AddValueToBuffer(88, calculate_Flow(Tgas, Pdiff, pMeasureBlocks, Pabs))
        End If

        If Not pMeasureBlocks(119) Is Nothing Then
            Dim Pgas As Integer
            Dim Pabs As Integer

            Pabs = pBuffers.getLastValue(15)
            Pgas = pBuffers.getLastValue(39)

            pBuffers.AddValueToBuffer(119, calculate_GasPress(Pabs, Pgas, pMeasureBlocks))
        End If

        If Not pMeasureBlocks(89) Is Nothing Then '-% SL
            ' Stack loss uses the averaged gas temperature, ambient temperature and CO2, whereas
            ' flow uses last values.
            pBuffers.AddValueToBuffer(89, calculate_SL(pBuffers.getLastAvrValue(17), _
                                                       pBuffers.getLastAvrValue(16), _
                                                       pBuffers.getLastAvrValue(98), _
                                                       Fuel_A1, Fuel_B, pMeasureBlocks))
        End If

        If Not pMeasureBlocks(90) Is Nothing Then '%SCO
            pBuffers.AddValueToBuffer(90, calculate_SCO(pBuffers.getLastAvrValue(5), _
                                                        pBuffers.getLastAvrValue(98), _
                                                        Fuel_Alpha, pMeasureBlocks))
        End If

        If Not pMeasureBlocks(91) Is Nothing Then '-% ETA
            pBuffers.AddValueToBuffer(91, calculate_ETA(pBuffers.getLastAvrValue(89), _
                                                        pMeasureBlocks))
        End If

        If Not pMeasureBlocks(92) Is Nothing Then '(-% ETA1)
            pBuffers.AddValueToBuffer(92, calculate_ETA1(pBuffers.getLastAvrValue(91), _
                                                         pBuffers.getLastAvrValue(90), _
                                                         pMeasureBlocks))
        End If

        If Not pMeasureBlocks(95) Is Nothing Then 'CO Toxic index
            pBuffers.AddValueToBuffer(95, calculate_ToxicIndex(pBuffers.getLastAvrValue(5), _
                                                               pBuffers.getLastAvrValue(98), _
                                                               pMeasureBlocks))
        End If

        If Not pMeasureBlocks(116) Is Nothing Then
            pMeasureBlocks(116).errors = pMeasureBlocks(115).errors

            If pMeasureBlocks(115).errors > 4 Then
                pBuffers.AddValueToBuffer(116, -32768)
            Else
                pBuffers.AddValueToBuffer(116,
                                          calculate_Mas(115, pBuffers.getLastAvrValue(115),
                                                        1.25, pMeasureBlocks(116).baseUnit.DP,
                                                        pMeasureBlocks))
            End If
        End If

        If Not pMeasureBlocks(117) Is Nothing Then
            pMeasureBlocks(117).errors = pMeasureBlocks(116).errors

            Dim value As Integer = calculate_Rel_mg(pBuffers.getLastAvrValue(116), O2Level, pBuffers)

            If value = -32768 Or pMeasureBlocks(0).errors > 4 Or _
                pMeasureBlocks(116).errors > 4 Then
                pMeasureBlocks(117).errors = 6
                pBuffers.AddValueToBuffer(117, -32768)
            Else
                pBuffers.AddValueToBuffer(117, value)
            End If
        End If

        If Not pMeasureBlocks(118) Is Nothing Then
            pMeasureBlocks(118).errors = pMeasureBlocks(93).errors

            If pMeasureBlocks(93).errors > 4 Or pMeasureBlocks(115).errors > 4 Then
                pMeasureBlocks(118).errors = 6
                pBuffers.AddValueToBuffer(118, -32768)
            Else
                pBuffers.AddValueToBuffer(118, calculate_Rel_ppm(115, pBuffers.getLastAvrValue(115),
                                                                 pBuffers.getLastAvrValue(93),
                                                                 pMeasureBlocks))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drives each analogue output from the average of its source block. A failed source sends the
    ''' configured error level, min or max, and blinks the LED. During zeroing, the ventilation
    ''' behaviour applies: min, max or last value. Otherwise the value maps linearly from
    ''' RangeMin–RangeMax onto the output span and clamps at both ends. Example: 4–20 mA over 0–1000
    ''' with Range 1000 maps 250 to 4000 + 0.25 × 16000 = 8000 µA.
    ''' </summary>
    Private Sub updateAnaOuts()
        Dim value As Integer

        For i As Integer = 0 To 15
            If Not pMeasureBlocks(40 + i) Is Nothing Then

                Dim AnaOut As AnaOutsBlock = pMeasureBlocks(40 + i)
                Dim b As measurementBlock = pMeasureBlocks(AnaOut.SourceIndex)

                pMeasureBlocks(40 + i).updated = True

                If Not b Is Nothing Then
                    Dim tmp As Integer = pBuffers.getLastAvrValue(AnaOut.SourceIndex)

                    If b.errors > 4 Then
                        If AnaOut.WhenError = Constans.ANAOUTS_BEHAVIOUR.Goto_Min Then
                            value = AnaOut.OutputMinSignal
                        Else 'Goto max
                            value = AnaOut.OutputMinSignal + AnaOut.OutputSignalRange
                        End If

                        AnaOut_LedsBlink = AnaOut_LedsBlink Or 2 ^ (i Mod 16)
                    Else
                        If isVentilation() = True And AnaOut.WhenVentilation <> Constans.ANAOUTS_BEHAVIOUR.Continue_Mesaure Then
                            Select Case AnaOut.WhenVentilation
                                Case Constans.ANAOUTS_BEHAVIOUR.Goto_Min
                                    value = AnaOut.OutputMinSignal
                                Case Constans.ANAOUTS_BEHAVIOUR.Goto_Max
                                    value = AnaOut.OutputMinSignal + AnaOut.OutputSignalRange
                                Case Constans.ANAOUTS_BEHAVIOUR.Keep_Last
                                    value = AnaOut.LastValue
                            End Select
                        Else
                            If tmp <= AnaOut.RangeMin Then
                                value = AnaOut.OutputMinSignal
                            ElseIf tmp >= AnaOut.RangeMax Then
                                value = AnaOut.OutputMinSignal + AnaOut.OutputSignalRange
                            Else
                                value = CType(AnaOut.OutputMinSignal + (((tmp - AnaOut.RangeMin) / AnaOut.Range) * AnaOut.OutputSignalRange), Integer)
                            End If
                        End If
                        AnaOut_LedsBlink = AnaOut_LedsBlink And (Not 2 ^ (i Mod 16))
                    End If

                    ' A failed send keeps the last value in the buffer, and a fourth failure in a
                    ' row disables the output module. While the module is disconnected, -32768 is
                    ' buffered.
                    If IsAnaOutsConnected Then
                        If pCom.AnaOuts_SetAnaout(CByte(AnaOut.address), value, Constans.ANAOUTS_VALUE_UNIT.uA_mV, True, Nothing) Then
                            AnaOut.errors = 0
                        Else
                            AnaOut.errors += 1
                            value = AnaOut.LastValue

                            If AnaOut.errors > 3 Then
                                IsAnaOutsConnected = False
                            End If
                        End If
                    Else
                        value = -32768
                    End If

                    pBuffers.AddValueToBuffer(40 + i, value)

                    ' LastValue feeds Keep_Last during ventilation and is the fallback after a
                    ' failed send.
                    AnaOut.LastValue = value
                    pMeasureBlocks(40 + i) = AnaOut
                End If

                AnaOut = Nothing
                b = Nothing
            End If
        Next

        pCom.AnaOuts_Settings(0, CByte(AnaOut_LedsOn And &HFFUI), CByte(AnaOut_LedsBlink And &HFFUI), CByte(AnaOut_LedsOn >> 8 And &HFFUI), CByte(AnaOut_LedsBlink >> 8 And &HFFUI), False, Nothing)
    End Sub

    ''' <summary>
    ''' Reads each analogue input's 24-bit raw µV value into block 99 + i, and its scaled value,
    ''' from AnaInBlock.getValue, into block 107 + i. Without a reply, both blocks are recomputed
    ''' from the last raw value, with one more error each, until 7 errors are reached. After that,
    ''' both get -32768 until a reply arrives.
    ''' </summary>
    Friend Sub updateAnaIn()
        Dim res As Byte()
        Dim value As Single

        For i As Integer = 0 To 7
            If Not pMeasureBlocks(107 + i) Is Nothing Then
                Dim AnaIn As AnaInBlock = pMeasureBlocks(107 + i)
                Dim AnaInV As AnaInBlock = pMeasureBlocks(99 + i)

                AnaIn.updated = True
                AnaInV.updated = True

                If clsComAnaIns.bolAnaInsConnected Then
                    res = pAnaInsCom.getResult_uV(CByte(i))
                Else
                    res = Nothing
                End If

                If Not res Is Nothing Then
                    ' The three bytes come least significant first, in offset binary. Subtracting
                    ' 2^23 centres them, so 00 00 80 reads 0 and 00 00 00 reads −8388608.
                    value = res(1) + res(2) * 256 + res(3) * (256 * 256)
                    value -= (2 ^ 23) ' - &H800000
                    AnaIn.errors = 0
                    AnaInV.errors = 0
                Else
                    If AnaIn.errors < 7 Then
                        AnaIn.errors += 1
                        AnaInV.errors += 1
                        ' The scaled block is recomputed from the repeated raw value rather than
                        ' repeated itself.
                        value = pBuffers.getLastValue(99 + i)
                    Else
                        pBuffers.AddValueToBuffer(99 + i, -32768)
                        pBuffers.AddValueToBuffer(107 + i, -32768)
                        Continue For
                    End If
                End If

                pBuffers.AddValueToBuffer(99 + i, CInt(value))

                pBuffers.AddValueToBuffer(107 + i, AnaIn.getValue(CInt(value)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the eight digital inputs, sets the eight outputs from the signal each one is assigned,
    ''' and tracks input edges. A failed read leaves the input state unchanged, so no edges are
    ''' seen. Failed reads and writes add to DigitIOsConnError, and a successful write resets it.
    ''' </summary>
    Private Sub updateDigtIOs()
        If Not IsDigitIOsConnected Then Return
        Dim res() As Byte

        res = pCom.GSS_ReadMemory(clsCom.TRANSMISSION_ROUTE.CS1_CT_DIO, 1, clsCom.DryerMemoType.TNTC0, True, Nothing)
        If Not res Is Nothing Then
            DigitInputsState = res(1)
        Else
            DigitIOsConnError += 1
        End If

        Dim output As Byte = 1
        Dim switch As Boolean

        For i As Integer = 0 To 7
            ' switch starts False on each pass, so an unassigned signal, or a Trigger value
            ' between the two thresholds, turns the output off.
            output = 1
            switch = False

            Select Case GlobalVariables.arrDigitOutputs(i).IOSignal
                Case clsDigitIO.DigIOSignals.Photon_ready
                    switch = GlobalVariables.Flag_PhotonReady

                Case clsDigitIO.DigIOSignals.Leakage_Test_Passed
                    switch = GlobalVariables.Flag_LeakageTestPassed
                Case clsDigitIO.DigIOSignals.Measurements
                    switch = GlobalVariables.ModePhase = Constans.Mode_Phase.Measurements
                Case clsDigitIO.DigIOSignals.Ventilation
                    switch = GlobalVariables.ModePhase = Constans.Mode_Phase.Zeroing
                Case clsDigitIO.DigIOSignals.Zeroing_required
                    switch = (GlobalVariables.OtherErrors(9) Or GlobalVariables.OtherErrors(8)) And GlobalVariables.ModePhase = Constans.Mode_Phase.Measurements
                Case clsDigitIO.DigIOSignals.Flow2low
                    switch = GlobalVariables.OtherErrors(7) Or GlobalVariables.OtherErrors(12) Or GlobalVariables.OtherErrors(13)
                Case clsDigitIO.DigIOSignals.Error_
                    ' The error output is on while OtherErrors(0) is clear.
                    switch = Not GlobalVariables.OtherErrors(0)
                Case clsDigitIO.DigIOSignals.Trigger
                    ' A Trigger output compares the source block's average with two thresholds. At
                    ' or above V2 it is on for polarity 0; at or below V1 it is on for polarity 1.
                    ' Example: V1 100, V2 200 and polarity 0 give on at 250 and off at 150 or 50.
                    Dim tmp As Integer = arrDigitOutputs(i).IOTriggerSrc
                    If Not pMeasureBlocks(tmp) Is Nothing Then
                        Dim value As Integer = pBuffers.getLastAvrValue(tmp)

                        If value >= arrDigitOutputs(i).IOTriggerV2 Then
                            switch = arrDigitOutputs(i).IOPolarity = 0
                        ElseIf value <= arrDigitOutputs(i).IOTriggerV1 Then
                            switch = arrDigitOutputs(i).IOPolarity = 1
                        End If
                    End If
            End Select

            ' Output i occupies bits 2i and 2i + 1. Both are cleared, and the lower one is set
            ' when the output is switched on.
            DigitOutputsState = DigitOutputsState And Not (3 * 2 ^ (2 * i))
            If switch Then DigitOutputsState = DigitOutputsState Or (output * 2 ^ (2 * i))

            ' Any change of input i queues its function in DigitInFunc2ToDo. The function becomes
            ' active when the previous state was high with polarity 0, or low with polarity 1, and
            ' inactive otherwise.
            If ((DigitLastInputsState And (2 ^ i)) <> (DigitInputsState And (2 ^ i))) = True Then
                DigitInFunc2ToDo = DigitInFunc2ToDo Or (arrDigitInputs(i).IOFunction)

                If ((DigitLastInputsState And (2 ^ i)) > 0 And arrDigitInputs(i).IOPolarity = 0) Or _
                    ((DigitLastInputsState And (2 ^ i)) = 0 And arrDigitInputs(i).IOPolarity = 1) Then

                    DigitInputsActive = DigitInputsActive Or (arrDigitInputs(i).IOFunction)
                Else
                    DigitInputsActive = DigitInputsActive And Not (arrDigitInputs(i).IOFunction)
                End If
            End If
        Next

        If pCom.GSS_SetMode(clsCom.TRANSMISSION_ROUTE.CS1_CT_DIO, clsCom.DryerMode.PDR_Manual, 0, DigitOutputsState, True, Nothing) Then
            DigitIOsConnError = 0
        Else
            DigitIOsConnError += 1
        End If

        ' Saved after the loop, so the next call compares against this call's inputs.
        DigitLastInputsState = DigitInputsState
    End Sub

    ''' <summary>
    ''' Simulates module records for test mode. For each block 0–30 with an address other than 255,
    ''' it picks a value from sine waves driven by intAngelCount, fixed steps, or scripted
    ''' sequences, some of which reuse the block's address field as a counter. It encodes the value
    ''' like a real record into results from offset 20. It also writes a sawtooth from
    ''' SecondsCounter straight into blocks 99–106.
    ''' </summary>
    Friend Sub updateResults_TEST()
        Dim buf_value As Single
        Dim tmp_block As Integer
        Dim tmp_value As Integer
        Dim sStr As String = ""

        tmp_value = 0
        Dim i As Integer = 20

        For ii As Integer = 0 To 30

            If pMeasureBlocks(ii) Is Nothing Then
                Continue For
            End If
            If pMeasureBlocks(ii).address = 255 Then
                Continue For
            End If

            Select Case ii
                Case 0
                    Dim part0 As Single = Math.Sin(((Math.PI * (intAngelCount ^ 2)) * pMeasureBlocks(ii).address / 180))
                    buf_value = (part0 + 1) * 10.46
                Case 1
                    Dim part0 As Single = Math.Sin(((Math.PI * (intAngelCount) * pMeasureBlocks(ii).address) / 180))
                    buf_value = (part0 + 1) * 3.46
                Case 2
                    Dim part0 As Single = Math.Sin(((Math.PI * (intAngelCount) * pMeasureBlocks(ii).address) / 180))
                    buf_value = (part0 + 1) * 2.46
                Case 6 'SO2
                    ' Block 6 reports a failure while its address is above 200, and an address
                    ' above 240 is reset to 0.
                    If pMeasureBlocks(ii).address > 200 Then
                        buf_value = -32768
                        pMeasureBlocks(ii).errors = 6
                        If pMeasureBlocks(ii).address > 240 Then pMeasureBlocks(ii).address = 0
                    Else
                        pMeasureBlocks(ii).errors = 0
                        buf_value = 2
                    End If
                Case 7
                    ' Block 7 steps its address to cycle through 100, 25 and 0, with two passes
                    ' per level, restarting at address 6.
                    If pMeasureBlocks(ii).address < 2 Then
                        buf_value = 100
                    ElseIf pMeasureBlocks(ii).address < 4 Then
                        buf_value = 25
                    ElseIf pMeasureBlocks(ii).address < 6 Then
                        buf_value = 0
                    Else
                        buf_value = 100
                        pMeasureBlocks(ii).address = 0
                    End If
                    pMeasureBlocks(ii).address += 1
                Case 11
                    buf_value = pMeasureBlocks(ii).address
                    If pMeasureBlocks(ii).updated = True Then
                        pMeasureBlocks(ii).address += 1
                    Else
                        pMeasureBlocks(ii).address -= 1
                    End If
                    If pMeasureBlocks(ii).address > 50 Then
                        pMeasureBlocks(ii).updated = False
                        pMeasureBlocks(ii).address = 50
                    End If
                    If pMeasureBlocks(ii).address < 0 Then
                        pMeasureBlocks(ii).updated = True
                        pMeasureBlocks(ii).address = 0
                    End If
                Case 14
                    pMeasureBlocks(ii).errors = 0

                Case 17
                    pMeasureBlocks(ii).errors = 0
                Case 30
                    pMeasureBlocks(ii).errors = 0
                    If test < 20 Then
                        If test Mod 2 = 0 Then
                            buf_value = 25
                        Else
                            buf_value = 26
                        End If
                    ElseIf test < 30 Then
                        buf_value = 100 + (test * 10)
                    ElseIf test < 35 Then
                        buf_value = -32768
                        pMeasureBlocks(ii).errors = 6
                    ElseIf test < 45 Then
                        buf_value = 390 - ((test - 15) * 10)
                    ElseIf test < 50 Then
                        test = 0
                    End If

                    test += 1

                Case Else

                    Dim part0 As Single = Math.Sin(((Math.PI * intAngelCount * pMeasureBlocks(ii).address * 0.05) / 180))
                    buf_value = (part0 + 1) * 100

            End Select


            ' During zeroing, and for the next five records after it, 0 is written instead of the
            ' simulated value. intZeroingCount counts records across all blocks, not passes.
            If bolZeroing = True Then
                tmp_value = 0
                intZeroingCount = 0
            ElseIf intZeroingCount < 5 Then
                tmp_value = 0
                intZeroingCount += 1
            ElseIf buf_value = -32768 Then
                tmp_value = CType(buf_value, Integer)
            Else
                tmp_value = CType(buf_value * (10 ^ pMeasureBlocks(ii).baseUnit.DP), Integer)
            End If
            ' The encoding matches what updateResults decodes: value × 10^DP plus 32768, with the
            ' low and high bytes at offsets 3 and 4 and DP + 1 at offset 5. A -32768 failure
            ' becomes raw 0.
            tmp_value += 32768

            If results Is Nothing Then Continue For
            results(i) = pMeasureBlocks(ii).address
            results(i + 2) = pMeasureBlocks(ii).SensorCode
            results(i + 5) = pMeasureBlocks(ii).baseUnit.DP + 1
            results(i + 6) = pMeasureBlocks(ii).baseUnit.PhotonCode
            results(i + 3) = CType(tmp_value And &HFF, Byte)
            results(i + 4) = CType(tmp_value >> 8, Byte)

            i += 10
        Next
        For ii As Integer = 0 To 7
            If pMeasureBlocks(99 + ii) Is Nothing Then Continue For

            tmp_value = (((ii + 1) * SecondsCounter) + (ii * 2)) Mod ((99 + ii) / 3)
            pMeasureBlocks(99 + ii).updated = True
            tmp_value *= 100
            pBuffers.AddValueToBuffer((99 + ii), tmp_value)
        Next
        intAngelCount += 1
        If intAngelCount = -1 Then intAngelCount = 0
    End Sub

    ''' <summary>
    ''' True while the current work mode's phase is zeroing; an unlisted work mode counts as not
    ''' ventilating. updateAnaOuts uses it to apply each output's ventilation behaviour.
    ''' </summary>
    Private Function isVentilation() As Boolean
        Select Case GlobalVariables.WorkMode
            Case Constans.Work_Mode.Continous
                Return GlobalVariables.ContinousPhase = Constans.Continous.Zeroing
            Case Constans.Work_Mode.Cyclic
                Return GlobalVariables.CyclicPhase = Constans.Cyclic.Zeroing
            Case Constans.Work_Mode.DelayedCyclic
                Return GlobalVariables.DelayedCyclicPhase = Constans.DelayedCyclic.Zeroing
            Case Constans.Work_Mode.XL
                Return GlobalVariables.XLPhase = Constans.XLMeasurement.Zeroing
            Case Constans.Work_Mode._3XL
                Return GlobalVariables._3XLPhase = Constans._3XLMeasurement.Zeroing
            Case Constans.Work_Mode.TimeTable
                Return GlobalVariables.TimeTablePhase = Constans.TimeTableMeasurements.Zeroing
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Reads the PVH measurement registers in four requests, at offsets 0, 4, 8 and 12. Each reply
    ''' carries two 16-bit values, least significant byte first, in bytes 1–4. The raw values still
    ''' carry the +32768 offset, which updateGSSBlocks removes. A missing reply leaves the previous
    ''' values in PVHData.
    ''' </summary>
    Public Sub GetPVHResults(ByVal state As Object)
        If Not IsPVHModul Then Exit Sub
        Dim res() As Byte

        res = pCom.GSS_ReadMemory(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, 0, clsCom.DryerMemoType.TNTC0, True, Nothing)
        If Not res Is Nothing Then
            Dim fTemp As Object = res(1) + res(2) * 256

            If fTemp <= -32768 Then fTemp = -32768
            PVHData.Pdiff = fTemp
            PVHData.TGas = res(3) + res(4) * 256
        End If

        res = pCom.GSS_ReadMemory(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, 4, clsCom.DryerMemoType.TNTC0, True, Nothing)
        If Not res Is Nothing Then
            PVHData.THose = res(1) + res(2) * 256
            PVHData.TComp = res(3) + res(4) * 256
        End If

        res = pCom.GSS_ReadMemory(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, 8, clsCom.DryerMemoType.TNTC0, True, Nothing)
        If Not res Is Nothing Then
            PVHData.TAmb = res(1) + res(2) * 256
            PVHData.TFilter = res(3) + res(4) * 256
        End If

        res = pCom.GSS_ReadMemory(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, 12, clsCom.DryerMemoType.TNTC0, True, Nothing)
        If Not res Is Nothing Then
            PVHData.O2Parox = res(1) + res(2) * 256
        End If
    End Sub

    ''' <summary>
    ''' Writes one Result row from the latest values of blocks 0–23 and 115. The row is tagged with
    ''' the session and, in the cyclic modes, the current cycle number. Matching analogue input and
    ''' output rows are added, and the session's count is updated. Nothing is stored when no session
    ''' is open, recording is paused or another call is still storing.
    ''' </summary>
    Public Sub StoreResultsInDB(ByVal state As Object)
        If session_1ID = 0 Or bolStoringResults Then Exit Sub
        If RecPause Then Exit Sub

        Dim sSql As String = ""
        Dim sSql_param As String = ""
        Dim sSql_values As String = ""
        Dim sSql2_values As String = ""

        bolStoringResults = True

        Try
            Select Case WorkMode
                ' Continuous and XL rows carry no cycle number. The cyclic, delayed cyclic, 3XL
                ' and timetable modes each add their own counter as R_CYCLE_NUMBER.
                Case Constans.Work_Mode.Continous, Constans.Work_Mode.XL
                    sSql = "INSERT INTO Result (R_SESSION_2,R_SESSION_1"

                    sSql_values = "VALUES(" & "0," & _
                                session_1ID

                Case Constans.Work_Mode.Cyclic
                    sSql = "INSERT INTO Result (R_SESSION_2,R_SESSION_1,R_CYCLE_NUMBER"

                    sSql_values = "VALUES(" & "0," & _
                                session_1ID & "," & _
                                CyclicCycleNumber.ToString

                Case Constans.Work_Mode.DelayedCyclic
                    sSql = "INSERT INTO Result (R_SESSION_2,R_SESSION_1,R_CYCLE_NUMBER"

                    sSql_values = "VALUES(" & "0," & _
                                session_1ID & "," & _
                                DCyclicCycleNumber.ToString

                Case Constans.Work_Mode._3XL
                    sSql = "INSERT INTO Result (R_SESSION_2,R_SESSION_1,R_CYCLE_NUMBER"

                    sSql_values = "VALUES(" & "0," & _
                                session_1ID & "," & _
                                _3XLCounter.ToString

                Case Constans.Work_Mode.TimeTable
                    sSql = "INSERT INTO Result (R_SESSION_2,R_SESSION_1,R_CYCLE_NUMBER"

                    sSql_values = "VALUES(" & "0," & _
                                session_1ID & "," & _
                                TimeTableCycleNumber.ToString

                Case Else
                    sSql = "INSERT INTO Result (R_SESSION_2,R_SESSION_1"

                    sSql_values = "VALUES(" & "0," & _
                                session_1ID

            End Select

            ' Column names follow the block number, as R_<n>_VALUE, and only existing blocks get a
            ' column. The column list and the value list are built in the same loop, so they stay
            ' aligned.
            For i As Integer = 0 To 23
                If pMeasureBlocks(i) Is Nothing Then
                    Continue For
                End If
                sSql = sSql & ",R_" & i.ToString & "_VALUE"

                sSql_values = sSql_values & ", " & _
                              pBuffers.getLastValue(i).ToString
            Next

            If Not pMeasureBlocks(115) Is Nothing Then
                sSql = sSql & ",R_" & 115.ToString & "_VALUE"

                sSql_values = sSql_values & ", " & _
                              pBuffers.getLastValue(115).ToString
            End If

            sSql = sSql & ")" & _
                          sSql_values & ")"

            clsDataBase.mExecuteQuery(sSql)

            ' The new row's ID is read back as MAX(R_ID) and used as the key of the analogue rows
            ' below.
            sSql_values = clsDataBase.mGetFieldBySQL("SELECT MAX(R_ID) as R_ID FROM Result", "R_ID")

            Session1Duration = Date.Now.Subtract(Session1Start)

            If clsComAnaIns.bolAnaInsConnected Then
                sSql_param = "AIR_RES_ID"
                sSql2_values = sSql_values

                For i As Integer = 0 To 7
                    If pMeasureBlocks(99 + i) Is Nothing Then
                        Continue For
                    End If
                    sSql_param = sSql_param & ",AIR_" & i.ToString & "_VALUE"

                    sSql2_values = sSql2_values & "," & _
                                   pBuffers.getLastValue(99 + i).ToString
                Next

                If sSql_param.Length > 2 Then clsDataBase.mAddRecord2(clsDataBase.TableName.AnaInResults, sSql_param, sSql2_values)
            End If

            If IsAnaOutsConnected Then
                sSql_param = "AOR_RES_ID"
                sSql2_values = sSql_values

                For i As Integer = 40 To 55
                    If pMeasureBlocks(i) Is Nothing Then
                        Continue For
                    End If
                    sSql_param = sSql_param & ",AOR_" & i.ToString & "_VALUE"

                    ' Analogue outputs store the average of their own block, reached through the
                    ' block's number.
                    sSql2_values = sSql2_values & "," & _
                                   pBuffers.getLastAvrValue(pMeasureBlocks(i).number).ToString
                Next

                If sSql_param.Length > 2 Then clsDataBase.mAddRecord2(clsDataBase.TableName.AnaOutResults, sSql_param, sSql2_values)
            End If

            intResultsCnt += 1

            If session_1ID > 0 Then
                clsDataBase.mExecuteQuery("UPDATE Session SET S_DATETIME=getdate(), S_COUNT=" & intResultsCnt & " WHERE S_ID=" & session_1ID)
            End If

            ' Exit Sub inside the Try still runs the Finally, so the guard flag is cleared on this
            ' path too.
            Exit Sub
        Catch ex As Exception
            Debug.WriteLine("Exception in StoreResultsInDB(): " & ex.Message & vbNewLine & ex.StackTrace)
        Finally
            bolStoringResults = False
        End Try
    End Sub

End Module
