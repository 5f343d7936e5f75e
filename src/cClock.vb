''' <summary>
''' Shows the current time as a white, centred, bold label on a dark background, using the HH:mm
''' pattern for the 24-hour setting and h:mm otherwise. Each RefreshTime call flips bolKropka and
''' switches between the colon form and the space form, so calling it at a steady rate makes the
''' separator blink.
''' </summary>
Public Class cClock
    Inherits mFrameLabel

    Private LastTime As String
    Private bolKropka As Boolean = True
    Private strFormatWithSeparator As String 'format z separatorem
    Private strFormatWithOutSeparator As String 'format bez separatora
    Private lStart As Long

    Public Sub New()
        MyBase.New()

        Me.Height = 36
        Me.Top = 7
        Me.Width = 69
        Me.Left = 566

        Me.BackColor = Color.FromArgb(60, 71, 79)
        Me.FrameColor = Color.FromArgb(60, 71, 79)
        Me.Font = FontFromLogFont(GlobalVariables.Font_24px_bold)
        Me.TextColor = Color.White
        Me.TextAlignment = Alignment.Center

        If GlobalVariables.TimeFormat = Constans.Time_Format.Format24H Then
            strFormatWithSeparator = "HH:mm"
            strFormatWithOutSeparator = "HH mm"
        Else
            strFormatWithSeparator = "h:mm"
            strFormatWithOutSeparator = "h mm"
        End If
    End Sub

#Region "Methods"
    ''' <summary>
    ''' The colon and space forms alternate on each call, and Text is reassigned only when the new
    ''' string differs from the last one shown.
    ''' </summary>
    Public Sub RefreshTime()
        Dim lTime As String

        If bolKropka Then
            bolKropka = False
            lTime = DateTime.Now.ToString(strFormatWithSeparator)
        Else
            bolKropka = True
            lTime = DateTime.Now.ToString(strFormatWithOutSeparator)
        End If

        If LastTime <> lTime Then
            LastTime = lTime
            Me.Text = LastTime
        End If
    End Sub

    ''' <summary>
    ''' This method flips the same bolKropka flag as RefreshTime, so calling it also changes which
    ''' form RefreshTime shows next.
    ''' </summary>
    Private Function FormatTime() As String
        Dim lTime As DateTime = DateTime.Now

        If bolKropka Then
            bolKropka = False
            Return lTime.ToString(strFormatWithSeparator)
        Else
            bolKropka = True
            Return lTime.ToString(strFormatWithOutSeparator)
        End If
    End Function
#End Region
End Class
