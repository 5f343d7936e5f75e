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
        clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_LAST_USER", UserID.ToString, "SET_ID=1")
        clsDataBase.mSaveRecord(clsDataBase.TableName.Person, "P_LAST_LOG", "GETDATE()", "P_ID=" & UserID.ToString)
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
    Public Sub Proc1()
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

End Module
