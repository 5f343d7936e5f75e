''' <summary>
''' Shows one fuel record from the database as nine numeric parameters plus a name and a free-text
''' info field. The user can page through all fuels or edit one, and changes are written back
''' through clsDataBase. ShowDialog sets the edit flag and calls FormShow, which loads the fuel IDs
''' (LoadFuelId), loads the selected record into two keyed collections (LoadFuelParameters) and
''' paints the labels (FormReload). arrDataFuel holds the values being edited and arrDataFuelStart
''' keeps the loaded baseline; CheckFuelParameterChange compares the two to colour changed fields
''' red and set bolChange, which enables Save and triggers the prompt in FormClose. Tapping a value
''' opens an on-screen keyboard in EditValue, and tapping a caption shows its help text in the
''' bottom info bar.
''' </summary>
Public Class frmFuelParameters
    ''' <summary>
    ''' ID of the fuel being shown, set by the caller before ShowDialog. Zero means a new, unsaved
    ''' fuel: LoadFuelParameters fills blank values and switches to edit mode, FormReload shows
    ''' "new" instead of a position, and SaveDataFuel inserts rather than updates and stores the
    ''' returned ID here.
    ''' </summary>
    Public intFuelId As Integer = 0
    ''' <summary>
    ''' Edit-mode flag. It decides which background and colours FormReload uses, whether the
    ''' navigation arrows are visible, and whether EditValue opens a keyboard or only shows help
    ''' text.
    ''' </summary>
    Private bolEdit As Boolean = False
    ''' <summary>
    ''' F_ID values of all fuels in the order clsDataBase.mGetRecords returns them; intFuelShowNo
    ''' indexes into this list, and the next and previous buttons wrap around its ends.
    ''' </summary>
    Private arrIdFuel As New ArrayList()
    ''' <summary>
    ''' Current values of the shown fuel keyed by column name, from F_ID to F_INFO. EditValue
    ''' replaces single entries, FormReload reads them for display and CheckFuelParameterChange
    ''' compares them with arrDataFuelStart.
    ''' </summary>
    Private arrDataFuel As New Collection
    ''' <summary>
    ''' Baseline copy of the record as loaded, with the same keys as arrDataFuel. A key whose string
    ''' form differs between the two is shown red and counts as an unsaved change.
    ''' </summary>
    Private arrDataFuelStart As New Collection
    ''' <summary>
    ''' Zero-based position of intFuelId within arrIdFuel. FormReload displays it plus one, so index
    ''' 2 of 5 fuels reads "3/5".
    ''' </summary>
    Dim intFuelShowNo As Integer = 0
    ''' <summary>
    ''' Help texts filled in the constructor. Indexes 0 to 8 match parameter rows 0 to 8, 9 is the
    ''' info field, 10 the position label and 11 the fuel name, as used by CaptionClick and
    ''' mFrameClick.
    ''' </summary>
    Dim arrParamInfo As New ArrayList
    ''' <summary>
    ''' Set by CheckFuelParameterChange when any field differs from the baseline. It enables btnSave
    ''' in edit mode and makes FormClose ask whether to save.
    ''' </summary>
    Dim bolChange As Boolean
    ''' <summary>
    ''' Two full-size background pictures; FormReload shows one in view mode and the other in edit
    ''' mode.
    ''' </summary>
    Private TloFormy As PictureBox
    Private TloFormyEdit As PictureBox

    ''' <summary>
    ''' Declared with upper bound 8, so each array holds nine elements, indexes 0 to 8, one per
    ''' parameter row; the loops in CreateForm and FormReload rely on that range.
    ''' </summary>
    Private arrLabelCaption(8) As mStretchPictbox
    Private arrLabelParameters(8) As mFrameLabel
    Private arrLabelUnit(8) As clsLabel2

    Private lblInfoCaption As mStretchPictbox
    Private lblInfoParameters As clsLabel2
    Private lblFuelNo As clsLabel2
    Private lblFuelName As mFrameLabel

    Private btnFuelNext As mGraphicButton
    Private btnFuelPrevious As mGraphicButton
    Private btnSave As mGraphicButton

    Private lblInfo As clsLabel2

    ''' <summary>
    ''' Starting fonts only; CreateForm replaces all three with fonts built by FontFromLogFont from
    ''' the global font settings before any control uses them.
    ''' </summary>
    Private Font1 As New Font("Arial", 17, FontStyle.Regular)
    Private Font2 As New Font("Arial", 16, FontStyle.Regular)
    Private Font3 As New Font("Arial", 14, FontStyle.Regular)

    ''' <summary>
    ''' Background of the value fields in view mode, with clrParametryTloEdit as the edit-mode
    ''' colour; FormReload picks one of them on each refresh.
    ''' </summary>
    Private clrParametryTlo As Color = Color.FromArgb(228, 238, 240)
    Private clrParametryTloEdit As Color = Color.FromArgb(214, 220, 221)

    Public Sub New()
        '---This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        '---globalne fcje dla wszystkich formam
        Me.SuspendLayout()
        ' Fixed 640 by 430 size. Every control position in CreateForm is an absolute pixel point
        ' inside this area, and the bottom 50 pixels (y 380 to 430) hold the info bar and buttons.
        Me.Size = New Size(640, 430)
        Me.Location = New Point(0, 50)
        '----

        Me.BackColor = Color.FromArgb(113, 147, 174)

        ' KeyPreview lets the form see key presses before the focused control does, so
        ' frmMain_KeyDown can react to the Print Screen key whichever control has focus.
        Me.KeyPreview = True

        ' Order matters: the n-th entry added becomes arrParamInfo(n), so the twelve texts must
        ' stay in row order for the help lookups in CaptionClick, mFrameClick and EditValue.
        arrParamInfo.Add(GlobalVariables.arrLang("frmFuelParam_003"))
        arrParamInfo.Add(GlobalVariables.arrLang("frmFuelParam_004"))
        arrParamInfo.Add(GlobalVariables.arrLang("frmFuelParam_005"))
        arrParamInfo.Add(GlobalVariables.arrLang("frmFuelParam_006"))
        arrParamInfo.Add(GlobalVariables.arrLang("frmFuelParam_007"))
        arrParamInfo.Add(GlobalVariables.arrLang("frmFuelParam_008"))
        arrParamInfo.Add(GlobalVariables.arrLang("frmFuelParam_009"))
        arrParamInfo.Add(GlobalVariables.arrLang("frmFuelParam_010"))
        arrParamInfo.Add(GlobalVariables.arrLang("frmFuelParam_011"))
        arrParamInfo.Add(GlobalVariables.arrLang("frmFuelParam_012"))
        arrParamInfo.Add(GlobalVariables.arrLang("frmFuelParam_013"))
        arrParamInfo.Add(GlobalVariables.arrLang("frmFuelParam_014"))

        ' Builds the controls once with placeholder texts; FormShow loads the data later and
        ' FormReload replaces the placeholders before ShowDialog displays the form.
        CreateForm()

    End Sub

    ''' <summary>
    ''' Repaints the form from arrDataFuel and bolEdit. It runs after loading, after an edit and
    ''' after a successful save, and it reruns CheckFuelParameterChange so the change colours and
    ''' the Save button follow the latest values.
    ''' </summary>
    Public Sub FormReload()
        Me.SuspendLayout()
        ' Only one of the two backgrounds is visible at a time; both use the same bitmap.
        If bolEdit Then
            TloFormy.Visible = False
            TloFormyEdit.Visible = True
        Else
            TloFormy.Visible = True
            TloFormyEdit.Visible = False
        End If

        ' Value, unit, info and name fields get the darker colour in edit mode and the lighter one
        ' otherwise, marking whether tapping will edit.
        If bolEdit Then
            For i As Integer = 0 To 8
                arrLabelParameters(i).BackColor = clrParametryTloEdit
                arrLabelUnit(i).BackColor = clrParametryTloEdit
                lblInfoParameters.BackColor = clrParametryTloEdit
                lblFuelName.BackColor = clrParametryTloEdit
            Next
        Else
            For i As Integer = 0 To 8
                arrLabelParameters(i).BackColor = clrParametryTlo
                arrLabelUnit(i).BackColor = clrParametryTlo
                lblInfoParameters.BackColor = clrParametryTlo
                lblFuelName.BackColor = clrParametryTlo
            Next
        End If

        ' FuelName is applied to the stored name here and in CheckFuelParameterChange, so the
        ' display and the change test work on the same form of the text.
        lblFuelName.Text = FuelName(CStr(arrDataFuel("F_NAME")))
        ' An existing fuel shows its one-based position, e.g. intFuelShowNo 0 with 12 fuels gives
        ' "1/12"; a new fuel (intFuelId 0) shows "new".
        lblFuelNo.Text = CStr(IIf(intFuelId > 0, intFuelShowNo + 1 & "/" & arrIdFuel.Count, "new"))
        arrLabelCaption(0).MainText = "CO2 max"
        arrLabelParameters(0).Text = CStr(arrDataFuel("F_CO2_MAX"))
        arrLabelUnit(0).Text = "%"

        arrLabelCaption(1).MainText = "HV"
        arrLabelParameters(1).Text = CStr(arrDataFuel("F_HV"))

        Dim strUnitHv As String = ""
        ' F_UNIT chooses the heating value unit label: 23 gives "MJ/kg", 27 gives the "MJ/m" label
        ' built with Chr(179), and any other value leaves it empty, including the blank of a new
        ' fuel, for which Val gives 0.
        If Val(arrDataFuel("F_UNIT")) = 23 Then
            strUnitHv = "MJ/kg"
        ElseIf Val(arrDataFuel("F_UNIT")) = 27 Then
            strUnitHv = "MJ/m" & Chr(179)
        End If

        arrLabelUnit(1).Text = strUnitHv

        arrLabelCaption(2).MainText = "A1"
        arrLabelParameters(2).Text = CStr(arrDataFuel("F_A1"))
        arrLabelUnit(2).Text = ""

        arrLabelCaption(3).MainText = "B"
        arrLabelParameters(3).Text = CStr(arrDataFuel("F_B"))
        arrLabelUnit(3).Text = ""

        arrLabelCaption(4).MainText = "Alpha"
        arrLabelParameters(4).Text = CStr(arrDataFuel("F_ALPHA"))
        arrLabelUnit(4).Text = ""

        arrLabelCaption(5).MainText = "O2 rel"
        arrLabelParameters(5).Text = CStr(arrDataFuel("F_FUEL_O2_REL"))
        arrLabelUnit(5).Text = "%"

        arrLabelCaption(6).MainText = "Vss"
        arrLabelParameters(6).Text = CStr(arrDataFuel("F_VSS"))
        arrLabelUnit(6).Text = "m" & Chr(179)

        arrLabelCaption(7).MainText = "Vair"
        arrLabelParameters(7).Text = CStr(arrDataFuel("F_VAIR"))
        arrLabelUnit(7).Text = "m" & Chr(179)

        arrLabelCaption(8).MainText = "TD"
        arrLabelParameters(8).Text = CStr(arrDataFuel("F_TD"))
        arrLabelUnit(8).Text = "°C"

        lblInfoCaption.MainText = CStr(GlobalVariables.arrLang("frmFuelParam_001"))
        lblInfoParameters.Text = CStr(arrDataFuel("F_INFO"))

        ' Must run after all labels are filled, because it recolours them, and before the Save
        ' button logic below, which reads the bolChange it sets.
        CheckFuelParameterChange()

        ' Message priority: view mode first, then a fuel whose F_MODE is below 1, then a new fuel.
        ' In the remaining case the text is cleared but lblInfo keeps its current visibility.
        If Not bolEdit Then
            lblInfo.Text = CStr(GlobalVariables.arrLang("frmFuelParam_015"))
            lblInfo.Visible = True
        ElseIf Val(arrDataFuel("F_MODE") < 1) Then 'Narzucone paliwo
            lblInfo.Text = CStr(GlobalVariables.arrLang("frmFuelParam_016"))
            lblInfo.Visible = True
        ElseIf intFuelId = 0 Then
            lblInfo.Text = CStr(GlobalVariables.arrLang("frmFuelParam_017"))
            lblInfo.Visible = True
        Else
            lblInfo.Text = ""
        End If

        ' The arrows appear only in view mode, so the user cannot page away from a record while
        ' editing it.
        btnFuelNext.Visible = Not bolEdit
        btnFuelPrevious.Visible = Not bolEdit
        ' In edit mode Save is enabled only when something differs from the baseline; in view mode
        ' it stays visible but disabled. Both branches move it to x 390, just left of the help
        ' button at 440.
        If bolEdit Then
            btnSave.Enabled = bolChange
            btnSave.Left = 10 * 39
            btnSave.Visible = True
        Else
            btnSave.Enabled = False
            btnSave.Left = 10 * 39
            btnSave.Visible = True
        End If

        ' Restores the form's status bar text, which EditValue replaces while a text keyboard is
        ' open.
        GlobalVariables.StatusBar.Text = CStr(GlobalVariables.arrLang("frmFuelParam_002"))

        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Compares each displayed field of arrDataFuel with arrDataFuelStart by string form, colours
    ''' changed values red and unchanged ones black, and sets bolChange if at least one differs.
    ''' Each field is checked on its own, so a value typed back to its original text turns black
    ''' again, e.g. F_HV edited from 40.2 to 41 and back clears its mark as long as both strings
    ''' read "40.2".
    ''' </summary>
    Private Sub CheckFuelParameterChange()
        ' Reset first so that a True from an earlier check does not survive once every field
        ' matches again.
        bolChange = False


        If FuelName(CStr(arrDataFuel("F_NAME"))).ToString <> FuelName(CStr(arrDataFuelStart("F_NAME"))).ToString Then
            lblFuelName.TextColor = Color.Red
            bolChange = True
        Else
            lblFuelName.TextColor = Color.Black
        End If


        If arrDataFuel("F_CO2_MAX").ToString <> arrDataFuelStart("F_CO2_MAX").ToString Then
            arrLabelParameters(0).TextColor = Color.Red
            bolChange = True
        Else
            arrLabelParameters(0).TextColor = Color.Black
        End If

        If arrDataFuel("F_HV").ToString <> arrDataFuelStart("F_HV").ToString Then
            arrLabelParameters(1).TextColor = Color.Red
            bolChange = True
        Else
            arrLabelParameters(1).TextColor = Color.Black
        End If

        ' The unit has no value label of its own, so a unit change colours the HV unit label.
        ' EditValue forces this branch after a unit switch by putting 255 into the baseline.
        If arrDataFuel("F_UNIT").ToString <> arrDataFuelStart("F_UNIT").ToString Then
            arrLabelUnit(1).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelUnit(1).ForeColor = Color.Black
        End If

        If arrDataFuel("F_A1").ToString <> arrDataFuelStart("F_A1").ToString Then
            arrLabelParameters(2).TextColor = Color.Red
            bolChange = True
        Else
            arrLabelParameters(2).TextColor = Color.Black
        End If

        If arrDataFuel("F_B").ToString <> arrDataFuelStart("F_B").ToString Then
            arrLabelParameters(3).TextColor = Color.Red
            bolChange = True
        Else
            arrLabelParameters(3).TextColor = Color.Black
        End If

        If arrDataFuel("F_ALPHA").ToString <> arrDataFuelStart("F_ALPHA").ToString Then
            arrLabelParameters(4).TextColor = Color.Red
            bolChange = True
        Else
            arrLabelParameters(4).TextColor = Color.Black
        End If

        If arrDataFuel("F_FUEL_O2_REL").ToString <> arrDataFuelStart("F_FUEL_O2_REL").ToString Then
            arrLabelParameters(5).TextColor = Color.Red
            bolChange = True
        Else
            arrLabelParameters(5).TextColor = Color.Black
        End If

        If arrDataFuel("F_VSS").ToString <> arrDataFuelStart("F_VSS").ToString Then
            arrLabelParameters(6).TextColor = Color.Red
            bolChange = True
        Else
            arrLabelParameters(6).TextColor = Color.Black
        End If

        If arrDataFuel("F_VAIR").ToString <> arrDataFuelStart("F_VAIR").ToString Then
            arrLabelParameters(7).TextColor = Color.Red
            bolChange = True
        Else
            arrLabelParameters(7).TextColor = Color.Black
        End If

        If arrDataFuel("F_TD").ToString <> arrDataFuelStart("F_TD").ToString Then
            arrLabelParameters(8).TextColor = Color.Red
            bolChange = True
        Else
            arrLabelParameters(8).TextColor = Color.Black
        End If

        ' Like the unit label, this clsLabel2 field is coloured through ForeColor, while the
        ' mFrameLabel value fields use TextColor.
        If arrDataFuel("F_INFO").ToString <> arrDataFuelStart("F_INFO").ToString Then
            lblInfoParameters.ForeColor = Color.Red
            bolChange = True
        Else
            lblInfoParameters.ForeColor = Color.Black
        End If

    End Sub

    ''' <summary>
    ''' Entry point once the caller has set intFuelId and bolEdit: it reloads the ID list, finds the
    ''' position of intFuelId, loads the record and repaints. The order matters because FormReload
    ''' reads the collections and the position that the earlier steps fill.
    ''' </summary>
    Public Sub FormShow()
        LoadFuelId()
        ' If intFuelId is 0 or not in the list, intFuelShowNo keeps its previous value, which is 0
        ' on first use.
        If intFuelId > 0 Then
            For i As Integer = 0 To arrIdFuel.Count - 1
                If arrIdFuel(i) = intFuelId Then
                    intFuelShowNo = i
                    Exit For
                End If
            Next
        End If
        LoadFuelParameters()
        FormReload()
    End Sub

    ''' <summary>
    ''' Rebuilds arrIdFuel from the F_ID column of the fuel table. The clear depends on arrDataFuel:
    ''' on the first call both are still empty, and on later calls LoadFuelParameters has already
    ''' filled arrDataFuel, so the old IDs are dropped before re-reading.
    ''' </summary>
    Private Sub LoadFuelId()
        If arrDataFuel.Count > 0 Then arrIdFuel.Clear()
        ' mGetRecords returns one Collection per row, here requesting only the F_ID column; a
        ' result of Nothing adds no IDs.
        Dim collFuel() As Collection = clsDataBase.mGetRecords(clsDataBase.TableName.Fuel, "F_ID", "", "")
        If collFuel IsNot Nothing Then
            For i As Integer = 0 To collFuel.Length - 1
                arrIdFuel.Add(collFuel(i)("F_ID"))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills arrDataFuel and arrDataFuelStart with the fifteen fuel columns for intFuelId. A new
    ''' fuel gets blank values with F_MODE "1" and forces edit mode, an existing ID copies the
    ''' database record, and an ID with no record gets blanks with F_MODE "0", which FormReload and
    ''' EditValue treat as not editable.
    ''' </summary>
    Private Sub LoadFuelParameters()
        Me.SuspendLayout()
        ' Both collections are emptied first because Collection.Add raises an error for a key that
        ' is already present.
        arrDataFuel.Clear()
        arrDataFuelStart.Clear()

        ' The blank set must cover every key, since FormReload, CheckFuelParameterChange and
        ' EditValue read keys without checking that they exist.
        If intFuelId = 0 Then
            arrDataFuel.Add("0", "F_ID")
            arrDataFuel.Add("", "F_NAME")
            arrDataFuel.Add("", "F_ACTIVE")
            ' F_MODE "1" keeps the new fuel editable; EditValue refuses edits when Val of F_MODE
            ' is below 1.
            arrDataFuel.Add("1", "F_MODE")
            arrDataFuel.Add("", "F_CO2_MAX")
            arrDataFuel.Add("", "F_HV")
            arrDataFuel.Add("", "F_A1")
            arrDataFuel.Add("", "F_B")
            arrDataFuel.Add("", "F_ALPHA")
            arrDataFuel.Add("", "F_FUEL_O2_REL")
            arrDataFuel.Add("", "F_VSS")
            arrDataFuel.Add("", "F_VAIR")
            arrDataFuel.Add("", "F_TD")
            arrDataFuel.Add("", "F_UNIT")
            arrDataFuel.Add("", "F_INFO")

            arrDataFuelStart.Add("0", "F_ID")
            arrDataFuelStart.Add("", "F_NAME")
            arrDataFuelStart.Add("", "F_ACTIVE")
            arrDataFuelStart.Add("1", "F_MODE")
            arrDataFuelStart.Add("", "F_CO2_MAX")
            arrDataFuelStart.Add("", "F_HV")
            arrDataFuelStart.Add("", "F_A1")
            arrDataFuelStart.Add("", "F_B")
            arrDataFuelStart.Add("", "F_ALPHA")
            arrDataFuelStart.Add("", "F_FUEL_O2_REL")
            arrDataFuelStart.Add("", "F_VSS")
            arrDataFuelStart.Add("", "F_VAIR")
            arrDataFuelStart.Add("", "F_TD")
            arrDataFuelStart.Add("", "F_UNIT")
            arrDataFuelStart.Add("", "F_INFO")

            lblInfo.Text = CStr(GlobalVariables.arrLang("frmFuelParam_018"))
            lblInfo.Visible = True
            ' Forced on so a new fuel opens ready for input even when ShowDialog was called
            ' without the edit flag.
            bolEdit = True
        Else
            ' Fetches all columns of the row whose F_ID equals intFuelId.
            Dim arrDataFuelQ As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.Fuel, "*", "F_ID=" & intFuelId.ToString, "")
            If arrDataFuelQ IsNot Nothing Then
                ' Both collections receive the same database values. arrDataFuelStart stays as the
                ' baseline that CheckFuelParameterChange compares against. If the record is not
                ' found, both collections get blank values.
                arrDataFuel.Add(arrDataFuelQ("F_ID"), "F_ID")
                arrDataFuel.Add(arrDataFuelQ("F_NAME"), "F_NAME")
                arrDataFuel.Add(arrDataFuelQ("F_ACTIVE"), "F_ACTIVE")
                arrDataFuel.Add(arrDataFuelQ("F_MODE"), "F_MODE")
                arrDataFuel.Add(arrDataFuelQ("F_CO2_MAX"), "F_CO2_MAX")
                arrDataFuel.Add(arrDataFuelQ("F_HV"), "F_HV")
                arrDataFuel.Add(arrDataFuelQ("F_A1"), "F_A1")
                arrDataFuel.Add(arrDataFuelQ("F_B"), "F_B")
                arrDataFuel.Add(arrDataFuelQ("F_ALPHA"), "F_ALPHA")
                arrDataFuel.Add(arrDataFuelQ("F_FUEL_O2_REL"), "F_FUEL_O2_REL")
                arrDataFuel.Add(arrDataFuelQ("F_VSS"), "F_VSS")
                arrDataFuel.Add(arrDataFuelQ("F_VAIR"), "F_VAIR")
                arrDataFuel.Add(arrDataFuelQ("F_TD"), "F_TD")
                arrDataFuel.Add(arrDataFuelQ("F_UNIT"), "F_UNIT")
                arrDataFuel.Add(arrDataFuelQ("F_INFO"), "F_INFO")

                arrDataFuelStart.Add(arrDataFuelQ("F_ID"), "F_ID")
                arrDataFuelStart.Add(arrDataFuelQ("F_NAME"), "F_NAME")
                arrDataFuelStart.Add(arrDataFuelQ("F_ACTIVE"), "F_ACTIVE")
                arrDataFuelStart.Add(arrDataFuelQ("F_MODE"), "F_MODE")
                arrDataFuelStart.Add(arrDataFuelQ("F_CO2_MAX"), "F_CO2_MAX")
                arrDataFuelStart.Add(arrDataFuelQ("F_HV"), "F_HV")
                arrDataFuelStart.Add(arrDataFuelQ("F_A1"), "F_A1")
                arrDataFuelStart.Add(arrDataFuelQ("F_B"), "F_B")
                arrDataFuelStart.Add(arrDataFuelQ("F_ALPHA"), "F_ALPHA")
                arrDataFuelStart.Add(arrDataFuelQ("F_FUEL_O2_REL"), "F_FUEL_O2_REL")
                arrDataFuelStart.Add(arrDataFuelQ("F_VSS"), "F_VSS")
                arrDataFuelStart.Add(arrDataFuelQ("F_VAIR"), "F_VAIR")
                arrDataFuelStart.Add(arrDataFuelQ("F_TD"), "F_TD")
                arrDataFuelStart.Add(arrDataFuelQ("F_UNIT"), "F_UNIT")
                arrDataFuelStart.Add(arrDataFuelQ("F_INFO"), "F_INFO")
            Else
                lblInfo.Text = CStr(GlobalVariables.arrLang("frmFuelParam_019"))
                lblInfo.Visible = True
                ' Same fifteen keys as the other branches, with F_MODE "0", so the screen can
                ' still be drawn while EditValue blocks edits.
                For Each strKey As String In New String() {"F_ID", "F_NAME", "F_ACTIVE", "F_MODE", "F_CO2_MAX", "F_HV", "F_A1", "F_B", "F_ALPHA", "F_FUEL_O2_REL", "F_VSS", "F_VAIR", "F_TD", "F_UNIT", "F_INFO"}
                    arrDataFuel.Add(IIf(strKey = "F_MODE", "0", ""), strKey)
                    arrDataFuelStart.Add(IIf(strKey = "F_MODE", "0", ""), strKey)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the next fuel in arrIdFuel, wrapping from the last to the first, e.g. with 4 fuels
    ''' index 3 goes to 0. The form is disabled during the reload and enabled again afterwards.
    ''' </summary>
    Private Sub FuelNext(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Enabled = False
        intFuelShowNo += 1
        If intFuelShowNo >= arrIdFuel.Count Then
            intFuelShowNo = 0
        End If
        ' arrIdFuel holds the Objects read from the database, so CInt converts the ID before
        ' LoadFuelParameters uses it.
        intFuelId = CInt(arrIdFuel.Item(intFuelShowNo))
        LoadFuelParameters()
        FormReload()
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Mirror of FuelNext: steps back one, wrapping from the first to the last, e.g. with 4 fuels
    ''' index 0 goes to 3.
    ''' </summary>
    Private Sub FuelPrevious(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Enabled = False
        intFuelShowNo -= 1
        If intFuelShowNo < 0 Then
            intFuelShowNo = arrIdFuel.Count - 1
        End If
        intFuelId = CInt(arrIdFuel.Item(intFuelShowNo))
        LoadFuelParameters()
        FormReload()
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Click handler for btnSave; the Boolean that SaveDataFuel returns is used only by FormClose.
    ''' </summary>
    Private Sub SaveData(ByVal sender As Object, ByVal e As System.EventArgs)
        SaveDataFuel()
    End Sub

    ''' <summary>
    ''' Checks that the name and all nine values are non-empty and shows the message for the first
    ''' empty one. It then builds a quoted value list and inserts the row when intFuelId is 0 or
    ''' updates it otherwise. On success it reloads everything from the database and returns True;
    ''' validation and database failures leave a message in lblInfo and return the default False.
    ''' </summary>
    Private Function SaveDataFuel() As Boolean
        lblInfo.Text = ""
        ' The checks read the displayed label texts, not arrDataFuel, so they test what FormReload
        ' last showed. The first empty field wins: with both name and CO2 empty only the name
        ' message appears.
        If lblFuelName.Text = "" Then
            lblInfo.Text = CStr(GlobalVariables.arrLang("frmFuelParam_020"))
        ElseIf arrLabelParameters(0).Text = "" Then
            lblInfo.Text = CStr(GlobalVariables.arrLang("frmFuelParam_021"))
        ElseIf arrLabelParameters(1).Text = "" Then
            lblInfo.Text = CStr(GlobalVariables.arrLang("frmFuelParam_022"))
        ElseIf arrLabelParameters(2).Text = "" Then
            lblInfo.Text = CStr(GlobalVariables.arrLang("frmFuelParam_023"))
        ElseIf arrLabelParameters(3).Text = "" Then
            lblInfo.Text = CStr(GlobalVariables.arrLang("frmFuelParam_024"))
        ElseIf arrLabelParameters(4).Text = "" Then
            lblInfo.Text = CStr(GlobalVariables.arrLang("frmFuelParam_025"))
        ElseIf arrLabelParameters(5).Text = "" Then
            lblInfo.Text = CStr(GlobalVariables.arrLang("frmFuelParam_026"))
        ElseIf arrLabelParameters(6).Text = "" Then
            lblInfo.Text = CStr(GlobalVariables.arrLang("frmFuelParam_027"))
        ElseIf arrLabelParameters(7).Text = "" Then
            lblInfo.Text = CStr(GlobalVariables.arrLang("frmFuelParam_028"))
        ElseIf arrLabelParameters(8).Text = "" Then
            lblInfo.Text = CStr(GlobalVariables.arrLang("frmFuelParam_029"))
        Else
            ' The unit code comes from the HV unit label: "MJ/kg" gives 23, and any other text,
            ' blank included, gives 27.
            Dim intUnit As Integer = CInt(IIf(Trim(arrLabelUnit(1).Text) = "MJ/kg", 23, 27))
            ' The baseline unit is replaced by the code being saved; Collection entries cannot be
            ' overwritten by key, hence Remove followed by Add.
            arrDataFuelStart.Remove("F_UNIT")
            arrDataFuelStart.Add(intUnit, "F_UNIT")
            ' One text list in the column order passed to mAddRecord and mSaveRecord: name,
            ' F_ACTIVE and F_MODE both written as '1', the nine parameters, unit and info. Single
            ' quotes in the name and info are doubled, so a name Coal 'A' becomes 'Coal ''A'''
            ' inside the list.
            Dim strDane As String = "'" & Replace(Trim(lblFuelName.Text), "'", "''") & "', '1', '1', '"
            strDane += Trim(arrLabelParameters(0).Text) & "'" & ", '"
            strDane += Trim(arrLabelParameters(1).Text) & "'" & ", '"
            strDane += Trim(arrLabelParameters(2).Text) & "'" & ", '"
            strDane += Trim(arrLabelParameters(3).Text) & "'" & ", '"
            strDane += Trim(arrLabelParameters(4).Text) & "'" & ", '"
            strDane += Trim(arrLabelParameters(5).Text) & "'" & ", '"
            strDane += Trim(arrLabelParameters(6).Text) & "'" & ", '"
            strDane += Trim(arrLabelParameters(7).Text) & "'" & ", '"
            strDane += Trim(arrLabelParameters(8).Text) & "'" & ", '"
            strDane += CStr(intUnit) & "', '"
            strDane += Replace(Trim(lblInfoParameters.Text), "'", "''") & "'"
            Dim intId As Integer
            Dim bolResult As Boolean
            ' For a new fuel mAddRecord returns the new ID, and any value below 1 counts as
            ' failure; the returned ID becomes intFuelId so the saved record is the one shown
            ' next.
            If intFuelId = 0 Then
                intId = clsDataBase.mAddRecord(clsDataBase.TableName.Fuel, "F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO", strDane)
                If intId < 1 Then
                    lblInfo.Text = CStr(GlobalVariables.arrLang("frmFuelParam_030"))
                    Exit Function
                Else
                    intFuelId = intId
                End If
            Else
                ' An update targets the row by F_ID and reports success as a Boolean.
                bolResult = clsDataBase.mSaveRecord(clsDataBase.TableName.Fuel, "F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO", strDane, "F_ID =" & intFuelId.ToString)
                If Not bolResult Then
                    lblInfo.Text = CStr(GlobalVariables.arrLang("frmFuelParam_031"))
                    Exit Function
                End If
            End If
            ' FormReload below also recomputes this flag from the freshly loaded data.
            bolChange = False
            ' The ID list is read again so a newly inserted fuel is included. The position
            ' defaults to the last entry and is then set to the saved ID's index when it is found,
            ' e.g. a sixth fuel found at index 5 shows "6/6".
            LoadFuelId()
            intFuelShowNo = arrIdFuel.Count - 1
            For i As Integer = 0 To arrIdFuel.Count - 1
                If arrIdFuel(i) = intFuelId Then
                    intFuelShowNo = i
                    Exit For
                End If
            Next
            ' Reloading from the database makes the baseline equal to the current values, so every
            ' field turns black and Save is disabled.
            LoadFuelParameters()
            FormReload()
            ' Set after FormReload, because FormReload writes its own mode message into lblInfo.
            lblInfo.Text = CStr(GlobalVariables.arrLang("frmFuelParam_032"))
            Return True
        End If
    End Function

    ''' <summary>
    ''' Creates every control once at fixed pixel positions and wires its events, leaving
    ''' placeholder texts for FormReload. Parameter rows form two columns, rows 0 to 4 on the left
    ''' and rows 5 to 8 on the right, each row 44 pixels below the one before.
    ''' </summary>
    Private Sub CreateForm()
        Me.SuspendLayout()

        ' Font1 is used for captions, values, units, the position label and the name, and Font3
        ' for the info text.
        Font1 = FontFromLogFont(GlobalVariables.Font_24px_normal)
        Font2 = FontFromLogFont(GlobalVariables.Font_20px_normal)
        Font3 = FontFromLogFont(GlobalVariables.Font_18px_bold)

        '----------------------------------------------------
        '--- przycisk wyjście
        '----------------------------------------------------
        Dim btn As New mGraphicButton
        btn.Name = "btnClose"
        btn.Text = ""
        ' Bottom-left corner; lblInfo's left text margin of 53 keeps its message clear of this
        ' 50-pixel button.
        btn.Location = New Point(0, 380)
        btn.Size = New Size(50, 50)
        btn.PlacementType = PlacementType.ONLY_ICO
        btn.IcoFilePath = "btn_46x46_cancel"
        Me.Controls.Add(btn)
        AddHandler btn.Click, AddressOf FormClose

        '----------------------------------------------------
        '--- przycisk zapisz wpisane dane obliczeń
        '----------------------------------------------------
        btnSave = New mGraphicButton
        btnSave.Name = "btnSave"
        btnSave.Text = ""
        ' Created at x 50, but FormReload moves it to x 390 on each refresh.
        btnSave.Location = New Point(50, 380)
        btnSave.Size = New Size(50, 50)
        btnSave.PlacementType = PlacementType.ONLY_ICO
        btnSave.IcoFilePath = "btn_Save"
        btnSave.GreyedIcoFilePath = "ico_46x46_save_OFF"
        btnSave.Enabled = False
        Me.Controls.Add(btnSave)
        AddHandler btnSave.Click, AddressOf SaveData

        '----------------------------------------------------
        '--- przycisk scroll up
        '----------------------------------------------------
        Dim btnScrollUp As New mGraphicButton
        btnScrollUp.Name = "btnScrollUp"
        btnScrollUp.Text = ""
        ' Bottom-bar buttons sit at x 440, 490, 540 and 590 (10 times 44, 49, 54 and 59). Both
        ' scroll buttons are created disabled and are given no click handler here.
        btnScrollUp.Location = New Point(10 * 59, 380)
        btnScrollUp.Size = New Size(50, 50)
        btnScrollUp.PlacementType = PlacementType.ONLY_ICO
        btnScrollUp.IcoFilePath = "ico_46x46_up"
        btnScrollUp.GreyedIcoFilePath = "ico_46x46_up_OFF"
        btnScrollUp.Enabled = False
        Me.Controls.Add(btnScrollUp)

        '----------------------------------------------------
        '--- przycisk scroll down
        '----------------------------------------------------
        Dim btnScrollDown As New mGraphicButton
        btnScrollDown.Name = "btnScrollDown"
        btnScrollDown.Text = ""
        btnScrollDown.Location = New Point(10 * 54, 380)
        btnScrollDown.Size = New Size(50, 50)
        btnScrollDown.PlacementType = PlacementType.ONLY_ICO
        btnScrollDown.IcoFilePath = "ico_46x46_down"
        btnScrollDown.GreyedIcoFilePath = "ico_46x46_down_OFF"
        btnScrollDown.Enabled = False
        Me.Controls.Add(btnScrollDown)

        '----------------------------------------------------
        '--- przycisk snapshot
        '----------------------------------------------------
        Dim btnSnapShot As New mGraphicButton
        btnSnapShot.Name = "btnSnapShot"
        btnSnapShot.Text = ""
        btnSnapShot.Location = New Point(10 * 49, 380)
        btnSnapShot.Size = New Size(50, 50)
        btnSnapShot.PlacementType = PlacementType.ONLY_ICO
        btnSnapShot.IcoFilePath = "ico_46x46_snapshot"
        Me.Controls.Add(btnSnapShot)
        AddHandler btnSnapShot.Click, AddressOf SnapShotMe

        '----------------------------------------------------
        '--- przycisk pokazujący helpy 
        '----------------------------------------------------
        Dim btnHelpShow As New mGraphicButton
        btnHelpShow.Name = "btnHelpShow"
        btnHelpShow.Text = ""
        btnHelpShow.Location = New Point(10 * 44, 380)
        btnHelpShow.Size = New Size(50, 50)
        btnHelpShow.PlacementType = PlacementType.ONLY_ICO
        btnHelpShow.IcoFilePath = "ico_46x46_help"
        AddHandler btnHelpShow.Click, AddressOf ShowScreenHelp
        Me.Controls.Add(btnHelpShow)

        '---wyswietla informacje u dole ekranu
        lblInfo = New clsLabel2
        ' The info bar spans the full width of the bottom strip. Controls.Add places each new
        ' control at the back of the z-order, so the buttons added before it stay on top.
        lblInfo.Name = "lblInfo"
        lblInfo.Text = ""
        lblInfo.Font = FontFromLogFont(GlobalVariables.Font_12px_bold)
        lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        lblInfo.TextMarginLeft = 53
        lblInfo.Size = New Size(640, 50)
        lblInfo.Location = New Point(0, 380)
        lblInfo.BackgroundImg = clsResources.getBitmap("bg_naviBar_1_5")
        Me.Controls.Add(lblInfo)

        '---przyciski next, previous
        btnFuelPrevious = New mGraphicButton
        btnFuelPrevious.Name = "btnFuelPrevious"
        btnFuelPrevious.Text = ""
        ' Previous sits at the top left and next at the top right (x 580), on either side of the
        ' position label and the fuel name.
        btnFuelPrevious.Location = New Point(10, 10)
        btnFuelPrevious.Size = New Size(50, 50)
        btnFuelPrevious.IcoFilePath = "ico_46x46_left"
        btnFuelPrevious.PlacementType = PlacementType.ONLY_ICO
        Me.Controls.Add(btnFuelPrevious)
        AddHandler btnFuelPrevious.Click, AddressOf FuelPrevious

        btnFuelNext = New mGraphicButton
        btnFuelNext.Name = "btnFuelNext"
        btnFuelNext.Text = ""
        btnFuelNext.Location = New Point(580, 10)
        btnFuelNext.Size = New Size(50, 50)
        btnFuelNext.IcoFilePath = "ico_46x46_right"
        btnFuelNext.PlacementType = PlacementType.ONLY_ICO
        Me.Controls.Add(btnFuelNext)
        AddHandler btnFuelNext.Click, AddressOf FuelNext

        'naglowki
        For i As Integer = 0 To 4
            arrLabelCaption(i) = New mStretchPictbox
            arrLabelCaption(i).Tag = i
            arrLabelCaption(i).Name = "arrLabelCaption_" & i
            arrLabelCaption(i).MainText = "p" & i
            arrLabelCaption(i).MainFont = Font1
            arrLabelCaption(i).MarginLeft = 2
            arrLabelCaption(i).Size = New Size(119, 38)
            ' Row i sits at y 70 + 44 times i, e.g. row 3 at 202. The value and unit labels use 76
            ' + 44 times i, so their 27-pixel height sits inside the 38-pixel caption band.
            arrLabelCaption(i).Location = New Point(21, 70 + 11 * 4 * i)
            arrLabelCaption(i).Image = clsResources.getBitmap("frm_paliwa_Fragment")
            arrLabelCaption(i).BringToFront()
            Me.Controls.Add(arrLabelCaption(i))
            ' MouseDown gives click feedback and MouseUp acts; the same pair is wired to each
            ' tappable label.
            AddHandler arrLabelCaption(i).MouseDown, AddressOf ClickBeep
            AddHandler arrLabelCaption(i).MouseUp, AddressOf CaptionClick
        Next

        For i As Integer = 5 To 8
            arrLabelCaption(i) = New mStretchPictbox
            arrLabelCaption(i).Name = "arrLabelCaption_" & i
            arrLabelCaption(i).MainText = "p" & i
            arrLabelCaption(i).MainFont = Font1
            arrLabelCaption(i).MarginLeft = 2
            arrLabelCaption(i).Size = New Size(119, 38)
            ' The right column starts again at the top, e.g. row 7 uses (i - 5) = 2 and sits at y
            ' 158.
            arrLabelCaption(i).Location = New Point(334, 70 + 11 * 4 * (i - 5))
            arrLabelCaption(i).Image = clsResources.getBitmap("frm_paliwa_Fragment")
            arrLabelCaption(i).BringToFront()
            Me.Controls.Add(arrLabelCaption(i))
            AddHandler arrLabelCaption(i).MouseDown, AddressOf ClickBeep
            AddHandler arrLabelCaption(i).MouseUp, AddressOf CaptionClick
        Next

        'wypedzenie
        For i As Integer = 0 To 4
            arrLabelParameters(i) = New mFrameLabel
            arrLabelParameters(i).Name = "arrLabelParameters_" & i
            arrLabelParameters(i).Text = "n" & i
            ' Starting colour only; FormReload sets the colour for the current mode.
            arrLabelParameters(i).BackColor = clrParametryTloEdit
            arrLabelParameters(i).IsFrame = False
            arrLabelParameters(i).Font = Font1
            arrLabelParameters(i).TextAlignment = mFrameLabel.Alignment.Right
            arrLabelParameters(i).Size = New Size(88, 27)
            ' Value fields start at x 144, four pixels past the end of the 119-pixel caption that
            ' starts at x 21.
            arrLabelParameters(i).Location = New Point(144, 76 + 11 * 4 * i)
            arrLabelParameters(i).BringToFront()
            Me.Controls.Add(arrLabelParameters(i))

            AddHandler arrLabelParameters(i).MouseDown, AddressOf ClickBeep
            ' Values go to EditValue, which edits in edit mode and falls back to help text in view
            ' mode.
            AddHandler arrLabelParameters(i).MouseUp, AddressOf EditValue
        Next

        For i As Integer = 5 To 8
            arrLabelParameters(i) = New mFrameLabel
            arrLabelParameters(i).Name = "arrLabelParameters_" & i
            arrLabelParameters(i).Text = "n" & i
            arrLabelParameters(i).BackColor = clrParametryTloEdit
            arrLabelParameters(i).IsFrame = False
            arrLabelParameters(i).Font = Font1
            arrLabelParameters(i).TextAlignment = mFrameLabel.Alignment.Right
            arrLabelParameters(i).Size = New Size(88, 27)
            arrLabelParameters(i).Location = New Point(456, 76 + 11 * 4 * (i - 5))
            arrLabelParameters(i).BringToFront()
            Me.Controls.Add(arrLabelParameters(i))
            AddHandler arrLabelParameters(i).MouseDown, AddressOf ClickBeep
            AddHandler arrLabelParameters(i).MouseUp, AddressOf EditValue
        Next

        'jednostki
        For i As Integer = 0 To 4
            arrLabelUnit(i) = New clsLabel2
            arrLabelUnit(i).Name = "arrLabelUnit_" & i
            arrLabelUnit(i).Text = "j" & i
            arrLabelUnit(i).BackColor = clrParametryTlo
            arrLabelUnit(i).Font = Font1
            arrLabelUnit(i).TextAlign = clsLabel2.TextAlignType.MiddleLeft
            arrLabelUnit(i).TextMarginLeft = 2
            arrLabelUnit(i).Size = New Size(76, 27)
            arrLabelUnit(i).Location = New Point(231, 76 + 11 * 4 * i)
            arrLabelUnit(i).BringToFront()
            Me.Controls.Add(arrLabelUnit(i))
            AddHandler arrLabelUnit(i).MouseDown, AddressOf ClickBeep
            ' Unit labels share their row's case in EditValue, so tapping a unit edits the same
            ' value; for row 1 the unit returned by the keyboard can also change F_UNIT.
            AddHandler arrLabelUnit(i).MouseUp, AddressOf EditValue
        Next

        For i As Integer = 5 To 8
            arrLabelUnit(i) = New clsLabel2
            arrLabelUnit(i).Name = "arrLabelUnit_" & i
            arrLabelUnit(i).Text = "j" & i
            arrLabelUnit(i).BackColor = clrParametryTlo
            arrLabelUnit(i).Font = Font1
            arrLabelUnit(i).TextAlign = clsLabel2.TextAlignType.MiddleLeft
            arrLabelUnit(i).TextMarginLeft = 2
            arrLabelUnit(i).Size = New Size(76, 27)
            arrLabelUnit(i).Location = New Point(543, 76 + 11 * 4 * (i - 5))
            arrLabelUnit(i).BringToFront()
            Me.Controls.Add(arrLabelUnit(i))
            AddHandler arrLabelUnit(i).MouseDown, AddressOf ClickBeep
            AddHandler arrLabelUnit(i).MouseUp, AddressOf EditValue
        Next

        '----------------------------------------------------
        '---numer paliwa
        '----------------------------------------------------
        lblFuelNo = New clsLabel2
        lblFuelNo.Name = "lblFuelNo"
        ' Placeholder; FormReload writes the real position.
        lblFuelNo.Text = "1/20"
        lblFuelNo.Font = Font1
        lblFuelNo.TextAlign = clsLabel2.TextAlignType.MiddleCenter
        lblFuelNo.Size = New Size(63, 38)
        lblFuelNo.Location = New Point(70, 17)

        lblFuelNo.BackgroundImg = clsResources.getBitmap("frm_paliwa_Fragment")
        lblFuelNo.BringToFront()
        Me.Controls.Add(lblFuelNo)
        AddHandler lblFuelNo.MouseDown, AddressOf ClickBeep
        ' Tapping the position label shows help text 10 through CaptionClick.
        AddHandler lblFuelNo.MouseUp, AddressOf CaptionClick

        '----------------------------------------------------
        '----- nazwa paliwa
        '----------------------------------------------------
        lblFuelName = New mFrameLabel
        lblFuelName.Name = "lblFuelName"
        lblFuelName.Text = "n"
        lblFuelName.BackColor = clrParametryTlo
        lblFuelName.IsFrame = False
        lblFuelName.Font = Font1
        lblFuelName.TextAlignment = mFrameLabel.Alignment.Left
        lblFuelName.Size = New Size(418, 28)
        lblFuelName.Location = New Point(144, 22)
        lblFuelName.BringToFront()
        Me.Controls.Add(lblFuelName)
        AddHandler lblFuelName.MouseDown, AddressOf ClickBeep
        ' The fuel name and the info field open the text keyboard through EditValue instead of the
        ' numeric one.
        AddHandler lblFuelName.MouseUp, AddressOf EditValue

        '----------------------------------------------------
        '---dane lab
        '----------------------------------------------------
        lblInfoCaption = New mStretchPictbox
        lblInfoCaption.Name = "lblInfoCaption"
        lblInfoCaption.MainText = "i"
        lblInfoCaption.MainFont = Font1
        lblInfoCaption.TextAlign = mStretchPictbox.TextAlignType.TopLeft
        lblInfoCaption.MarginLeft = 3
        lblInfoCaption.Size = New Size(119, 80)
        lblInfoCaption.Location = New Point(20, 291)
        lblInfoCaption.Image = clsResources.getBitmap("frm_paliwa_FragmentBig")
        lblInfoCaption.BringToFront()
        Me.Controls.Add(lblInfoCaption)
        AddHandler lblInfoCaption.MouseDown, AddressOf ClickBeep
        AddHandler lblInfoCaption.MouseUp, AddressOf CaptionClick

        lblInfoParameters = New clsLabel2
        lblInfoParameters.Name = "lblInfoParameters"
        ' Two-line placeholder, replaced by F_INFO in FormReload.
        lblInfoParameters.Text = "k 1" & vbCrLf & "k 2"
        lblInfoParameters.BackColor = clrParametryTlo
        lblInfoParameters.Font = Font3
        lblInfoParameters.TextAlign = clsLabel2.TextAlignType.TopLeft
        lblInfoParameters.Size = New Size(475, 69)
        lblInfoParameters.Location = New Point(144, 296)

        lblInfoParameters.BringToFront()
        Me.Controls.Add(lblInfoParameters)
        AddHandler lblInfoParameters.MouseDown, AddressOf ClickBeep
        AddHandler lblInfoParameters.MouseUp, AddressOf EditValue

        '----------------------------------------------------
        '---TŁO
        '----------------------------------------------------
        TloFormy = New PictureBox
        TloFormy.Name = "TloFormy"
        TloFormy.Location = New Point(0, 0)
        TloFormy.Size = New Size(640, 430)
        TloFormy.Image = clsResources.getBitmap("frm_Paliwa_bg")
        ' Added last, so both full-size pictures sit behind every earlier control.
        Me.Controls.Add(TloFormy)

        TloFormyEdit = New PictureBox
        TloFormyEdit.Name = "TloFormy"
        TloFormyEdit.Location = New Point(0, 0)
        TloFormyEdit.Size = New Size(640, 430)
        TloFormyEdit.Image = clsResources.getBitmap("frm_Paliwa_bg")
        ' Hidden at start; FormReload switches between the two backgrounds.
        TloFormyEdit.Visible = False
        Me.Controls.Add(TloFormyEdit)

    End Sub

    ''' <summary>
    ''' Shared MouseDown handler: beeps for a left-button press and ignores other buttons.
    ''' </summary>
    Private Sub ClickBeep(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            BeepShort()
        End If
    End Sub

    ''' <summary>
    ''' Maps the tapped caption's control Name to its help text and shows it in lblInfo; any other
    ''' name hides the bar.
    ''' </summary>
    Private Sub CaptionClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Dispatch is by Name rather than by reference, so renaming a control in CreateForm needs
        ' the same change here.
        Dim strName As String = CType(sender, Control).Name
        Select Case strName
            Case "arrLabelCaption_0"
                lblInfo.Text = CStr(arrParamInfo(0))
                lblInfo.Visible = True
            Case "arrLabelCaption_1"
                lblInfo.Text = CStr(arrParamInfo(1))
                lblInfo.Visible = True
            Case "arrLabelCaption_2"
                lblInfo.Text = CStr(arrParamInfo(2))
                lblInfo.Visible = True
            Case "arrLabelCaption_3"
                lblInfo.Text = CStr(arrParamInfo(3))
                lblInfo.Visible = True
            Case "arrLabelCaption_4"
                lblInfo.Text = CStr(arrParamInfo(4))
                lblInfo.Visible = True
            Case "arrLabelCaption_5"
                lblInfo.Text = CStr(arrParamInfo(5))
                lblInfo.Visible = True
            Case "arrLabelCaption_6"
                lblInfo.Text = CStr(arrParamInfo(6))
                lblInfo.Visible = True
            Case "arrLabelCaption_7"
                lblInfo.Text = CStr(arrParamInfo(7))
                lblInfo.Visible = True
            Case "arrLabelCaption_8"
                lblInfo.Text = CStr(arrParamInfo(8))
                lblInfo.Visible = True
            Case "lblInfoCaption"
                ' The info caption shares help text 9 with the info field in mFrameClick.
                lblInfo.Text = CStr(arrParamInfo(9))
                lblInfo.Visible = True
            Case "lblFuelNo"
                lblInfo.Text = CStr(arrParamInfo(10))
                lblInfo.Visible = True
            Case Else
                lblInfo.Text = ""
                lblInfo.Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Opens an on-screen keyboard for the tapped field, stores the result in arrDataFuel and
    ''' repaints. Editing is allowed only in edit mode for a fuel whose F_MODE is at least 1;
    ''' otherwise the field's help text is shown through mFrameClick. Changes stay in memory until
    ''' SaveDataFuel writes them.
    ''' </summary>
    Private Sub EditValue(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim strName As String = CType(sender, Control).Name
        Dim colMin As New Collection
        Dim colMax As New Collection

        If Not bolEdit Then
            mFrameClick(sender, e)
            Exit Sub

        ElseIf (Val(arrDataFuel("F_MODE")) < 1) Then 'Narzucone paliwo
            mFrameClick(sender, e)
            Exit Sub
        End If

        ' Limits passed to the numeric keyboard, keyed by column, e.g. F_FUEL_O2_REL accepts 0 to
        ' 21, F_A1 and F_B 0 to 1 and F_HV 0 to 1000.
        colMin.Add(0, "F_CO2_MAX")
        colMax.Add(100, "F_CO2_MAX")

        colMin.Add(0, "F_HV")
        colMax.Add(1000, "F_HV")

        colMin.Add(0, "F_A1")
        colMax.Add(1, "F_A1")

        colMin.Add(0, "F_B")
        colMax.Add(1, "F_B")

        colMin.Add(0, "F_ALPHA")
        colMax.Add(100, "F_ALPHA")

        colMin.Add(0, "F_FUEL_O2_REL")
        colMax.Add(21, "F_FUEL_O2_REL")

        colMin.Add(0, "F_VSS")
        colMax.Add(100, "F_VSS")

        colMin.Add(0, "F_VAIR") 'VAIR
        colMax.Add(100, "F_VAIR") 'VAIR

        colMin.Add(0, "F_TD") 'TD
        colMax.Add(100, "F_TD") 'TD

        Select Case strName
            Case "arrLabelParameters_0", "arrLabelUnit_0"

                ' EditNumber gets the current text, the limits as Single, caption, unit, a format
                ' string, two flags and the help text. The returned number replaces the old entry
                ' under the same key; a Collection entry cannot be changed in place, hence Remove
                ' then Add.
                Dim dblWartosc As NumKbdResult = frmKeybordNum.EditNumber(arrLabelParameters(0).Text, CType(colMin("F_CO2_MAX"), Single), CType(colMax("F_CO2_MAX"), Single), arrLabelCaption(0).MainText, arrLabelUnit(0).Text, "#0.0", True, False, CStr(arrParamInfo.Item(0)))
                arrDataFuel.Remove("F_CO2_MAX")
                arrDataFuel.Add(dblWartosc.number, "F_CO2_MAX")

            Case "arrLabelParameters_1", "arrLabelUnit_1"
                Dim strUnit As String
                ' For a new fuel with no unit yet, the keyboard is given "MJ/kg" as its starting
                ' unit.
                If intFuelId = 0 And arrLabelUnit(1).Text = "" Then
                    strUnit = "MJ/kg"
                Else
                    strUnit = arrLabelUnit(1).Text
                End If

                ' Unlike the other rows, HV passes False as the first Boolean argument; the
                ' returned NumKbdResult also carries the unit chosen on the keyboard.
                Dim dblWartosc As NumKbdResult = frmKeybordNum.EditNumber(arrLabelParameters(1).Text, CType(colMin("F_HV"), Single), CType(colMax("F_HV"), Single), arrLabelCaption(1).MainText, strUnit, "###0.0", False, False, CStr(arrParamInfo.Item(1)))
                arrDataFuel.Remove("F_HV")
                arrDataFuel.Add(dblWartosc.number, "F_HV")
                ' When the keyboard returns a different unit, F_UNIT becomes 23 for "MJ/kg" and 27
                ' for anything else. The baseline unit is set to 255, a code equal to neither, so
                ' CheckFuelParameterChange keeps marking the unit changed, even if the user
                ' switches back, until a save or reload restores the baseline.
                If arrLabelUnit(1).Text <> dblWartosc.unit Then
                    arrDataFuel.Remove("F_UNIT")
                    arrDataFuel.Add(IIf(dblWartosc.unit = "MJ/kg", 23, 27), "F_UNIT")
                    arrDataFuelStart.Remove("F_UNIT")
                    arrDataFuelStart.Add(255, "F_UNIT")
                End If

            Case "arrLabelParameters_2", "arrLabelUnit_2"
                Dim dblWartosc As NumKbdResult = frmKeybordNum.EditNumber(arrLabelParameters(2).Text, CType(colMin("F_A1"), Single), CType(colMax("F_A1"), Single), arrLabelCaption(2).MainText, arrLabelUnit(2).Text, "#0.0000", True, False, CStr(arrParamInfo.Item(2)))
                arrDataFuel.Remove("F_A1")
                arrDataFuel.Add(dblWartosc.number, "F_A1")
            Case "arrLabelParameters_3", "arrLabelUnit_3"
                Dim dblWartosc As NumKbdResult = frmKeybordNum.EditNumber(arrLabelParameters(3).Text, CType(colMin("F_B"), Single), CType(colMax("F_B"), Single), arrLabelCaption(3).MainText, arrLabelUnit(3).Text, "#0.000", True, False, CStr(arrParamInfo.Item(3)))
                arrDataFuel.Remove("F_B")
                arrDataFuel.Add(dblWartosc.number, "F_B")

            Case "arrLabelParameters_4", "arrLabelUnit_4"
                Dim dblWartosc As NumKbdResult = frmKeybordNum.EditNumber(arrLabelParameters(4).Text, CType(colMin("F_ALPHA"), Single), CType(colMax("F_ALPHA"), Single), arrLabelCaption(4).MainText, arrLabelUnit(4).Text, "#0", True, False, CStr(arrParamInfo.Item(4)))
                arrDataFuel.Remove("F_ALPHA")
                arrDataFuel.Add(dblWartosc.number, "F_ALPHA")

            Case "arrLabelParameters_5", "arrLabelUnit_5"
                Dim dblWartosc As NumKbdResult = frmKeybordNum.EditNumber(arrLabelParameters(5).Text, CType(colMin("F_FUEL_O2_REL"), Single), CType(colMax("F_FUEL_O2_REL"), Single), arrLabelCaption(5).MainText, arrLabelUnit(5).Text, "#0", True, False, CStr(arrParamInfo.Item(5)))
                arrDataFuel.Remove("F_FUEL_O2_REL")
                arrDataFuel.Add(dblWartosc.number, "F_FUEL_O2_REL")

            Case "arrLabelParameters_6", "arrLabelUnit_6"
                Dim dblWartosc As NumKbdResult = frmKeybordNum.EditNumber(arrLabelParameters(6).Text, CType(colMin("F_VSS"), Single), CType(colMax("F_VSS"), Single), arrLabelCaption(6).MainText, arrLabelUnit(6).Text, "##0.00", True, False, CStr(arrParamInfo.Item(6)))
                arrDataFuel.Remove("F_VSS")
                arrDataFuel.Add(dblWartosc.number, "F_VSS")

            Case "arrLabelParameters_7", "arrLabelUnit_7"
                Dim dblWartosc As NumKbdResult = frmKeybordNum.EditNumber(arrLabelParameters(7).Text, CType(colMin("F_VAIR"), Single), CType(colMax("F_VAIR"), Single), arrLabelCaption(7).MainText, arrLabelUnit(7).Text, "##0.00", True, False, CStr(arrParamInfo.Item(7)))
                arrDataFuel.Remove("F_VAIR")
                arrDataFuel.Add(dblWartosc.number, "F_VAIR")

            Case "arrLabelParameters_8", "arrLabelUnit_8"
                Dim dblWartosc As NumKbdResult = frmKeybordNum.EditNumber(arrLabelParameters(8).Text, CType(colMin("F_TD"), Single), CType(colMax("F_TD"), Single), arrLabelCaption(8).MainText, arrLabelUnit(8).Text, "##0.0", True, False, CStr(arrParamInfo.Item(8)))
                arrDataFuel.Remove("F_TD")
                arrDataFuel.Add(dblWartosc.number, "F_TD")

            Case "lblInfoParameters"
                ' Shows the field's prompt in the status bar while the text keyboard is open;
                ' FormReload resets it at the end.
                GlobalVariables.StatusBar.Text = CStr(GlobalVariables.arrLang("frmFuelParam_001"))
                Dim stringNew As String = frmKeybord.editString(lblInfoParameters.Text, False, False, "").ToString
                arrDataFuel.Remove("F_INFO")
                arrDataFuel.Add(stringNew, "F_INFO")

            Case "lblFuelName"
                GlobalVariables.StatusBar.Text = CStr(GlobalVariables.arrLang("frmFuelParam_033"))
                Dim stringNew As String = frmKeybord.editString(lblFuelName.Text, False, False, "").ToString
                ' Stored as typed; SaveDataFuel trims it and doubles its quotes when saving.
                arrDataFuel.Remove("F_NAME")
                arrDataFuel.Add(stringNew, "F_NAME")
        End Select

        ' Runs after every branch and reruns the change check; for a name matching no case nothing
        ' is stored, but the form is still refreshed.
        FormReload()
    End Sub

    ''' <summary>
    ''' Read-only counterpart of EditValue: maps the tapped value, unit, name or info field to its
    ''' help text, and hides the bar for any other name.
    ''' </summary>
    Private Sub mFrameClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim strName As String = CType(sender, Control).Name
        Select Case strName
            Case "arrLabelParameters_0", "arrLabelUnit_0"
                lblInfo.Text = CStr(arrParamInfo(0))
                lblInfo.Visible = True
            Case "arrLabelParameters_1", "arrLabelUnit_1"
                lblInfo.Text = CStr(arrParamInfo(1))
                lblInfo.Visible = True
            Case "arrLabelParameters_2", "arrLabelUnit_2"
                lblInfo.Text = CStr(arrParamInfo(2))
                lblInfo.Visible = True
            Case "arrLabelParameters_3", "arrLabelUnit_3"
                lblInfo.Text = CStr(arrParamInfo(3))
                lblInfo.Visible = True
            Case "arrLabelParameters_4", "arrLabelUnit_4"
                lblInfo.Text = CStr(arrParamInfo(4))
                lblInfo.Visible = True
            Case "arrLabelParameters_5", "arrLabelUnit_5"
                lblInfo.Text = CStr(arrParamInfo(5))
                lblInfo.Visible = True
            Case "arrLabelParameters_6", "arrLabelUnit_6"
                lblInfo.Text = CStr(arrParamInfo(6))
                lblInfo.Visible = True
            Case "arrLabelParameters_7", "arrLabelUnit_7"
                lblInfo.Text = CStr(arrParamInfo(7))
                lblInfo.Visible = True
            Case "arrLabelParameters_8", "arrLabelUnit_8"
                lblInfo.Text = CStr(arrParamInfo(8))
                lblInfo.Visible = True
            Case "lblFuelName"
                ' The fuel name is the only field that shows help text 11.
                lblInfo.Text = CStr(arrParamInfo(11))
                lblInfo.Visible = True
            Case "lblInfoParameters", "lblInfoCaption"
                lblInfo.Text = CStr(arrParamInfo(9))
                lblInfo.Visible = True
            Case Else
                lblInfo.Text = ""
                lblInfo.Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Snapshot button handler; it passes "device", where the Print Screen key passes "pendrive".
    ''' </summary>
    Private Sub SnapShotMe(ByVal sender As Object, ByVal e As System.EventArgs)
        SnapShot("device", Nothing)
    End Sub

    ''' <summary>
    ''' Hides the base ShowDialog so the caller can choose edit mode. The flag must be set before
    ''' FormShow, because loading and painting read it, though a new fuel (intFuelId 0) is switched
    ''' to edit mode during loading anyway. MyBase.ShowDialog then blocks until FormClose calls
    ''' Close.
    ''' </summary>
    Public Overloads Sub ShowDialog(Optional ByVal bolEditFuel As Boolean = False)
        bolEdit = bolEditFuel
        GlobalVariables.StatusBar.Text = CStr(GlobalVariables.arrLang("frmFuelParam_002"))
        FormShow()

        GlobalVariables.StatusBar.HideQuickMenuIco()
        ' Set just before showing so the dialog stays above other windows while it is open.
        Me.TopMost = True
        MyBase.ShowDialog()
    End Sub

    ''' <summary>
    ''' Close this dialog
    ''' </summary>
    Public Sub FormClose(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Closes the form, first asking about unsaved changes when bolChange is set. Yes saves and
        ' closes only if SaveDataFuel returns True, otherwise it shows an error and stays open; No
        ' closes without saving; Cancel stays open.
        If bolChange Then
            Dim resulta As New mDecisionWindow(cDecisionWindow.YES_NO_CANCEL, cDecisionIco.EXCLAMATION, CStr(GlobalVariables.arrLang("frmFuelParam_002")), CStr(GlobalVariables.arrLang("frmUserPar_025")), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            resulta.ShowDialog()
            resulta.Dispose()

            ' The decision window reports the choice through GlobalVariables.YesNoCancel, which is
            ' read after the window has closed and been disposed.
            Select Case GlobalVariables.YesNoCancel
                Case Constans.Answer.YES 'jeżeli tak
                    Dim blZapis As Boolean = SaveDataFuel()
                    If Not blZapis Then
                        resulta = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, CStr(GlobalVariables.arrLang("frmFuelParam_002")), CStr(GlobalVariables.arrLang("frmUserPar_026")), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                        resulta.ShowDialog()
                        resulta.Dispose()
                        Exit Sub
                    End If
                ' No falls through to the close below, dropping the in-memory edits.
                Case Constans.Answer.NO
                Case Constans.Answer.CANCEL
                    Exit Sub
            End Select
        End If

        ' Clears the status bar text this form set before closing.
        GlobalVariables.StatusBar.Text = ""
        Close()
    End Sub

    ''' <summary>
    ''' With KeyPreview on, the Print Screen key pressed anywhere on the form takes a snapshot with
    ''' the "pendrive" target.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Snapshot
                SnapShot("pendrive", Nothing)
        End Select
    End Sub
End Class
