' Builds the row of extra buttons shown on one menu bar, choosing how many there are and what each
' shows from the bar number it is given. CreateAdditionalControls runs two Select Case blocks over
' the same bar number. The first sets AddControlsNumber and sometimes AdditionalSelected. A loop
' then creates that many hidden, uniformly styled mGraphicButton controls in AdditionalControls.
' The second Select Case labels those buttons with text, icons and Code values, directly or
' through the IniAdd*Button helpers. The two blocks must stay in step: every slot the second block
' touches has to be created by the first.
Imports mPhoton_S.GlobalVariables
Imports mPhoton_S.Constans
Partial Public Class mMenuBar
    Inherits mButtonLayout
#Region "Additional Button Const"

#End Region
    ''' <summary>
    ''' Fills AdditionalControls(0 .. AddControlsNumber-1) for the given bar and adds each button to
    ''' Me.Controls. Nothing here removes controls that are already on the bar. AdditionalControls
    ''' must have room for the largest count chosen below, otherwise the creation loop throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Private Sub CreateAdditionalControls(ByVal BarNumber As Integer)
        Dim i As Integer
        Dim AddButtonHeight As Integer
        Dim AddButtonWidth As Integer
        ' AddButtonHeight is only used as the Top offset of every button, scaled from the bar
        ' height by AddRatio. The button height itself is computed separately in the loop.
        AddButtonHeight = CInt(Me.Height * AddRatio)
        ' Every bar handled here is switched to MultipleSelection, whichever case below matches.
        BarType = csBarType.MultipleSelection
        AddButtonWidth = 50
        ' VB takes the first matching Case, so a literal bar number listed here wins over any
        ' PhotonMenu range that happens to contain it. If no case matches, AddControlsNumber keeps
        ' the value it already had, and the loop below uses that value.
        Select Case BarNumber
            Case 17
                AddControlsNumber = 9
            Case 18
                AddControlsNumber = 3
            Case 19
                AddControlsNumber = 4
            Case 20
                AddControlsNumber = 3
            Case 21
                AddControlsNumber = 5
            Case 22
                AddControlsNumber = 5
            Case 31
                AddControlsNumber = 4
            Case 32
                AddControlsNumber = 4
            Case 33
                ' The button count follows the LanguageVersions array. An empty array gives zero
                ' buttons, because the loop For i = 0 To -1 never runs.
                AddControlsNumber = LanguageVersions.Length
            Case 42 ' Tryby robocze
                AddControlsNumber = 1
            Case 43 ' Czas cyklu
                AddControlsNumber = 2
            Case 44 ' Test kratki
                AddControlsNumber = 2
            Case 45 ' Automatyka nastaw paliwa
                AddControlsNumber = 6
            Case 46 ' Automatyka test kratki
                AddControlsNumber = 6
            Case 47
                AddControlsNumber = 2
            Case 53
                AddControlsNumber = 2
            Case 81 'Menu zapis
                AddControlsNumber = 2
                ' Several cases set AdditionalSelected to 255. Cases that do not set it leave its
                ' previous value in place.
                AdditionalSelected = 255
            Case 109 'Menu Obiekty edycja
                AddControlsNumber = 2
            Case 114 'Wybór czy zapis w pierwszym cyklu
                AddControlsNumber = 5
            ' This range covers every entry from FuelListStart to FuelListStart + FuelListLength -
            ' 1. Some of the ranges below stop one entry earlier, at Length - 2, so the last bar
            ' number of those levels matches none of these ranges.
            Case PhotonMenu.FuelListStart To (PhotonMenu.FuelListStart + PhotonMenu.FuelListLength - 1)
                AddControlsNumber = 2
                AdditionalSelected = 255
            Case PhotonMenu.FuelDBListStart To (PhotonMenu.FuelDBListStart + PhotonMenu.FuelDBListLength - 2)
                ' The row index is the offset of the bar within its level. For example, BarNumber
                ' = FuelDBListStart + 2 reads row 2 of ActiveFuelsTable. An F_MODE of 0 gives
                ' three buttons (select, view, print); any other value gives four (select, edit,
                ' delete, print), matching the helper calls in the second Select Case.
                If PhotonMenu.ActiveFuelsTable(BarNumber - PhotonMenu.FuelDBListStart)("F_MODE") = 0 Then
                    AddControlsNumber = 3
                Else
                    AddControlsNumber = 4
                End If
                AdditionalSelected = 255
            Case PhotonMenu.UsersLevelStart To (PhotonMenu.UsersLevelStart + PhotonMenu.UsersLevelLength - 2)
                ' P_MODE 0 gives two buttons (view, print) and any other value gives three (edit,
                ' delete, print). The same row is read again in the second Select Case, so the
                ' count and the labelling agree as long as the row does not change between the two
                ' reads.
                If PhotonMenu.UsersList(BarNumber - PhotonMenu.UsersLevelStart)("P_MODE") = 0 Then
                    AddControlsNumber = 2
                Else
                    AddControlsNumber = 3
                End If
                AdditionalSelected = 255
            Case PhotonMenu.ObjectsLevelStart To (PhotonMenu.ObjectsLevelStart + PhotonMenu.ObjectsLevelLength - 2)
                If PhotonMenu.ObjectsList(BarNumber - PhotonMenu.ObjectsLevelStart)("O_MODE") = 0 Then
                    AddControlsNumber = 2
                Else
                    AddControlsNumber = 3
                End If
                AdditionalSelected = 255
            Case PhotonMenu.ClientsLevelStart To (PhotonMenu.ClientsLevelStart + PhotonMenu.ClientsLevelLength - 2)
                If PhotonMenu.ClientsList(BarNumber - PhotonMenu.ClientsLevelStart)("P_MODE") = 0 Then
                    AddControlsNumber = 2
                Else
                    AddControlsNumber = 3
                End If
                AdditionalSelected = 255
            Case PhotonMenu.CompanyLevelStart To (PhotonMenu.CompanyLevelStart + PhotonMenu.CompanyLevelLength - 2)
                If PhotonMenu.CompanyList(BarNumber - PhotonMenu.CompanyLevelStart)("C_MODE") = 0 Then
                    AddControlsNumber = 2
                Else
                    AddControlsNumber = 3
                End If
                AdditionalSelected = 255
            Case PhotonMenu.ImageFilesLevelStart To (PhotonMenu.ImageFilesLevelStart + PhotonMenu.ImageFilesLevelLength - 2)
                AddControlsNumber = 3
            Case PhotonMenu.PrintoutFilesLevelStart To (PhotonMenu.PrintoutFilesLevelStart + PhotonMenu.PrintoutFilesLevelLength - 1)
                AddControlsNumber = 4
            Case PhotonMenu.TemplateFilesLevelStart To (PhotonMenu.TemplateFilesLevelStart + PhotonMenu.TemplateFilesLevelLength - 2)
                ' I_MODE 0 gives only a view button. Any other value adds a delete button in slot
                ' 1.
                If PhotonMenu.TemplateFilesList(BarNumber - PhotonMenu.TemplateFilesLevelStart)("I_MODE") = 0 Then
                    AddControlsNumber = 1
                Else
                    AddControlsNumber = 2
                End If
            Case PhotonMenu.PrintScrFilesLevelStart To (PhotonMenu.PrintScrFilesLevelStart + PhotonMenu.PrintScrFilesLevelLength - 1)
                AddControlsNumber = 4
            Case PhotonMenu.SessionsLevelStart To (PhotonMenu.SessionsLevelStart + PhotonMenu.SessionsLevelLength - 1)
                AddControlsNumber = 4
                AdditionalSelected = 255
            Case PhotonMenu.GasListLevelStart To (PhotonMenu.GasListLevelStart + PhotonMenu.GasListLevelLength - 1)
                AddControlsNumber = 2
            Case PhotonMenu.LangsLevelStart To (PhotonMenu.LangsLevelStart + PhotonMenu.LangsLevelLength - 2)
                AddControlsNumber = 4
            Case PhotonMenu.ArchiveDBLevelStart To (PhotonMenu.ArchiveDBLevelStart + PhotonMenu.ArchiveDBLevelLength - 1)
                AddControlsNumber = 2
        End Select
        ' Every button starts the same way: hidden, bistable, 50 pixels wide, 90% of the bar
        ' height, and numbered by its slot. Number uses CByte, so a slot index above 255 would
        ' throw OverflowException. Cases below may override ClickType or placement after this
        ' loop, and those overrides only take effect because they run afterwards.
        For i = 0 To AddControlsNumber - 1
            AdditionalControls(i) = New mGraphicButton
            ' CInt rounds half to even. For example, a bar 55 pixels high gives 49.5, which
            ' becomes 50; a bar 60 pixels high gives 54.
            AdditionalControls(i).Height = CInt(Me.Height * 0.9)
            AdditionalControls(i).Width = AddButtonWidth
            AdditionalControls(i).Top = AddButtonHeight
            ' Buttons are created hidden, and this method never makes them visible.
            AdditionalControls(i).Visible = False
            AdditionalControls(i).ClickType = ClickType.BISTABLE
            AdditionalControls(i).Number = CByte(i)
            AdditionalControls(i).ReleasedColor = Color.FromArgb(90, 101, 109)
            ' ReleasedColorBkp is given the same value as ReleasedColor.
            AdditionalControls(i).ReleasedColorBkp = Color.FromArgb(90, 101, 109)
            AdditionalControls(i).PressedColor = Color.FromArgb(113, 147, 174)
            Me.Controls.Add(AdditionalControls(i))
        Next
        ' Same bar-number dispatch as above, now labelling the slots that were just created. Any
        ' slot indexed here must be below the AddControlsNumber set for the same case.
        Select Case BarNumber
            Case 17 'Czas cykli
                ' Slots are filled in descending order of value. Each time button's Code equals
                ' the number of seconds shown in its text (slot 0 is 2, slot 7 is 180). Slot 8
                ' gets Code 255 and a text label instead.
                AdditionalControls(8).Text = "1 " & Chr(247) & " N"
                AdditionalControls(7).Text = 180 & NazwaJednostki(UnitSS.s)
                AdditionalControls(6).Text = 120 & NazwaJednostki(UnitSS.s)
                AdditionalControls(5).Text = 60 & NazwaJednostki(UnitSS.s)
                AdditionalControls(4).Text = 30 & NazwaJednostki(UnitSS.s)
                AdditionalControls(3).Text = 20 & NazwaJednostki(UnitSS.s)
                AdditionalControls(2).Text = 10 & NazwaJednostki(UnitSS.s)
                AdditionalControls(1).Text = 6 & NazwaJednostki(UnitSS.s)
                AdditionalControls(0).Text = 2 & NazwaJednostki(UnitSS.s)
                AdditionalControls(8).Code = 255
                AdditionalControls(7).Code = 180
                AdditionalControls(6).Code = 120
                AdditionalControls(5).Code = 60
                AdditionalControls(4).Code = 30
                AdditionalControls(3).Code = 20
                AdditionalControls(2).Code = 10
                AdditionalControls(1).Code = 6
                AdditionalControls(0).Code = 2
            Case 18 'Stężenie tlenków
                AdditionalControls(0).Text = 95 & NazwaJednostki(UnitSS.Procent)
                AdditionalControls(0).Code = 95
                AdditionalControls(1).Text = 97 & NazwaJednostki(UnitSS.Procent)
                AdditionalControls(1).Code = 97
                ' The current NOinNOx value becomes this button's Code by way of its string form.
                ' CInt parses that string, so a fractional value is rounded and a non-numeric one
                ' throws InvalidCastException. The button shows only the edit icon.
                AdditionalControls(2).Code = CInt(GlobalVariables.NOinNOx.ToString)
                AdditionalControls(2).PlacementType = PlacementType.ONLY_ICO
                AdditionalControls(2).IcoFilePath = "btn_Edit"
            Case 19 'Stechiometria
                ' The two fixed buttons carry Codes equal to the percentages they display. Slot 2
                ' has no Code assigned. Slot 3 takes its Code from O2Level through the same
                ' string-to-CInt conversion used for bar 18.
                AdditionalControls(0).Text = 3 & NazwaJednostki(UnitSS.Procent)
                AdditionalControls(0).Code = 3
                AdditionalControls(1).Text = 11 & NazwaJednostki(UnitSS.Procent)
                AdditionalControls(1).Code = 11
                AdditionalControls(2).PlacementType = PlacementType.ONLY_ICO
                AdditionalControls(2).IcoFilePath = "btn_m_BazaDanych_Paliwa"
                AdditionalControls(3).PlacementType = PlacementType.ONLY_ICO
                AdditionalControls(3).IcoFilePath = "btn_Edit"
                AdditionalControls(3).Code = CInt(GlobalVariables.O2Level.ToString)
            Case 20 'Typ miary temperatury 
                ' The unit codes 2, 3 and 21 are not consecutive, so handlers have to match on
                ' Code rather than on slot index.
                AdditionalControls(0).Code = 2
                AdditionalControls(0).Text = NazwaJednostki(UnitSS.stC)
                AdditionalControls(1).Code = 3
                AdditionalControls(1).Text = NazwaJednostki(UnitSS.stF)
                AdditionalControls(2).Code = 21
                AdditionalControls(2).Text = NazwaJednostki(UnitSS.K)
            Case 21 'Jednostska ciśnienia przy 0
                ' Bars 21 and 22 share the first three units and codes (6, 7, 20). They differ
                ' only in slots 3 and 4: codes 18 and 19 with "Hg" here, codes 8 and 9 with "H2O"
                ' on bar 22. The unit name and suffix are split across two lines with vbNewLine.
                AdditionalControls(0).Code = 6
                AdditionalControls(0).Text = NazwaJednostki(UnitSS.hPa)
                AdditionalControls(1).Code = 7
                AdditionalControls(1).Text = NazwaJednostki(UnitSS.Pa)
                AdditionalControls(2).Code = 20
                AdditionalControls(2).Text = NazwaJednostki(UnitSS.PSI)
                AdditionalControls(3).Code = 18
                AdditionalControls(3).Text = NazwaJednostki(UnitSS.mm) & vbNewLine & "Hg"
                AdditionalControls(4).Code = 19
                AdditionalControls(4).Text = NazwaJednostki(UnitSS.inch) & vbNewLine & "Hg"
            Case 22 'Jednostska ciśnienia przy 1
                AdditionalControls(0).Code = 6
                AdditionalControls(0).Text = NazwaJednostki(UnitSS.hPa)
                AdditionalControls(1).Code = 7
                AdditionalControls(1).Text = NazwaJednostki(UnitSS.Pa)
                AdditionalControls(2).Code = 20
                AdditionalControls(2).Text = NazwaJednostki(UnitSS.PSI)
                AdditionalControls(3).Code = 8
                AdditionalControls(3).Text = NazwaJednostki(UnitSS.mm) & vbNewLine & "H2O"
                AdditionalControls(4).Code = 9
                AdditionalControls(4).Text = NazwaJednostki(UnitSS.inch) & vbNewLine & "H2O"
            Case 31 'Wybór Pomp
                ' All four pump buttons are icon-only. The pump-off icon sits last in slot 3 but
                ' carries Code 1, so Code order does not follow slot order.
                For i = 0 To AddControlsNumber - 1
                    AdditionalControls(i).PlacementType = PlacementType.ONLY_ICO
                Next
                AdditionalControls(0).IcoFilePath = "btn_m_glowne_pump_1"
                AdditionalControls(0).Code = 2
                AdditionalControls(1).IcoFilePath = "btn_m_glowne_pump_2"
                AdditionalControls(1).Code = 3
                AdditionalControls(2).IcoFilePath = "btn_m_glowne_pump_3"
                AdditionalControls(2).Code = 4
                AdditionalControls(3).IcoFilePath = "btn_m_glowne_pump_off"
                AdditionalControls(3).Code = 1
            Case 32 'Jasnosc wyswietlacza
                ' Brightness buttons use their slot index as Code (0 to 3). Slot 3 shows the edit
                ' icon rather than a brightness level.
                For i = 0 To AddControlsNumber - 1
                    AdditionalControls(i).PlacementType = PlacementType.ONLY_ICO
                    AdditionalControls(i).Code = i
                Next
                AdditionalControls(0).IcoFilePath = "btn_46x46_Light3"
                AdditionalControls(1).IcoFilePath = "btn_46x46_Light2"
                AdditionalControls(2).IcoFilePath = "btn_46x46_Light1"
                AdditionalControls(3).IcoFilePath = "btn_Edit"
            Case 33 'Wybór Języka
                ' Each language button takes its Code from the LanguageVersions entry at the same
                ' index. No icon or text is assigned here.
                For i = 0 To LanguageVersions.Length - 1
                    AdditionalControls(i).PlacementType = PlacementType.ONLY_ICO
                    AdditionalControls(i).Code = LanguageVersions(i)
                Next
            Case 42
                AdditionalControls(0).PlacementType = PlacementType.ONLY_ICO
                ' Bars 42 to 47 load icons as bitmaps through clsResources.getBitmap, unlike the
                ' cases above, which set IcoFilePath. The greyed image gives slot 0 a second
                ' bitmap.
                AdditionalControls(0).IcoImage = clsResources.getBitmap("btn_tryb_pracy_w_toku")
                AdditionalControls(0).GreyedIcoImage = clsResources.getBitmap("btn_tryb_pracy_w_toku_Off")
            Case 43
                For i = 0 To AddControlsNumber - 1
                    AdditionalControls(i).PlacementType = PlacementType.ONLY_ICO
                Next
                AdditionalControls(0).IcoImage = clsResources.getBitmap("btn_tryb_pracy_w_toku")
                AdditionalControls(0).GreyedIcoImage = clsResources.getBitmap("btn_tryb_pracy_w_toku_Off")
                AdditionalControls(1).IcoImage = clsResources.getBitmap("btn_Edit")
            Case 44
                For i = 0 To AddControlsNumber - 1
                    AdditionalControls(i).PlacementType = PlacementType.ONLY_ICO
                Next
                AdditionalControls(0).IcoImage = clsResources.getBitmap("btn_tryb_pracy_w_toku")
                AdditionalControls(0).GreyedIcoImage = clsResources.getBitmap("btn_tryb_pracy_w_toku_Off")
                AdditionalControls(1).IcoImage = clsResources.getBitmap("btn_Edit")
            Case 45
                ' In bars 45 and 46, slots 1 to 5 show minutes and carry Codes equal to the
                ' minutes shown (5, 10, 15, 20, 30). Slot 0 is an icon button with no Code
                ' assigned.
                AdditionalControls(5).Text = 30 & NazwaJednostki(UnitSS.min)
                AdditionalControls(4).Text = 20 & NazwaJednostki(UnitSS.min)
                AdditionalControls(3).Text = 15 & NazwaJednostki(UnitSS.min)
                AdditionalControls(2).Text = 10 & NazwaJednostki(UnitSS.min)
                AdditionalControls(1).Text = 5 & NazwaJednostki(UnitSS.min)
                AdditionalControls(0).PlacementType = PlacementType.ONLY_ICO
                AdditionalControls(0).IcoImage = clsResources.getBitmap("btn_tryb_pracy_w_toku")
                AdditionalControls(0).GreyedIcoImage = clsResources.getBitmap("btn_tryb_pracy_w_toku_Off")
                AdditionalControls(5).Code = 30
                AdditionalControls(4).Code = 20
                AdditionalControls(3).Code = 15
                AdditionalControls(2).Code = 10
                AdditionalControls(1).Code = 5
            Case 46
                AdditionalControls(0).PlacementType = PlacementType.ONLY_ICO
                AdditionalControls(0).IcoImage = clsResources.getBitmap("btn_tryb_pracy_w_toku")
                AdditionalControls(0).GreyedIcoImage = clsResources.getBitmap("btn_tryb_pracy_w_toku_Off")
                AdditionalControls(5).Text = 30 & NazwaJednostki(UnitSS.min)
                AdditionalControls(4).Text = 20 & NazwaJednostki(UnitSS.min)
                AdditionalControls(3).Text = 15 & NazwaJednostki(UnitSS.min)
                AdditionalControls(2).Text = 10 & NazwaJednostki(UnitSS.min)
                AdditionalControls(1).Text = 5 & NazwaJednostki(UnitSS.min)
                AdditionalControls(5).Code = 30
                AdditionalControls(4).Code = 20
                AdditionalControls(3).Code = 15
                AdditionalControls(2).Code = 10
                AdditionalControls(1).Code = 5
            Case 47
                For i = 0 To AddControlsNumber - 1
                    AdditionalControls(i).PlacementType = PlacementType.ONLY_ICO
                Next
                AdditionalControls(0).IcoImage = clsResources.getBitmap("btn_tryb_pracy_w_toku")
                AdditionalControls(0).GreyedIcoImage = clsResources.getBitmap("btn_tryb_pracy_w_toku_Off")
                AdditionalControls(1).IcoImage = clsResources.getBitmap("btn_Edit")
            Case 53  ' Sygnalizatory
                AdditionalControls(0).PlacementType = PlacementType.ONLY_ICO
                AdditionalControls(0).IcoFilePath = "ico_46x46_right_plaski"
                AdditionalControls(1).PlacementType = PlacementType.ONLY_ICO
                AdditionalControls(1).IcoFilePath = "btn_Edit"
            Case 81 ' Menu zapis
                ' Slot 0 is set up by IniAddSelectButton. Slot 1 is switched to monostable here,
                ' which overrides the bistable type set by the creation loop.
                IniAddSelectButton(0)
                AdditionalControls(1).PlacementType = PlacementType.ONLY_ICO
                AdditionalControls(1).ClickType = ClickType.MONOSTABLE
                AdditionalControls(1).Code = 1
                AdditionalControls(1).IcoImage = clsResources.getBitmap("ico_46x46_CSVSave")
            Case 109
                IniAddEditButton(0)
                AdditionalControls(1).PlacementType = PlacementType.ONLY_ICO
                AdditionalControls(1).Code = 1
                AdditionalControls(1).IcoFilePath = "btn_m_glowne_ObiektyPrzemys1"
            Case 114
                ' Captions are built from arrLang lookups by key, with numeric prefixes on slots 1
                ' to 4. Slot 0 uses a different key and has no number.
                AdditionalControls(4).Text = "4" & vbNewLine & arrLang("mMenuStr_130")
                AdditionalControls(3).Text = "3" & vbNewLine & arrLang("mMenuStr_130")
                AdditionalControls(2).Text = "2" & vbNewLine & arrLang("mMenuStr_130")
                AdditionalControls(1).Text = "1" & vbNewLine & arrLang("mMenuStr_129")
                AdditionalControls(0).Text = arrLang("frmWorkCycle_005")
            Case PhotonMenu.FuelListStart To (PhotonMenu.FuelListStart + PhotonMenu.FuelListLength - 1)
                ' Fuel list bars always get select in slot 0 and view in slot 1, matching the
                ' count of 2 set above.
                IniAddSelectButton(0)
                IniAddViewButton(1)
            Case PhotonMenu.FuelDBListStart To (PhotonMenu.FuelDBListStart + PhotonMenu.FuelDBListLength - 2)
                IniAddSelectButton(0)
                ' This repeats the F_MODE test from the first block, placing buttons into exactly
                ' the three or four slots created there.
                If PhotonMenu.ActiveFuelsTable(BarNumber - PhotonMenu.FuelDBListStart)("F_MODE") = 0 Then
                    IniAddViewButton(1)
                    IniAddPrintButton(2)
                Else
                    IniAddEditButton(1)
                    IniAddDeleteButton(2)
                    IniAddPrintButton(3)
                End If
            Case PhotonMenu.UsersLevelStart To (PhotonMenu.UsersLevelStart + PhotonMenu.UsersLevelLength - 2)
                If PhotonMenu.UsersList(BarNumber - PhotonMenu.UsersLevelStart)("P_MODE") = 0 Then
                    IniAddViewButton(0)
                    IniAddPrintButton(1)
                Else
                    IniAddEditButton(0)
                    IniAddDeleteButton(1)
                    IniAddPrintButton(2)
                End If
            Case PhotonMenu.ObjectsLevelStart To (PhotonMenu.ObjectsLevelStart + PhotonMenu.ObjectsLevelLength - 2)
                If PhotonMenu.ObjectsList(BarNumber - PhotonMenu.ObjectsLevelStart)("O_MODE") = 0 Then
                    IniAddViewButton(0)
                    IniAddPrintButton(1)
                Else
                    IniAddEditButton(0)
                    IniAddDeleteButton(1)
                    IniAddPrintButton(2)
                End If
            Case PhotonMenu.ClientsLevelStart To (PhotonMenu.ClientsLevelStart + PhotonMenu.ClientsLevelLength - 2)
                If PhotonMenu.ClientsList(BarNumber - PhotonMenu.ClientsLevelStart)("P_MODE") = 0 Then
                    IniAddViewButton(0)
                    IniAddPrintButton(1)
                Else
                    IniAddEditButton(0)
                    IniAddDeleteButton(1)
                    IniAddPrintButton(2)
                End If
            Case PhotonMenu.CompanyLevelStart To (PhotonMenu.CompanyLevelStart + PhotonMenu.CompanyLevelLength - 2)
                If PhotonMenu.CompanyList(BarNumber - PhotonMenu.CompanyLevelStart)("C_MODE") = 0 Then
                    IniAddViewButton(0)
                    IniAddPrintButton(1)
                Else
                    IniAddEditButton(0)
                    IniAddDeleteButton(1)
                    IniAddPrintButton(2)
                End If
            Case PhotonMenu.ImageFilesLevelStart To (PhotonMenu.ImageFilesLevelStart + PhotonMenu.ImageFilesLevelLength - 2)
                ' Image-file bars get view, delete and print. Printout bars add a pendrive-save
                ' button in slot 3, matching their count of 4.
                IniAddViewButton(0)
                IniAddDeleteButton(1)
                IniAddPrintButton(2)
            Case PhotonMenu.PrintoutFilesLevelStart To (PhotonMenu.PrintoutFilesLevelStart + PhotonMenu.PrintoutFilesLevelLength - 1)
                IniAddViewButton(0)
                IniAddDeleteButton(1)
                IniAddPrintButton(2)
                IniAddSaveOnPendriveButtton(3)
            Case PhotonMenu.TemplateFilesLevelStart To (PhotonMenu.TemplateFilesLevelStart + PhotonMenu.TemplateFilesLevelLength - 2)
                ' Both branches put view in slot 0; only a non-zero I_MODE adds delete in slot 1.
                ' This matches the count of 1 or 2 chosen earlier.
                If PhotonMenu.TemplateFilesList(BarNumber - PhotonMenu.TemplateFilesLevelStart)("I_MODE") = 0 Then
                    IniAddViewButton(0)
                Else
                    IniAddViewButton(0)
                    IniAddDeleteButton(1)
                End If
            Case PhotonMenu.PrintScrFilesLevelStart To (PhotonMenu.PrintScrFilesLevelStart + PhotonMenu.PrintScrFilesLevelLength - 1)
                IniAddViewButton(0)
                IniAddDeleteButton(1)
                IniAddPrintButton(2)
                IniAddSaveOnPendriveButtton(3)
            Case PhotonMenu.SessionsLevelStart To (PhotonMenu.SessionsLevelStart + PhotonMenu.SessionsLevelLength - 1)
                ' Session buttons are all monostable, icon-only, and use their slot index as Code.
                ' The delete icon in slot 3 also gets a greyed bitmap.
                For i = 0 To AddControlsNumber - 1
                    AdditionalControls(i).PlacementType = PlacementType.ONLY_ICO
                    AdditionalControls(i).ClickType = ClickType.MONOSTABLE
                    AdditionalControls(i).Code = i
                Next
                AdditionalControls(0).IcoImage = clsResources.getBitmap("ico_46x46_CSVSave")
                AdditionalControls(1).IcoImage = clsResources.getBitmap("btn_view")
                AdditionalControls(2).IcoImage = clsResources.getBitmap("btn_Edit")
                AdditionalControls(3).IcoImage = clsResources.getBitmap("btn_46x46_kosz6")
                AdditionalControls(3).GreyedIcoImage = clsResources.getBitmap("btn_46x46_Kosz_Disabled")
            Case PhotonMenu.GasListLevelStart To (PhotonMenu.GasListLevelStart + PhotonMenu.GasListLevelLength - 1)
                ' The gas-list unit buttons use Code 0 for ppm and Code 1 for percent.
                AdditionalControls(0).Text = NazwaJednostki(UnitSS.ppm)
                AdditionalControls(0).Code = 0
                AdditionalControls(1).Text = NazwaJednostki(UnitSS.Procent)
                AdditionalControls(1).Code = 1
            Case PhotonMenu.LangsLevelStart To (PhotonMenu.LangsLevelStart + PhotonMenu.LangsLevelLength - 2)
                ' Language-level bars fill all four slots: select, export, user language and
                ' delete.
                IniAddSelectButton(0)
                IniAddExportLangButton(1)
                IniAddLangUserButton(2)
                IniAddDeleteButton(3)
            Case PhotonMenu.ArchiveDBLevelStart To (PhotonMenu.ArchiveDBLevelStart + PhotonMenu.ArchiveDBLevelLength - 1)
                ' Archive database bars get delete in slot 0 and pendrive save in slot 1, matching
                ' their count of 2.
                IniAddDeleteButton(0)
                IniAddSaveOnPendriveButtton(1)
        End Select
    End Sub

End Class
