''' <summary>
''' The operator, demo mode, the zeroing steps of the PVH module and the requests for the sensors'
''' flash checksums.
''' </summary>
Partial Public Module modMain

    ''' <summary>
    ''' Reads the operators (active persons of type 0) into arrUser as the select form lists them,
    ''' and makes UserID the active operator: the last operator and the login time are stored as
    ''' the select form stores them, and the operator's own settings are loaded. An ID below 1 only
    ''' reads the list.
    ''' </summary>
    Public Sub LoadOperator(ByVal UserID As Integer)
        arrUser = clsDataBase.mGetRecords(clsDataBase.TableName.Person, "*", "P_TYPE = 0 AND P_ACTIVE = 1", "P_FIRST_NAME, P_LAST_NAME")
        If UserID < 1 Then Exit Sub

        ActiveUserID = UserID
        clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_LAST_USER", "@user", "SET_ID=1", New Object() {"@user", UserID})
        clsDataBase.mSaveRecord(clsDataBase.TableName.Person, "P_LAST_LOG", "GETDATE()", "P_ID=@id", New Object() {"@id", UserID})
        LoadOperatorSettings(UserID)
    End Sub

    ''' <summary>
    ''' Demo mode on or off: the blocks, buffers and modules are made again, by
    ''' InitMeasureBlocks_TEST in demo mode (the analyser is then not asked) or from the analyser's
    ''' modules.
    ''' </summary>
    Public Sub SetTestmode(ByVal bolOn As Boolean)
        TestMode = bolOn
        pBuffers.clearBuffers()
        Array.Clear(pMeasureBlocks, 0, pMeasureBlocks.Length)
        Array.Clear(Modules, 0, Modules.Length)
        InitMeasureBlocks()
    End Sub

    ''' <summary>
    ''' Zeroes the pressure difference sensor of the PVH module, when there is one.
    ''' </summary>
    Public Sub ZeroPVHPdiff()
        If IsPVHModul Then pCom.GSS_ZeroPdiff(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH)
    End Sub

    ''' <summary>
    ''' Calibrates the PVH module's O2 (Parox) sensor before a zeroing, when there is a module.
    ''' </summary>
    Public Sub subKalibrujO2Parox()
        If IsPVHModul Then pCom.GSS_KalibO2Parox(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH)
    End Sub

    ''' <summary>
    ''' Marks the areas of a module's flash that changed; job 16 brings its checksums up to date.
    ''' </summary>
    Public Sub RequestUpdateCRC(ByVal intModule As Integer, ByVal excludes As FlashExclude)
        arrCRCToUpdate(intModule) = arrCRCToUpdate(intModule) Or excludes
        bolUpdateCRC = True
    End Sub

    ''' <summary>
    ''' A zeroing rewrote the zeroing tables of every module fitted.
    ''' </summary>
    Public Sub RequestUpdateCRCAfterZeroing()
        For i As Integer = 1 To Modules.Length - 1
            If Modules(i) IsNot Nothing Then RequestUpdateCRC(i, FlashExclude.FULL_ZEROING)
        Next
    End Sub

    ''' <summary>
    ''' A Pdif zeroing rewrote the SensMulti module's Pdif zero, when the module is fitted.
    ''' </summary>
    Public Sub RequestUpdateCRCAfterPdiffZeroing()
        If Modules(adrSMulti) IsNot Nothing Then RequestUpdateCRC(adrSMulti, FlashExclude.PDIF_ZEROING)
    End Sub

    ''' <summary>
    ''' Job 16: the modules whose flash areas changed (arrCRCToUpdate) get their current flash backup
    ''' (data\flash\flash_&lt;serial&gt;_&lt;name&gt;.br, the image their memory is restored from, as
    ''' the module information screens name it) read again from their 1024 pages of 4 bytes. A module
    ''' that does not answer every page keeps its request for the next round.
    ''' </summary>
    Public Sub UpdateCRCinSensors()
        bolCRCUpdatePending = True
        For i As Integer = 1 To arrCRCToUpdate.Length - 1
            Dim m As ModulInfo = Modules(i)
            If arrCRCToUpdate(i) = 0 OrElse m Is Nothing Then Continue For
            Dim image(4095) As Byte
            Dim intPage As Integer
            For intPage = 0 To 1023
                Dim page() As Byte = CType(pCom.ReadMemory_EE(i, intPage, clsCom.Sensor_MemType.EEPROM), Byte())
                If page Is Nothing Then Exit For
                Array.Copy(page, 3, image, intPage * 4, 4)
            Next
            If intPage = 1024 Then
                IO.File.WriteAllBytes(strData_Flash_Path & "flash_" & m.SerialNo & "_" & m.Name & ".br", image)
                arrCRCToUpdate(i) = 0
            Else
                bolUpdateCRC = True
            End If
        Next
        bolCRCUpdatePending = False
    End Sub

    ''' <summary>
    ''' The active fuel's parameters (its Fuel row) for the values derived from the gases.
    ''' </summary>
    Public Sub loadFuelParams()
        FuelIDOld = ActiveFuelID
        Dim rec As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.Fuel, "*", "F_ID=@id", "", New Object() {"@id", ActiveFuelID})
        If rec Is Nothing Then Exit Sub
        Fuel_CO2max = CSng(rec("F_CO2_MAX"))
        Fuel_HV = CSng(rec("F_HV"))
        Fuel_A1 = CSng(rec("F_A1"))
        Fuel_B = CSng(rec("F_B"))
        Fuel_Alpha = CSng(rec("F_ALPHA"))
        Fuel_Vss = CSng(rec("F_VSS"))
        Fuel_Vair = CSng(rec("F_VAIR"))
        Fuel_TD = CSng(rec("F_TD"))
    End Sub

End Module
