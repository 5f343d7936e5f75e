''' <summary>
''' Presents a modal picker for one measured variable ID, grouped into seven tabs (composition
''' gases, toxic gases, ambient, burn parameters, internal, external, vacat), each pairing a button
''' array with a parallel ID table so that button idx stands for table entry idx. ShowDialog calls
''' FormShow, which disables buttons that have no measurement block, opens the tab holding
''' VariableID and highlights its button through the Find routines. Click handlers then move the
''' highlight, recompute NewVariableID and mark the changed tab red through UnChangeLastTab, all
''' sharing LastSelBtn, LastChangedTab and LastResType. FormClose compares NewVariableID with
''' VariableID and asks Yes/No/Cancel before closing, and the internal and external tabs open only
''' after AskForPassword succeeds.
''' </summary>
Public Class frmDispConfig

    ''' <summary>
    ''' Buttons of the vacat group, parallel to tabVacat; each button's Index holds the ID it
    ''' selects, which tblVacat_Click copies into NewVariableID.
    ''' </summary>
    Private tblVacat() As clsButton
    ''' <summary>
    ''' Composition-gas buttons, parallel to tabCompGases; FindCompGas matches a button by its Name
    ''' against getBlockName of each table ID, so the button Names must equal those block names.
    ''' </summary>
    Private tblCompGases() As clsButton
    ''' <summary>
    ''' Toxic-gas buttons, one per gas column (tabToxGases.Length / 4 of them are shown, hidden and
    ''' checked); the result-type row is chosen separately through tblToxResType.
    ''' </summary>
    Private tblToxGases() As clsButton
    ''' <summary>
    ''' Ambient-variable buttons parallel to tabAmbVariables, matched by Name in FindAmbVariable.
    ''' </summary>
    Private tblAmbVariables() As clsButton
    ''' <summary>
    ''' Burn-parameter buttons parallel to tabBurnParameters, matched by Name in FindBurnParameter.
    ''' </summary>
    Private tblBurnParameters() As clsButton
    ''' <summary>
    ''' Internal-variable buttons parallel to tabIntVariables; the tab buttons open their group only
    ''' after AskForPassword returns True.
    ''' </summary>
    Private tblIntVariables() As clsButton
    ''' <summary>
    ''' External-variable buttons parallel to tabExtVariables, also behind the level-2 password.
    ''' </summary>
    Private tblExtVariables() As clsButton
    ''' <summary>
    ''' Result-type buttons for the toxic tab, indexed 0..3 to match the four rows of tabToxGases
    ''' and named "v", "m", "r", "u" as tblToxResType_Click expects.
    ''' </summary>
    Private tblToxResType() As clsButton
    ''' <summary>
    ''' Shows the selected variable's name and info text, wrapped by textPart to a width of 330 in
    ''' the bold 12px font.
    ''' </summary>
    Private HelpInfo As clsLabel2
    'Lista wszyskich grup parametrow
    Private bolTabs(7) As Boolean
    'Ostatnio wybrany przycisk pomoc rozwijalnego menu
    Private LastSelBtn As Integer = NONE
    'Ostatnio wybrana zakladka
    Private LastChangedTab As Integer = NONE
    'Zmienne ktore mozna zaladowac do parametrow
    Public NewVariableID As Integer
    'Aktualnie ustawine parametr
    Public VariableID As Integer = -1
    'Ostatni rodzaj wyniku
    Private LastResType As Byte = 0
    'Stala oznaczajaca brak zmiany ostatniego buttona
    Const NONE As Integer = &HFFFF

    ''' <summary>
    ''' Tab button text colour used when that tab's selection equals the original VariableID.
    ''' </summary>
    Private ColorNotChanged As Color = Color.Black
    ''' <summary>
    ''' Tab button text colour set by UnChangeLastTab once a button on that tab is clicked.
    ''' </summary>
    Private ColorChanged As Color = Color.Red

    'Elements of parameter table
    '---------------------------
    #Region "tabs array"
    'tabs with same fields
    '---------------------
    'CompondGases
    Private tabCompGases() As Byte = { _
                                      0, _
                                      98, _
                                      2, _
                                      56, _
                                      3, _
                                      4}
    'ToxicGases
    Private tabToxGases() As Byte = { _
                                     5, 6, 10, 57, 7, 8, 9, 11, 12, 13, 115, _
                                     58, 61, 64, 85, 67, 70, 73, 76, 79, 82, 116, _
                                     59, 62, 65, 86, 68, 71, 74, 77, 80, 83, 117, _
                                     60, 63, 66, 87, 69, 72, 75, 78, 81, 84, 118}
    'AmbientVariables
    Private tabAmbVariables() As Byte = {14, 88, 15, 16, 17, 18, 19, 20, 21, 22, 33, 119}
    'BurnParameters
    Private tabBurnParameters() As Byte = {89, 90, 91, 92, 93, 94, 95, 96, 97}
    'InternalVariables
    Private tabIntVariables() As Byte = {24, 25, 26, 27, 28, 29, 30, 31, 32, 33, 34, 35, 36, 37, 38, 39}
    'ExternalVariables
    Private tabExtVariables() As Byte = {40, 41, 42, 43, 44, 45, 46, 47, 48, 49, 50, 51, 52, 53, 54, 55}
    'tabs with unique fields
    '-----------------------
    'Vacat
    Private tabVacat() As Integer = {255, 107, 108, 109, 110, 111, 112, 113, 114}
