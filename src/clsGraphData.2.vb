Partial Public Class clsGraphData

    ''' <summary>
    ''' The line of channel variableNo: the averaged values of block blockNo (from the archived
    ''' session's buffers while one is shown), or the channel's GraphPoints array on a graph fed from
    ''' outside. A stretched graph spreads all values over its width; with a navigator, the window it
    ''' selects (DataLength values from DataShift windows after the start) runs from the left edge;
    ''' otherwise the newest values end at the right edge, one value a pixel at the minimum span.
    ''' Missing values (-32768) are left out. An autoscaled or unscaled channel widens its scale to
    ''' the values drawn. Sets the channel's last value and average, their heights, the value at the
    ''' marker and BufSize. Nothing when fewer than two points are left.
    ''' </summary>
    Private Function computePoints(ByVal blockNo As Integer, ByVal variableNo As Integer) As Point()
        Dim values() As Integer
        If Not GraphPoints Is Nothing Then
            values = CType(GraphPoints(variableNo), Integer())
        Else
            Dim buf As clsBuffers = IIf(bolArchiveSession, pBuffers_tmp, pBuffers)
            If buf Is Nothing Then Return Nothing
            Dim intCount As Integer = buf.getSize_AvrValueBuf(blockNo)
            bufsize_ = intCount
            If intCount = 0 Then lastValues_(variableNo) = -32768 : Return Nothing
            If navigator_ Is Nothing Then
                values = buf.getLastAvrBuff(blockNo, visibleTimeSpan_)
            Else
                Dim intLength As Integer = IIf(navigator_.DataLength > 0, navigator_.DataLength, visibleTimeSpan_)
                Dim intFirst As Integer = Math.Min(navigator_.DataShift * intLength, intCount - 1)
                values = buf.getLastAvrBuff(blockNo, intCount - intFirst)
                If values.Length > intLength Then ReDim Preserve values(intLength - 1)
            End If
        End If
        If values Is Nothing OrElse values.Length = 0 Then Return Nothing

        Dim intMin As Integer = Integer.MaxValue, intMax As Integer = Integer.MinValue
        Dim dblSum As Double, intValid As Integer
        For Each value As Integer In values
            If value = -32768 Then Continue For
            intMin = Math.Min(intMin, value) : intMax = Math.Max(intMax, value)
            dblSum += value : intValid += 1
        Next
        lastValues_(variableNo) = values(values.Length - 1)
        If intValid = 0 Then Return Nothing
        If autoScale_(variableNo) Or min_(variableNo) = &HFFFF8000 Then
            If min_(variableNo) <> &HFFFF8000 Then intMin = Math.Min(intMin, min_(variableNo)) : intMax = Math.Max(intMax, max_(variableNo))
            If intMin <> min_(variableNo) Or intMax <> max_(variableNo) Then setScale(variableNo, intMin, intMax)
        End If
        avr_(variableNo) = CInt(dblSum / intValid)
        lastAvrHeight_(variableNo) = yForValue(variableNo, avr_(variableNo))
        lastValHeight_(variableNo) = yForValue(variableNo, lastValues_(variableNo))

        Dim sngStep As Single
        Dim sngX0 As Single = 0
        If Stretch Then
            sngStep = (IIf(AreaWidth > 0, AreaWidth, width_) - 1) / Math.Max(values.Length - 1, 1)
        ElseIf Not navigator_ Is Nothing Then
            sngStep = width_ / IIf(navigator_.DataLength > 0, navigator_.DataLength, visibleTimeSpan_)
        Else
            sngStep = width_ / visibleTimeSpan_
            sngX0 = width_ - 1 - (values.Length - 1) * sngStep
        End If
        Dim points As New List(Of Point)
        For i As Integer = 0 To values.Length - 1
            If values(i) = -32768 Then Continue For
            points.Add(New Point(CInt(sngX0 + i * sngStep), yForValue(variableNo, values(i))))
            If Math.Abs(points(points.Count - 1).X - MarkerPos) <= sngStep / 2 Then MarkerValue(variableNo) = values(i)
        Next
        If points.Count < 2 Then Return Nothing
        Return points.ToArray()
    End Function

    ''' <summary>Height of a value in the area, inside the one-pixel frame.</summary>
    Private Function yForValue(ByVal variableNo As Integer, ByVal value As Integer) As Integer
        Dim y As Integer = CInt(1 + graphHeight_ - (value - scaleMin_(variableNo)) * valperpx_(variableNo))
        Return Math.Max(0, Math.Min(height_ - 1, y))
    End Function

End Class
