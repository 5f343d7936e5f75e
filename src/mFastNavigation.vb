' Shows a pop-up grid of fifteen graphic shortcut buttons, with a navigation bar along the bottom.
' The buttons jump into sections of the main menu or open dialogs. The constructor lays out a 3 by
' 5 grid, assigns the icons and wires every button's Click to ButtonClick, which dispatches on the
' button's Number. Most branches end by hiding the form through the overloaded Hide, which stops
' TimerHide, updates the status bar text and clears bolFastShow; Show restarts the timer. If
' nothing is clicked, TimerHide fires after six seconds and hides the form on its own.
Imports System
Imports System.Data.Common
Imports System.Windows.Forms
Imports System.Drawing
Imports Microsoft.VisualBasic
Imports System.Data.SqlServerCe

Public Class mFastNavigation
    Inherits System.Windows.Forms.Form

    Dim stepp As Integer = 10
    Dim DrawOnce As Boolean = False


    Const ButtonsCount As Integer = 15
    Dim ButtonsTable() As mGraphicButton


    Dim NaviBar As mNavigationBar

    Public Shared isClosed As Boolean = False

    Public Sub New()
        MyBase.New()
        'This call is required by the windows form designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.

        Me.SuspendLayout()

        Me.Height = 430
        Me.Left = 0
        Me.Width = 640
        Me.Top = 50

        ' Button side length is the form height minus the 50 px navigation bar band and a 50 px
        ' margin, split over three rows; with Height 430 this is (430-100)/3 = 110.
        Dim topStart60 As Integer = (Me.Height - 50 - 50) / 3

        ' Centres five columns in 590 px: (590 - 5*110)/2 = 20. The 10 px gaps are not counted
        ' here, so the last column ends at 20 + 4*10 + 5*110 = 610.
        Dim leftStart70 As Integer = (590 - (5 * topStart60)) / 2

        Dim topRow As Integer = 0
        Dim TopPadding As Integer = 10

        ReDim ButtonsTable(ButtonsCount)

        Dim i As Integer
        ' Column is i Mod 5 and row is i \ 5. For example, button 7 lands in column 2, row 1, at
        ' Left 20+20+220 = 260 and Top 10+10+110 = 130. Number is what ButtonClick switches on, so
        ' it must stay in step with the icon assignments below.
        For i = 0 To 14
            ButtonsTable(i) = New mGraphicButton
            ButtonsTable(i).Number = i
            ButtonsTable(i).PlacementType = PlacementType.ICO_ABOVE_TEXT
            ButtonsTable(i).Height = topStart60
            ButtonsTable(i).Width = topStart60
            ButtonsTable(i).Left = leftStart70 + ((i Mod 5) * TopPadding) + ((i Mod 5) * topStart60)
            topRow = i \ 5
            ButtonsTable(i).Top = TopPadding + (TopPadding * topRow) + (topRow * topStart60)
            ButtonsTable(i).BorderPenWidth = 3
            ButtonsTable(i).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            AddHandler ButtonsTable(i).Click, AddressOf ButtonClick
            Me.Controls.Add(ButtonsTable(i))
        Next i

        ButtonsTable(0).IcoFilePath = "btn_106x77_Wyniki"
        ButtonsTable(1).IcoFilePath = "btn_106x77_Parametry"
        ButtonsTable(2).IcoFilePath = "btn_106x77_TrybyPracy"
        ButtonsTable(3).IcoFilePath = "btn_106x77_Zerowania"
        ButtonsTable(4).IcoFilePath = "btn_106x77_Menu"
        ButtonsTable(5).IcoFilePath = "btn_106x77_Archiwum2"
        ButtonsTable(6).IcoFilePath = "btn_106x77_Operator"
        ButtonsTable(7).IcoFilePath = "btn_106x77_Nastawy_analizatora"
        ButtonsTable(8).IcoFilePath = "btn_106x77_Obiekt"
        ' Slots 9 and 14 get the blank icon and are marked NOT_CLIKABLE, and LoadButtonNames gives
        ' them no caption.
        ButtonsTable(9).IcoFilePath = "btn_106x77_pusty"
        ButtonsTable(9).ClickType = ClickType.NOT_CLIKABLE
        ButtonsTable(10).IcoFilePath = "btn_106x77_Wydruk"
        ButtonsTable(11).IcoFilePath = "btn_106x77_Status"
        ButtonsTable(12).IcoFilePath = "btn_106x77_Suszarka"
        ButtonsTable(13).IcoFilePath = "btn_106x77_BazaDanych"
        ButtonsTable(14).IcoFilePath = "btn_106x77_pusty"
        ButtonsTable(14).ClickType = ClickType.NOT_CLIKABLE

        LoadButtonNames()

        ' NaviBar sits in the bottom 50 px band left free by the button size formula, at Top
        ' 430-50 = 380.
        NaviBar = New mNavigationBar(66)
        NaviBar.Top = Me.Height - 50
        Me.Controls.Add(NaviBar)

        ' The form hides itself 6000 ms after being shown; Show re-enables this timer and Hide
        ' disables it.
        TimerHide.Interval = 6000
        TimerHide.Enabled = True
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Captions come from arrLang by key, so calling this again re-reads the current language table
    ''' without rebuilding the buttons. Slots 9 and 14 are skipped.
    ''' </summary>
    Public Sub LoadButtonNames()
        ButtonsTable(0).Text = arrLang("mFast_001")
        ButtonsTable(1).Text = arrLang("mFast_002")
        ButtonsTable(2).Text = arrLang("mFast_003")
        ButtonsTable(3).Text = arrLang("mFast_004")
        ButtonsTable(4).Text = arrLang("mFast_005")
        ButtonsTable(5).Text = arrLang("mFast_006")
        ButtonsTable(6).Text = arrLang("mFast_007")
        ButtonsTable(7).Text = arrLang("mFast_008")
        ButtonsTable(8).Text = arrLang("mFast_009")
        ButtonsTable(10).Text = arrLang("mFast_010")
        ButtonsTable(11).Text = arrLang("mFast_011")
        ButtonsTable(12).Text = arrLang("mFast_012")
        ButtonsTable(13).Text = arrLang("mFast_013")
    End Sub

    ''' <summary>
    ''' Menu-jump branches hide the quick-menu icon, show MainMenu and position it, then hide this
    ''' form. Dialog branches hide this form first, show a modal form, dispose it and restore the
    ''' icon.
    ''' </summary>
    Private Sub ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim button As mGraphicButton = CType(sender, mGraphicButton)

        Select Case button.Number
            Case 0
                Me.Hide()
                StatusBar.ShowQuickMenuIco()
            Case 1
                StatusBar.HideQuickMenuIco()
                MainMenu.Show()
                MainMenu.SetMenuOnPosition(PhotonMenu.ParametersTmp01)
                Me.Hide()
            Case 2
                StatusBar.HideQuickMenuIco()
                MainMenu.Show()
                MainMenu.SetMenuOnPosition(PhotonMenu.ModesMode)
                Me.Hide()
            Case 3
                StatusBar.HideQuickMenuIco()
                MainMenu.Show()
                MainMenu.SetMenuOnPosition(PhotonMenu.ZeroSetLeftTopMenu)
                Me.Hide()
            Case 4
                StatusBar.HideQuickMenuIco()
                StatusBar.Text = "Menu"
                MainMenu.Show()
                Me.Hide()
            Case 5
                ' With no stored sessions the message is shown, and Exit Sub leaves this form
                ' visible with its timer still running.
                If clsDataBase.mCount(clsDataBase.TableName.Session) = 0 Then MyMsgBox(cDecisionIco.INFO, arrLang("mMenuStr_033"), arrLang("mDecision_056")) : Exit Sub
                MainMenu.Show()
                MainMenu.ReloadMenu(PhotonMenu.Sessions, True, arrLang("mDecision_065"), arrLang("mDecision_063"), True)
                StatusBar.HideQuickMenuIco()
                MainMenu.SetMenuOnPosition(PhotonMenu.SessionsLevelStart)
                Me.Hide()
            Case 6
                Me.Hide()
                StatusBar.HideQuickMenuIco()
                modMain.SelectOperator()
                StatusBar.ShowQuickMenuIco()
            Case 7
                StatusBar.HideQuickMenuIco()
                MainMenu.Show()
                MainMenu.SetMenuOnPosition(PhotonMenu.AnalyzerSettings)
                Me.Hide()
            Case 8
                ' The previous active object is captured before the modal dialog, because
                ' frmObjectSelect may change the global ActiveObjectID. Only a change triggers the
                ' save and the fuel question.
                Dim CurrentActiveObject As Integer = ActiveObjectID

                Me.Hide()
                StatusBar.HideQuickMenuIco()
                ObjectSelect = New frmObjectSelect
                ObjectSelect.ShowDialog(True)
                ObjectSelect.Dispose()

                If CurrentActiveObject <> ActiveObjectID Then
                    clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_ACTIVE_OBJECT", ActiveObjectID.ToString, "SET_ID=1")
                    ' Two fuel names are resolved for the question text: the active fuel and the
                    ' fuel stored for the newly chosen object. Answering YES switches ActiveFuelID
                    ' to the object's fuel and resynchronises.
                    Dim CurrentActiveFuel As String = FuelName(clsDataBase.mGetField(clsDataBase.TableName.Fuel, "F_NAME", "F_ID = " & ActiveFuelID.ToString))
                    Dim ObjectActiveFuelID As Integer = CInt(clsDataBase.mGetField(clsDataBase.TableName.Object_tab, "O_FUEL_NAME", "O_ID=" & ActiveObjectID.ToString))
                    Dim ObjectActiveFuel As String = FuelName(clsDataBase.mGetField(clsDataBase.TableName.Fuel, "F_NAME", "F_ID = " & ObjectActiveFuelID.ToString))

                    If QuestionBoxYN(GlobalVariables.arrLang("mMenuStr_033"), GlobalVariables.arrLang("mDecision_073") & vbCrLf & CurrentActiveFuel & vbCrLf & GlobalVariables.arrLang("mDecision_074") & vbCrLf & ObjectActiveFuel) = Constans.Answer.YES Then
                        ActiveFuelID = ObjectActiveFuelID
                        Synchronize02Level()
                    End If

                    SynchronizeClientCompany()
                End If

                StatusBar.ShowQuickMenuIco()

            Case 11
                Me.Hide()
                StatusBar.HideQuickMenuIco()
                Dim StateForm As New frmStatus
                StateForm.ShowDialog()
                StateForm.Dispose()
                StatusBar.ShowQuickMenuIco()

            Case 12
                Me.Hide()
                Dim GssForm As New frmGSS
                StatusBar.HideQuickMenuIco()
                GssForm.ShowDialog()
                GssForm.Dispose()
                StatusBar.ShowQuickMenuIco()

            Case 13
                StatusBar.HideQuickMenuIco()
                MainMenu.Show()
                MainMenu.SetMenuOnPosition(PhotonMenu.Database)
                Me.Hide()

            ' Case 9 has an empty body, and VB Select Case does not fall through, so number 9 does
            ' nothing rather than reaching the print branch.
            Case 9
            Case 10
                Me.Hide()
                ' Or evaluates both operands; either a live connection or the bolIsIxralor flag
                ' selects the PrintOutIxralor path.
                If clsComIxralor.bolIxralorConnected Or bolIsIxralor Then
                    PrintOutIxralor()
                Else
                    PrintOut(Constans.FileType.Tmpl_Results)
                End If
                StatusBar.ShowQuickMenuIco()

            Case 14
                ' This branch only acts when bolLevel2Pswd is set, and the form stays visible
                ' here.
                If bolLevel2Pswd = True Then
                    If QuestionBoxYN(arrLang("mMenuStr_102"), arrLang("mDecision_058")) = Constans.Answer.YES Then
                        SetTransparentmode(True)
                    End If
                End If
            Case Else
                MyMsgBox(cDecisionIco.INFO, arrLang("mMenuStr_033"), arrLang("frmEx_001"))
        End Select
    End Sub

    ''' <summary>
    ''' Overloads hides Form.Hide by signature, so only calls made through an mFastNavigation
    ''' reference run this version and stop the timer. A call through a Form reference goes straight
    ''' to the base Hide.
    ''' </summary>
    Public Overloads Sub Hide()
        Me.SuspendLayout()


        TimerHide.Enabled = False
        ' Status bar text is left alone while bolMenuVisible is set, so text chosen for the menu
        ' is not overwritten.
        If GlobalVariables.bolMenuVisible = False Then
            If bolArchiveSession = True Then StatusBar.Text = "      " & arrLang("mFast_006") Else StatusBar.Text = ""
        End If


        GlobalVariables.bolFastShow = False
        MyBase.Hide()
        Me.ResumeLayout()
    End Sub

    Public Overloads Sub Show()
        Me.SuspendLayout()
        MyBase.Show()
        ' Shown again, the form keeps its place under the main screen unless raised after showing.
        Me.BringToFront()
        TimerHide.Enabled = True
        Me.ResumeLayout()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' Painting runs only while the form sits at Top 50, where the constructor places it. At
        ' any other Top the base paint, and with it the Paint event, is skipped.
        If Me.Top = 50 Then MyBase.OnPaint(e)
    End Sub

    ''' <summary>
    ''' The quick-menu icon is restored before hiding, as the dialog branches do, because auto-hide
    ''' bypasses ButtonClick.
    ''' </summary>
    Private Sub TimerHide_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerHide.Tick
        StatusBar.ShowQuickMenuIco()
        Me.Hide()
    End Sub

    ''' <summary>
    ''' PrintScreen calls modMain.SnapShot with "pendrive"; every other key is ignored.
    ''' </summary>
    Private Sub mFastNavigation_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Windows.Forms.Keys.PrintScreen
                modMain.SnapShot("pendrive")
        End Select
    End Sub
End Class
