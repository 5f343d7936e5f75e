' Holds up to 120 per-block buffers, each with a raw series and an averaged series, and keeps a
' running session mean for each block. New readings enter through AddValueToBuffer, which stores
' the raw value and updates the session mean. It then appends an averaged value: a warm-up running
' mean that switches to a sliding window once its span reaches the global averaging time. When
' that global time changes, the shared AvrTimeChange event makes refreshAvrBuffers rebuild every
' averaged series from the raw ones. It then recomputes the analog output, analog input and
' derived buffers from the averaged values. Readers fetch single values, the newest tail or
' backward pages of the averaged series, and resetBuffers, clearBuffers and Dispose release the
' storage step by step.
Imports mPhoton_S.modMain


Public Class clsBuffers
    ''' <summary>
    ''' This event is Shared and every instance subscribes refreshAvrBuffers to it in its
    ''' constructor, so one instance raising it makes every live instance rebuild its averages.
    ''' </summary>
    Public Shared Event AvrTimeChange(ByVal newAvrTime As Integer)
    ''' <summary>
    ''' resetBuffers raises this event after the buffers are disposed and the session statistics are
    ''' zeroed.
    ''' </summary>
    Public Shared Event ResetGraph()


    Private intCapacity As Integer
    ''' <summary>
    ''' This is the live session id that the session statistics belong to. When the id changes, the
    ''' statistics are cleared.
    ''' </summary>
    Private intOldSession As Integer

    ''' <summary>
    ''' This is the global averaging time seen at the last AddValueToBuffer call. A mismatch raises
    ''' AvrTimeChange.
    ''' </summary>
    Private intLastAvrTime As Integer
    ''' <summary>
    ''' These arrays hold the session mean, sum and count for each block, sized to match buffers.
    ''' The mean is the sum divided by the count, rounded by the Integer assignment.
    ''' </summary>
    Private arrSesAVR(119) As Integer
    Private arrSesSum(119) As Integer
    Private arrSesCount(119) As Integer

    ''' <summary>
    ''' The array is indexed by block number, with the same numbering as measureBlocks. A slot
    ''' holding Nothing means the block has no buffer, and most methods skip it.
    ''' </summary>
    Public buffers(119) As Buffer
    Public measureBlocks() As measurementBlock
    ''' <summary>
    ''' Holds the largest averaging span reached during warm-up. It starts at 2, grows by 2 per
    ''' sample and stops at the global averaging time.
    ''' </summary>
    Public intAvrTimeNow As Integer = 2
    ''' <summary>
    ''' While this is true, every valid sample restarts averaging, so the averaged series follows
    ''' the raw values.
    ''' </summary>
    Public bolSensorsZeroed As Boolean

    ''' <summary>
    ''' These calculation parameters are set by SetParameters and passed to the derived-value
    ''' calculations in refreshDependsBuffers.
    ''' </summary>
    Private bO2Level As Byte
    Private bFuel_CO2Max As Single
    Private bNOinNOx As Byte
    Private bFuel_Alpha As Single
    Private bFuel_A1 As Single
    Private bFuel_B As Single

    ''' <summary>
    ''' Registers the AvrTimeChange handler, so Dispose must be called to detach it. The blocks
    ''' array is kept by reference and uses the same index numbers as buffers.
    ''' </summary>
    Public Sub New(ByVal capacity_ As Integer, ByVal blocks_() As measurementBlock)
        Me.intCapacity = capacity_
        Me.measureBlocks = blocks_
        AddHandler AvrTimeChange, AddressOf refreshAvrBuffers

        'inicjalizacja parametrow obliczen
        SetParameters()
    End Sub

#Region "Metody"
    ' tworzenie buffora
    Public Sub CreateBuffer(ByVal blockNo As Integer, Optional ByVal oneBuffer As Boolean = False)
        ' Replaces any buffer already in this slot. It also records the current global averaging
        ' time as seen, so creating a buffer does not trigger a rebuild, and restarts
        ' intAvrTimeNow at 2.
        buffers(blockNo) = New Buffer(Me.intCapacity, oneBuffer)
        Me.intLastAvrTime = GlobalVariables.AVRtime
        intAvrTimeNow = 2
    End Sub

    ' Zwalnianie
    Public Sub Dispose()
        ' After this call the buffers and session arrays are Nothing, so the instance cannot be
        ' used. Removing the handler stops the shared event from keeping this instance alive.
        clearBuffers()
        buffers = Nothing
        arrSesAVR = Nothing
        arrSesSum = Nothing
        arrSesCount = Nothing

        RemoveHandler AvrTimeChange, AddressOf refreshAvrBuffers
    End Sub

