Imports System.Drawing.Imaging

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProgressDialog
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If (Not (components) Is Nothing) Then
                components.Dispose()
            End If
        End If

        If BackgroundImage IsNot Nothing Then
            BackgroundImage.Dispose()
            BackgroundImage = Nothing
        End If

        FontWindowTitle.Dispose()
        If FontInfo IsNot Nothing Then
            FontInfo.Dispose()
        End If

        MyBase.Dispose(disposing)
    End Sub

    'Wymagane przez Projektanta formularzy systemu Windows
    Private components As System.ComponentModel.IContainer

    Private mainMenu1 As System.Windows.Forms.MainMenu

    Private WindowTitle As mStretchPictbox
    Private TextBoard As clsLabel2
    Private IconPictBox As mStretchPictbox

    Private Progress As ProgressBar

    'UWAGA: następująca procedura jest wymagana przez Projektanta formularzy systemu Windows
    'Możesz to modyfikować, używając Projektanta formularzy systemu Windows. 
    'Nie należy modyfikować za pomocą edytora kodu.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Text = "frmProgressDialog"
        FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Width = 519
        Height = 296
        Top = 111
        Left = 61

        TopMost = True
        KeyPreview = True

        BackgroundImage = clsResources.getBitmap("frm_Dialog_message_box")

        WindowTitle = New mStretchPictbox
        WindowTitle.Image = clsResources.getBitmap("frm_Dialog_belka")

        WindowTitle.Left = 18
        WindowTitle.Top = 5
        WindowTitle.Width = 482
        WindowTitle.Height = 42

        WindowTitle.MainFont = FontWindowTitle

        Controls.Add(WindowTitle)


        Progress = New System.Windows.Forms.ProgressBar
        Progress.Width = 482
        Progress.Height = 50
        Progress.Left = 18
        Progress.Top = Me.Height - (82 - Progress.Height) / 2 - 50
        Progress.Minimum = 0
        Me.Controls.Add(Progress)

        TextBoard = New clsLabel2
        TextBoard.Top = 55
        TextBoard.Left = 142
        TextBoard.Width = 351
        TextBoard.Height = 157
        TextBoard.BackColor = Color.FromArgb(239, 238, 227)

        TextBoard.TextAlign = alignText
        TextBoard.TextMarginLeft = 2
        TextBoard.TextMarginRight = 2
        TextBoard.Font = FontInfo

        Controls.Add(TextBoard)

        TextBoard.Text = textPart(Text, TextBoard.Font, TextBoard.Width - 4)

        Ico = "frm_Dialog_ikona_klepsydra"
    End Sub
End Class
