Imports System.Windows.Forms

Partial Class mDecisionWindow
    Inherits Form

    Private WindowTitle As mStretchPictbox
    Private TextBoard As clsLabel2
    Private ButtonsTable As mGraphicButton()
    Private IconPictBox As mStretchPictbox
    Private Progress As ProgressBar

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If BackgroundImage Is Nothing = False Then

            BackgroundImage.Dispose()
            BackgroundImage = Nothing

        End If

        Me.FontButton.Dispose()
        Me.FontWindowTitle.Dispose()

        Me.FontButton.Dispose()
        Me.FontWindowTitle.Dispose()

        MyBase.Dispose(disposing)
    End Sub

End Class
