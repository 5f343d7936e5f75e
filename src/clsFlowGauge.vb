''' <summary>
''' Draws a horizontal flow bar over a fixed background bitmap, scaling the bar's length and colour
''' by where the flow lies between FlowMin and FlowMax. setFlowRange fixes the limits. setFlow
''' clamps a value, computes the width and a colour index, and repaints. OnPaint then draws the bar,
''' or an error marker in its place.
''' </summary>
Public Class clsFlowGauge
    Inherits System.Windows.Forms.Control



    Public FlowMin As Integer
    Public FlowMax As Integer
    Public FlowRange As Integer
    Private strFlow As String
    ''' <summary>
    ''' Origin of the bar rectangle; with the two maxima below it also frames the "-E-" text.
    ''' </summary>
    Private intStartX As Integer = 48
    Private intStartY As Integer = 7

    Private intBarWidthMax As Integer = 46
    Private intBarHeightMax As Integer = 36

    Private intColorIndex As Integer
    Private arrColor() As Integer = New Integer() {13369344, 13378048, 13386752, 13395456, 13404160, 13412864, 13421568, 11193344, 8965120, 6736896, 4508672}

    Private intBarWidth As Integer
    Private bg As System.Drawing.Bitmap
    Private textFormat As New StringFormat


    Public Sub New()
        SuspendLayout()
        Width = 100
        Height = 50
        Me.Location = New System.Drawing.Point(279, 0)
        BackColor = ColorFromRgb(6258327)
        Font = FontFromLogFont(mPhoton_S.Font_14px_bold)

        bg = mPhoton_S.clsResources.getBitmap("FlowGauge_Ico")

        intColorIndex = 0

        textFormat.Alignment = StringAlignment.Center
        textFormat.LineAlignment = StringAlignment.Center
        setFlowRange(300, 1300)
        ResumeLayout()
    End Sub

    Public Sub setFlowRange(ByVal flowMin_ As Integer, ByVal flowMax_ As Integer)
        Dim dzielnik As Integer = 1
        ' For the constructor's call, dzielnik 10 turns 300..1300 into FlowMin 30, FlowMax 130 and
        ' FlowRange 100.
        If mPhoton_S.pMeasureBlocks(33) IsNot Nothing AndAlso mPhoton_S.pMeasureBlocks(33).baseUnit.DP = 0 Then dzielnik = 10

        FlowMin = flowMin_ / dzielnik
        FlowMax = flowMax_ / dzielnik
        FlowRange = FlowMax - FlowMin
    End Sub

    ' wyświetlamy nowy przepływ
    Public Sub setFlow(ByVal newFlow As Integer)

        If newFlow < FlowMin Then newFlow = FlowMin
        If newFlow > FlowMax Then newFlow = FlowMax

        Try


            ' Example with limits 300..1300 and flow 550: fraction 0.25, colour index 2.5 rounds
            ' to even 2, and width 46 x 0.25 = 11.5 rounds to 12.
            Dim flowAsPercent As Single = (newFlow - FlowMin) / FlowRange
            intColorIndex = flowAsPercent * (arrColor.Length - 1)
            intBarWidth = intBarWidthMax * flowAsPercent
            ' At FlowMin the width would be 0, so a 2-pixel bar is kept instead.
            If intBarWidth <= 0 Then intBarWidth = 2
            Refresh()
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' If any of the three OtherErrors flags is set, "-E-" replaces the bar, drawn in the first
        ' colour.
        If OtherErrors(7) = True Or OtherErrors(12) = True Or OtherErrors(13) = True Then
            Using br As New SolidBrush(ColorFromRgb(arrColor(0)))
                e.Graphics.DrawString("-E-", Font, br, New RectangleF(intStartX, intStartY, intBarWidthMax, intBarHeightMax), textFormat)
            End Using
        Else
            Using br As New SolidBrush(ColorFromRgb(arrColor(intColorIndex)))
                e.Graphics.FillRectangle(br, intStartX, intStartY, intBarWidth, intBarHeightMax)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Only the bitmap is drawn, unscaled at the origin; BackColor is not painted.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        e.Graphics.DrawImage(bg, 0, 0)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If bg IsNot Nothing Then
            bg.Dispose()
            bg = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
