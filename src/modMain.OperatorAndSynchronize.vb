Partial Public Module modMain

    ''' <summary>
    ''' The operator login: the operators as they are now (LoadOperator(0) reads arrUser) in
    ''' frmOperatorSelect, then the chosen one made active. Called from the menu and the quick menu.
    ''' </summary>
    Public Sub SelectOperator()
        LoadOperator(0)
        OperatorSelect = New frmOperatorSelect
        OperatorSelect.ShowDialog(True)
        OperatorSelect.Dispose()
        LoadOperator(ActiveUserID)
    End Sub

    ''' <summary>
    ''' Makes the active fuel take effect: an O2 reference that follows the fuel becomes the fuel's
    ''' (F_FUEL_O2_REL, kept in the operator's settings), the fuel's constants go to the
    ''' calculations and the buffers take both.
    ''' </summary>
    Public Sub Synchronize02Level()
        If O2LevelSource = O2LevelSrcType.Fuel Then
            O2Level = CByte(clsDataBase.mGetField(clsDataBase.TableName.Fuel, "F_FUEL_O2_REL", "F_ID = @id", "", New Object() {"@id", ActiveFuelID}))
            clsDataBase.mSaveRecord(clsDataBase.TableName.PersonSettings, "PS_O2_REL", "@o2", "PS_ID = @id", New Object() {"@o2", O2Level, _
                "@id", CInt(clsDataBase.mGetField(clsDataBase.TableName.Person, "P_SETTINGS", "P_ID = @id", "", New Object() {"@id", ActiveUserID}))})
        End If
        loadFuelParams()
        If pBuffers IsNot Nothing Then pBuffers.SetParameters(255, 255.0!, 255, 255.0!, 255.0!, 255.0!)
        If pBuffers_tmp IsNot Nothing Then pBuffers_tmp.SetParameters(255, 255.0!, 255, 255.0!, 255.0!, 255.0!)
    End Sub

    ''' <summary>
    ''' With the client company following the object (ClientCompSrc 1), the active object's firm
    ''' becomes the client company.
    ''' </summary>
    Public Sub SynchronizeClientCompany()
        If ClientCompSrc = 1 Then
            ClientCompanyID = CInt(clsDataBase.mGetField(clsDataBase.TableName.Object_tab, "O_FIRM", "O_ID = @id", "", New Object() {"@id", ActiveObjectID}))
        End If
    End Sub

    ''' <summary>
    ''' frmFuelParameters on fuel FuelID (0: a new fuel), editable or only shown. Changed constants
    ''' of the active fuel go to the calculations.
    ''' </summary>
    Public Sub ShowFuelEditorViewer(ByVal FuelID As Integer, ByVal bolEdit As Boolean)
        Dim frmFuel As New frmFuelParameters
        frmFuel.intFuelId = FuelID
        frmFuel.ShowDialog(bolEdit)
        frmFuel.Dispose()
        If bolEdit And FuelID = ActiveFuelID Then Synchronize02Level()
    End Sub

End Module
