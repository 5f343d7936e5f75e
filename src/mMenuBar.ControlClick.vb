Imports mPhoton_S.GlobalVariables
Imports mPhoton_S.Constans
Imports mPhoton_S.clsDataBase

Partial Public Class mMenuBar
    Inherits mButtonLayout

    ''' <summary>
    ''' Every extra button of every bar. The bar's Code (its menu item) says which setting or list
    ''' the button belongs to; the button's Number (place) and Code (select 3, edit 2, delete 1,
    ''' view 0, print 5, copy 3 on the file lists, language export 8 and user language 9) say what
    ''' it does. The measurement settings of level 1 wait for the save button of the navigation
    ''' bar; every other choice takes effect and is stored at once.
    ''' </summary>
    Private Sub AddControlClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim btn As mGraphicButton = CType(sender, mGraphicButton)
        Dim mMenu As mMenu = CType(Parent, mMenu)
        Dim resKbd As NumKbdResult
        Dim iLevel As Integer = PhotonMenu.LevelNumber
        Dim iID As Integer = CInt(ValueData)

        Select Case Code
            Case 17 To 22 ' Measurement settings, saved by the navigation bar's save button
                Select Case Code
                    Case 17 ' Averaging time, or the average of the whole session (1÷N)
                        If btn.Code = 255 Then
                            UserDisplayMode = DisplayMode.SessionTime
                        Else
                            UserDisplayMode = DisplayMode.AVRTime
                            ValueData = btn.Code
                        End If
                        ResultsDisplayMode = UserDisplayMode
                    Case 18 ' NO in NOx: 95 % or 97 % as the analyser has it, or typed in
                        If btn.Number = 2 Then
                            resKbd = frmKeybordNum.EditNumber(ValueData.ToString, 0, 100, Text, "%", "", True, True)
                            If resKbd.canceled Then Exit Sub
                            ValueData = Val(resKbd.number)
                            NOinNOxSource = NOinNOxSourceList.User
                        Else
                            ValueData = btn.Code
                            NOinNOxSource = NOinNOxSourceList.Analyzer
                        End If
                    Case 19 ' O2 reference: 3 %, 11 %, the active fuel's, or typed in
                        Select Case btn.Number
                            Case 0, 1
                                ValueData = btn.Code
                                O2LevelSource = O2LevelSrcType.Analyzer
                            Case 2
                                ValueData = CDbl(mGetField(TableName.Fuel, "F_FUEL_O2_REL", "F_ID = @id", "", New Object() {"@id", ActiveFuelID}))
                                O2LevelSource = O2LevelSrcType.Fuel
                            Case 3
                                resKbd = frmKeybordNum.EditNumber(ValueData.ToString, 0, 21, Text, "%", "", True, True)
                                If resKbd.canceled Then Exit Sub
                                ValueData = Val(resKbd.number)
                                O2LevelSource = O2LevelSrcType.User
                        End Select
                    Case Else ' Units of temperature, atmospheric and differential pressure
                        ValueData = btn.Code
                End Select
                BarRefresh()
                DeselectOtherAdditionals()
                TextColor = ChangeColor
                mMenu.NavigationBar.ShowSaveButton()

            Case 31 ' Pump efficiency: the top of the band BarRefresh shows for the button
                PVHData.PumpEfficiency_new = CInt(Choose(btn.Number + 1, 100, 65, 35, 0))
                mSaveRecord(TableName.Settings, "SET_DRYER_POMP", "@pump", "SET_ID=1", New Object() {"@pump", PVHData.PumpEfficiency_new})
                BarRefresh()

            Case 32 ' Backlight 15, 10 or 5 of 15, or typed in; sent to the PC104 controller
                If btn.Number = 3 Then
                    resKbd = frmKeybordNum.EditNumber(BacklightLevel.ToString, 1, 15, Text, "", "", True, True)
                    If resKbd.canceled Then Exit Sub
                    BacklightLevel = CInt(Val(resKbd.number))
                Else
                    BacklightLevel = 15 - 5 * btn.Code
                End If
                mSaveRecord(TableName.Settings, "SET_BACKLIGHT", "@level", "SET_ID=1", New Object() {"@level", BacklightLevel})
                pCom.PC104_BacklightLevel(CByte(BacklightLevel), Nothing)
                BarRefresh()

            Case 42 To 46 ' Work modes: start (button 0), the cycle editors, XL and 3XL lengths
                If btn.Number = 0 Then
                    If Not IsChecked Then
                        Select Case Code
                            Case 42
                                MainForm.RestartContinousMeasurmentPhase()
                            Case 43
                                StartCyclic()
                            Case 44
                                If Not MainForm.InitializeTimeTableMeasurement() Then Exit Sub
                            Case 45
                                WorkMode = Work_Mode.XL
                                XLPhase = XLMeasurement.WaitForStart
                            Case 46
                                WorkMode = Work_Mode._3XL
                                _3XLPhase = _3XLMeasurement.Defining
                        End Select
                        mMenu.CloseMenu(sender, e)
                        Exit Sub
                    End If
                ElseIf Code = 43 Then
                    Dim frmCycle As New frmWorkCycle
                    frmCycle.ShowDialog()
                    frmCycle.Dispose()
                ElseIf Code = 44 Then
                    Dim frmScheduler As New frmSchedulerWorkCycle
                    frmScheduler.ShowDialog()
                    frmScheduler.Dispose()
                ElseIf Code = 45 Then
                    XLCycleLength = btn.Code * 60
                    mSaveRecord(TableName.TimeCycle, "T_XL_TIME", "@time", "T_ID = 1", New Object() {"@time", XLCycleLength})
                Else
                    _3XLCycleLength = btn.Code * 60
                    mSaveRecord(TableName.TimeCycle, "T_3XL_TIME", "@time", "T_ID = 1", New Object() {"@time", _3XLCycleLength})
                End If
                BarRefresh()
                DeselectOtherAdditionals()

            Case 53 ' CO2 zero level (ppm) in the EEPROM of the CO2 module, page 264
                If btn.Number = 1 Then
                    resKbd = frmKeybordNum.EditNumber(ValueData.ToString, 0, 2000, Text, "ppm", "", True, True)
                    If resKbd.canceled Then Exit Sub
                    Dim iPpm As Integer = CInt(Val(resKbd.number))
                    If pCom.Save2BToEE(pMeasureBlocks(1).address >> 4, 264, 3, CByte(iPpm And &HFF), CByte(iPpm >> 8)) Then ValueData = iPpm
                    BarRefresh()
                End If

            Case 81 ' Service CSV of the live results: switched on and off, or one row now
                If btn.Number = 0 Then
                    bolServiceSavings2CSV = Not bolServiceSavings2CSV
                Else
                    saveResults2csv()
                End If
                BarRefresh()
                DeselectOtherAdditionals()

            Case 109 ' Client company: chosen from the firms, or the active object's firm
                If btn.Number = 0 Then
                    Dim frmFirms As New frmFirmSelect
                    mMenu.DataCollection = Nothing
                    frmFirms.Owner = mMenu
                    frmFirms.ShowDialog(mMenu.Name, ClientCompanyID, True)
                    frmFirms.Dispose()
                    If mMenu.DataCollection IsNot Nothing Then
                        ClientCompanyID = CInt(mMenu.DataCollection("C_ID"))
                        ClientCompSrc = 0
                    End If
                Else
                    ClientCompSrc = CByte(IIf(btn.IsPressed, 1, 0))
                    SynchronizeClientCompany()
                End If
                BarRefresh()
                DeselectOtherAdditionals()

            Case 114 ' Automatic database backup: never, every cycle, or every 2 to 4 cycles
                mSaveRecord(TableName.Settings, "SET_DB_AUTO_BACKUP", "@weeks", "SET_ID=1", New Object() {"@weeks", btn.Number})
                BarRefresh()
                DeselectOtherAdditionals()

            Case PhotonMenu.FuelListStart To PhotonMenu.FuelListStart + PhotonMenu.FuelListLength - 1, _
                 PhotonMenu.FuelDBListStart To PhotonMenu.FuelDBListStart + PhotonMenu.FuelDBListLength - 2
                Select Case btn.Code
                    Case 3 ' The active fuel: its constants go to the calculations
                        ActiveFuelID = iID
                        mSaveRecord(TableName.Settings, "SET_ACTIVE_FUEL", "@fuel", "SET_ID=1", New Object() {"@fuel", ActiveFuelID})
                        Synchronize02Level()
                        mMenu.BarsRefresh()
                    Case 0, 2
                        ShowFuelEditorViewer(iID, btn.Code = 2)
                        If btn.Code = 2 Then mMenu.ReloadMenu(iLevel, True, CStr(arrLang("mDecision_065")), CStr(arrLang("mDecision_062")))
                    Case 1
                        If AskDeleteRecord() Then
                            mSaveRecord(TableName.Fuel, "F_ACTIVE", "0", "F_ID = @id", New Object() {"@id", iID})
                            mMenu.ReloadMenu(iLevel, True, CStr(arrLang("mDecision_065")), CStr(arrLang("mDecision_062")))
                        End If
                    Case 5
                        PrintOut(FileType.Tmpl_Fuel, iID)
                End Select

            Case PhotonMenu.UsersLevelStart To PhotonMenu.UsersLevelStart + PhotonMenu.UsersLevelLength - 2, _
                 PhotonMenu.ClientsLevelStart To PhotonMenu.ClientsLevelStart + PhotonMenu.ClientsLevelLength - 2, _
                 PhotonMenu.ObjectsLevelStart To PhotonMenu.ObjectsLevelStart + PhotonMenu.ObjectsLevelLength - 2, _
                 PhotonMenu.CompanyLevelStart To PhotonMenu.CompanyLevelStart + PhotonMenu.CompanyLevelLength - 2
                ' Levels 16 operators, 17 customers, 18 objects and 19 firms.
                Select Case btn.Code
                    Case 0, 2 ' View, or edit
                        Select Case iLevel
                            Case 16 : ShowOperatorForm(iID, CInt(IIf(btn.Code = 2, 1, 0)), Text)
                            Case 17 : ShowCustomerForm(iID, CInt(IIf(btn.Code = 2, 1, 0)), Text)
                            Case 18 : ShowObjectForm(iID, CInt(IIf(btn.Code = 2, 1, 0)))
                            Case 19 : ShowFirmForm(iID, CInt(IIf(btn.Code = 2, 1, 0)))
                        End Select
                    Case 1 ' Delete: the record leaves the lists (its ACTIVE flag), the sessions keep it
                        If Not AskDeleteRecord() Then Exit Sub
                        Select Case iLevel
                            Case 16, 17 : mSaveRecord(TableName.Person, "P_ACTIVE", "0", "P_ID = @id", New Object() {"@id", iID})
                            Case 18 : mSaveRecord(TableName.Object_tab, "O_ACTIVE", "0", "O_ID = @id", New Object() {"@id", iID})
                            Case 19 : mSaveRecord(TableName.Company, "C_ACTIVE", "0", "C_ID = @id", New Object() {"@id", iID})
                        End Select
                    Case 5 ' Record sheet
                        PrintOut(CType(Choose(iLevel - 15, FileType.Tmpl_Person, FileType.Tmpl_Person, FileType.Tmpl_Object, FileType.Tmpl_Firm), FileType), iID)
                        Exit Sub
                End Select
                mMenu.ReloadMenu(iLevel, True, CStr(arrLang("mDecision_065")), CStr(arrLang("mDecision_062")))

            Case PhotonMenu.SessionsLevelStart To PhotonMenu.SessionsLevelStart + PhotonMenu.SessionsLevelLength - 1
                Select Case btn.Code
                    Case 0 ' Export to the USB stick
                        Dim frmExp As New frmExport
                        frmExp.ShowDialog(iID.ToString)
                        frmExp.Dispose()
                    Case 1 ' Shown on the result screens and graphs
                        mMenu.CloseMenu(sender, e)
                        clsGraph.loadSession(iID)
                    Case 2 ' Its header: name, fuel and notes
                        Dim frmHeader As New frmSessionHeader
                        frmHeader.ShowDialog(iID)
                        frmHeader.Dispose()
                        mMenu.ReloadMenu(20, True, CStr(arrLang("mDecision_065")), CStr(arrLang("mDecision_063")))
                    Case 3 ' Deleted with its results
                        If AskDeleteRecord() Then
                            MainForm.DeleteRecordings(iID)
                            mMenu.ReloadMenu(20, True, CStr(arrLang("mDecision_065")), CStr(arrLang("mDecision_063")))
                        End If
                End Select

            Case PhotonMenu.ImageFilesLevelStart To PhotonMenu.ImageFilesLevelStart + PhotonMenu.ImageFilesLevelLength - 2, _
                 PhotonMenu.PrintoutFilesLevelStart To PhotonMenu.PrintoutFilesLevelStart + PhotonMenu.PrintoutFilesLevelLength - 1, _
                 PhotonMenu.TemplateFilesLevelStart To PhotonMenu.TemplateFilesLevelStart + PhotonMenu.TemplateFilesLevelLength - 2, _
                 PhotonMenu.PrintScrFilesLevelStart To PhotonMenu.PrintScrFilesLevelStart + PhotonMenu.PrintScrFilesLevelLength - 1, _
                 PhotonMenu.ArchiveDBLevelStart To PhotonMenu.ArchiveDBLevelStart + PhotonMenu.ArchiveDBLevelLength - 1
                ' Levels 21 images, 22 printouts, 23 templates, 24 screenshots and 28 DB archives.
                Select Case btn.Code
                    Case 0
                        Dim frmView As New frmPreview
                        frmView.ShowDialog(iID)
                        frmView.Dispose()
                    Case 1
                        DeleteFile(iID, Text)
                        mMenu.ReloadMenu(iLevel, True, CStr(arrLang("mDecision_065")), CStr(arrLang("mDecision_078")))
                    Case 3 ' Copy to the USB stick
                        If bolPenDrive Then
                            CopyFileThread(iID, Text, strActiveUSB)
                        Else
                            MyMsgBox(cDecisionIco.INFO, CStr(arrLang("frmStatus_044")) & ":", CStr(arrLang("frmExport_012")) & ".")
                        End If
                    Case 5
                        PrintOut(CType(Choose(iLevel - 20, FileType.Tmpl_Image, FileType.Tmpl_Printout, 0, FileType.Tmpl_Printscreen), FileType), iID)
                End Select

            Case PhotonMenu.GasListLevelStart To PhotonMenu.GasListLevelStart + PhotonMenu.GasListLevelLength - 1
                ' ppm (0) or % (1) for the gas block in ValueData, shown at once on the results
                If mSaveRecord(TableName.Settings, "SET_BLOCK" & iID.ToString & "_UNIT", "@unit", "SET_ID=1", New Object() {"@unit", btn.Code}) _
                    AndAlso pMeasureBlocks(iID) IsNot Nothing Then pMeasureBlocks(iID).displayUnit = getUnit(btn.Code, New Unit)
                BarRefresh()
                DeselectOtherAdditionals()

            Case PhotonMenu.LangsLevelStart To PhotonMenu.LangsLevelStart + PhotonMenu.LangsLevelLength - 2
                ' The language marker is in ValueText.
                Select Case btn.Code
                    Case 3
                        If clsLang.Language_SetActive(ValueText) Then
                            clsLang.Language_LoadActive(True)
                            QuickMenu.LoadButtonNames()
                            mMenu.ReloadMenu(-1, True, CStr(arrLang("mDecision_065")), CStr(arrLang("mDecision_113")))
                        End If
                    Case 8
                        If clsLang.Language_ExportFile(ValueText) Then MyMsgBox(cDecisionIco.INFO, CStr(arrLang("frmExport_000")), CStr(arrLang("mDecision_147")))
                    Case 9, 1
                        If btn.Code = 9 Then clsLang.Language_CreateUserLang(ValueText) Else clsLang.Language_DeleteLang(ValueText)
                        mMenu.ReloadMenu(26, True, CStr(arrLang("mDecision_065")), CStr(arrLang("mDecision_113")))
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Asks, as DeleteFile does, whether the record named on this bar is to be deleted.
    ''' </summary>
    Private Function AskDeleteRecord() As Boolean
        AskForDelete(CStr(arrLang("mDecision_080")), CStr(arrLang("mDecision_079")) & vbCrLf & Text & vbCrLf & CStr(arrLang("mDecision_005")))
        Return YesNoCancel = Answer.YES
    End Function

End Class
