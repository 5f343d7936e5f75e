''' <summary>
''' Shows a progress box with a title, a wrapped message, an optional icon and a progress bar. The
''' constructor loads two fonts, builds the designer controls, sets the title and a text wrapped to
''' the text board's width, and resets the bar to the range 0 to 10. Callers then call
''' IncrementProgress repeatedly; each call steps the bar and forces a repaint, wrapping back to
''' zero after the maximum, so the bar shows activity rather than a real percentage. Setting Ico
''' replaces any earlier icon picture box with a new one built from the named bitmap, and the IsIco
''' flag records whether one exists. ButtonClick maps a button code to a YES, NO or CANCEL answer
''' and closes the form, and Print Screen takes a snapshot.
''' </summary>
Public Class frmProgressDialog

    Private alignText As clsLabel2.TextAlignType

    Private FontInfo As Font
    Private FontWindowTitle As Font

    Private BackgroundImage As System.Drawing.Image
    Private IsIco As Boolean

    Private WindowName_ As String
    Public Property WindowName() As String
        Get
            Return WindowName_
        End Get
        Set(ByVal value As String)
            WindowName_ = value
            WindowTitle.MainText = value
        End Set
    End Property

    Private WindowText_ As String
    Public Property WindowText() As String
        Get
            Return WindowText_
        End Get
        Set(ByVal value As String)
            WindowText_ = value
            TextBoard.Text = value
        End Set
    End Property

    Public Ico_ As String

    Public Overridable Property Ico() As String
        Get
            Return Ico_
        End Get
        Set(ByVal value As String)
            Ico_ = value

            LoadIcoImage()
        End Set
    End Property

    Public Sub New(ByVal Title As String, ByVal Text As String)
        Dim BorderWidth As Integer = 30

        SuspendLayout()

        FontInfo = FontFromLogFont(GlobalVariables.Font_18px_bold)
        FontWindowTitle = FontFromLogFont(GlobalVariables.Font_24px_bold)
        alignText = clsLabel2.TextAlignType.MiddleCenter

        InitializeComponent()

        WindowTitle.MainText = Title
        ' The constructor wraps the text with textPart to the board width minus 4 pixels, while
        ' the WindowText setter assigns its value unwrapped.
        TextBoard.Text = textPart(Text, TextBoard.Font, TextBoard.Width - 4)

        Progress.Maximum = ProgressMax
        Progress.Minimum = 0
        Progress.Value = 0

        ResumeLayout()
    End Sub


    Private Sub ButtonClick(ByVal myObject As Object, ByVal myEventArgs As EventArgs)
        Dim btn As mGraphicButton = CType(myObject, mGraphicButton)
        Select Case btn.Code
            Case 90 'YES
                YesNoCancel = Constans.Answer.YES
            Case 254 'NO
                YesNoCancel = Constans.Answer.NO
            Case 118 'CANCEL
                YesNoCancel = Constans.Answer.CANCEL
        End Select
        Me.Close()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim gr As Graphics = e.Graphics

        gr.DrawImage(BackgroundImage, 0, 0)

        MyBase.OnPaint(e)
    End Sub

    Protected Sub LoadIcoImage()
        If Not IsIco Then
            AddIco()
        Else
            ' The previous picture box is disposed before AddIco creates a new one, so repeated
            ' Ico assignments do not stack controls; an empty Ico leaves the form without an icon.
            IconPictBox.Dispose()
            IsIco = False
            AddIco()
        End If
    End Sub

    Private Sub AddIco()
        If Ico <> "" Then
            IconPictBox = New mStretchPictbox
            IconPictBox.Left = 5
            IconPictBox.Top = 55
            IconPictBox.Width = 133
            IconPictBox.Height = 155
            IconPictBox.Image = clsResources.getBitmap(Ico)
            Controls.Add(IconPictBox)
            IsIco = True
        End If
    End Sub

    Private Const ProgressMax As Integer = 10
    Public Sub IncrementProgress()

        ' With ProgressMax at 10 the bar runs 0, 1, up to 10, and the eleventh call resets it to
        ' 0, so the bar loops for as long as the caller keeps calling.
        If Progress.Value < ProgressMax Then
            Progress.Value += 1
        Else
            Progress.Value = 0
        End If
        Refresh()
    End Sub

    Private Sub frmProgressDialog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Windows.Forms.Keys.Snapshot
                SnapShot("pendrive", Nothing)
        End Select
    End Sub
End Class
