' Shows a borderless, always-on-top dialog with a picture title bar, a text panel, an icon on the
' left and up to three buttons, and reports which button was pressed. The constructor builds every
' child control in a fixed layout on a 519 by 296 form. ButtonClick then writes the chosen
' button's code into GlobalVariables.AdvAnswer and closes the form, so callers read that value
' after the dialog is gone. The Ico property rebuilds the icon box through LoadIcoImage and
' AddIco, with IsIco recording whether a box exists.
Option Strict On
Option Explicit On
Imports System.Drawing.Drawing2D
Imports System.Drawing


Public Class frmDecisionAdvanced
    Inherits Form

    ''' <summary>
    ''' Members carry explicit integer values, so their numbers stay fixed even if the members are
    ''' reordered.
    ''' </summary>
    Public Enum cDecisionWindow
        YES_NO_CANCEL = 0
        YES_NO = 1
        MESSAGE_BOX = 2
        PROGRESS = 3
    End Enum
    Public Enum cDecisionIco
        SNAPSHOT = 0
        RECYCLE = 1
        QUESTION = 2
        EXCLAMATION = 3
        INFO = 4
        SANDGLASS = 5
        SZKODNIK = 6
    End Enum

    ''' <summary>
    ''' Kept from the constructor argument and applied to TextBoard's alignment.
    ''' </summary>
    Private alignText As clsLabel2.TextAlignType
    Private FontInfo As Font
    Private FontWindowTitle As Font
    Private FontButton As Font

    Private BackgroundImage As Image
    Private WindowTitle As mStretchPictbox
    Private TextBoard As clsLabel2
    Private ButtonsTable As mGraphicButton()
    Private IconPictBox As mStretchPictbox
    ''' <summary>
    ''' These light top-left and dark bottom-right border colours are given to each button.
    ''' </summary>
    Private clrButtonBorderLeftTop As Color = Color.FromArgb(250, 220, 108) '#FADC6C
    Private clrButtonBorderRightBottom As Color = Color.FromArgb(54, 29, 19) '#361D13

    ''' <summary>
    ''' Count of non-empty button captions passed to the constructor, from 0 to 3.
    ''' </summary>
    Private NoOfButtons As Integer
    ''' <summary>
    ''' True while IconPictBox holds a control on the form, so LoadIcoImage knows to dispose it
    ''' before adding another.
    ''' </summary>
    Private IsIco As Boolean

    Public Property WindowName() As String
        Get
            ' Returns only what was assigned through this property; the constructor writes the
            ' title straight to WindowTitle, so this is Nothing until set.
            Return WindowName_
        End Get
        Set(ByVal value As String)
            WindowName_ = value
            WindowTitle.MainText = value
        End Set
    End Property
    Private WindowName_ As String

    Public Property WindowText() As String
        Get
            ' The constructor sets TextBoard.Text directly, so this getter returns Nothing until
            ' the property is assigned; unlike the constructor, the setter passes the value
            ' through without calling textPart.
            Return WindowText_
        End Get
        Set(ByVal value As String)
            WindowText_ = value
            TextBoard.Text = value
        End Set
    End Property
    Private WindowText_ As String
    Public Ico_ As String

    Public Overridable Property Ico() As String
        Get
            Return Ico_
        End Get
        Set(ByVal Value As String)
            ' Each assignment rebuilds the icon box; an empty name removes the current box and
            ' adds none.
            Ico_ = Value
            LoadIcoImage()
        End Set
    End Property

    Public Sub New(ByVal Title As String _
                    , ByVal Text As String _
                    , ByVal Btn0Text As String _
                    , ByVal Btn1Text As String _
                    , ByVal Btn2Text As String _
                    , Optional ByVal smallFont As Boolean = False _
                    , Optional ByVal alignInfoText As clsLabel2.TextAlignType = clsLabel2.TextAlignType.MiddleCenter)
        MyBase.New()

        Dim BtnWidth As Integer = 142
        Dim i As Integer
        Dim BtnIndent As Integer = 30

        ' smallFont only affects the message text; the title and buttons keep their own fonts.
        If smallFont = True Then
            FontInfo = FontFromLogFont(GlobalVariables.Font_14px_normal)
        Else
            FontInfo = FontFromLogFont(GlobalVariables.Font_24px_bold)
        End If

        FontWindowTitle = FontFromLogFont(GlobalVariables.Font_24px_bold)
        FontButton = FontFromLogFont(GlobalVariables.Font_14px_normal)
        alignText = alignInfoText

        FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Width = 519
        Height = 296
        Top = 111
        Left = 61
        TopMost = True

        BackgroundImage = clsResources.getBitmap("frm_Dialog_message_box")

        WindowTitle = New mStretchPictbox()
        WindowTitle.Image = clsResources.getBitmap("frm_Dialog_belka")
        WindowTitle.Left = 18
        WindowTitle.Top = 5
        WindowTitle.Width = 482
        WindowTitle.Height = 42
        WindowTitle.MainFont = FontWindowTitle
        Me.Controls.Add(WindowTitle)

        WindowTitle.MainText = Title

        NoOfButtons = 0

        ' Only empty strings lower the count; captions are later placed by index starting from
        ' Btn0Text.
        If Not Btn0Text = "" Then NoOfButtons += 1
        If Not Btn1Text = "" Then NoOfButtons += 1
        If Not Btn2Text = "" Then NoOfButtons += 1

        If NoOfButtons > 0 Then
            ReDim ButtonsTable(NoOfButtons)
            For i = 0 To NoOfButtons - 1
                ButtonsTable(i) = New mGraphicButton()
                ButtonsTable(i).Width = BtnWidth
                ButtonsTable(i).Height = 50
                ' With Height 296 and a button height of 50 this gives 296 - (82 - 50) / 2 - 50 =
                ' 230, centring the button vertically in the bottom 82 pixels of the form.
                ButtonsTable(i).Top = CInt(Me.Height - (82 - ButtonsTable(i).Height) / 2 - 50)
                ButtonsTable(i).PlacementType = PlacementType.ONLY_TEXT
                ButtonsTable(i).Font = FontButton
                ButtonsTable(i).ReleasedColor = Color.FromArgb(172, 94, 39)
                ButtonsTable(i).ReleasedColorBkp = Color.FromArgb(172, 94, 39)
                ButtonsTable(i).PressedColor = Color.FromArgb(172, 94, 39)

                ButtonsTable(i).Border_LeftTop = clrButtonBorderLeftTop
                ButtonsTable(i).Border_RightBottom = clrButtonBorderRightBottom

                ' Every button shares ButtonClick, which tells them apart by the sender's Code.
                AddHandler ButtonsTable(i).Click, AddressOf Me.ButtonClick
            Next

            ' The first button always gets 69, the second 22 and the third 30, whatever the count;
            ' ButtonClick converts these to Constans.Keyboard.
            ButtonsTable(0).Code = 69

            If NoOfButtons = 3 Then
                ButtonsTable(2).Code = 30
                ButtonsTable(1).Code = 22
            ElseIf NoOfButtons = 2 Then
                ButtonsTable(1).Code = 22
            End If

            If NoOfButtons = 3 Then
                ButtonsTable(0).Left = 18
                ' Centred: 519 / 2 - 142 / 2 = 188.5, which CInt rounds to the even 188; the right
                ' button sits at 519 - 142 - 18 = 359.
                ButtonsTable(1).Left = CInt(Me.Width / 2 - ButtonsTable(0).Width / 2)
                ButtonsTable(2).Left = CInt(Me.Width - ButtonsTable(2).Width - 18)

                ButtonsTable(0).Text = Btn0Text
                ButtonsTable(1).Text = Btn1Text
                ButtonsTable(2).Text = Btn2Text
            ElseIf NoOfButtons = 2 Then
                ButtonsTable(0).Left = 18
                ButtonsTable(1).Left = CInt(Me.Width - ButtonsTable(1).Width - 18)

                ButtonsTable(0).Text = Btn0Text
                ButtonsTable(1).Text = Btn1Text
            Else
                ButtonsTable(0).Left = CInt(Me.Width / 2 - ButtonsTable(0).Width / 2)
                ButtonsTable(0).Text = Btn0Text
            End If

            For i = 0 To NoOfButtons - 1
                Me.Controls.Add(ButtonsTable(i))
            Next
        End If

        'info label
        TextBoard = New clsLabel2()
        TextBoard.Top = 55
        TextBoard.Left = 142
        TextBoard.Width = 351
        TextBoard.Height = 157
        TextBoard.BackColor = Color.FromArgb(239, 238, 227) '#EFEEE3

        TextBoard.TextAlign = alignText
        TextBoard.TextMarginLeft = 2
        TextBoard.TextMarginRight = 2
        TextBoard.Font = FontInfo
        Me.Controls.Add(TextBoard)

        ' The width passed is 347, which is the panel's 351 less the 2-pixel left and right
        ' margins set above.
        TextBoard.Text = textPart(Text, TextBoard.Font, TextBoard.Width - 4)

        ' Goes through the Ico setter, so the default icon box is created at the end of
        ' construction.
        Ico = "frm_Dialog_ikona_snap"

    End Sub


    Private Sub ButtonClick(ByVal myObject As Object, ByVal myEventArgs As System.EventArgs)
        ' Only mGraphicButton instances are wired to this handler, so the cast matches.
        Dim Btn As mGraphicButton = CType(myObject, mGraphicButton)
        ' Callers read this shared value after the dialog closes to learn which button was chosen.
        GlobalVariables.AdvAnswer = CType(Btn.Code, Constans.Keyboard)
        Close()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim gr As Graphics = e.Graphics

        ' The private BackgroundImage field is drawn by hand at the origin before the base class
        ' raises Paint.
        gr.DrawImage(BackgroundImage, 0, 0)

        MyBase.OnPaint(e)
    End Sub

    Protected Sub LoadIcoImage()
        If IsIco = False Then
            AddIco()
        Else
            ' The old box is disposed before a new one is added, so icons never stack.
            IconPictBox.Dispose()
            IsIco = False
            AddIco()
        End If
    End Sub

    Private Sub AddIco()
        ' An empty name leaves no icon, and IsIco stays False.
        If Not Ico = "" Then
            IconPictBox = New mStretchPictbox()
            IconPictBox.Left = 5
            IconPictBox.Top = 55
            IconPictBox.Width = 133
            IconPictBox.Height = 155

            IconPictBox.Image = clsResources.getBitmap(Ico)

            Me.Controls.Add(IconPictBox)
            IsIco = True
        End If
    End Sub

End Class
