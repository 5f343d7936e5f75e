''' <summary>
''' Draws the lines held by a clsGraphData and lets the user place up to two vertical time markers
''' on them. The Graph property must be assigned before the area is resized or painted, because
''' OnResize and OnPaint read graph_ directly. Each marker is an x position in markersXPos, and
''' Width - 1 means the marker is free. A click places the first free marker, and dragging a
''' marker's label moves it. After each change the marker times are recomputed through markerTime,
''' marker 0 is copied to graph_.MarkerPos, and the graph is asked to refresh.
''' </summary>
Public Class clsGraphArea

    Inherits Control

    ' each clsGraphArea contains an animation thread for changing the graph image   
    Private th As Threading.Thread

    ' clsGraphData class containing variable values
    Private graph_ As clsGraphData

    ''' <summary>
    ''' Half the area width. A marker at or right of this point gets its label drawn to the left of
    ''' its line; otherwise the label goes to the right.
    ''' </summary>
    Private intHalfWidth As Int32

    ''' <summary>
    ''' Graph time span per pixel of width. markerTime treats the product with a pixel distance as
    ''' seconds.
    ''' </summary>
    Private sngSPPx As Single

    Public WithEvents labTime_1 As clsLabel2
    Public WithEvents labTime_2 As clsLabel2

    Public Info As clsLabel2
    Public ShowMarker As Boolean      ' specifies whether or nor the marker feature is active in this graph's area.

    ''' <summary>
    ''' X position of each marker. Width - 1 means free, and OnMouseDown checks for that value to
    ''' choose which marker to place.
    ''' </summary>
    Private markersXPos(1) As Int32
    ''' <summary>
    ''' markers(i) is the label for marker i; New fills it with labTime_1 and labTime_2.
    ''' </summary>
    Private markers(1) As clsLabel2
    Private colMarker As Color

    ''' <summary>
    ''' Index of the last clicked marker label, or -1 before any label is clicked.
    ''' </summary>
    Private intActiveMarker As Int32

    Public WriteOnly Property Graph() As Object
        Set(ByVal graph__ As Object)
            ' graph_ is assigned before Width and Height because changing the size raises
            ' OnResize, which writes graph_.AreaWidth.
            graph_ = CType(graph__, clsGraphData)

            Width = graph_.Width
            Height = graph_.Height

            markersXPos(0) = Width - 1
            markersXPos(1) = Width - 1
            intHalfWidth = CInt(Width / 2.0)

            ' For example, a TimeSpan of 1048 with Width 524 gives 2 per pixel.
            sngSPPx = graph_.TimeSpan / Width
        End Set
    End Property

    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            MyBase.BackColor = value
            Info.BackColor = value
            labTime_1.BackColor = value
            labTime_2.BackColor = value
        End Set
    End Property

    Public Sub New()

        markersXPos(0) = Width - 1
        markersXPos(1) = Width - 1
        labTime_1 = New clsLabel2
        labTime_1.ForeColor = ColorFromRgb(&HEDF1F6)
        labTime_1.Size = New Size(50, 20)
        labTime_1.Location = New Point(markersXPos(0) - labTime_1.Width, 0)
        labTime_1.Font = FontFromLogFont(Font_14px_normal)
        labTime_1.Visible = False
        labTime_1.Text = ""
        Controls.Add(labTime_1)

        labTime_2 = New clsLabel2
        labTime_2.ForeColor = ColorFromRgb(&HEDF1F6)
        labTime_2.Size = New Size(50, 20)
        labTime_2.Location = New Point(markersXPos(1) - labTime_2.Width, 0)
        labTime_2.Font = FontFromLogFont(Font_14px_normal)
        labTime_2.Visible = False
        Controls.Add(labTime_2)

        Info = New clsLabel2
        Info.ForeColor = Color.Black
        Info.Size = New Size(100, 20)
        Info.Location = New Point(2, 2)
        Info.Visible = False
        Info.Text = "Info"
        Controls.Add(Info)

        ' Set only after the three labels exist, because the BackColor override copies the color
        ' into each of them.
        BackColor = Color.FromArgb(90, 101, 107)

        markers(0) = labTime_1
        markers(1) = labTime_2
        colMarker = ColorFromRgb(&HEDF1F6)
        intActiveMarker = -1

    End Sub


    Public Sub setInfo(ByVal txt As String)
        Info.Text = txt
        ' An empty text hides the info label instead of showing a blank box.
        If txt.Equals("") Then
            Info.Visible = False
        Else
            Info.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Centres the label of marker index (0 or 1) on positionX, clamped inside the area. With Width
    ''' 524 and a 50 px label, positionX 510 gives 485, which exceeds 474 and is clamped to 474. The
    ''' text is replaced only when non-empty.
    ''' </summary>
    Public Sub MoveMarker(ByVal index As Int32, ByVal positionX As Int32, Optional ByVal text As String = "")
        markersXPos(index) = positionX
        positionX = CInt(positionX - (labTime_1.Width / 2))
        If positionX < 0 Then
            positionX = 0
        ElseIf positionX > Width - labTime_1.Width Then
            positionX = Width - labTime_1.Width
        End If
        markers(index).Left = positionX
        If Not text.Equals("") Then
            markers(index).Text = text
        End If
        Refresh()
    End Sub


    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        ' Both labels are aligned to the bottom edge using labTime_1's height.
        labTime_1.Top = Height - labTime_1.Height
        labTime_2.Top = Height - labTime_1.Height
        graph_.AreaWidth = Width
    End Sub


    ''' <summary>
    ''' Converts a pixel position to a time. It starts at Navigator.MinTime minutes and adds the
    ''' distance from the right edge times sngSPPx as seconds. With 2 s per pixel, Width 524,
    ''' position 424 and MinTime 0, that is 200 s, shown as 03 minutes 20 seconds.
    ''' </summary>
    Private Function markerTime(ByVal position As Int32) As String
        Dim delta As Int32
        Dim dt As New DateTime(1, 1, 1, 0, 0, 0)
        dt = dt.AddMinutes(graph_.Navigator.MinTime)

        delta = CInt((Width - position) * sngSPPx)
        dt = dt.AddSeconds(delta)
        Return dt.ToString("mm`ss``")
    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        If Not ShowMarker Then Exit Sub

        ' testing whether your finger is touching label
        If e.X >= markers(0).Left - 10 And e.X <= markers(0).Left + markers(0).Width + 10 Or e.X >= markers(1).Left - 10 And e.X <= markers(1).Left + markers(1).Width + 10 Then Exit Sub

        ' Clicks within 10 px of either label were rejected above, so a press on a label is left
        ' to labOnMouseMove for dragging.
        BeepShort()
        ' Only a free marker is placed. When both are placed, the click still repositions the
        ' labels and refreshes their times without moving any marker.
        If markersXPos(0) = (Width - 1) Then
            markersXPos(0) = e.X
            markers(0).Visible = True

        ElseIf markersXPos(1) = (Width - 1) Then
            markersXPos(1) = e.X
            markers(1).Visible = True
        End If

        ' the upper part will detect the first empty markersXPos element and move it to the new mouse position
        ' also for the graph

        'additional things e.g. to move markers label
        If markersXPos(0) >= intHalfWidth Then
            labTime_1.Left = markersXPos(0) - labTime_1.Width
        Else
            labTime_1.Left = markersXPos(0) + 2
        End If
        If markersXPos(1) >= intHalfWidth Then
            labTime_2.Left = markersXPos(1) - labTime_2.Width
        Else
            labTime_2.Left = markersXPos(1) + 2
        End If

        ' Only marker 0 is passed to the graph data, and only its line is drawn in OnPaint.
        graph_.MarkerPos = markersXPos(0)

        ' time display
        If Not graph_.Navigator Is Nothing Then
            markers(0).Text = markerTime(markersXPos(0))
            markers(1).Text = markerTime(markersXPos(1))
        End If
        graph_.Refresh()
    End Sub

    ''' <summary>
    ''' Coordinates in e are relative to the label, so the cursor is read from Control.MousePosition
    ''' and converted to this area's client coordinates.
    ''' </summary>
    Protected Sub labOnMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labTime_1.MouseMove, labTime_2.MouseMove
        If Not ShowMarker Then Exit Sub

        Dim i As Int32          ' index of current label
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim xposition_t As Int32    ' xfirst / xsecond
            xposition_t = PointToClient(Control.MousePosition).X
            For n As Int32 = 0 To markers.Length - 1
                If markers(n).Equals(sender) Then
                    i = n
                    Exit For
                End If
            Next

            ' Dragging past the right edge returns the marker to the free Width - 1 value and
            ' hides it, so a later click can place it again. Dragging past the left edge pins it
            ' at 0.
            If xposition_t < 0 Then
                markersXPos(i) = 0
                markers(i).Visible = True
            ElseIf xposition_t >= Width Then
                markersXPos(i) = Width - 1
                markers(i).Visible = False
            Else
                markersXPos(i) = xposition_t
                markers(i).Visible = True
            End If

            'divider line passed then move marker to left
            If markersXPos(i) >= intHalfWidth Then
                markers(i).Left = markersXPos(i) - labTime_1.Width - 2
            Else
                markers(i).Left = markersXPos(i) + 2
            End If
            ' When both visible labels overlap horizontally on the same row, the dragged one drops
            ' to Top 22. Once they no longer overlap, both return to row 0.
            If Math.Abs(markers(0).Left - markers(1).Left) < markers(0).Width And markers(0).Visible And markers(1).Visible Then
                If markers(0).Top = markers(1).Top Then
                    markers(i).Top = 22
                End If
            Else
                markers(0).Top = 0
                markers(1).Top = 0
            End If

            graph_.MarkerPos = markersXPos(0)
            If Not graph_.Navigator Is Nothing Then
                markers(i).Text = markerTime(markersXPos(i))
            End If


            graph_.Refresh()
        End If
    End Sub


    Private Sub labClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles labTime_1.Click, labTime_2.Click
        Dim i As Int32
        For i = 0 To markers.Length - 1
            If markers(i).Equals(sender) Then
                intActiveMarker = i
                Exit For
            End If
        Next
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        ' The loop bound is inclusive. Every variable except the active one is drawn here, and the
        ' active line is drawn afterwards so it lies on top.
        For i As Int32 = 0 To graph_.VARIABLES_NUMBER
            If i <> graph_.ActiveVariable Then   ' od 0 do 3 razen act var  
                Dim ali As Point() = CType(graph_.LinesPoints(i), Point())
                If Not ali Is Nothing Then
                    e.Graphics.DrawLines(graph_.pens(i), CType(graph_.LinesPoints(i), Point()))
                End If
            End If
        Next
        Dim actv As Int32 = graph_.ActiveVariable
        ' Skips the active line when ActiveVariable is negative or beyond VARIABLES_NUMBER.
        If actv >= 0 And actv <= graph_.VARIABLES_NUMBER Then
            Dim lp As Point() = CType(graph_.LinesPoints(actv), Point())
            If Not lp Is Nothing Then
                e.Graphics.DrawLines(graph_.pens(actv), CType(graph_.LinesPoints(actv), Point()))

                If graph_.DrawAvrLine Then
                    ' Horizontal average line from the first point's x to the right edge, at the
                    ' height stored for the active variable.
                    e.Graphics.DrawLine(graph_.pens(actv), lp(0).X, graph_.lastAvrHeight_(actv), Width, graph_.lastAvrHeight_(actv))
                End If
            End If
        End If
        If ShowMarker Then
            Using markerPen As New Pen(colMarker)
                ' Only marker 0's line is drawn, spanning the full height.
                e.Graphics.DrawLine(markerPen, markersXPos(0), 0, markersXPos(0), Height - 1)
            End Using
        End If
    End Sub


End Class
