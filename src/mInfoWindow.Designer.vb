Imports System.IO

Partial Class mInfoWindow
    Inherits Form

#Region " Windows Form-Designer-Code "

    Private Sub InitializeComponent()

        '-------------------------------------------
        'inint WebBrowser and set properties
        '-------------------------------------------
        Me.WebBrowser = New System.Windows.Forms.WebBrowser
        Me.lblInfo = New clsLabel2
        Me.btnClose = New mGraphicButton
        Me.btnSnapShot = New mGraphicButton
        Me.btnBack = New clsButton
        Me.btnIndex = New clsButton
        Me.btnForward = New clsButton
        Me.SuspendLayout()

        '
        'btnClose
        '
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Text = ""
        Me.btnClose.Location = New System.Drawing.Point(0, 380)
        Me.btnClose.Size = New System.Drawing.Size(50, 50)
        Me.btnClose.PlacementType = PlacementType.ONLY_ICO
        Me.btnClose.IcoFilePath = "btn_46x46_cancel"
        AddHandler btnClose.Click, AddressOf BtnExitClick

        '
        'lblInfo
        '
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Text = ""
        Me.lblInfo.Font = FontFromLogFont(Font_12px_bold)
        Me.lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        Me.lblInfo.TextMarginLeft = 55
        Me.lblInfo.TextMarginTop = 3
        Me.lblInfo.Size = New System.Drawing.Size(640, 50)
        Me.lblInfo.Location = New System.Drawing.Point(0, 380)
        Me.lblInfo.BackgroundImg = clsResources.getBitmap("bg_menuBar")
        Me.lblInfo.BringToFront()

        '
        ' btnForward
        '
        Me.btnForward.IMG_Normal = clsResources.getBitmap("btn_50x50_arrowRight_Up")
        Me.btnForward.IMG_Normal_over = clsResources.getBitmap("btn_50x50_arrowRight_Down")
        Me.btnForward.IMG_Disabled = clsResources.getBitmap("btn_50x50_arrowRight_Disabled")
        Me.btnForward.Location = New System.Drawing.Point(590, 380)
        Me.btnForward.Name = "btnForward"
        Me.btnForward.Size = New System.Drawing.Size(50, 50)

        '
        ' btnIndex
        '
        Me.btnIndex.IMG_Normal = clsResources.getBitmap("btn_50x50_up_Down")
        Me.btnIndex.IMG_Normal_over = clsResources.getBitmap("btn_50x50_up_press")
        Me.btnIndex.Location = New System.Drawing.Point(540, 380)
        Me.btnIndex.Name = "btnIndex"
        Me.btnIndex.Size = New System.Drawing.Size(50, 50)

        '
        ' btnBack
        '
        Me.btnBack.IMG_Normal = clsResources.getBitmap("btn_50x50_arrowLeft_Up")
        Me.btnBack.IMG_Normal_over = clsResources.getBitmap("btn_50x50_arrowLeft_Down")
        Me.btnBack.IMG_Disabled = clsResources.getBitmap("btn_50x50_arrowLeft_Disabled")
        Me.btnBack.Location = New System.Drawing.Point(490, 380)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(50, 50)


        '
        'btnSnapShot
        '
        Me.btnSnapShot.Name = "btnSnapShot"
        Me.btnSnapShot.Text = ""
        Me.btnSnapShot.Location = New System.Drawing.Point(440, 380)
        Me.btnSnapShot.Size = New System.Drawing.Size(50, 50)
        Me.btnSnapShot.PlacementType = PlacementType.ONLY_ICO
        Me.btnSnapShot.IcoFilePath = "ico_46x46_snapshot"
        AddHandler btnSnapShot.Click, AddressOf SnapShotClick

        '
        'WebBrowser
        '
        Me.WebBrowser.Location = New System.Drawing.Point(0, 0)
        Me.WebBrowser.Name = "WebBrowser"
        Me.WebBrowser.Capture = False
        Me.WebBrowser.Size = New System.Drawing.Size(640, 380)
        If File.Exists(Me.strFileToOpen) Then
            Me.WebBrowser.Url = FileUri(Me.strFileToOpen)
        End If

        '-------------------------------------------
        'Add objects to the Form
        '-------------------------------------------
        '
        'Form
        '
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Me.BackColor = Color.FromArgb(113, 147, 174)
        Me.Name = "mInfoWindow"
        Me.Width = 640
        Me.Height = 430
        Me.Top = 50

        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnSnapShot)
        Me.Controls.Add(Me.btnForward)
        Me.Controls.Add(Me.btnIndex)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.WebBrowser)
        Me.ResumeLayout(False)

    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not (WebBrowser Is Nothing) Then
            WebBrowser.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    Private lblInfo As clsLabel2
    Private btnClose As mGraphicButton
    Private btnSnapShot As mGraphicButton
    Private WithEvents btnBack As clsButton
    Private WithEvents btnIndex As clsButton
    Private WithEvents btnForward As clsButton
    Private WithEvents WebBrowser As System.Windows.Forms.WebBrowser

End Class
