' Decides, from the global work mode and its current phase, whether the menu bar's zeroing and
' restart-cycle options are usable, and opens the modal parameter dialogs behind other options.
' Each availability routine reads GlobalVariables.WorkMode and then the phase variable for that
' mode, and calls either EnableBar or DisableBar. If the work mode matches none of the listed
' cases, neither is called and the bar keeps its previous state. The dialog helpers each create a
' fresh form, pass it an ID and a read/write flag, show it modally and dispose it afterwards.
' mMenuItem is a plain record holding one menu entry's text and level data.
Imports System.Windows.Forms

Partial Public Class mMenuBar
    Inherits mButtonLayout

    '*******************************************************************
    'Description:   Check if inculding warming phase is performed, when
    '               this state should be allowed in menu
    'Parameters:    
    'Return:   True if action is allowed, False if not
    '*******************************************************************
    Private Function CheckForWarmingZeroing() As Boolean
        ' Both conditions must hold together, no zeroing in progress and warm-up finished. The
        ' first entry of AdditionalControls gets the same enabled state as the returned value, so
        ' the control and the caller's decision stay in step.
        If GlobalVariables.bolZeroing = False And GlobalVariables.bolWarmedUp = True Then
            AdditionalControls(0).Enabled = True
            Return True
        Else
            AdditionalControls(0).Enabled = False
            Return False
        End If
    End Function

    '************************************************************************
    'Description:   Provides Menu options decision logic when Bar_Gaz_Zeroing
    '               menu option got selected 
    'Parameters:    
    'Return:        
    '************************************************************************
    Private Sub ZeroGazAvailability()
        'Program state decision logic
        Select Case GlobalVariables.WorkMode
            ' In continuous mode the option is available during measurements and during warming,
            ' and in no other continuous phase.
            Case Constans.Work_Mode.Continous
                Select Case GlobalVariables.ContinousPhase
                    Case Constans.Continous.Measurements, Constans.Continous.Warming
                        EnableBar()
                    Case Else
                        DisableBar()
                End Select
            ' Cyclic, delayed cyclic, time table and XL modes never allow this option, whatever
            ' their phase.
            Case Constans.Work_Mode.Cyclic
                DisableBar()
            Case Constans.Work_Mode.DelayedCyclic
                DisableBar()
            Case Constans.Work_Mode.TimeTable
                DisableBar()
            ' nPoint and 3XL allow it only while waiting for the start, before a run begins.
            Case Constans.Work_Mode.nPoint
                If GlobalVariables.nPointPhase = Constans.nPoint.WaitForStart Then
                    EnableBar()
                Else
                    DisableBar()
                End If
            Case Constans.Work_Mode.XL
                DisableBar()
            Case Constans.Work_Mode._3XL
                If GlobalVariables._3XLPhase = Constans._3XLMeasurement.WaitForStart Then
                    EnableBar()
                Else
                    DisableBar()
                End If
        End Select
    End Sub

    '************************************************************************
    'Description:   Provides Menu options decision logic when Bar_Gaz_No_Purge_Zeroing
    '               menu option got selected 
    'Parameters:    
    'Return:        
    '************************************************************************
    Private Sub ZeroGasNoPurgeAvailability()
        'Program state decision logic
        Select Case GlobalVariables.WorkMode
            ' The decision table matches ZeroGazAvailability case for case, so a change to one
            ' should be weighed against the other.
            Case Constans.Work_Mode.Continous
                Select Case GlobalVariables.ContinousPhase
                    Case Constans.Continous.Measurements, Constans.Continous.Warming
                        EnableBar()
                    Case Else
                        DisableBar()
                End Select
            Case Constans.Work_Mode.Cyclic
                DisableBar()
            Case Constans.Work_Mode.DelayedCyclic
                DisableBar()
            Case Constans.Work_Mode.TimeTable
                DisableBar()
            Case Constans.Work_Mode.nPoint
                If GlobalVariables.nPointPhase = Constans.nPoint.WaitForStart Then
                    EnableBar()
                Else
                    DisableBar()
                End If
            Case Constans.Work_Mode.XL
                DisableBar()
            Case Constans.Work_Mode._3XL
                If GlobalVariables._3XLPhase = Constans._3XLMeasurement.WaitForStart Then
                    EnableBar()
                Else
                    DisableBar()
                End If
        End Select
    End Sub

    '************************************************************************
    'Description:   Provides Menu options decision logic when Bar_Pdif_Zeroing
    '               menu option got selected 
    'Parameters:    
    'Return:        
    '************************************************************************
    Private Sub ZeroPdifAvailability()
        'Check number of blocks
        If GlobalVariables.pMeasureBlocks(14) Is Nothing Then
            ' When block 14 of pMeasureBlocks has not been created, the option is disabled before
            ' the work mode is looked at. The early exit keeps the mode logic below from enabling
            ' it anyway.
            DisableBar()
            Exit Sub
        End If
        'Program state decision logic
        Select Case GlobalVariables.WorkMode
            ' Continuous, cyclic and delayed cyclic modes all allow this only in their
            ' Measurements phase. Time table never allows it.
            Case Constans.Work_Mode.Continous
                If GlobalVariables.ContinousPhase = Constans.Continous.Measurements Then
                    EnableBar()
                Else
                    DisableBar()
                End If

            Case Constans.Work_Mode.Cyclic
                If GlobalVariables.CyclicPhase = Constans.Cyclic.Measurements Then
                    EnableBar()
                Else
                    DisableBar()
                End If

            Case Constans.Work_Mode.DelayedCyclic
                If GlobalVariables.DelayedCyclicPhase = Constans.DelayedCyclic.Measurements Then
                    EnableBar()
                Else
                    DisableBar()
                End If

            Case Constans.Work_Mode.TimeTable
                DisableBar()

            Case Constans.Work_Mode.nPoint
                ' nPoint checks DefiningSettings_WaitForStart here, a different phase from the
                ' WaitForStart used by the gas zeroing routines.
                If GlobalVariables.nPointPhase = Constans.nPoint.DefiningSettings_WaitForStart Then
                    EnableBar()
                Else
                    DisableBar()
                End If

            Case Constans.Work_Mode.XL
                If GlobalVariables.XLPhase = Constans.XLMeasurement.WaitForStart Then
                    EnableBar()
                Else
                    DisableBar()
                End If

            Case Constans.Work_Mode._3XL
                If GlobalVariables._3XLPhase = Constans._3XLMeasurement.WaitForStart Then
                    EnableBar()
                Else
                    DisableBar()
                End If
        End Select
    End Sub

    '************************************************************************
    'Description:   Provides Menu options decision logic when Bar_Pflow_Zeroing
    '               menu option got selected 
    'Parameters:    
    'Return:        
    '************************************************************************
    Private Sub ZeroPflowAvailability()
        'Program state decision logic
        Select Case GlobalVariables.WorkMode
            ' Continuous mode allows this zeroing only during measurements.
            Case Constans.Work_Mode.Continous
                If GlobalVariables.ContinousPhase = Constans.Continous.Measurements Then
                    EnableBar()
                Else
                    DisableBar()
                End If

            Case Constans.Work_Mode.Cyclic
                ' Both cyclic modes allow it in BeforeStandby or Standby and not during
                ' Measurements, the reverse of the Pdif rule. nPoint, XL, 3XL and time table never
                ' allow it.
                If (GlobalVariables.CyclicPhase = Constans.Cyclic.BeforeStandby) Or (GlobalVariables.CyclicPhase = Constans.Cyclic.Standby) Then
                    EnableBar()
                Else
                    DisableBar()
                End If

            Case Constans.Work_Mode.DelayedCyclic
                If (GlobalVariables.DelayedCyclicPhase = Constans.DelayedCyclic.BeforeStandby) Or (GlobalVariables.DelayedCyclicPhase = Constans.DelayedCyclic.Standby) Then
                    EnableBar()
                Else
                    DisableBar()
                End If

            Case Constans.Work_Mode.TimeTable
                DisableBar()

            Case Constans.Work_Mode.nPoint
                DisableBar()

            Case Constans.Work_Mode.XL
                DisableBar()

            Case Constans.Work_Mode._3XL
                DisableBar()
        End Select
    End Sub

    '*******************************************************************************
    'Description: This function will enable access to "Restart Cycle" menu option. 
    '             Cycle is performed in frmContinous in order to proper working                
    'Parameters:        
    'Return:       
    '*******************************************************************************
    Private Sub EnableRestartingCycle()
        ' Continuous mode allows a restart only while measuring. Delayed cyclic allows it in
        ' Standby, BeforeStandby or Measurements.
        Select Case GlobalVariables.WorkMode
            Case Constans.Work_Mode.Continous
                If GlobalVariables.ContinousPhase = Constans.Continous.Measurements Then
                    EnableBar()
                Else
                    DisableBar()
                End If

            Case Constans.Work_Mode.DelayedCyclic
                'Only this conditions (2,7,8), set variable to TRUE
                If (GlobalVariables.DelayedCyclicPhase = Constans.DelayedCyclic.Standby) Or (GlobalVariables.DelayedCyclicPhase = Constans.DelayedCyclic.BeforeStandby) Or (GlobalVariables.DelayedCyclicPhase = Constans.DelayedCyclic.Measurements) Then
                    EnableBar()
                Else
                    DisableBar()
                End If

            ' Cyclic works the other way round from the other modes: it lists the phases that
            ' block a restart. Only Zeroing and WaitForStart disable it, and every other cyclic
            ' phase enables it, including any phase added later.
            Case Constans.Work_Mode.Cyclic
                'Only this conditions, Disable cycle
                If (GlobalVariables.CyclicPhase = Constans.Cyclic.Zeroing) Or (GlobalVariables.CyclicPhase = Constans.Cyclic.WaitForStart) Then
                    DisableBar()
                Else
                    EnableBar()
                End If

            Case Constans.Work_Mode.TimeTable
                DisableBar()

            Case Constans.Work_Mode.nPoint
                DisableBar()

            Case Constans.Work_Mode.XL
                DisableBar()

            Case Constans.Work_Mode._3XL
                DisableBar()
        End Select
    End Sub

    '*******************************************************************************
    'Description:       Check if sensor set for given sensor type is available    
    '               
    'Parameters:        
    'Return:            
    '*******************************************************************************
    Private Function CheckSensorsSet(ByVal GasType As String, ByVal SensType As Constans.Sensor_Type) As Integer
        ' Finds the first sensor in GlobalVariables.Sensors that matches both the type and the
        ' name, and returns its block number.
        Dim tmpItem As Sensor
        For Each tmpItem In GlobalVariables.Sensors
            ' Because AndAlso short-circuits, the name is compared only when the type matches.
            ' String.Equals is case-sensitive, so "co" will not match a sensor named "CO".
            If tmpItem.Type = SensType AndAlso tmpItem.Name.Equals(GasType) Then
                Return tmpItem.BlockNo
            End If
        Next
        ' 255 is the not-found result, returned when no sensor matches or the list is empty.
        ' Callers must test for it rather than use it as a block number.
        Return 255
    End Function

    '*******************************************************************************
    'Description:   Show information box in order to inform user that 
    '               parameter is not available at this time.
    'Parameters:    
    'Return:        
    '*******************************************************************************
    Private Sub ShowTempForm()
        ' The information icon is shown with two texts taken from GlobalVariables.arrLang under
        ' the keys given here.
        MyMsgBox(cDecisionIco.INFO, CStr(GlobalVariables.arrLang("mMenuStr_033")), CStr(GlobalVariables.arrLang("frmEx_001")))
    End Sub

    '************************************************************************
    'Description:       Show operator parameters form   
    '               
    'Parameters:        
    'Return:            
    '*************************************************************************
    Private Sub ShowOperatorForm(ByVal Opnum As Integer, ByVal intP_MODE As Integer, ByVal strTitleForm As String)
        ' A new dialog is created for every call, so no state carries over from one opening to the
        ' next.
        Dim f As New frmUserParameters
        'Managment of loading proper Operator Number
        f.LoadID = Opnum
        'Managment of showing Operator form
        f.BringToFront()
        f.TopMost = True
        ' Any intP_MODE above zero passes True as the first argument, and zero or a negative value
        ' passes False. For example, 1 gives True and 0 gives False. This form is opened with the
        ' User user type.
        f.ShowDialog(IIf(CInt(intP_MODE) > 0, True, False), strTitleForm, Constans.UserType.User)
        ' A form shown with ShowDialog is hidden, not disposed, when it closes, so it is disposed
        ' explicitly once the dialog returns.
        f.Dispose()
    End Sub


    '************************************************************************
    'Description:       Show customer parameters form   
    '               
    'Parameters:        
    'Return:            
    '*************************************************************************
    Private Sub ShowCustomerForm(ByVal Opnum As Integer, ByVal intP_MODE As Integer, ByVal strTitleForm As String)
        ' This is the same sequence as ShowOperatorForm, except that Constans.UserType.Customer is
        ' passed.
        Dim f As New frmUserParameters
        'Managment of loading proper Operator Number
        f.LoadID = Opnum
        'Managment of showing Operator form
        f.BringToFront()
        f.TopMost = True
        ' Mode flag rule as in ShowOperatorForm: a value greater than zero gives True, anything
        ' else gives False.
        f.ShowDialog(IIf(CInt(intP_MODE) > 0, True, False), strTitleForm, Constans.UserType.Customer)
        f.Dispose()
    End Sub

    ''' <summary>
    ''' Opens the object parameters dialog modally for ObjectID. Mode above zero passes True,
    ''' otherwise False, and the form is disposed after the dialog closes.
    ''' </summary>
    Private Sub ShowObjectForm(ByVal ObjectID As Integer, ByVal Mode As Integer)
        Dim f As New frmObjectParameters
        f.LoadObjectID = ObjectID
        f.BringToFront()
        f.TopMost = True
        f.ShowDialog(IIf(CInt(Mode) > 0, True, False))
        f.Dispose()
    End Sub

    ''' <summary>
    ''' Opens the firm parameters dialog the same way, loading FirmID and turning Mode into True
    ''' when it is positive.
    ''' </summary>
    Private Sub ShowFirmForm(ByVal FirmID As Integer, ByVal Mode As Integer)
        Dim frm As New frmFirmParameters
        frm.LoadID = FirmID
        frm.BringToFront()
        frm.TopMost = True
        frm.ShowDialog(IIf(CInt(Mode) > 0, True, False))
        frm.Dispose()
    End Sub

End Class

''' <summary>
''' Plain data holder for one menu entry; it has no behaviour beyond its constructor.
''' </summary>
Public Class mMenuItem
    Public Text As String
    Public LevelOptions As Integer 'Can be 0 - normal option, 1 - sub menu option, 2 - has sub menu option
    Public NextSubLevelStart As Integer
    Public LevelNumber As Integer
    ''' <summary>
    ''' Copies each argument into the field of the same name, so an item is fully set at creation.
    ''' </summary>
    Sub New(ByVal Text_ As String, ByVal LevelOptions_ As Integer, ByVal NextSubLevelStart_ As Integer, ByVal LevelNumber_ As Integer)
        Text = Text_
        LevelOptions = LevelOptions_
        NextSubLevelStart = NextSubLevelStart_
        LevelNumber = LevelNumber_
    End Sub
End Class