#Region "Pobieranie danych"

    Public Function getAvrValue(ByVal blockNo As Integer, ByVal index As Integer) As Integer
        ' There are no bounds or null checks here. The caller must pass an existing block and an
        ' index below getSize_AvrValueBuf.
        Return buffers(blockNo).Values_avr(index)
    End Function

    Public Function getValue(ByVal blockNo As Integer, ByVal index As Integer) As Integer
        Return buffers(blockNo).Values(index)
    End Function

    'zwraca ilosc elementow uzywajac property
    Public Function getSize_AvrValueBuf(ByVal blockNo As Integer) As Integer
        ' Unknown block numbers and empty slots report size 0, so callers can loop up to the
        ' returned count without their own checks.
        If (blockNo < 0) Or (blockNo > (buffers.Length - 1)) Then
            Return 0
        Else
            If (buffers(blockNo) Is Nothing) Then
                Return 0
            Else
                Return buffers(blockNo).ValuesCount_avr
            End If
        End If
    End Function

    Public Function getSize_ValueBuf(ByVal blockNo As Integer) As Integer
        If (blockNo < 0) Or (blockNo > (buffers.Length - 1)) Then
            Return 0
        Else
            If (buffers(blockNo) Is Nothing) Then
                Return 0
            Else
                Return buffers(blockNo).ValuesCount
            End If
        End If
    End Function

    Public Function getSessionAVR(ByVal blockNo) As Integer
        ' The index is not checked. A block that never had a value counted returns 0.
        Return arrSesAVR(blockNo)
    End Function

#End Region

