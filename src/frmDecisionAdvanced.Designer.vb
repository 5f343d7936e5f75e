Partial Class frmDecisionAdvanced

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not BackgroundImage Is Nothing Then
            BackgroundImage.Dispose()
            BackgroundImage = Nothing
        End If
        FontButton.Dispose()
        FontWindowTitle.Dispose()
        FontButton.Dispose()
        FontWindowTitle.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
