' Builds a fixed-size, top-most, borderless dialog in code, with a title bar image, an icon on the
' left and a wrapped message label. Below these it shows either a row of one to three answer
' buttons or, when the variant has no buttons, a progress bar. Each button carries a Code;
' ButtonClick maps that Code to an answer in GlobalVariables.YesNoCancel and closes the form, so
' the caller reads the answer afterwards. On close, an optional callback is queued to the thread
' pool with the object passed to the constructor. Pressing the print-screen key while the dialog
' is active takes a snapshot.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Public Class mDecisionWindow

#Region "Variables"
    Private alignText As clsLabel2.TextAlignType
    Private FontInfo As Font
    Private FontWindowTitle As Font
    Private FontButton As Font
    Private BackgroundImage As Image
    Private clrButtonBorderLeftTop As Color = Color.FromArgb(250, 220, 108)
    Private clrButtonBorderRightBottom As Color = Color.FromArgb(54, 29, 19)

    Private NoOfButtons As Integer
    Private IsIco As Boolean


    ''' <summary>
    ''' The callback and its argument are queued on the thread pool when the form closes; both may
    ''' be Nothing.
    ''' </summary>
    Private dlgDoAfterClose As Threading.WaitCallback
    Private objectForDelegate As Object


    Private WindowName_ As String
    Private WindowText_ As String
    Public Ico_ As String


#End Region

#Region "Properties"
    Public Property WindowName() As String
        Get
            Return WindowName_
        End Get
        Set(ByVal value As String)
            WindowName_ = value
            ' The title text is drawn by the title picture box rather than stored on the form.
            Me.WindowTitle.MainText = value
        End Set
    End Property

    Public Property WindowText() As String
        Get
            Return WindowText_
        End Get
        Set(ByVal value As String)
            WindowText_ = value
            ' Unlike the constructor, this setter does not pass the text through modMain.textPart,
            ' so the label receives it as given.
            Me.TextBoard.Text = value
        End Set
    End Property
    Public Overridable Property Ico() As String
        Get
            Return Me.Ico_
        End Get
        Set(ByVal value As String)
            Ico_ = value
            ' Each set disposes any existing icon box and builds a new one.
            Me.LoadIcoImage()


        End Set

    End Property

    ''' <summary>
    ''' The progress accessors expect a dialog built from a variant without buttons, because only
    ''' then is Progress created.
    ''' </summary>
    Public Property ProgressValue() As Integer
        Get
            Return Me.Progress.Value
        End Get
        Set(ByVal value As Integer)
            Me.Progress.Value = value
        End Set
    End Property

    Public Property ProgressMax() As Integer
        Get
            Return Me.Progress.Maximum
        End Get
        Set(ByVal value As Integer)
            Me.Progress.Maximum = value
        End Set
    End Property

    Public Property ProgressMin() As Integer
        Get
            Return Me.Progress.Minimum
        End Get
        Set(ByVal value As Integer)
            Me.Progress.Minimum = value
        End Set
    End Property
