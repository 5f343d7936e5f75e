''' <summary>
''' Header of an archived session, opened by the edit button of the sessions list: its name and
''' start are shown, its fuel is chosen again through frmFuelSelect (which hands the chosen Fuel row
''' back in DataCollection) and saved to S_FUEL.
''' </summary>
Public Class frmSessionHeader
    Inherits Form

    ''' <summary>
    ''' The Fuel row chosen in frmFuelSelect, or Nothing when nothing new was chosen.
    ''' </summary>
    Public DataCollection As Collection
    Private intSessionID As Integer
    Private intFuelID As Integer
    Private lblFuel As clsLabel2
    Private btnSave As mGraphicButton

    Public Sub New()
        Me.Name = "frmSessionHeader"
        Me.FormBorderStyle = FormBorderStyle.None
        Me.StartPosition = FormStartPosition.Manual
        Me.Size = New Size(640, 430)
        Me.Location = New Point(0, 50)
        Me.BackColor = Color.FromArgb(113, 147, 174)

        Dim btnClose As New mGraphicButton
        btnClose.Name = "btnClose"
        btnClose.Location = New Point(0, 380)
        btnClose.Size = New Size(50, 50)
        btnClose.PlacementType = PlacementType.ONLY_ICO
        btnClose.IcoFilePath = "btn_46x46_cancel"
        AddHandler btnClose.Click, AddressOf FormClose
        Me.Controls.Add(btnClose)

        btnSave = New mGraphicButton
        btnSave.Name = "btnSave"
        btnSave.Location = New Point(50, 380)
        btnSave.Size = New Size(50, 50)
        btnSave.PlacementType = PlacementType.ONLY_ICO
        btnSave.IcoFilePath = "btn_Save"
        btnSave.Enabled = False
        AddHandler btnSave.Click, AddressOf SaveData
        Me.Controls.Add(btnSave)

        lblFuel = New clsLabel2
        lblFuel.Name = "lblFuel"
        lblFuel.Font = FontFromLogFont(Font_24px_normal)
        lblFuel.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        lblFuel.TransparentBackground = False
        lblFuel.BackColor = Color.FromArgb(214, 220, 221)
        lblFuel.Location = New Point(10, 120)
        lblFuel.Size = New Size(620, 50)
        AddHandler lblFuel.MouseUp, AddressOf SelectFuel
        Me.Controls.Add(lblFuel)
    End Sub

    Public Overloads Sub ShowDialog(ByVal SessionID As Integer)
        Dim rec As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.Session, "*", "S_ID = @id", "", New Object() {"@id", SessionID})
        If rec Is Nothing Then Exit Sub
        intSessionID = SessionID
        intFuelID = CInt(rec("S_FUEL"))
        StatusBar.Text = CStr(rec("S_NAME")) & "  " & CDate(rec("S_DATE_CREATION")).ToString(strDateTimeFormat)
        lblFuel.Text = FuelName(clsDataBase.mGetField(clsDataBase.TableName.Fuel, "F_NAME", "F_ID = @id", "", New Object() {"@id", intFuelID}))
        Me.TopMost = True
        MyBase.ShowDialog()
    End Sub

    Private Sub SelectFuel(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim frmFuel As New frmFuelSelect
        frmFuel.Owner = Me
        frmFuel.ShowDialog(intFuelID, True, Me.Name)
        frmFuel.Dispose()
        If DataCollection IsNot Nothing Then
            intFuelID = CInt(DataCollection("F_ID"))
            lblFuel.Text = FuelName(DataCollection("F_NAME"))
            btnSave.Enabled = True
        End If
        StatusBar.HideQuickMenuIco()
    End Sub

    Private Sub SaveData(ByVal sender As Object, ByVal e As EventArgs)
        btnSave.Enabled = Not clsDataBase.mSaveRecord(clsDataBase.TableName.Session, "S_FUEL", "@fuel", "S_ID = @id", New Object() {"@fuel", intFuelID, "@id", intSessionID})
    End Sub

    Private Sub FormClose(ByVal sender As Object, ByVal e As EventArgs)
        StatusBar.Text = ""
        Me.Close()
    End Sub

End Class
