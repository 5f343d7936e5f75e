' Configures the extra icon buttons that sit at the right end of a menu bar, and tracks which of
' them is shown as chosen. Each IniAdd routine fills one existing slot of AdditionalControls with
' an icon, a numeric Code and a monostable click type. The Ini bar routines set the bar's type and
' reset AddControlsNumber and AdditionalSelected. ShowSelectedAdditional, ShowAllAdditional and
' DeselectOtherAdditionals read that shared state, index slots 0 to AddControlsNumber - 1, and
' treat an AdditionalSelected of 255 as no selection. The slots must exist, for example through
' IniMultiSelBar, before any of these routines touch them.
Partial Public Class mMenuBar
    Inherits mButtonLayout

    ''' <summary>
    ''' Zawiera właściwosci przycisku DELETE
    ''' </summary>
    ''' <param name="ButtonNumber"></param>
    ''' <remarks></remarks>
    Private Sub IniAddDeleteButton(ByVal ButtonNumber As Integer)
        ' The delete button gets Code 1 and a separate greyed icon; among these routines only the
        ' delete, view and print buttons set a greyed icon.
        AdditionalControls(ButtonNumber).PlacementType = PlacementType.ONLY_ICO
        AdditionalControls(ButtonNumber).IcoImage = clsResources.getBitmap("btn_46x46_kosz6")
        AdditionalControls(ButtonNumber).Code = 1
        AdditionalControls(ButtonNumber).ClickType = ClickType.MONOSTABLE
        AdditionalControls(ButtonNumber).GreyedIcoImage = clsResources.getBitmap("btn_46x46_Kosz_Disabled")
    End Sub

    ''' <summary>
    ''' Zawiera właściwosci przycisku EDIT
    ''' </summary>
    ''' <param name="ButtonNumber"></param>
    ''' <remarks></remarks>
    Private Sub IniAddEditButton(ByVal ButtonNumber As Integer)
        AdditionalControls(ButtonNumber).PlacementType = PlacementType.ONLY_ICO
        AdditionalControls(ButtonNumber).IcoImage = clsResources.getBitmap("btn_Edit")
        AdditionalControls(ButtonNumber).Code = 2
        AdditionalControls(ButtonNumber).ClickType = ClickType.MONOSTABLE
    End Sub

    ''' <summary>
    ''' Zawiera właściwosci przycisku VIEW
    ''' </summary>
    ''' <param name="ButtonNumber"></param>
    ''' <remarks></remarks>
    Private Sub IniAddViewButton(ByVal ButtonNumber As Integer)
        AdditionalControls(ButtonNumber).PlacementType = PlacementType.ONLY_ICO
        AdditionalControls(ButtonNumber).IcoImage = clsResources.getBitmap("ico_46x46_prewiew1")
        AdditionalControls(ButtonNumber).Code = 0
        AdditionalControls(ButtonNumber).ClickType = ClickType.MONOSTABLE
        AdditionalControls(ButtonNumber).GreyedIcoImage = clsResources.getBitmap("ico_46x46_prewiew1_Up")
    End Sub

    ''' <summary>
    ''' Zawiera właściwosci przycisku SELECT
    ''' </summary>
    ''' <param name="ButtonNumber"></param>
    ''' <remarks></remarks>
    Private Sub IniAddSelectButton(ByVal ButtonNumber As Integer)
        AdditionalControls(ButtonNumber).PlacementType = PlacementType.ONLY_ICO
        AdditionalControls(ButtonNumber).IcoImage = clsResources.getBitmap("btn_OK")
        AdditionalControls(ButtonNumber).Code = 3
        AdditionalControls(ButtonNumber).ClickType = ClickType.MONOSTABLE
    End Sub

    ''' <summary>
    ''' Zawiera właściwosci przycisku DESELECT
    ''' </summary>
    ''' <param name="ButtonNumber"></param>
    ''' <remarks></remarks>
    Private Sub IniAddDeSelectButton(ByVal ButtonNumber As Integer)
        AdditionalControls(ButtonNumber).PlacementType = PlacementType.ONLY_ICO
        AdditionalControls(ButtonNumber).IcoImage = clsResources.getBitmap("btn_46x46_X")
        AdditionalControls(ButtonNumber).Code = 4
        AdditionalControls(ButtonNumber).ClickType = ClickType.MONOSTABLE
    End Sub

    ''' <summary>
    ''' Zawiera właściwosci przycisku PRINT
    ''' </summary>
    ''' <param name="ButtonNumber"></param>
    ''' <remarks></remarks>
    Private Sub IniAddPrintButton(ByVal ButtonNumber As Integer)
        AdditionalControls(ButtonNumber).PlacementType = PlacementType.ONLY_ICO
        AdditionalControls(ButtonNumber).IcoImage = clsResources.getBitmap("btn_m_glowne_Wydruki")
        AdditionalControls(ButtonNumber).Code = 5
        AdditionalControls(ButtonNumber).ClickType = ClickType.MONOSTABLE
        AdditionalControls(ButtonNumber).GreyedIcoImage = clsResources.getBitmap("btn_m_glowne_wydruki_Up")
    End Sub

    ''' <summary>
    ''' Zawiera właściwosci przycisku AddLang
    ''' </summary>
    ''' <param name="ButtonNumber">Numer Buttona</param>
    ''' <remarks></remarks>
    Private Sub IniAddLangUserButton(ByVal ButtonNumber As Integer)
        AdditionalControls(ButtonNumber).PlacementType = PlacementType.ONLY_ICO
        AdditionalControls(ButtonNumber).IcoImage = clsResources.getBitmap("klawisz-menu-glowne-save-lang")
        AdditionalControls(ButtonNumber).Code = 9
        AdditionalControls(ButtonNumber).ClickType = ClickType.MONOSTABLE
    End Sub

    ''' <summary>
    ''' Zawiera właściwosci przycisku ReplaceLang
    ''' </summary>
    ''' <param name="ButtonNumber">Numer Buttona</param>
    ''' <remarks></remarks>
    Private Sub IniAddExportLangButton(ByVal ButtonNumber As Integer)
        AdditionalControls(ButtonNumber).PlacementType = PlacementType.ONLY_ICO
        AdditionalControls(ButtonNumber).IcoImage = clsResources.getBitmap("klawisz-menu-glowne-load-lang")
        AdditionalControls(ButtonNumber).Code = 8
        AdditionalControls(ButtonNumber).ClickType = ClickType.MONOSTABLE
    End Sub

    ''' <summary>
    ''' Zawiera właściwosci przycisku SaveOnPendrive
    ''' Kopiuje plik na pendrive'a
    ''' </summary>
    ''' <param name="ButtonNumber">Numer Buttona</param>
    ''' <remarks></remarks>
    Private Sub IniAddSaveOnPendriveButtton(ByVal ButtonNumber As Integer)
        AdditionalControls(ButtonNumber).PlacementType = PlacementType.ONLY_ICO
        AdditionalControls(ButtonNumber).ClickType = ClickType.MONOSTABLE
        ' This Code 3 is the same value IniAddSelectButton assigns, so Code alone does not tell
        ' these two buttons apart.
        AdditionalControls(ButtonNumber).Code = 3
        AdditionalControls(ButtonNumber).IcoImage = clsResources.getBitmap("ico_46x46_SaveOnPendrive")
    End Sub

    ''' <summary>
    ''' Dodaje do właściwego button'a cień, jeżeli jest aktywny(selected)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowSelectedAdditional()
        ' InBarSpace is fixed at 0, so the selected control ends flush with the bar's right edge:
        ' with Left 10, Width 400 and a control 46 wide, it is placed at 364.
        Dim InBarSpace As Integer = 0
        ' Comparing with Nothing tests for the field's default value, so when there are no
        ' additional controls the routine changes nothing.
        If AddControlsNumber = Nothing Then Exit Sub

        ' 255 (&HFF) is the no-selection marker that IniReadOnlyBar sets; when showing is disabled
        ' or nothing is selected, every control is hidden instead.
        If (AddSelectedShowEnabled = True) And (Not (AdditionalSelected = &HFF)) Then
            For i As Integer = 0 To AddControlsNumber - 1
                If (Not (AdditionalSelected = i) And (AdditionalControls(i).Visible)) Then
                    AdditionalControls(i).Visible = False
                End If
            Next
            ' This needs AdditionalSelected to be a valid index below AddControlsNumber, because
            ' it is used directly to index the array.
            AdditionalControls(AdditionalSelected).Visible = True
            AdditionalControls(AdditionalSelected).Left = Left + Width - InBarSpace - AdditionalControls(AdditionalSelected).Width
            AdditionalControls(AdditionalSelected).IsPressed = True

        Else
            For i As Integer = 0 To AddControlsNumber - 1
                If AdditionalControls(i).Visible = True Then AdditionalControls(i).Visible = False
            Next
        End If
    End Sub

    Public Sub ShowAllAdditional()
        Dim InBarSpace As Integer = 0
        If AddControlsNumber = 0 Then Exit Sub
        ' Controls are laid out right to left, with index 0 at the right edge: with Left 0, Width
        ' 400 and controls 46 wide, they land at 354, 308 and 262. Each position multiplies the
        ' control's own width, so the row stays contiguous only when all the widths are equal.
        For i As Integer = 0 To AddControlsNumber - 1
            AdditionalControls(i).Visible = True
            AdditionalControls(i).Left = Left + Width - InBarSpace - InBarSpace * i - (i + 1) * AdditionalControls(i).Width
            ' Only the control at the selected index ends up pressed; the 255 marker releases all
            ' of them.
            If (Not (AdditionalSelected = &HFF)) Then
                If (AdditionalSelected = i) Then
                    AdditionalControls(i).IsPressed = True
                Else
                    AdditionalControls(i).IsPressed = False
                End If
            Else
                AdditionalControls(i).IsPressed = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Ustawia przycisk typu "next Level"
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub IniNextLevelBar()
        BarType = csBarType.GoToNextLevel
        ' A next-level bar carries no additional controls, and its selection is reset to index 0
        ' rather than to the 255 marker.
        AddControlsNumber = Nothing
        IcoImage = clsResources.getBitmap("ico_46x46_right_plaski")
        AdditionalSelected = 0
    End Sub

    ''' <summary>
    ''' Ustawienia przycisku z hasłem
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub IniNextLevelBarPSWD()
        BarType = csBarType.GoToNextLevel
        AddControlsNumber = Nothing
        ' Unlike IniNextLevelBar, this sets the icon through IcoFilePath instead of loading a
        ' bitmap into IcoImage.
        IcoFilePath = "ico_password1"
        AdditionalSelected = 0
    End Sub

    ''' <summary>Konstruktor</summary>
    ''' <remarks></remarks>
    Protected Sub IniExecuteFunctionBar()
        BarType = csBarType.ExecuteFunction
        AddControlsNumber = Nothing
        ' Assigning Nothing gives the field's default value, which for a numeric field is 0, so
        ' this bar does not use the 255 marker that IniReadOnlyBar sets.
        AdditionalSelected = Nothing
    End Sub

    ''' <summary>
    ''' Brak podświetlania
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub IniReadOnlyBar()
        BarType = csBarType.ExecuteFunction
        AddControlsNumber = Nothing
        ' 255 is the no-selection marker, so the show routines leave every control on this bar
        ' unpressed.
        AdditionalSelected = 255
    End Sub

    ''' <summary>
    ''' Konstruktor Belki, na której możemy zaznaczać wielokrotne elementy
    ''' </summary>
    ''' <param name="NumerBelki"></param>
    ''' <remarks></remarks>
    Private Sub IniMultiSelBar(ByVal NumerBelki As Integer)
        ' The handler loop relies on AdditionalControls and AddControlsNumber describing the
        ' controls created here. AddHandler does not check for an existing subscription, so if the
        ' same control is wired twice, AddControlClick runs twice per click.
        CreateAdditionalControls(NumerBelki)
        For kk As Integer = 0 To AddControlsNumber - 1
            AddHandler AdditionalControls(kk).Click, AddressOf AddControlClick
        Next

    End Sub

    ''' <summary>
    ''' Odznacza wszystkie elementy, poza wybranym
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DeselectOtherAdditionals()
        ' Keeps exactly one control pressed, the one at AdditionalSelected, so the buttons act
        ' like a radio group. With the 255 marker no index matches, and every pressed control is
        ' released.
        For i As Integer = 0 To AddControlsNumber - 1
            If (AdditionalControls(i).IsPressed = True) And Not (i = AdditionalSelected) Then
                AdditionalControls(i).IsPressed = False
            ElseIf (i = AdditionalSelected) Then
                AdditionalControls(i).IsPressed = True
            End If
        Next
    End Sub

End Class
