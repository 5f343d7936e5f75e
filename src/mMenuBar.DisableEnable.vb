Partial Public Class mMenuBar
    Inherits mPhoton_S.mButtonLayout

#Region " ======== Disable/Enable Bar ======== "

    ''' <summary>
    ''' Disables the menubar.
    ''' </summary>
    Private Sub DisableBar()
        ' Release the current font's resources before replacing it, since every disable or enable
        ' call creates a new font.
        Me.Font.Dispose()
        Me.Font = New System.Drawing.Font("Arial", 15, FontStyle.Italic)
        Me.TextColor = Color.Gray
        ' A disabled bar ignores taps.
        Me.Enabled = False
    End Sub

    ''' <summary>
    ''' Enables the menubar by setting enabled to true.
    ''' </summary>
    Private Sub EnableBar()
        Me.Font.Dispose()
        Me.Font = FontFromLogFont(GlobalVariables.Font_24px_bold)
        Me.TextColor = Color.White
        Me.Enabled = True
    End Sub

#End Region

End Class