#Region "Przeliczanie wartosci"
    Public Sub updateSesionAVR(ByVal blockNo As Integer, ByVal value As Integer)
        ' Session statistics follow the live session. Outside archive viewing, a changed session
        ' id clears all three arrays before this value is counted.
        If (Not GlobalVariables.bolArchiveSession) And (intOldSession <> GlobalVariables.session_1ID) Then
            intOldSession = GlobalVariables.session_1ID
            Array.Clear(arrSesAVR, 0, arrSesAVR.Length)
            Array.Clear(arrSesSum, 0, arrSesSum.Length)
            Array.Clear(arrSesCount, 0, arrSesCount.Length)
        End If

        If (measureBlocks(blockNo) Is Nothing) Then
            Exit Sub
        End If

        ' A value counts only if the block has fewer than 5 errors (any number in test mode) and
        ' is not -32768. For example, a sum of 7 over 2 values gives 3.5, which the Integer
        ' assignment rounds to 4.
        If ((measureBlocks(blockNo).errors < 5) Or (GlobalVariables.TestMode = True)) And (value <> -32768) Then
            arrSesCount(blockNo) += 1
            arrSesSum(blockNo) += value
            arrSesAVR(blockNo) = arrSesSum(blockNo) / arrSesCount(blockNo)
        End If
    End Sub

    Public Sub updateDependAVR()
        Dim value As Integer

        ' Adds every averaged value of each derived buffer, from block 56 on, to its session
        ' statistics, skipping -32768 entries. Each call counts the whole current series, and it
        ' does not apply the session-change reset that updateSesionAVR does.
        For i = 56 To measureBlocks.Length - 1
            'tablica na tunel
            If buffers(i) Is Nothing Then Continue For
            For j = 0 To buffers(i).ValuesCount_avr - 1
                value = buffers(i).Values_avr(j)

                If ((value <> -32768)) Then
                    arrSesCount(i) += 1
                    arrSesSum(i) += value
                    arrSesAVR(i) = arrSesSum(i) / arrSesCount(i)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' W zaleznosci od wartosci kasuje stare wartosci w oknie.
    ''' </summary>
    Public Sub AddValueToBuffer(ByVal blockNo As Integer, ByVal value As Integer)

        ' Unknown or uncreated blocks are ignored without error.
        If (blockNo < 0) Or (blockNo > (buffers.Length - 1)) Then Exit Sub

        If buffers(blockNo) Is Nothing Then
            Exit Sub
        End If

        With buffers(blockNo)
            ' A buffer without a raw series stores the value directly as its averaged value and
            ' counts it for the session, with no averaging.
            If .Values Is Nothing Then
                .AddToValuesAvr(value)
                updateSesionAVR(blockNo, value)
                Exit Sub
            End If

            ' A change of the global averaging time is only noticed here, on the next sample. The
            ' event rebuilds all averaged series before this value is added.
            If (intLastAvrTime <> GlobalVariables.AVRtime) Then
                intLastAvrTime = GlobalVariables.AVRtime
                RaiseEvent AvrTimeChange(GlobalVariables.AVRtime)
            End If

            If (blockNo = 14) Then
                Beep()
            End If

            ' 28.06.2010 - usystematycznienie pracy z AVR_time
            If (value = -32768) Then
                If (blockNo = 0) Then
                    blockNo = 0
                End If
                .AddToValues(value) 'dodaje wartosc -> te dane potem sa filtrowane na wykresach
                .AddToValuesAvr(value) 'dodaje wartosc
                .AvrTime = 2
                .last_Avr = -32768
                .FloatingAVR = True
                Exit Sub
            Else 'odczyt poprawny
                ' The raw value is stored and counted for the session before any averaging
                ' decision is made.
                .AddToValues(value)
                updateSesionAVR(blockNo, value)
                'jesli czas usredniania to 2 -> dodawanie wartosci do avrBuffora
                If (GlobalVariables.AVRtime = 2) Or (.ValuesCount_avr = 0) Or (bolSensorsZeroed = True) Then
                    .AddToValuesAvr(value) 'dodaje wartosc
                    .last_Avr = value
                    intAvrTimeNow = 2
                    .AvrTime = 2
                    .last_zeroing = .ValuesCount_avr - 1
                    .FloatingAVR = True
                    Exit Sub
                End If
            End If

            Dim avrValue As Single = 0
            ' half_Avr is the window length in samples, because AvrTime grows by 2 per sample.
            ' index points to the raw sample that leaves the window, counted back from the value
            ' just added.
            Dim half_Avr As Integer = GlobalVariables.AVRtime / 2
            Dim index As Integer = .ValuesCount - 1 - half_Avr
            Dim prevAvrValue As Single

            ' Warm-up is a running mean over the samples seen so far. For example, last_Avr 10,
            ' AvrTime 2 (half 1) and value 20 give 15 and AvrTime 4. Then value 30 with half 2
            ' gives (15*2+30)/3 = 20. When AvrTime equals the global time, the buffer switches to
            ' the sliding window.
            If .FloatingAVR Then
                half_Avr = .AvrTime / 2

                ' The first valid sample after a reset seeds the average without advancing
                ' AvrTime.
                If (.last_Avr = -32768) Then
                    .last_Avr = value
                    .AddToValuesAvr(value) 'dodaje wartosc
                    Exit Sub
                End If

                avrValue = (.last_Avr * half_Avr + value) / (half_Avr + 1)
                .AvrTime += 2
                If intAvrTimeNow < .AvrTime Then intAvrTimeNow = .AvrTime
                .last_Avr = avrValue
                .AddToValuesAvr(avrValue) 'dodaje wartosc
                If .AvrTime = GlobalVariables.AVRtime Then
                    .FloatingAVR = False
                    intAvrTimeNow = GlobalVariables.AVRtime
                End If
            Else
                ' In the sliding window the mean moves by the new value minus the leaving value,
                ' divided by the window. For example, half_Avr 5, last_Avr 20, value 30 and
                ' leaving value 25 give 20 + 5/5 = 21. A leaving -32768 keeps the previous
                ' last_Bk.
                If intAvrTimeNow < .AvrTime Then intAvrTimeNow = .AvrTime
                If (.Values(index) <> -32768) Then
                    .last_Bk = .Values(index)
                End If
                ' If no valid leaving value has been seen since the last reset, the new value
                ' itself is used, so the average stays the same for this step.
                If (.last_Bk = -32768) Then
                    .last_Bk = value 'aby przy najblizszym usrednianiu wartosc last_BK byla porpawna
                End If
                avrValue = .last_Avr + (value - .last_Bk) / half_Avr

                .last_Avr = avrValue
                .AddToValuesAvr(avrValue) 'dodaje wartosc
            End If
        End With
    End Sub

#End Region


    ''' <summary>
    ''' zwraca ostatnio odeslana list wartosci z backupBuffora
    ''' </summary>
    Public Function getLastAvrBuff(ByVal blockNo As Integer, ByVal length As Integer)
        ' Returns the newest length averaged values, oldest first, or all of them if fewer are
        ' stored. For example, with 10 stored and length 4 it copies indices 6 to 9. A missing
        ' buffer gives Nothing.
        Dim buf As Buffer = buffers(blockNo)
        Dim shift As Integer
        Dim returnBuf() As Integer

        If buf Is Nothing Then Return Nothing
        shift = buf.ValuesCount_avr - length
        If shift < 0 Then
            shift = 0
            length = buf.ValuesCount_avr
        End If

        'alokacja
        ReDim returnBuf(length - 1)

        Array.Copy(buf.Values_avr, shift, returnBuf, 0, length)

        Return returnBuf
    End Function

    Public Function getAvrValues(ByVal blockNo As Integer, ByVal shift As Integer, ByVal length As Integer)
        Dim buf As Buffer
        Dim bufSize As Integer
        Dim firstIndex As Integer
        Dim returnBuf() As Integer


        If (blockNo < 0) Or (blockNo > (buffers.Length - 1)) Then
            Return Nothing
        End If

        buf = buffers(blockNo)
        If buf Is Nothing Then
            Return Nothing
        End If

        bufSize = buf.ValuesCount_avr
        firstIndex = bufSize - 1
        'przygotowanie zmiennych
        If bufSize = 0 Then Return Nothing
        ' An out-of-range page number falls back to the newest page. A length below 1 means the
        ' whole series.
        If (shift < 0) Or (shift > bufSize - 1) Then shift = 0
        If length < 1 Then length = bufSize

        'ustalenie punktu startowego
        firstIndex = firstIndex - shift * length
        Dim lastIndex As Integer = firstIndex - length + 1
        If firstIndex < 0 Then firstIndex = 0
        If lastIndex < 0 Then lastIndex = 0
        length = firstIndex - lastIndex + 1
        'alokacja
        ReDim returnBuf(length - 1)

        Array.Copy(buf.Values_avr, lastIndex, returnBuf, 0, length)

        'ostatecznie
        Return returnBuf
    End Function

    Public Function getLastAvrValue(ByVal blockNo As Integer) As Integer
        Dim buf As Buffer

        ' Unknown or missing buffers return 0, the same as a stored 0.
        If (blockNo < 0) Or (blockNo > (buffers.Length - 1)) Then
            Return 0
        Else
            If (buffers(blockNo) Is Nothing) Then
                Return 0
            End If

            buf = buffers(blockNo)
            Return buf.Last_AvrValue
        End If
    End Function

    Public Function getLastValue(ByVal blockNo As Integer) As Integer
        Dim buf As Buffer

        If (blockNo < 0) Or (blockNo > (buffers.Length - 1)) Then
            Return 0
        Else
            If (buffers(blockNo) Is Nothing) Then
                Return 0
            End If

            buf = buffers(blockNo)
            Return buf.Last_Value
        End If
    End Function