#End Region

    'calculated values
    '-------------------------------------------------------
    'no of toxic gases columns in table "Toxic Gases"
    Dim NoOfToxes As Integer = tabToxGases.Length / 4

    ''' <summary>
    ''' The six bitmaps are released in FormClose, each only when it is not Nothing.
    ''' </summary>
    Private Belka_150x50_off As Bitmap
    Private Belka_150x50_disabled As Bitmap
    Private Belka_150x50_on As Bitmap
    Private Belka_150x54_off As Bitmap
    Private Belka_150x54_disabled As Bitmap
    Private Belka_150x54_on As Bitmap

    ''' <summary>
    ''' Shows the wait cursor while InitializeComponent builds the form; frmDispConfig_Load later
    ''' switches back to the default cursor and hides it.
    ''' </summary>
    Public Sub New()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        System.Windows.Forms.Cursor.Show()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'Narysowanie formy
    'wybranie formy
    Private Sub FormShow()
        ' Prepares the form before the modal loop starts: disables buttons whose IDs have no
        ' measurement block, presses result type 0, then picks the tab and highlighted button from
        ' VariableID and fills the help text.
        Dim idx As Integer
        'unable buttons with no variables
        '-------------------------------
        'ComposGases
        For idx = 0 To tabCompGases.Length - 1
            ' A button is disabled when pMeasureBlocks has Nothing at its ID; the same
            ' button-to-table index rule holds for every group below.
            If pMeasureBlocks(tabCompGases(idx)) Is Nothing Then tblCompGases(idx).Disabled = True
        Next idx
        'ToxicGases
        For idx = 0 To tabToxGases.Length / 4 - 1
            ' Only the first row of tabToxGases (indices 0..10, the volume IDs) is checked, one
            ' entry per gas button, so a gas is disabled as a whole when its volume ID has no
            ' block.
            If pMeasureBlocks(tabToxGases(idx)) Is Nothing Then tblToxGases(idx).Disabled = True
        Next idx
        'AmbientVariables
        For idx = 0 To tabAmbVariables.Length - 1
            If pMeasureBlocks(tabAmbVariables(idx)) Is Nothing Then tblAmbVariables(idx).Disabled = True
        Next idx
        'BurnParameters
        For idx = 0 To tabBurnParameters.Length - 1
            If pMeasureBlocks(tabBurnParameters(idx)) Is Nothing Then tblBurnParameters(idx).Disabled = True
        Next idx
        'Internal Variables
        For idx = 0 To tabIntVariables.Length - 1
            If pMeasureBlocks(tabIntVariables(idx)) Is Nothing Then tblIntVariables(idx).Disabled = True
        Next idx
        'External Variables
        For idx = 0 To tabExtVariables.Length - 1
            If pMeasureBlocks(tabExtVariables(idx)) Is Nothing Then tblExtVariables(idx).Disabled = True
        Next idx
        'Vacat
        For idx = 1 To tabVacat.Length - 1
            ' The loop starts at 1, so button 0 (ID 255) is never disabled and the vacat choice
            ' stays available.
            If pMeasureBlocks(tabVacat(idx)) Is Nothing Then tblVacat(idx).Disabled = True
        Next idx

        'Toxic residue type
        tblToxResType(0).Active = True

        ' Routes the current ID to its tab. ID 33 appears in both tabAmbVariables and
        ' tabIntVariables, but the ambient case does not list it, so it lands on the internal
        ' case; IDs in no case, such as 23, fall to Case Else.
        Select Case VariableID
            'skad generowana jest forma
            '--------------------------
            '1.z liczby variableID
            'wybierz parametr i zakladke i podswietl
            ' Composition gases
            Case 0 To 4, 56, 98
                SelectTab(0)
                ' FindCompGas finds the button by block name; Ini True presses and disables it and
                ' sets NewVariableID to the matched table ID.
                FindCompGas(getBlockName(VariableID), True)
                LastChangedTab = 0
            ' Toxic gases
            Case 5 To 13, 57 To 87, 115 To 118
                SelectTab(1)
                ' Toxic IDs are passed as numbers rather than names, because FindToxGas derives
                ' both the gas column and the result-type row from the ID itself.
                FindToxGas(VariableID, True)
                LastChangedTab = 1
            ' Ambient variables
            Case 14 To 22, 88, 119
                SelectTab(2)
                FindAmbVariable(getBlockName(VariableID), True)
                LastChangedTab = 2
            ' Burn Parameters
            Case 89 To 97
                SelectTab(3)
                FindBurnParameter(getBlockName(VariableID), True)
                LastChangedTab = 3
            ' Internal Variables
            Case 24 To 39
                ' Without level-2 access the internal tab is not opened; tab 0 is shown with
                ' NewVariableID kept equal to VariableID, so closing without a click raises no
                ' question.
                If bolLevel2Pswd Then
                    SelectTab(4)
                    FindIntVariable(getBlockName(VariableID), True)
                    LastChangedTab = 4
                Else
                    SelectTab(0)
                    LastChangedTab = 0
                    NewVariableID = VariableID
                    ' LastSelBtn 0 gives the composition click handler a valid index into
                    ' tblCompGases even though no button is highlighted.
                    LastSelBtn = 0
                End If
                ' External Variables
            Case 40 To 55
                If bolLevel2Pswd Then
                    SelectTab(5)
                    FindExtVariable(getBlockName(VariableID), True)
                    LastChangedTab = 5
                Else
                    SelectTab(0)
                    LastChangedTab = 0
                    NewVariableID = VariableID
                    LastSelBtn = 0
                End If
                'external variables with ID=255 or 107-114
            Case -1, 255 'If Vacat value
                ' Both -1 and 255 mean the vacat entry; NewVariableID is set to 255 first because
                ' FindVacat locates the button by NewVariableID, not by its own argument.
                SelectTab(6)
                NewVariableID = 255
                FindVacat("", True)
                LastChangedTab = 6
            ' IDs 107..114 are the remaining tabVacat entries, so the ID itself is searched for.
            Case 107 To 114
                SelectTab(6)
                NewVariableID = VariableID
                FindVacat("", True)
                LastChangedTab = 6
            ' Unknown IDs open tab 0 with no highlighted button and keep NewVariableID unchanged;
            ' LastChangedTab is not set here, so the first click's UnChangeLastTab finds no
            ' earlier tab to reset.
            Case Else
                SelectTab(0)
                NewVariableID = VariableID
                LastSelBtn = 0
        End Select

        'pokazanie helpa
        HelpInfo.Text = textPart(getBlockName(NewVariableID) & ": " & getBlockInfo(NewVariableID), FontFromLogFont(Font_12px_bold), 330)
    End Sub

    ''' <summary>
    ''' Maps a block name to a button position by comparing it with getBlockName of each
    ''' tabCompGases entry; the first matching Case wins, and an unmatched name leaves LastSelBtn at
    ''' its previous value. NewVariableID is then read back from the table at that position.
    ''' </summary>
    Private Sub FindCompGas(ByVal ValueName As String, Optional ByVal Ini As Boolean = False)
        'znajdz w tablicy w ktory przycisk powinien cisnac sie [LastSelBtn] oraz var z aktualnej strony
        Select Case ValueName
            Case getBlockName(tabCompGases(0))
                LastSelBtn = 0
            Case getBlockName(tabCompGases(1))
                LastSelBtn = 1
            Case getBlockName(tabCompGases(2))
                LastSelBtn = 2
            Case getBlockName(tabCompGases(3))
                LastSelBtn = 3
            Case getBlockName(tabCompGases(4))
                LastSelBtn = 4
            Case getBlockName(tabCompGases(5))
                LastSelBtn = 5
        End Select
        'zmien otwarty przycisk
        If Ini Then
            ' Active shows the button pressed and Enabled False stops it being clicked again; the
            ' click handlers undo both on the previous button before a new one is looked up.
            tblCompGases(LastSelBtn).Active = True
            tblCompGases(LastSelBtn).Enabled = False
        End If
        NewVariableID = tabCompGases(LastSelBtn)
        ' Click handlers have already turned the tab red through UnChangeLastTab, so this restores
        ' black when the user returns to the original ID.
        If NewVariableID = VariableID Then btnCompGases.ForeColor = ColorNotChanged
    End Sub

    ''' <summary>
    ''' Derives two coordinates from a toxic ID: the gas column (LastSelBtn, 0..10) and the
    ''' result-type row (0 volume, 1 mass, 2 std mass rate, 3 total mass). With Ini both drive the
    ''' highlighted buttons; otherwise only the column is used and the row comes from LastResType.
    ''' </summary>
    Private Sub FindToxGas(ByVal varNo As Byte, Optional ByVal Ini As Boolean = False)
        ' na razie jest tylko jedna strona i nic przeszukujemy
        'jezeli jest zmiana zestawow to zmienic selected
        Select Case varNo
            ' Each Case lists the four IDs of one column of tabToxGases, one from each row; e.g.
            ' 64 sits at index 13, and 13 - 11 = 2, matching LastSelBtn 2.
            Case 5, 58, 59, 60
                LastSelBtn = 0
            Case 6, 61, 62, 63
                LastSelBtn = 1
            Case 10, 64, 65, 66
                LastSelBtn = 2
            Case 57, 85, 86, 87
                LastSelBtn = 3
            Case 7, 67, 68, 69
                LastSelBtn = 4
            Case 8, 70, 71, 72
                LastSelBtn = 5
            Case 9, 73, 74, 75
                LastSelBtn = 6
            Case 11, 76, 77, 78
                LastSelBtn = 7
            Case 12, 79, 80, 81
                LastSelBtn = 8
            Case 13, 82, 83, 84
                LastSelBtn = 9
            Case 115, 116, 117, 118
                LastSelBtn = 10
            Case Else
                LastSelBtn = 0
        End Select

        Dim ResultType As Byte
        ' Each Case lists one row of tabToxGases; 115 appears in no list and takes Case Else,
        ' which also yields 0, the row it sits in.
        Select Case varNo
            ' Volume
            Case 5, 6, 7, 8, 9, 10, 11, 12, 13, 57
                ResultType = 0
                ' Mass
            Case 58, 61, 64, 67, 70, 73, 76, 79, 82, 85, 116
                ResultType = 1
                ' Std Mass Rate
            Case 59, 62, 65, 68, 71, 74, 77, 80, 83, 86, 117
                ResultType = 2
                ' Total Mass
            Case 60, 63, 66, 69, 72, 75, 78, 81, 84, 87, 118
                ResultType = 3
            Case Else
                ResultType = 0
        End Select
        ' Falls back to column 0 when LastSelBtn lies outside the index range of tabToxGases.
        If (LastSelBtn < 0) Or (LastSelBtn > tabToxGases.Length - 1) Then LastSelBtn = 0
        ' At opening, the ID's own result-type button replaces the previously pressed one and
        ' LastResType is updated, so later gas clicks stay in that row.
        If Ini Then
            tblToxGases(LastSelBtn).Active = True
            tblToxGases(LastSelBtn).Enabled = False

            tblToxResType(LastResType).Active = False
            tblToxResType(ResultType).Active = True
            tblToxResType(ResultType).Enabled = False
            LastResType = ResultType
            ' NewVariableID is kept equal to VariableID and the sub exits, so the colour check
            ' below does not run on opening.
            NewVariableID = VariableID
            Exit Sub
        Else
            ' Index = column + row * NoOfToxes (11). Example: column 1 (ID 6) with LastResType 3
            ' gives 1 + 33 = 34, and tabToxGases(34) is 63.
            NewVariableID = tabToxGases(LastSelBtn + LastResType * NoOfToxes)
        End If
        If NewVariableID = VariableID Then btnToxGases.ForeColor = ColorNotChanged
    End Sub

    ''' <summary>
    ''' Same name-to-position lookup as FindCompGas, run over tabAmbVariables; with Ini the found
    ''' button is pressed and disabled, and NewVariableID is read back from the table.
    ''' </summary>
    Private Sub FindAmbVariable(ByVal ValueName As String, Optional ByVal Ini As Boolean = False)
        'znajdz w tablicy w ktory przycisk powinien cisnac sie [LastSelBtn] oraz var z aktualnej strony
        Select Case ValueName
            Case getBlockName(tabAmbVariables(0))
                LastSelBtn = 0
            Case getBlockName(tabAmbVariables(1))
                LastSelBtn = 1
            Case getBlockName(tabAmbVariables(2))
                LastSelBtn = 2
            Case getBlockName(tabAmbVariables(3))
                LastSelBtn = 3
            Case getBlockName(tabAmbVariables(4))
                LastSelBtn = 4
            Case getBlockName(tabAmbVariables(5))
                LastSelBtn = 5
            Case getBlockName(tabAmbVariables(6))
                LastSelBtn = 6
            Case getBlockName(tabAmbVariables(7))
                LastSelBtn = 7
            Case getBlockName(tabAmbVariables(8))
                LastSelBtn = 8
            Case getBlockName(tabAmbVariables(9))
                LastSelBtn = 9
            Case getBlockName(tabAmbVariables(10))
                LastSelBtn = 10
            Case getBlockName(tabAmbVariables(11))
                LastSelBtn = 11
            Case getBlockName(tabAmbVariables(12))
                LastSelBtn = 12
        End Select
        'zmien otwarty przycisk
        If Ini Then
            tblAmbVariables(LastSelBtn).Active = True
            tblAmbVariables(LastSelBtn).Enabled = False
        End If
        NewVariableID = tabAmbVariables(LastSelBtn)
        If NewVariableID = VariableID Then btnAmbVariables.ForeColor = ColorNotChanged
    End Sub

    ''' <summary>
    ''' Same name-to-position lookup as FindCompGas over the nine tabBurnParameters entries, with
    ''' the same Ini handling and colour restore.
    ''' </summary>
    Private Sub FindBurnParameter(ByVal ValueName As String, Optional ByVal Ini As Boolean = False)
        'znajdz w tablicy w ktory przycisk powinien cisnac sie [LastSelBtn] oraz var z aktualnej strony
        Select Case ValueName
            Case getBlockName(tabBurnParameters(0))
                LastSelBtn = 0
            Case getBlockName(tabBurnParameters(1))
                LastSelBtn = 1
            Case getBlockName(tabBurnParameters(2))
                LastSelBtn = 2
            Case getBlockName(tabBurnParameters(3))
                LastSelBtn = 3
            Case getBlockName(tabBurnParameters(4))
                LastSelBtn = 4
            Case getBlockName(tabBurnParameters(5))
                LastSelBtn = 5
            Case getBlockName(tabBurnParameters(6))
                LastSelBtn = 6
            Case getBlockName(tabBurnParameters(7))
                LastSelBtn = 7
            Case getBlockName(tabBurnParameters(8))
                LastSelBtn = 8
        End Select
        'zmien otwarty przycisk
        If Ini Then
            tblBurnParameters(LastSelBtn).Active = True
            tblBurnParameters(LastSelBtn).Enabled = False
        End If
        NewVariableID = tabBurnParameters(LastSelBtn)
        If NewVariableID = VariableID Then btnBurnParameters.ForeColor = ColorNotChanged
    End Sub

    ''' <summary>
    ''' Same name-to-position lookup as FindCompGas over the sixteen tabIntVariables entries.
    ''' </summary>
    Private Sub FindIntVariable(ByVal ValueName As String, Optional ByVal Ini As Boolean = False)
        'znajdz w tablicy w ktory przycisk powinien cisnac sie [LastSelBtn] oraz var z aktualnej strony
        Select Case ValueName
            Case getBlockName(tabIntVariables(0))
                LastSelBtn = 0
            Case getBlockName(tabIntVariables(1))
                LastSelBtn = 1
            Case getBlockName(tabIntVariables(2))
                LastSelBtn = 2
            Case getBlockName(tabIntVariables(3))
                LastSelBtn = 3
            Case getBlockName(tabIntVariables(4))
                LastSelBtn = 4
            Case getBlockName(tabIntVariables(5))
                LastSelBtn = 5
            Case getBlockName(tabIntVariables(6))
                LastSelBtn = 6
            Case getBlockName(tabIntVariables(7))
                LastSelBtn = 7
            Case getBlockName(tabIntVariables(8))
                LastSelBtn = 8
            Case getBlockName(tabIntVariables(9))
                LastSelBtn = 9
            Case getBlockName(tabIntVariables(10))
                LastSelBtn = 10
            Case getBlockName(tabIntVariables(11))
                LastSelBtn = 11
            Case getBlockName(tabIntVariables(12))
                LastSelBtn = 12
            Case getBlockName(tabIntVariables(13))
                LastSelBtn = 13
            Case getBlockName(tabIntVariables(14))
                LastSelBtn = 14
            Case getBlockName(tabIntVariables(15))
                LastSelBtn = 15
        End Select
        'zmien otwarty przycisk
        If Ini Then
            tblIntVariables(LastSelBtn).Active = True
            tblIntVariables(LastSelBtn).Enabled = False
        End If
        NewVariableID = tabIntVariables(LastSelBtn)
        If NewVariableID = VariableID Then btnIntVariables.ForeColor = ColorNotChanged
    End Sub

    ''' <summary>
    ''' Same name-to-position lookup as FindCompGas over the sixteen tabExtVariables entries.
    ''' </summary>
    Private Sub FindExtVariable(ByVal ValueName As String, Optional ByVal Ini As Boolean = False)
        'znajdz w tablicy w ktory przycisk powinien cisnac sie [LastSelBtn] oraz var z aktualnej strony
        Select Case ValueName
            Case getBlockName(tabExtVariables(0))
                LastSelBtn = 0
            Case getBlockName(tabExtVariables(1))
                LastSelBtn = 1
            Case getBlockName(tabExtVariables(2))
                LastSelBtn = 2
            Case getBlockName(tabExtVariables(3))
                LastSelBtn = 3
            Case getBlockName(tabExtVariables(4))
                LastSelBtn = 4
            Case getBlockName(tabExtVariables(5))
                LastSelBtn = 5
            Case getBlockName(tabExtVariables(6))
                LastSelBtn = 6
            Case getBlockName(tabExtVariables(7))
                LastSelBtn = 7
            Case getBlockName(tabExtVariables(8))
                LastSelBtn = 8
            Case getBlockName(tabExtVariables(9))
                LastSelBtn = 9
            Case getBlockName(tabExtVariables(10))
                LastSelBtn = 10
            Case getBlockName(tabExtVariables(11))
                LastSelBtn = 11
            Case getBlockName(tabExtVariables(12))
                LastSelBtn = 12
            Case getBlockName(tabExtVariables(13))
                LastSelBtn = 13
            Case getBlockName(tabExtVariables(14))
                LastSelBtn = 14
            Case getBlockName(tabExtVariables(15))
                LastSelBtn = 15
        End Select

        'zmien otwarty przycisk
        If Ini Then
            tblExtVariables(LastSelBtn).Active = True
            tblExtVariables(LastSelBtn).Enabled = False
        End If
        NewVariableID = tabExtVariables(LastSelBtn)
        If NewVariableID = VariableID Then btnExtVariables.ForeColor = ColorNotChanged
    End Sub

    ''' <summary>
    ''' Unlike the other Find routines it searches by ID, not by name: Array.IndexOf looks for
    ''' NewVariableID in tabVacat, so callers must set NewVariableID first, and IndexOf returns -1
    ''' when the ID is absent. NewVariableID itself is left unchanged.
    ''' </summary>
    Private Sub FindVacat(ByVal ValueName As String, Optional ByVal Ini As Boolean = False)
        'zakladamy ze tablica jest malo wiec przeszukuje ja
        LastSelBtn = Array.IndexOf(tabVacat, NewVariableID)
        'zmien otwarty przycisk
        If Ini Then
            tblVacat(LastSelBtn).Active = True
            tblVacat(LastSelBtn).Enabled = False

        End If
        ' Restores black tab text when the vacat choice equals the original ID.
        If NewVariableID = VariableID Then btnVacat.ForeColor = ColorNotChanged
    End Sub

    ''' <summary>
    ''' Hides every button of group LastGroup and then shows every button of NewGroup; the toxic
    ''' group also carries the four result-type buttons. A LastGroup outside 0..6, such as 7 from
    ''' SelectTab when no tab was active, hides nothing.
    ''' </summary>
    Private Sub SelectGroup(ByVal LastGroup As Byte, ByVal NewGroup As Byte)
        Dim idx As Byte
        'Hide the old group
        '------------------
        Select Case LastGroup
            'CompondGases
            Case 0 'tabCompGases
                For idx = 0 To tabCompGases.Length - 1
                    tblCompGases(idx).Visible = False
                Next idx
                'ToxicGases
            Case 1 'tabToxGases
                ' There is one toxic button per gas column, so the loop runs to tabToxGases.Length
                ' / 4 - 1, which is 10.
                For idx = 0 To tabToxGases.Length / 4 - 1
                    tblToxGases(idx).Visible = False
                Next idx
                'type of toxic residue
                For idx = 0 To tblToxResType.Length - 1
                    tblToxResType(idx).Visible = False
                Next
                'AmbientVariables
            Case 2 'tabAmbVariables
                For idx = 0 To tabAmbVariables.Length - 1
                    tblAmbVariables(idx).Visible = False
                Next idx
                'BurnParameters
            Case 3 'tabBurnParameters
                For idx = 0 To tabBurnParameters.Length - 1
                    tblBurnParameters(idx).Visible = False
                Next idx
                'InternanVariables
            Case 4 'InternalVariables
                For idx = 0 To tabIntVariables.Length - 1
                    tblIntVariables(idx).Visible = False
                Next idx
                'ExternanVariables
            Case 5 'ExternalVariables
                For idx = 0 To tabExtVariables.Length - 1
                    tblExtVariables(idx).Visible = False
                Next idx
            Case 6 'Vacat
                For idx = 0 To tabVacat.Length - 1
                    tblVacat(idx).Visible = False
                Next idx
        End Select
        'Show the new group
        '------------------
        Select Case NewGroup
            'CompondGases
            Case 0 'tabCompGases
                For idx = 0 To tabCompGases.Length - 1
                    tblCompGases(idx).Visible = True
                Next idx
                'ToxicGases
            Case 1 'tabToxGases
                For idx = 0 To tabToxGases.Length / 4 - 1
                    tblToxGases(idx).Visible = True
                Next idx
                'type of toxic residue
                For idx = 0 To tblToxResType.Length - 1
                    tblToxResType(idx).Visible = True
                Next
                'AmbientVariables
            Case 2 'tabAmbVariables
                For idx = 0 To tabAmbVariables.Length - 1
                    tblAmbVariables(idx).Visible = True
                Next idx
            Case 3 'tabBurnParameters
                For idx = 0 To tabBurnParameters.Length - 1
                    tblBurnParameters(idx).Visible = True
                Next idx
                'InternanVariables
            Case 4 'InternalVariables
                For idx = 0 To tabIntVariables.Length - 1
                    tblIntVariables(idx).Visible = True
                Next idx
                'ExternanVariables
            Case 5 'ExternalVariables
                For idx = 0 To tabExtVariables.Length - 1
                    tblExtVariables(idx).Visible = True
                Next idx
            Case 6 'Vacat
                For idx = 0 To tabVacat.Length - 1
                    tblVacat(idx).Visible = True
                Next idx
        End Select
    End Sub

    ''' <summary>
    ''' Clears the first active tab flag and its tab button, marks NewTab active, then swaps the
    ''' visible button group; it changes only the view, not NewVariableID.
    ''' </summary>
    Private Sub SelectTab(ByVal NewTab As Byte)
        'Deselect the old tab
        '--------------------
        Dim idx As Byte
        ' Exit For leaves idx on the old tab; when no flag is set the loop runs out and idx ends
        ' at 7, which SelectGroup ignores.
        For idx = 0 To 6
            If bolTabs(idx) Then
                bolTabs(idx) = False
                SetTabActivity(idx, False)
                Exit For
            End If
        Next idx

        'Select the new tab
        '------------------
        bolTabs(NewTab) = True
        ' SelectGroup hides before it shows, so reselecting the current tab (old equals new) hides
        ' and then shows its group, leaving it visible.
        SetTabActivity(NewTab, True)

        'Show the new group
        '------------------
        SelectGroup(idx, NewTab)
    End Sub

    ''' <summary>
    ''' Maps tab numbers 0..6 to their tab buttons; any other number changes nothing.
    ''' </summary>
    Private Sub SetTabActivity(ByVal Number As Integer, ByVal Active As Boolean)
        Select Case Number
            'compounded gases
            Case 0
                btnCompGases.Active = Active
                'toxic gases
            Case 1
                btnToxGases.Active = Active
                'AmbientVariables
            Case 2
                btnAmbVariables.Active = Active
                'burnParameters
            Case 3
                btnBurnParameters.Active = Active
                'internal variables
            Case 4
                btnIntVariables.Active = Active
                'external variables
            Case 5
                btnExtVariables.Active = Active
                'Vacat
            Case 6
                btnVacat.Active = Active
        End Select
    End Sub

    ''' <summary>
    ''' Shadows the base ShowDialog with a Sub, so no DialogResult is returned; the picked ID is
    ''' left in the public NewVariableID. FormShow runs first because the base ShowDialog blocks
    ''' until the form closes.
    ''' </summary>
    Public Overloads Sub ShowDialog()
        'Display the form
        '----------------
        StatusBar.Text = arrLang.Item("frmDispConfig_008")
        FormShow()
        MyBase.TopMost = True
        MyBase.ShowDialog()
    End Sub

    ''' <summary>
    ''' Closes the dialog, asking first when the pending choice differs from the original. Yes keeps
    ''' NewVariableID, No restores it to VariableID, and Cancel returns with the form still open.
    ''' </summary>
    Public Sub FormClose(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If NewVariableID <> VariableID Then
            Dim ans As Answer
            ' An ID of -1 on either side is shown under the name of ID 255, the vacat entry.
            If NewVariableID = -1 Then
                ans = QuestionBoxYNC(arrLang.Item("mDecision_048"), arrLang.Item("mDecision_049") & vbCrLf & getBlockName(VariableID) & arrLang.Item("mDecision_050") & getBlockName(255) & "?")
            ElseIf VariableID = -1 Then
                ans = QuestionBoxYNC(arrLang.Item("mDecision_048"), arrLang.Item("mDecision_049") & vbCrLf & getBlockName(255) & arrLang.Item("mDecision_050") & getBlockName(NewVariableID) & "?")
            Else
                ans = QuestionBoxYNC(arrLang.Item("mDecision_048"), arrLang.Item("mDecision_049") & vbCrLf & getBlockName(VariableID) & arrLang.Item("mDecision_050") & getBlockName(NewVariableID) & "?")
            End If
            ' Yes leaves NewVariableID as chosen.
            If ans = Answer.YES Then
                '-"Yes"-change parameters
            ElseIf ans = Answer.NO Then
                NewVariableID = VariableID
            Else
                ' Cancel returns before any cleanup, so the bitmaps stay intact and the form stays
                ' open.
                Exit Sub
            End If
        End If
        'Whether the operation confirmed or not - close window
        StatusBar.Text = ""
        ' The bitmaps are released only on the closing path.
        If Belka_150x50_off IsNot Nothing Then Belka_150x50_off.Dispose()
        If Belka_150x50_disabled IsNot Nothing Then Belka_150x50_disabled.Dispose()
        If Belka_150x50_on IsNot Nothing Then Belka_150x50_on.Dispose()
        If Belka_150x54_off IsNot Nothing Then Belka_150x54_off.Dispose()
        If Belka_150x54_disabled IsNot Nothing Then Belka_150x54_disabled.Dispose()
        If Belka_150x54_on IsNot Nothing Then Belka_150x54_on.Dispose()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Passes "device" to SnapShot; the PrintScreen key in frmMain_KeyDown passes "pendrive"
    ''' instead.
    ''' </summary>
    Private Sub SnapShotMe(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SnapShot("device", Nothing)
    End Sub

    ''' <summary>
    ''' Saving and closing share one path, so any confirmation happens in FormClose.
    ''' </summary>
    Private Sub SaveNewValue(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FormClose(sender, e)
    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' SCREENSHOT
        Select Case e.KeyCode
            Case Keys.PrintScreen
                SnapShot("pendrive", Nothing)
        End Select

    End Sub

    ''' <summary>
    ''' Tabs 0..3 and 6 open without a password; only the view changes, and NewVariableID stays as
    ''' it was until a button in the group is clicked.
    ''' </summary>
    Private Sub btnCompGases_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SelectTab(0)
    End Sub

    Private Sub btnToxGases_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SelectTab(1)
    End Sub

    Private Sub btnAmbVariables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SelectTab(2)
    End Sub

    Private Sub btnBurnParameters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SelectTab(3)
    End Sub

    ''' <summary>
    ''' Moves to the next tab, wrapping 6 to 0. When no flag is set the search ends at 7, becomes 8
    ''' and matches no case, so nothing happens.
    ''' </summary>
    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim LastTabIdx As Integer
        'find last pressed button
        For LastTabIdx = 0 To 6
            If bolTabs(LastTabIdx) Then Exit For
        Next
        LastTabIdx += 1
        If LastTabIdx = 7 Then LastTabIdx = 0
        Select Case LastTabIdx
            Case 0
                SelectTab(0)
            Case 1
                SelectTab(1)
            Case 2
                SelectTab(2)
            Case 3
                SelectTab(3)
            Case 4
                ' A refused password leaves the current tab selected, so the next press asks again
                ' rather than skipping past tab 4.
                If AskForPassword() Then
                    SelectTab(4)
                End If
                ' AskForPassword can leave its own prompt in the status bar (it does not restore
                ' it when access is already granted), so the form's status text is set again.
                StatusBar.Text = arrLang.Item("frmDispConfig_008")
            Case 5
                If AskForPassword() Then
                    SelectTab(5)
                End If
                StatusBar.Text = arrLang.Item("frmDispConfig_008")
            Case 6
                SelectTab(6)
        End Select
    End Sub

    ''' <summary>
    ''' Moves to the previous tab, wrapping 0 to 6. When no flag is set the search ends at 7, which
    ''' becomes 6, so the vacat tab opens.
    ''' </summary>
    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '1.find last pressed button
        Dim LastTabIdx As Integer
        For LastTabIdx = 0 To 6
            If bolTabs(LastTabIdx) Then Exit For
        Next
        LastTabIdx -= 1
        If LastTabIdx = -1 Then LastTabIdx = 6

        Select Case LastTabIdx
            Case 0
                SelectTab(0)
            Case 1
                SelectTab(1)
            Case 2
                SelectTab(2)
            Case 3
                SelectTab(3)
            Case 4
                If AskForPassword() Then
                    SelectTab(4)
                End If
                StatusBar.Text = arrLang.Item("frmDispConfig_008")
            Case 5
                If AskForPassword() Then
                    SelectTab(5)
                End If
                StatusBar.Text = arrLang.Item("frmDispConfig_008")
            Case 6
                SelectTab(6)
        End Select

    End Sub

    ''' <summary>
    ''' On a refused password the tab button's Active state is cleared so it is not shown as
    ''' selected; the status bar is reset for the same reason as in btnDown_Click.
    ''' </summary>
    Private Sub btnIntVariables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If AskForPassword() Then
            SelectTab(4)
        Else
            btnIntVariables.Active = False
        End If
        StatusBar.Text = arrLang.Item("frmDispConfig_008")
    End Sub

    Private Sub btnExtVariables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If AskForPassword() Then
            SelectTab(5)
        Else
            btnExtVariables.Active = False
        End If
        StatusBar.Text = arrLang.Item("frmDispConfig_008")
    End Sub

    Private Sub btnVacat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SelectTab(6)
    End Sub

    'Compounded gases
    '----------------
    Private Sub tblCompGases_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'dezactywuj button
        CType(sender, clsButton).Enabled = False
        ' Must run before the reset below: when the previous selection was in another group it
        ' resets that group and sets LastSelBtn to NONE, so the index below is never applied to
        ' the wrong array.
        UnChangeLastTab(0)

        'dezaktywacja karty z pola KontoleWynik
        If LastSelBtn >= 0 And LastSelBtn < tblCompGases.Length Then
            ' The range check also skips NONE (65535), which lies outside any button array.
            tblCompGases(LastSelBtn).Active = False
            tblCompGases(LastSelBtn).Enabled = True
        End If

        ' The button's Name is the block name that FindCompGas compares against.
        FindCompGas(CType(sender, clsButton).Name)
        'pokazanie helpa
        HelpInfo.Text = textPart(getBlockName(NewVariableID) & ": " & getBlockInfo(NewVariableID), FontFromLogFont(Font_12px_bold), 330)
    End Sub

    'Toxic gases
    '-----------
    Private Sub tblToxGases_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The clicked button is disabled at once so the current selection cannot be clicked twice;
        ' the previously highlighted button in this group is re-enabled below.
        Dim toxBtn As clsButton = CType(sender, clsButton)
        toxBtn.Enabled = False

        ' Must precede the reset below, as in tblCompGases_Click; when the group changed,
        ' LastSelBtn is NONE and the reset is skipped.
        UnChangeLastTab(1)

        If LastSelBtn <> NONE Then
            tblToxGases(LastSelBtn).Active = False
            tblToxGases(LastSelBtn).Enabled = True
        End If
        ' Index carries a toxic ID; FindToxGas takes its column and combines it with LastResType.
        ' Example: Index 10 with LastResType 1 gives column 2 and tabToxGases(2 + 11) = 64.
        FindToxGas(toxBtn.Index)
        'pokazanie helpa
        HelpInfo.Text = textPart(getBlockName(NewVariableID) & ": " & getBlockInfo(NewVariableID), FontFromLogFont(Font_12px_bold), 330)
    End Sub

    'Ambient Variables
    '-----------------
    Private Sub tblAmbVariables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Same sequence as the toxic handler, but the button Name is matched against block names
        ' by FindAmbVariable.
        Dim toxBtn As clsButton = CType(sender, clsButton)
        toxBtn.Enabled = False

        UnChangeLastTab(2)

        If LastSelBtn <> NONE Then
            tblAmbVariables(LastSelBtn).Active = False
            tblAmbVariables(LastSelBtn).Enabled = True
        End If
        FindAmbVariable(toxBtn.Name)
        'pokazanie helpa
        HelpInfo.Text = textPart(getBlockName(NewVariableID) & ": " & getBlockInfo(NewVariableID), FontFromLogFont(Font_12px_bold), 330)
    End Sub

    'Burn parameters
    '---------------
    Private Sub tblBurnParameters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Same sequence for tab 3: disable the clicked button, settle the tab change, release the
        ' old highlight, then look up by Name.
        Dim toxBtn As clsButton = CType(sender, clsButton)
        toxBtn.Enabled = False

        UnChangeLastTab(3)

        If LastSelBtn <> NONE Then
            tblBurnParameters(LastSelBtn).Active = False
            tblBurnParameters(LastSelBtn).Enabled = True
        End If
        FindBurnParameter(toxBtn.Name)

        'pokazanie helpa
        HelpInfo.Text = textPart(getBlockName(NewVariableID) & ": " & getBlockInfo(NewVariableID), FontFromLogFont(Font_12px_bold), 330)

    End Sub

    'Internal Variables
    '------------------
    Private Sub tblIntVariables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Same sequence as tblAmbVariables_Click for tab 4, looking up by Name in FindIntVariable.
        Dim toxBtn As clsButton = CType(sender, clsButton)
        toxBtn.Enabled = False

        UnChangeLastTab(4)

        If LastSelBtn <> NONE Then
            tblIntVariables(LastSelBtn).Active = False
            tblIntVariables(LastSelBtn).Enabled = True
        End If
        FindIntVariable(toxBtn.Name)
        'pokazanie helpa
        HelpInfo.Text = textPart(getBlockName(NewVariableID) & ": " & getBlockInfo(NewVariableID), FontFromLogFont(Font_12px_bold), 330)
    End Sub

    'External Variables
    '------------------
    Private Sub tblExtVariables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Same sequence as tblAmbVariables_Click for tab 5, looking up by Name in FindExtVariable.
        Dim toxBtn As clsButton = CType(sender, clsButton)
        toxBtn.Enabled = False

        UnChangeLastTab(5)

        If LastSelBtn <> NONE Then
            tblExtVariables(LastSelBtn).Active = False
            tblExtVariables(LastSelBtn).Enabled = True
        End If
        FindExtVariable(toxBtn.Name)
        'pokazanie helpa
        HelpInfo.Text = textPart(getBlockName(NewVariableID) & ": " & getBlockInfo(NewVariableID), FontFromLogFont(Font_12px_bold), 330)
    End Sub

    'Vacat
    '-----
    Private Sub tblVacat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Vacat buttons carry their ID in Index, which becomes NewVariableID before FindVacat
        ' searches tabVacat for it.
        Dim VacatBtn As clsButton = CType(sender, clsButton)
        VacatBtn.Enabled = False ' Deactivate button

        UnChangeLastTab(6)

        If LastSelBtn <> NONE Then
            tblVacat(LastSelBtn).Active = False
            tblVacat(LastSelBtn).Enabled = True
        End If

        NewVariableID = VacatBtn.Index  'to sprawdzy czy jest wlasciwe vacat
        FindVacat(VacatBtn.Name)

        'pokazanie helpa --wartosz [TextPart] nie obslugije NONE
        If NewVariableID = -1 Then
            ' An ID of -1 is described using the name and info of ID 255.
            HelpInfo.Text = textPart(getBlockName(255) & ": " & getBlockInfo(255), FontFromLogFont(Font_12px_bold), 330)
        Else
            HelpInfo.Text = textPart(getBlockName(NewVariableID) & ": " & getBlockInfo(NewVariableID), FontFromLogFont(Font_12px_bold), 330)
        End If
    End Sub


    ''' <summary>
    ''' Picks the result-type row from the button Name ("v" 0, "m" 1, "r" 2, "u" 3); any other Name
    ''' keeps the current row.
    ''' </summary>
    Private Sub tblToxResType_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CType(sender, clsButton).Enabled = False ' Deactivate button
        Dim NewResType As Byte = LastResType
        Select Case CType(sender, clsButton).Name
            Case "v"
                NewResType = 0
            Case "m"
                NewResType = 1
            Case "r"
                NewResType = 2
            Case "u"
                NewResType = 3
        End Select

        ' The previous result button is released only when the row changes; clicking the same one
        ' leaves it pressed and disabled.
        If NewResType <> LastResType Then
            tblToxResType(LastResType).Active = False
            tblToxResType(LastResType).Enabled = True
        End If
        'update a variable if ToxGas is selected
        If LastChangedTab = 1 Then
            ' The ID is recomputed only when the toxic tab holds the current change. Example:
            ' column 3 (gas 57) and row 2 give 3 + 22 = 25, and tabToxGases(25) is 86.
            NewVariableID = tabToxGases(LastSelBtn + NewResType * NoOfToxes)
            btnToxGases.ForeColor = ColorChanged
            btnSave.Enabled = True
            HelpInfo.Text = textPart(getBlockName(NewVariableID) & ": " & getBlockInfo(NewVariableID), FontFromLogFont(Font_12px_bold), 330)
        End If
        ' Runs even when the toxic tab is not the changed one, restoring black whenever the
        ' current choice equals the original.
        If NewVariableID = VariableID Then btnToxGases.ForeColor = ColorNotChanged
        ' Updated last so the lines above still address the old row's button; later gas clicks use
        ' this row.
        LastResType = NewResType
    End Sub

    'wskazuje ktora zakladka jest zmieniona i staje sie 'not changed button' dla zakladki [NewTap]
    Private Sub UnChangeLastTab(ByVal NewTab As Byte)
        ' Called by each group's click handler with its tab number. When the selection moves to
        ' another tab, the old tab returns to black, its highlighted button is released,
        ' LastSelBtn becomes NONE and LastChangedTab takes the new tab. The new tab is then
        ' coloured red and Save enabled; the Find routines turn it black again if the original ID
        ' is reselected.
        If LastChangedTab <> NewTab Then
            Select Case LastChangedTab
                'returning color of change to last button
                Case 0
                    btnCompGases.ForeColor = ColorNotChanged
                    tblCompGases(LastSelBtn).Active = False
                    tblCompGases(LastSelBtn).Enabled = True
                Case 1
                    btnToxGases.ForeColor = ColorNotChanged
                    tblToxGases(LastSelBtn).Active = False
                    tblToxGases(LastSelBtn).Enabled = True
                Case 2
                    btnAmbVariables.ForeColor = ColorNotChanged
                    tblAmbVariables(LastSelBtn).Active = False
                    tblAmbVariables(LastSelBtn).Enabled = True
                Case 3
                    btnBurnParameters.ForeColor = ColorNotChanged
                    tblBurnParameters(LastSelBtn).Active = False
                    tblBurnParameters(LastSelBtn).Enabled = True
                Case 4
                    btnIntVariables.ForeColor = ColorNotChanged
                    tblIntVariables(LastSelBtn).Active = False
                    tblIntVariables(LastSelBtn).Enabled = True
                Case 5
                    btnExtVariables.ForeColor = ColorNotChanged
                    tblExtVariables(LastSelBtn).Active = False
                    tblExtVariables(LastSelBtn).Enabled = True
                Case 6
                    btnVacat.ForeColor = ColorNotChanged
                    tblVacat(LastSelBtn).Active = False
                    tblVacat(LastSelBtn).Enabled = True
            End Select 'end case oldslectedtable
            ' NONE tells the click handlers that no button in the new group needs releasing.
            LastSelBtn = NONE
            LastChangedTab = NewTab
        End If

        btnSave.Enabled = True
        'change color od tabs selector of current selector
        Select Case NewTab
            Case 0
                btnCompGases.ForeColor = ColorChanged
            Case 1
                btnToxGases.ForeColor = ColorChanged
            Case 2
                btnAmbVariables.ForeColor = ColorChanged
            Case 3
                btnBurnParameters.ForeColor = ColorChanged
            Case 4
                btnIntVariables.ForeColor = ColorChanged
            Case 5
                btnExtVariables.ForeColor = ColorChanged
            Case 6
                btnVacat.ForeColor = ColorChanged
        End Select
    End Sub

    ''' <summary>
    ''' Returns True at once when level-2 access was already granted; otherwise prompts through the
    ''' on-screen keyboard. A matching entry grants level 2, clears the level-1 flag and returns
    ''' True; empty input returns False silently; any other entry shows an error box and returns
    ''' False.
    ''' </summary>
    Private Function AskForPassword() As Boolean
        Dim answ As String

        'Save prev. status text of opened form
        '-------------------------------------
        Dim Cpt As String = StatusBar.Text
        ' The status bar text is saved in Cpt and restored only after the keyboard prompt; the
        ' early True return leaves the prompt text showing.
        StatusBar.Text = arrLang.Item("mDecision_019")

        'Enter the password
        '------------------
        If bolLevel2Pswd Then
            Return True
        Else
            ' The keyboard starts from an empty string; CStr turns its result into the string
            ' compared below.
            answ = CStr(frmKeybord.editString("", True, False, ""))
            StatusBar.Text = Cpt
        End If

        'Check the password, unlock service menu
        '---------------------------------------
        If answ = strLevel2Password Then
            ' FormShow reads bolLevel2Pswd to decide whether internal and external IDs open on
            ' their own tabs, and later calls return True without prompting.
            bolLevel2Pswd = True
            bolLevel1Pswd = False
            Return True
        ElseIf answ = "" Then
            Return False
        Else
            MyMsgBox(cDecisionIco.EXCLAMATION, arrLang.Item("mDecision_016"), arrLang.Item("mDecision_018")) 'Bad password
        End If
        Return False
    End Function

    ''' <summary>
    ''' Ends the wait cursor started in the constructor: the default cursor is restored and the
    ''' pointer hidden.
    ''' </summary>
    Private Sub frmDispConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        System.Windows.Forms.Cursor.Hide()
    End Sub
End Class