#End Region

    Public Sub New(ByVal Wariant As cDecisionWindow, ByVal IcoType As cDecisionIco, ByVal Title As String, ByVal Text As String, Optional ByVal smallFont As Boolean = False, Optional ByVal alignInfoText As clsLabel2.TextAlignType = clsLabel2.TextAlignType.MiddleCenter, Optional ByVal dlgDoAfterClose_ As Threading.WaitCallback = Nothing, Optional ByVal objectForDelegate As Object = Nothing)
        Dim HeightSpace As Integer = 30
        Dim p As Integer

        Me.dlgDoAfterClose = dlgDoAfterClose_
        Me.objectForDelegate = objectForDelegate

        ' smallFont only changes the message font; the title and the buttons always use the bold
        ' font.
        If smallFont Then
            FontInfo = FontFromLogFont(GlobalVariables.Font_14px_normal)
        Else
            FontInfo = FontFromLogFont(GlobalVariables.Font_24px_bold)
        End If
        FontWindowTitle = FontFromLogFont(GlobalVariables.Font_24px_bold)
        FontButton = FontFromLogFont(GlobalVariables.Font_24px_bold)
        alignText = alignInfoText

        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None

        Me.Width = 519
        Me.Height = 296
        Me.Top = 111
        Me.Left = 61
        Me.TopMost = True
        ' KeyPreview lets the form see key presses before its child controls, so the snapshot key
        ' works whichever control has focus.
        Me.KeyPreview = True


        Me.BackgroundImage = clsResources.getBitmap("frm_Dialog_message_box")


        'Title
        Me.WindowTitle = New mStretchPictbox


        Me.WindowTitle.Image = CType(clsResources.getBitmap("frm_Dialog_belka"), Image)

        Me.WindowTitle.Left = 18
        Me.WindowTitle.Top = 5
        Me.WindowTitle.Width = 482
        Me.WindowTitle.Height = 42
        Me.WindowTitle.MainFont = Me.FontWindowTitle

        Me.Controls.Add(Me.WindowTitle)

        Me.WindowTitle.MainText = Title


        ' Any other variant gets no buttons and a progress bar instead.
        If Wariant = cDecisionWindow.YES_NO_CANCEL Then
            Me.NoOfButtons = 3
        ElseIf Wariant = cDecisionWindow.YES_NO Then
            Me.NoOfButtons = 2
        ElseIf Wariant = cDecisionWindow.MESSAGE_BOX Then
            Me.NoOfButtons = 1

        Else
            Me.NoOfButtons = 0
        End If


        If Me.NoOfButtons > 0 Then


            Me.ButtonsTable = New mGraphicButton(Me.NoOfButtons) {}
            For p = 0 To Me.NoOfButtons - 1
                Me.ButtonsTable(p) = New mGraphicButton()
                With Me.ButtonsTable(p)
                    .Width = 142
                    .Height = 50

                    ' Centres the 50-pixel buttons in an 82-pixel strip at the bottom: 296 - (82 -
                    ' 50) / 2 - 50 = 230.
                    .Top = CType(Me.Height - ((82 - .Height) / 2) - 50, Integer)
                    .PlacementType = PlacementType.ONLY_ICO
                    .Font = FontButton
                    .ReleasedColor = Color.FromArgb(172, 94, 39)
                    .ReleasedColorBkp = Color.FromArgb(172, 94, 39)
                    .PressedColor = Color.FromArgb(172, 94, 39)
                    .Border_LeftTop = clrButtonBorderLeftTop
                    .Border_RightBottom = clrButtonBorderRightBottom
                    ' All buttons share one handler, which tells them apart by Code alone.
                    AddHandler .Click, New EventHandler(AddressOf Me.ButtonClick)
                End With
            Next p

            ' These Code values must match the cases in ButtonClick: the first button answers YES,
            ' the second NO and the third CANCEL.
            Me.ButtonsTable(0).Code = 90
            Me.ButtonsTable(0).IcoFilePath = "btn_138x46_KlawiszPotrojnyOK"
            If Me.NoOfButtons = 3 Then
                Me.ButtonsTable(2).IcoFilePath = "btn_138x46_KlawiszPotrojnyCancel"
                Me.ButtonsTable(2).Code = 118
                Me.ButtonsTable(1).Code = 254
                Me.ButtonsTable(1).IcoFilePath = "btn_138x46_KlawiszCancel"
            ElseIf Me.NoOfButtons = 2 Then
                Me.ButtonsTable(1).Code = 254

                Me.ButtonsTable(1).IcoFilePath = "btn_138x46_KlawiszCancel"

            End If

            'Wyliczanie odległości przycisków od lewej krawędzi okna - początek
            If Me.NoOfButtons = 3 Then
                Me.ButtonsTable(0).Left = 18
                Me.ButtonsTable(1).Left = CType((Me.Width / 2) - (Me.ButtonsTable(0).Width / 2), Integer)
                Me.ButtonsTable(2).Left = Me.Width - Me.ButtonsTable(2).Width - 18
            ElseIf Me.NoOfButtons = 2 Then
                Me.ButtonsTable(0).Left = 18
                Me.ButtonsTable(1).Left = Me.Width - Me.ButtonsTable(1).Width - 18
            Else
                Me.ButtonsTable(0).Left = CType((Me.Width / 2) - (Me.ButtonsTable(0).Width / 2), Integer)
            End If
            'Wyliczanie odległości przycisków od lewej krawędzi okna - koniec

            For p = 0 To Me.NoOfButtons - 1
                Me.Controls.Add(Me.ButtonsTable(p))
            Next p

        Else
            Me.Progress = New ProgressBar
            Me.Progress.Width = 482
            Me.Progress.Height = 50
            Me.Progress.Left = 18
            ' The progress bar sits in the same bottom strip the buttons would use, at top 230.
            Me.Progress.Top = CType(Me.Height - ((82 - Me.Progress.Height) / 2) - 50, Integer)
            Me.Progress.Minimum = 0

            Me.Controls.Add(Me.Progress)

        End If


        Me.TextBoard = New clsLabel2
        Me.TextBoard.Top = 55
        Me.TextBoard.Left = 142
        Me.TextBoard.Width = 351
        Me.TextBoard.Height = 157

        Me.TextBoard.BackColor = Color.FromArgb(239, 238, 227)
        Me.TextBoard.TextAlign = alignText
        Me.TextBoard.TextMarginLeft = 2
        Me.TextBoard.TextMarginRight = 2
        Me.TextBoard.Font = Me.FontInfo
        Me.Controls.Add(Me.TextBoard)

        ' The message is fitted by modMain.textPart to the label width minus its two 2-pixel
        ' margins.
        Me.TextBoard.Text = modMain.textPart(Text, Me.TextBoard.Font, Me.TextBoard.Width - 4)

        ' Setting Ico runs LoadIcoImage, which loads the picture and places it in the left column.
        Select Case IcoType
            Case cDecisionIco.SNAPSHOT
                Ico = "frm_Dialog_ikona_snap"

            Case cDecisionIco.EXCLAMATION
                Ico = "frm_Dialog_ikona_uwaga"

            Case cDecisionIco.INFO
                Ico = "frm_Dialog_ikona_info"

            Case cDecisionIco.QUESTION
                Ico = "frm_Dialog_ikona_pytanie"

            Case cDecisionIco.RECYCLE
                Ico = "frm_Dialog_ikona_Kosz"

            Case cDecisionIco.SANDGLASS
                Ico = "frm_Dialog_ikona_klepsydra"

        End Select


    End Sub

    Private Sub ButtonClick(ByVal myObject As Object, ByVal myEventArgs As EventArgs)
        Dim ClickButton As mGraphicButton = DirectCast(myObject, mGraphicButton)

        ' An unlisted Code leaves GlobalVariables.YesNoCancel unchanged, but the form still
        ' closes.
        Select Case ClickButton.Code

            Case 90
                GlobalVariables.YesNoCancel = Constans.Answer.YES

            Case 254
                GlobalVariables.YesNoCancel = Constans.Answer.NO

            Case 118
                GlobalVariables.YesNoCancel = Constans.Answer.CANCEL


        End Select
        Me.Close()
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim Grph As Graphics
        Grph = e.Graphics

        ' The background is drawn before the base paint, so any Paint handlers draw over it.
        Grph.DrawImage(BackgroundImage, 0, 0)


        MyBase.OnPaint(e)
    End Sub

    Protected Sub LoadIcoImage()

        If Me.IsIco = False Then
            AddIco()
        Else
            Me.IconPictBox.Dispose()
            Me.IsIco = False
            AddIco()
        End If

    End Sub

    Private Sub AddIco()
        If Ico <> "" Then



            Me.IconPictBox = New mStretchPictbox

            'Wielkość
            Me.IconPictBox.Left = 5
            ' The icon fills the column left of the message label, ending at x 138, just before
            ' the label at 142.
            Me.IconPictBox.Top = 55
            Me.IconPictBox.Width = 133
            Me.IconPictBox.Height = 155
            Me.IconPictBox.Image = DirectCast(clsResources.getBitmap(Me.Ico), Image)


            Me.Controls.Add(Me.IconPictBox)

            Me.IsIco = True

        End If
    End Sub

    Private Sub mDecisionWindow_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        If Me.dlgDoAfterClose Is Nothing = False Then
            ' The callback runs on a thread-pool thread after the form has closed, so it must not
            ' touch controls directly.
            System.Threading.ThreadPool.QueueUserWorkItem(Me.dlgDoAfterClose, Me.objectForDelegate)
        End If
    End Sub

    Private Sub mDecisionWindow_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode
            Case Keys.Snapshot
                modMain.SnapShot("pendrive", Nothing)

        End Select

    End Sub
End Class
