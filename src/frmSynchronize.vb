''' <summary>
''' Builds a fixed-size modal synchronization screen with a "Parametry" panel and a bottom toolbar
''' of icon buttons over a menu-bar image. The constructor sizes and colours the form and calls
''' CreateForm to add every control. ShowDialog puts the title on the shared status bar, records the
''' opening time through FormShow, hides the quick-menu icon and then shows the form modally above
''' other windows. FormClose, wired to the close button, clears the status bar text and brings the
''' quick-menu icon back, undoing what ShowDialog set.
''' </summary>
Public Class frmSynchronize

    ''' <summary>
    ''' Holds the moment the dialog was opened, refreshed by FormShow on each ShowDialog call.
    ''' </summary>
    Private intTimeSynchro As DateTime

    Private strFormTitle As String

    Private arrLabelCaption(6) As clsLabel2
    Private arrLabelParameters(6) As clsLabel2

    Private btnSave As mGraphicButton

    ''' <summary>
    ''' These starting fonts are replaced in CreateForm by fonts built from the shared logical font
    ''' settings.
    ''' </summary>
    Dim Font1 As New Font("Arial", 17, FontStyle.Regular)
    Dim Font4 As New Font("Arial", 10, FontStyle.Regular)

    Public Sub New()
        MyBase.New()

        'Required by the Windows Form Designer
        InitializeComponent()

        SuspendLayout()

        Size = New System.Drawing.Size(640, 430)
        Location = New System.Drawing.Point(0, 50)

        BackColor = Color.FromArgb(113, 147, 174)

        ' Lets the form receive key events before the focused control does.
        KeyPreview = True

        CreateForm()
    End Sub

    Private Sub FormShow()
        intTimeSynchro = Date.Now
    End Sub

    Public Sub FormClose(ByVal sender As Object, ByVal e As EventArgs)
        GlobalVariables.StatusBar.Text = ""
        GlobalVariables.StatusBar.ShowQuickMenuIco()
        Me.Close()
    End Sub

    Private Sub SnapShotMe(ByVal sender As Object, ByVal e As EventArgs)
        modMain.SnapShot("device", Nothing)
    End Sub

    ''' <summary>
    ''' The status bar is set up before MyBase.ShowDialog, because that call blocks until the form
    ''' closes.
    ''' </summary>
    Public Sub ShowDialog(Optional ByVal strMode As String = "Import")
        strFormTitle = "synchronizacja"
        GlobalVariables.StatusBar.Text = strFormTitle
        FormShow()

        GlobalVariables.StatusBar.HideQuickMenuIco()

        Me.TopMost = True
        MyBase.ShowDialog()
    End Sub

    Private Sub CreateForm()
        SuspendLayout()

        Font1 = FontFromLogFont(GlobalVariables.Font_24px_normal)
        Font4 = FontFromLogFont(GlobalVariables.Font_14px_bold)

        ' The caption label at (5,48) is 346x327, matching its background bitmap, and shows its
        ' text centred at the top.
        arrLabelCaption(0) = New clsLabel2()
        arrLabelCaption(0).Location = New Point(5, 48)
        arrLabelCaption(0).Size = New Size(346, 327)
        arrLabelCaption(0).TextAlign = clsLabel2.TextAlignType.TopCenter
        arrLabelCaption(0).Text = "Parametry"
        arrLabelCaption(0).BackgroundImg = clsResources.getBitmap("field_346x327_shape")
        Me.Controls.Add(arrLabelCaption(0))


        ' Toolbar buttons are 50x50 squares on y=380. Close sits at x=0 and the rest run leftward
        ' from the right edge: up 590, down 540, snapshot 490, help 440, save 390. With the
        ' 50-pixel bar they fill the bottom of the 430-pixel form.
        Dim btnClose As New mGraphicButton()
        btnClose.Name = "btnClose"
        btnClose.Text = ""
        btnClose.Location = New Point(0, 380)
        btnClose.Size = New Size(50, 50)
        btnClose.PlacementType = PlacementType.ONLY_ICO
        btnClose.IcoFilePath = "btn_46x46_cancel"
        Me.Controls.Add(btnClose)
        AddHandler btnClose.Click, AddressOf FormClose

        Dim btnScrollUp As New mGraphicButton()
        btnScrollUp.Name = "btnScrollUp"
        btnScrollUp.Text = ""
        btnScrollUp.Location = New Point(590, 380)
        btnScrollUp.Size = New Size(50, 50)
        btnScrollUp.PlacementType = PlacementType.ONLY_ICO
        btnScrollUp.IcoFilePath = "ico_46x46_up"
        btnScrollUp.GreyedIcoFilePath = "ico_46x46_up_OFF"
        ' The scroll buttons start disabled, so they show their greyed icons.
        btnScrollUp.Enabled = False
        Me.Controls.Add(btnScrollUp)

        Dim btnScrollDown As New mGraphicButton()
        btnScrollDown.Name = "btnScrollDown"
        btnScrollDown.Text = ""
        btnScrollDown.Location = New Point(540, 380)
        btnScrollDown.Size = New Size(50, 50)
        btnScrollDown.PlacementType = PlacementType.ONLY_ICO
        btnScrollDown.IcoFilePath = "ico_46x46_down"
        btnScrollDown.GreyedIcoFilePath = "ico_46x46_down_OFF"
        btnScrollDown.Enabled = False
        Me.Controls.Add(btnScrollDown)

        Dim btnSnapShot As New mGraphicButton()
        btnSnapShot.Name = "btnSnapShot"
        btnSnapShot.Text = ""
        btnSnapShot.Location = New Point(490, 380)
        btnSnapShot.Size = New Size(50, 50)
        btnSnapShot.PlacementType = PlacementType.ONLY_ICO
        btnSnapShot.IcoFilePath = "ico_46x46_snapshot"
        Me.Controls.Add(btnSnapShot)
        AddHandler btnSnapShot.Click, AddressOf SnapShotMe

        Dim btnHelpShow = New mGraphicButton
        btnHelpShow.Name = "btnHelpShow"
        btnHelpShow.Text = ""
        btnHelpShow.Location = New Point(440, 380)
        btnHelpShow.Size = New Size(50, 50)
        btnHelpShow.PlacementType = PlacementType.ONLY_ICO
        btnHelpShow.IcoFilePath = "ico_46x46_help"
        AddHandler btnHelpShow.Click, AddressOf modMain.ShowScreenHelp
        Me.Controls.Add(btnHelpShow)

        ' Save is kept in a field, so it stays reachable after CreateForm returns. It starts
        ' disabled with its greyed icon.
        btnSave = New mGraphicButton()
        btnSave.Name = "btnSave"
        btnSave.Text = ""
        btnSave.Location = New Point(390, 380)
        btnSave.Size = New Size(50, 50)
        btnSave.PlacementType = PlacementType.ONLY_ICO
        btnSave.IcoFilePath = "btn_Save"
        btnSave.GreyedIcoFilePath = "ico_46x46_save_OFF"
        btnSave.Enabled = False
        Me.Controls.Add(btnSave)

        ' The bar is added last and covers the same strip as the buttons. Controls added earlier
        ' sit higher in the z-order, so the buttons draw on top of it.
        Dim DolnaBelka As New mStretchPictbox()
        DolnaBelka.Name = "DolnaBelka"
        DolnaBelka.Location = New Point(0, 380)
        DolnaBelka.Size = New Size(640, 50)
        DolnaBelka.Image = clsResources.getBitmap("bg_menuBar")
        Me.Controls.Add(DolnaBelka)
    End Sub
End Class