#Region "Czyszczenie buforow"
    ''' <summary>
    ''' Usrednianie bufora po zmianie czasu usredniania
    ''' </summary>
    ''' <param name="newAvrTime"></param>
    ''' <remarks></remarks>
    Public Sub refreshAvrBuffers(ByVal newAvrTime As Integer)
        Dim buf As Buffer
        Dim i As Integer
        Dim j As Integer
        Dim avrValue As Single
        Dim halfAVR, oldIndex As Integer
        Dim rawValue As Integer

        ' The lock on the buffers array is held for the whole rebuild, including the dependent
        ' recalculation.
        SyncLock buffers
            ' With an averaging time of 2, the averaged series is simply a copy of the raw series.
            If GlobalVariables.AVRtime = 2 Then
                For Each buf In buffers
                    If buf Is Nothing Then Continue For
                    If buf.Values Is Nothing Then Continue For
                    For i = 0 To buf.ValuesCount_avr - 1
                        buf.Values_avr(i) = buf.Values(i)
                    Next
                    intAvrTimeNow = GlobalVariables.AVRtime
                Next
            Else
                Dim lastAvrBuf As Integer
                halfAVR = GlobalVariables.AVRtime / 2
                intAvrTimeNow = 2
                ' Otherwise each buffer is replayed from its first sample using the same warm-up
                ' and sliding rules as AddValueToBuffer. Warm-up restarts at index 0, at
                ' last_zeroing and after every -32768.
                For Each buf In buffers
                    If buf Is Nothing Then Continue For
                    If buf.Values Is Nothing Then Continue For
                    lastAvrBuf = 0
                    avrValue = 0

                    ' Clearing last_Bk and last_Avr makes the replay start with no history.
                    buf.last_Bk = -32768
                    buf.last_Avr = -32768

                    For j = 0 To buf.ValuesCount_avr - 1
                        rawValue = buf.Values(j)

                        'trzy swiete reguly dla dreczenia
                        If (rawValue = -32768) Then
                            buf.Values_avr(j) = rawValue 'dodaje wartosc
                            buf.last_Avr = -32768
                            buf.FloatingAVR = True
                            buf.AvrTime = 2
                        ElseIf (j = 0) Or (j = buf.last_zeroing) Then
                            buf.Values_avr(j) = rawValue 'dodaje wartosc
                            buf.last_Avr = rawValue
                            buf.FloatingAVR = True
                            buf.AvrTime = 2
                        ElseIf (buf.FloatingAVR = True) Then
                            halfAVR = buf.AvrTime / 2

                            If (buf.last_Avr = -32768) Then
                                buf.last_Avr = rawValue
                                buf.Values_avr(j) = rawValue
                                ' Jumps to the next sample and leaves AvrTime unchanged, matching
                                ' the seed step in AddValueToBuffer.
                                GoTo SkipButKeepAVR
                            End If

                            avrValue = (buf.last_Avr * halfAVR + rawValue) / (halfAVR + 1)
                            buf.AvrTime += 2
                            If intAvrTimeNow < buf.AvrTime Then intAvrTimeNow = buf.AvrTime
                            buf.last_Avr = avrValue
                            buf.Values_avr(j) = avrValue

                            ' When warm-up reaches the global time, halfAVR is reset to the full
                            ' window for the sliding steps that follow. The value carries into the
                            ' next buffer, which restarts warm-up at index 0 anyway.
                            If buf.AvrTime = GlobalVariables.AVRtime Then
                                buf.FloatingAVR = False
                                halfAVR = GlobalVariables.AVRtime / 2
                            End If
                        Else
                            ' oldIndex is the raw sample leaving the window, halfAVR samples back.
                            oldIndex = j - halfAVR

                            If (buf.Values(oldIndex) <> -32768) Then
                                buf.last_Bk = buf.Values(oldIndex)
                            End If
                            If (buf.last_Bk = -32768) Then
                                buf.last_Bk = rawValue 'aby przy najblizszym usrednianiu wartosc last_BK byla porpawna
                            End If

                            avrValue = buf.last_Avr + (rawValue - buf.last_Bk) / halfAVR
                            buf.last_Avr = avrValue
                            buf.Values_avr(j) = avrValue
                        End If
SkipButKeepAVR:
                    Next

                    ' At the end, intAvrTimeNow is at least as large as every buffer's final
                    ' AvrTime.
                    If intAvrTimeNow < buf.AvrTime Then intAvrTimeNow = buf.AvrTime
                Next

            End If  ' else avrTime <> 2

            ' Derived buffers are recomputed from the rebuilt averages while the same lock is
            ' held.
            refreshDependsBuffers()
        End SyncLock
    End Sub

    Friend Sub refreshDependsBuffers()
        ' Analog outputs and inputs are refreshed first, then the derived buffers below.
        refreshAnaOutsBuffers()
        refreshAnaInsBuffers()

        Dim intCO2Value, intO2Value As Integer

        ' The order matters. 57, 98 and 93 come first because later cases read them, each mass
        ' buffer comes before the buffer that reads it, and 89 and 90 come before 91 and 92.
        ' Indices with no case below (56, 79 to 84, 94, 96, 97) are visited but left unchanged.
        Dim chgBuffers() As Integer = {57, 98, 93, 56, 58, 59, 60, 61, 62, 63, 64, _
                                       65, 66, 67, 68, 69, 70, 71, 72, 73, 74, _
                                       75, 76, 77, 78, 79, 80, 81, 82, 83, 84, _
                                       85, 86, 87, 88, 89, 90, 91, 92, 94, 95, _
                                        96, 97, 116, 117, 118}

        'aktualizacja bufferow zaleznych (przeliczanych)
        For Each index As Integer In chgBuffers
            If buffers(index) Is Nothing Then Continue For
            ' Each derived series is rewritten over its own length, so the source buffers it reads
            ' must be at least as long.
            For i = 0 To buffers(index).ValuesCount_avr - 1
                Select Case index
                    Case 57
                        'NOx=NO2+NO (VDA)
                        buffers(57).Values_avr(i) = calculate_NOx(Me, i, bNOinNOx)

                    Case 98
                        'wysterowanie CO2 w zaleznosci ktory termopar jest wlaczony auto/manualny
                        If measureBlocks(1) IsNot Nothing Then
                            buffers(98).Values_avr(i) = calculate_CO2(buffers(1).Values_avr(i), 0, measureBlocks)
                        Else
                            buffers(98).Values_avr(i) = calculate_CO2(0, buffers(0).Values_avr(i), measureBlocks)
                        End If

                    Case 93
                        ' If a source buffer for 93 is missing, -32768 is passed in its place.
                        intCO2Value = -32768
                        intO2Value = -32768
                        If buffers(98) IsNot Nothing Then
                            intCO2Value = buffers(98).Values_avr(i)
                        End If
                        If buffers(0) IsNot Nothing Then
                            intO2Value = buffers(0).Values_avr(i)
                        End If

                        buffers(93).Values_avr(i) = calculate_Lambda(intCO2Value, intO2Value, bFuel_CO2Max, measureBlocks)

                    Case 58
                        ' Each gas gets three derived series: one from calculate_Mas with a
                        ' per-gas factor, one from that result and bO2Level, and one from the
                        ' source reading and buffer 93.
                        buffers(58).Values_avr(i) = calculate_Mas(5, buffers(5).Values_avr(i), 1.25, measureBlocks(58).baseUnit.DP, measureBlocks, 255)

                    Case 59
                        buffers(59).Values_avr(i) = calculate_Rel_mg(buffers(58).Values_avr(i), bO2Level, Me)

                    Case 60
                        buffers(60).Values_avr(i) = calculate_Rel_ppm(5, buffers(5).Values_avr(i), buffers(93).Values_avr(i), measureBlocks)

                    Case 61
                        buffers(61).Values_avr(i) = calculate_Mas(6, buffers(6).Values_avr(i), 1.34, measureBlocks(61).baseUnit.DP, measureBlocks, 255)

                    Case 62
                        buffers(62).Values_avr(i) = calculate_Rel_mg(buffers(61).Values_avr(i), bO2Level, Me)

                    Case 63
                        buffers(63).Values_avr(i) = calculate_Rel_ppm(6, buffers(6).Values_avr(i), buffers(93).Values_avr(i), measureBlocks)

                    Case 64
                        buffers(64).Values_avr(i) = calculate_Mas(10, buffers(10).Values_avr(i), 2.056, measureBlocks(64).baseUnit.DP, measureBlocks, 255)

                    Case 65
                        buffers(65).Values_avr(i) = calculate_Rel_mg(buffers(64).Values_avr(i), bO2Level, Me)

                    Case 66
                        buffers(66).Values_avr(i) = calculate_Rel_ppm(10, buffers(10).Values_avr(i), buffers(93).Values_avr(i), measureBlocks)

                    Case 67
                        buffers(67).Values_avr(i) = calculate_Mas(7, buffers(7).Values_avr(i), 2.86, measureBlocks(67).baseUnit.DP, measureBlocks, 255)

                    Case 68
                        buffers(68).Values_avr(i) = calculate_Rel_mg(buffers(67).Values_avr(i), bO2Level, Me)

                    Case 69
                        buffers(69).Values_avr(i) = calculate_Rel_ppm(7, buffers(7).Values_avr(i), buffers(93).Values_avr(i), measureBlocks)

                    Case 70
                        buffers(70).Values_avr(i) = calculate_Mas(8, buffers(8).Values_avr(i), 1.521, measureBlocks(70).baseUnit.DP, measureBlocks, 255)

                    Case 71
                        buffers(71).Values_avr(i) = calculate_Rel_mg(buffers(70).Values_avr(i), bO2Level, Me)

                    Case 72
                        buffers(72).Values_avr(i) = calculate_Rel_ppm(8, buffers(8).Values_avr(i), buffers(93).Values_avr(i), measureBlocks)

                    Case 73
                        buffers(73).Values_avr(i) = calculate_Mas(9, buffers(9).Values_avr(i), 0.09, measureBlocks(73).baseUnit.DP, measureBlocks, 255)

                    Case 74
                        buffers(74).Values_avr(i) = calculate_Rel_mg(buffers(73).Values_avr(i), bO2Level, Me)

                    Case 75
                        buffers(75).Values_avr(i) = calculate_Rel_ppm(9, buffers(9).Values_avr(i), buffers(93).Values_avr(i), measureBlocks)

                    Case 76
                        buffers(76).Values_avr(i) = calculate_Mas(11, buffers(11).Values_avr(i), 2.056, measureBlocks(76).baseUnit.DP, measureBlocks, 255)

                    Case 77
                        buffers(77).Values_avr(i) = calculate_Rel_mg(buffers(76).Values_avr(i), bO2Level, Me)

                    Case 78
                        buffers(78).Values_avr(i) = calculate_Rel_ppm(11, buffers(11).Values_avr(i), buffers(93).Values_avr(i), measureBlocks)

                    Case 85
                        buffers(85).Values_avr(i) = calculate_Mas(57, buffers(57).Values_avr(i), 2.056, measureBlocks(85).baseUnit.DP, measureBlocks, 255)

                    Case 86
                        buffers(86).Values_avr(i) = calculate_Rel_mg(buffers(85).Values_avr(i), bO2Level, Me)

                    Case 87
                        buffers(87).Values_avr(i) = calculate_Rel_ppm(57, buffers(57).Values_avr(i), buffers(93).Values_avr(i), measureBlocks)

                    Case 88
                        buffers(88).Values_avr(i) = calculate_Flow(buffers(17).Values_avr(i), buffers(14).Values_avr(i), measureBlocks, buffers(15).Values_avr(i))

                    Case 89
                        buffers(89).Values_avr(i) = calculate_SL(buffers(17).Values_avr(i), buffers(16).Values_avr(i), buffers(98).Values_avr(i), bFuel_A1, bFuel_B, measureBlocks)

                    Case 90
                        buffers(90).Values_avr(i) = calculate_SCO(buffers(5).Values_avr(i), buffers(98).Values_avr(i), bFuel_Alpha, measureBlocks)

                    Case 91
                        buffers(91).Values_avr(i) = calculate_ETA(buffers(89).Values_avr(i), measureBlocks)

                    Case 92
                        buffers(92).Values_avr(i) = calculate_ETA1(buffers(91).Values_avr(i), buffers(90).Values_avr(i), measureBlocks)

                    Case 95
                        buffers(95).Values_avr(i) = calculate_ToxicIndex(buffers(5).Values_avr(i), buffers(98).Values_avr(i), measureBlocks)

                    Case 116
                        buffers(116).Values_avr(i) = calculate_Mas(115, buffers(115).Values_avr(i), 2.86, measureBlocks(116).baseUnit.DP, measureBlocks, 255)

                    Case 117
                        buffers(117).Values_avr(i) = calculate_Rel_mg(buffers(116).Values_avr(i), bO2Level, Me)

                    Case 118
                        buffers(118).Values_avr(i) = calculate_Rel_ppm(115, buffers(115).Values_avr(i), buffers(93).Values_avr(i), measureBlocks)
                End Select
            Next
        Next
    End Sub

    Friend Sub refreshAnaOutsBuffers()
        Const ANAOUT_START_INDEX As Integer = 40
        Dim outBuf, inBuf As Buffer
        Dim block As AnaOutsBlock
        Dim value As Integer
        ' Buffers 40 to 55 read the source buffer named by their block's SourceIndex. The source
        ' value is mapped to 0..1000 of the block's range and clamped, and a Range of 0 gives 0.
        For i = 0 To 15
            outBuf = buffers(ANAOUT_START_INDEX + i)
            If outBuf Is Nothing Then Continue For
            block = measureBlocks(ANAOUT_START_INDEX + i)
            inBuf = buffers(block.SourceIndex)
            If inBuf Is Nothing Then Continue For
            For j = 0 To inBuf.ValuesCount_avr - 1
                If block.Range = 0 Then
                    value = 0
                Else
                    value = (inBuf.Values_avr(j) - block.RangeMin) / block.Range * 1000
                End If
                If value > 1000 Then
                    value = 1000
                ElseIf value < 0 Then
                    value = 0
                End If

                ' Outputs 0 to 7 scale to 0..20000 (RangeType 0) or 4000..20000 (RangeType 1), and
                ' the others scale to 0..10000 or 0..5000. For example, RangeMin 0, Range 200 and
                ' source 50 give 250, then 8000 for RangeType 1 on an output below 8. Other
                ' RangeType values stay at 0..1000.
                If i < 8 Then
                    If block.RangeType = 0 Then
                        value = value * 20
                    ElseIf block.RangeType = 1 Then
                        value = value * 16 + 4000
                    End If
                Else
                    If block.RangeType = 0 Then
                        value = value * 10
                    ElseIf block.RangeType = 1 Then
                        value = value * 5
                    End If
                End If
                outBuf.Values_avr(j) = value
            Next
        Next
    End Sub

    Friend Sub refreshAnaInsBuffers()
        Const ANAIN_INDEX_START As Integer = 99
        Const ANAINBLOCK_INDEX_START As Integer = 107
        ' Buffers 99 to 106 are converted through the AnaInBlock getValue of blocks 107 to 114 and
        ' written into buffers 107 to 114. Those buffers must exist whenever the matching input
        ' buffer does.
        For i = 0 To 7
            If (buffers(ANAIN_INDEX_START + i) Is Nothing) Then Continue For
            If (measureBlocks(ANAINBLOCK_INDEX_START + i) Is Nothing) Then Continue For
            With CType(measureBlocks(ANAINBLOCK_INDEX_START + i), AnaInBlock)
                For j = 0 To buffers(ANAIN_INDEX_START + i).ValuesCount_avr - 1
                    buffers(ANAINBLOCK_INDEX_START + i).Values_avr(j) = .getValue(buffers(ANAIN_INDEX_START + i).Values_avr(j))
                Next
            End With
        Next
    End Sub

    ''' <summary>
    ''' Uzupelnia bufory danymi awaryjnymi.
    ''' </summary>
    Public Sub fillBuffers()
        For i = 0 To buffers.Length - 1
            If (buffers(i) Is Nothing) Then Continue For

            Dim count As Integer = 0
            Dim buflen As Integer = buffers(i).Capacity

            ' Appends the block number itself to the averaged series, up to Capacity entries, and
            ' appends zeros to the raw series. The loop runs to the raw series length, or to
            ' Capacity when there is no raw series. For example, Capacity 100 and raw length 120
            ' give 100 entries of i and 120 zeros.
            Do
                If (count < buffers(i).Capacity) Then
                    buffers(i).AddToValuesAvr(i)
                End If
                count += 1

                If (buffers(i).Values Is Nothing) Then Continue Do

                buflen = buffers(i).Values.Length
                buffers(i).AddToValues(0)
            Loop While (count < buflen)
        Next
    End Sub

    Public Sub resetBuffers()
        ' The buffers are disposed but stay in their slots, while clearBuffers also empties the
        ' slots. Session statistics are zeroed, and ResetGraph is raised last.
        For Each buf As Buffer In buffers
            If buf IsNot Nothing Then buf.Dispose()
        Next

        Array.Clear(arrSesAVR, 0, arrSesAVR.Length)
        Array.Clear(arrSesSum, 0, arrSesSum.Length)
        Array.Clear(arrSesCount, 0, arrSesCount.Length)

        RaiseEvent ResetGraph()
    End Sub

    Public Sub clearBuffers()
        resetBuffers()

        Array.Clear(buffers, 0, buffers.Length)
    End Sub

    Public Sub initDependsBuffers()
        For i As Integer = 56 To measureBlocks.Length - 1
            If (buffers(i) Is Nothing) Then Continue For

            For j = 0 To intCapacity - 1
                ' Pre-fills each existing buffer from block 56 on with intCapacity zero averaged
                ' values. refreshDependsBuffers writes only over existing entries, so these give
                ' it positions to fill.
                buffers(i).AddToValuesAvr(0)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Ustawia parametry konfiguracyjne dla przeliczen zawartosci
    ''' </summary>
    Public Sub SetParameters(Optional ByVal _O2Level As Byte = 255, Optional ByVal _Fuel_CO2Max As Single = 255, Optional ByVal _NOinNOx As Byte = 255, _
                             Optional ByVal _Fuel_Alpha As Single = 255, Optional ByVal _Fuel_A1 As Single = 255, Optional ByVal _Fuel_B As Single = 255)
        ' A value of 255 means "use the global setting" for every parameter, including the Single
        ' ones, so 255 itself cannot be set explicitly. IIf evaluates both branches on every call.
        bO2Level = IIf(_O2Level = 255, GlobalVariables.O2Level, _O2Level)
        bFuel_CO2Max = IIf(_Fuel_CO2Max = 255, GlobalVariables.Fuel_CO2max, _Fuel_CO2Max)
        bNOinNOx = IIf(_NOinNOx = 255, GlobalVariables.NOinNOx, _NOinNOx)
        bFuel_Alpha = IIf(_Fuel_Alpha = 255, GlobalVariables.Fuel_Alpha, _Fuel_Alpha)
        bFuel_A1 = IIf(_Fuel_A1 = 255, GlobalVariables.Fuel_A1, _Fuel_A1)
        bFuel_B = IIf(_Fuel_B = 255, GlobalVariables.Fuel_B, _Fuel_B)
    End Sub


#End Region

#End Region
End Class
