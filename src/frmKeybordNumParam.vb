' Implements a modal numeric keypad dialog with a small four-operation calculator, range and
' format checking, and optional unit switching. The shared EditNumber function prepares the one
' shared form instance (value, format, limits, unit list, comment), shows it modally, then builds
' its result from x1, the current unit and OkClicked. Inside the dialog, digit keys extend the
' display text and the operands x1/x2, operator keys keep a pending operator in func and evaluate
' through MakeOperation, and most changes to x1 go through CheckRange, which updates the error
' label via setError. OK and Cancel both evaluate any pending operation before closing.
Imports System.Windows.Forms
Partial Public Class frmKeybordNum

    ''' <summary>
    ''' Key grid layout in pixels: row 1 starts at y=102 and each row or column is 52 apart,
    ''' matching the 52x52 key size.
    ''' </summary>
    Private Const RowsStart As Integer = 102
    Private Const RowsDistance As Integer = 52
    Private Const ColsDistance As Integer = 52

    ''' <summary>
    ''' Key captions per row; GenKeysRows decides from each caption whether the key types a digit or
    ''' runs a function.
    ''' </summary>
    Private _keys_r1() As String = {"C", "<-", "+/-", "+"}
    Private _keys_r2() As String = {"7", "8", "9", "-"}
    Private _keys_r3() As String = {"4", "5", "6", "*"}
    Private _keys_r4() As String = {"1", "2", "3", "/"}
    Private _keys_r5() As String = {"0", "."}

    Private _btnFont As Font
    Private _okClick As Boolean

    Friend _firstClick As Boolean ' TRUE when the number is inserted the first number after formulation a new number

    ''' <summary>
    ''' First operand, which also holds each evaluated result and the value returned by EditNumber.
    ''' </summary>
    Friend x1 As Single
    ''' <summary>
    ''' Second operand, parsed from the text after the pending operator.
    ''' </summary>
    Private x2 As Single

    Private _min As Single
    Private _max As Single

    Private _minDef As Single
    Private _maxDef As Single

    ''' <summary>
    ''' Pending operator with surrounding spaces, such as " + "; empty when only x1 is being typed.
    ''' </summary>
    Private func As String
    ''' <summary>
    ''' Last evaluated operator, reused when "=" is pressed with nothing pending.
    ''' </summary>
    Private lastFunc As String

    Private _format As String

    Friend _precision As Integer
    Friend _digits As Integer
    Private _unit As Unit
    Private _baseUnitindex As Integer

    ''' <summary>
    ''' Set by CheckRange and CheckFormat when the current value fails; Cancel_Click skips its save
    ''' prompt while it is True.
    ''' </summary>
    Private bolFormatRangeError As Boolean

    ''' <summary>
    ''' Value at dialog start; Cancel_Click compares x1 with it to decide whether to ask about
    ''' saving.
    ''' </summary>
    Friend OldNumber As Single

    ''' <summary>
    ''' Comment text that setError puts back on the error label once an error clears.
    ''' </summary>
    Public LastComment As String

    Private BG_kbn_key_small_n, BG_kbn_key_small_a, BG_kbn_key_smallSpec_n, BG_kbn_key_smallSpec_a As Image

    Public Shared Function EditNumber(ByVal number As String, Optional ByVal min As Single = 0, Optional ByVal max As Single = 10000, Optional ByVal name As String = "Value edit:", Optional ByVal unit As String = "", Optional ByVal format As String = "", Optional ByVal returnDefUnit As Boolean = False, Optional ByVal blockUnit As Boolean = False, Optional ByVal comment As String = "") As NumKbdResult
        Dim res As NumKbdResult
        Try
            ' The form is a shared instance, so the previous calculation is cleared before new
            ' data is loaded.
            GlobalVariables.numKeybord.ResetCalc()
            GlobalVariables.numKeybord.x1 = Val(number)
            GlobalVariables.numKeybord.OldNumber = GlobalVariables.numKeybord.x1
            GlobalVariables.numKeybord.labDisplay.Text = GlobalVariables.numKeybord.x1.ToString
            ' Format is set before Minimum and Maximum because their setters format the limit
            ' labels with _format, and because the unit loop below reads the _precision this
            ' setter computes.
            GlobalVariables.numKeybord.Format = format
            GlobalVariables.numKeybord.Minimum = min
            GlobalVariables.numKeybord.Maximum = max
            GlobalVariables.numKeybord.labVariable.Text = name
            GlobalVariables.numKeybord.cbUnits.Enabled = Not blockUnit
            GlobalVariables.numKeybord.labError.Text = textPart(comment, FontFromLogFont(Font_14px_bold), 364)
            GlobalVariables.numKeybord.LastComment = comment
            ' Check unit
            If unit Is Nothing Then unit = ""
            If Not unit.Equals("") Then
                ' Looks up the base unit of the named unit, then loads every unit sharing that
                ' base so the combo only offers convertible units.
                Dim rec As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.Unit, "U_BASE_UNIT", "U_NAME='" & unit.Replace("'", "''") & "'", "")
                Try
                    If rec IsNot Nothing AndAlso rec.Count > 0 Then
                        Dim recs() As Collection = clsDataBase.mGetRecords(clsDataBase.TableName.Unit, "*", "U_BASE_UNIT='" & rec(1) & "'", "")
                        GlobalVariables.numKeybord.cbUnits.Items.Clear()
                        For i As Integer = 0 To recs.Length - 1
                            Dim u As New Unit
                            u.Name = recs(i)("U_NAME")
                            u.BaseUnit = recs(i)("U_BASE_UNIT")
                            u.Tilt = recs(i)("U_TILT")
                            u.Shift = recs(i)("U_SHIFT")
                            u.DP = Integer.MinValue
                            u.PhotonCode = recs(i)("U_PHOTON_CODE")
                            ' The entry whose name matches the requested unit becomes the current
                            ' unit, and its list index is kept in BaseUnit so it can be selected
                            ' now and reselected on return.
                            If u.Name.Equals(unit) Then
                                If Not format.Equals("") Then
                                    u.DP = GlobalVariables.numKeybord._precision
                                End If
                                GlobalVariables.numKeybord.Unit = u
                                GlobalVariables.numKeybord.BaseUnit = i
                            End If
                            GlobalVariables.numKeybord.cbUnits.Items.Add(u)
                        Next
                        ' Setting the index fires cbUnits_SelectedValueChanged, which exits at
                        ' once because the selected item is the Unit just assigned.
                        GlobalVariables.numKeybord.cbUnits.SelectedIndex = GlobalVariables.numKeybord.BaseUnit
                    Else
                        GlobalVariables.numKeybord.cbUnits.Items.Clear()
                        ' Without database records the combo stays empty and the unit comes from
                        ' getUnit alone.
                        GlobalVariables.numKeybord.Unit = getUnit(unit)
                    End If
                Catch ex As NullReferenceException
                    GlobalVariables.numKeybord.cbUnits.Items.Clear()
                End Try
                ' Limits are clamped against the original arguments. For example, with PhotonCode
                ' 1, min=-5 and max=50, Minimum becomes 0 and Maximum stays 50, while max=150
                ' would become 100.
                If GlobalVariables.numKeybord.Unit.PhotonCode = 0 Then
                    ' Concentration
                    If min < 0 Or min > 1000000 Then
                        GlobalVariables.numKeybord.Minimum = 0
                    End If
                    If max < min Or max > 1000000 Then
                        GlobalVariables.numKeybord.Maximum = 1000000
                    End If
                ElseIf GlobalVariables.numKeybord.Unit.PhotonCode = 1 Then
                    ' percentage
                    If min < 0 Or min > 100 Then
                        GlobalVariables.numKeybord.Minimum = 0
                    End If
                    If max < min Or max > 100 Then
                        GlobalVariables.numKeybord.Maximum = 100
                    End If
                End If

            Else
                ' Without a unit the unit list is cleared and disabled, so no conversion can
                ' happen.
                GlobalVariables.numKeybord.cbUnits.Items.Clear()
                GlobalVariables.numKeybord.Unit = getUnit(unit)
                GlobalVariables.numKeybord.cbUnits.Enabled = False
            End If

            ' Default result fields; they are overwritten below on both the OK and the cancel
            ' path.
            res.number = number.Trim
            res.unit = unit

            GlobalVariables.numKeybord._firstClick = True
        Catch ex As Exception
            Debug.WriteLine("frmKeybord [EditNumber]: " & ex.Message & vbCrLf & ex.StackTrace)
        End Try
        Try
            GlobalVariables.numKeybord.ShowDialog()

        Catch ex As Exception
            Debug.WriteLine("frmKeybord: " & ex.Message)
        End Try

        If GlobalVariables.numKeybord.OkClicked Then
            ' Selecting the original unit again fires the unit change handler, which converts x1
            ' back; the result is then formatted with the caller's format instead of the switched
            ' unit's format.
            If returnDefUnit And GlobalVariables.numKeybord.cbUnits.Items.Count > 0 Then
                GlobalVariables.numKeybord.cbUnits.SelectedIndex = GlobalVariables.numKeybord.BaseUnit
                res.number = GlobalVariables.numKeybord.x1.ToString(format)
            Else
                res.number = GlobalVariables.numKeybord.x1.ToString(GlobalVariables.numKeybord.Format)
            End If
            res.unit = GlobalVariables.numKeybord.Unit.Name
            res.canceled = False
        Else
            res.number = number
            res.unit = unit
            res.canceled = True
        End If

        Return res
    End Function

    Public Sub New()
        BG_kbn_key_small_n = clsResources.getBitmap("frm_NumKbd_key_small_Up")
        BG_kbn_key_small_a = clsResources.getBitmap("frm_NumKbd_key_small_Down")
        BG_kbn_key_smallSpec_n = clsResources.getBitmap("frm_NumKbd_key_smallSpec_Up")
        BG_kbn_key_smallSpec_a = clsResources.getBitmap("frm_NumKbd_key_smallSpec_Down")

        _btnFont = FontFromLogFont(Font_18px_normal)

        ' Keys are created and added before InitializeComponent.
        GenKeysRows(1, _keys_r1)
        GenKeysRows(2, _keys_r2)
        GenKeysRows(3, _keys_r3)
        GenKeysRows(4, _keys_r4)
        GenKeysRows(5, _keys_r5)

        Dim btnK As New clsButton()
        btnK.Font = _btnFont
        ' OK and Cancel sit in row 6 (y = 102 + 5*52 = 362), each two keys wide.
        btnK.Location = New Point(411, getRowTop(6))
        btnK.Size = New Size(105, 52)
        btnK.IMG_Normal = clsResources.getBitmap("frm_NumKbd_key_OK_Up")
        btnK.IMG_Normal_over = clsResources.getBitmap("frm_NumKbd_key_OK_Down")
        btnK.TextMarginLeft = -2
        btnK.TextMarginTop = -2
        AddHandler btnK.Click, AddressOf OK_Click
        Me.Controls.Add(btnK)

        btnK = New clsButton()
        btnK.Font = _btnFont
        btnK.Location = New Point(516, getRowTop(6))
        btnK.Size = New Size(105, 52)
        btnK.IMG_Normal = clsResources.getBitmap("frm_NumKbd_key_Cancel_Up")
        btnK.IMG_Normal_over = clsResources.getBitmap("frm_NumKbd_key_Cancel_Down")
        btnK.TextMarginLeft = -2
        btnK.TextMarginTop = -2
        AddHandler btnK.Click, AddressOf Cancel_Click
        Me.Controls.Add(btnK)

        Dim btnClean As New clsButton()
        btnClean.Font = _btnFont
        ' Row 5 holds only "0" and "." in the first two columns, so the double-width "=" key fills
        ' columns 3 and 4 and runs through KeyF_Click like the other function keys.
        btnClean.Location = New Point(516, getRowTop(5))
        btnClean.Size = New Size(105, 52)
        btnClean.Text = "="
        btnClean.IMG_Normal = clsResources.getBitmap("frm_NumKbd_key_large_Up")
        btnClean.IMG_Normal_over = clsResources.getBitmap("frm_NumKbd_key_large_Down")
        btnClean.TextMarginLeft = -2
        btnClean.TextMarginTop = -2
        AddHandler btnClean.Click, AddressOf KeyF_Click
        Me.Controls.Add(btnClean)

        InitializeComponent()

        func = ""
        lastFunc = ""
    End Sub

    Public ReadOnly Property OkClicked() As Boolean
        Get
            Return _okClick
        End Get
    End Property

    ''' <summary>
    ''' Parses a .NET numeric format string into _digits (characters before the last ".") and
    ''' _precision (characters after it). For example "##0.00" gives _digits=3, _precision=2 and a
    ''' hint label of "X.XX"; an empty format allows 100 digits and 10 decimals.
    ''' </summary>
    Public Property Format() As String
        Get
            Return _format
        End Get
        Set(ByVal Value As String)
            _format = Value
            Dim tmp As String = Value.Replace("#", "")
            labFormatVal.Text = tmp.Replace("0", "X")
            labDisplay.ForeColor = Color.Black
            If Value.Equals("") Then
                _digits = 100
                _precision = 10
            Else
                Dim p As Integer = Value.LastIndexOf(".")
                If p > -1 Then
                    _precision = Value.Substring(p + 1).Length
                    _digits = p
                Else
                    _digits = Value.Length
                    _precision = 0
                End If
            End If
        End Set
    End Property

    Public Property Minimum() As Single
        Get
            Return _min
        End Get
        Set(ByVal Value As Single)
            _min = Value
            _minDef = Value
            labMinVal.Text = Value.ToString(_format)
        End Set
    End Property
    Public Property Maximum() As Single
        Get
            Return _max
        End Get
        Set(ByVal Value As Single)
            _max = Value
            _maxDef = Value
            labMaxVal.Text = Value.ToString(_format)
        End Set
    End Property


    Friend Property Unit() As Unit
        Get
            Return _unit
        End Get
        Set(value As Unit)
            _unit = value
        End Set
    End Property
    Friend Property BaseUnit() As Integer
        Get
            Return _baseUnitindex
        End Get
        Set(value As Integer)
            _baseUnitindex = value
        End Set
    End Property

#Region "Functions"
    ''' <summary>
    ''' Clears operands, the pending operator and the error display; lastFunc is kept.
    ''' </summary>
    Public Sub ResetCalc()
        x1 = 0
        x2 = 0
        func = ""
        labDisplay.Text = "0"
        setError("")
    End Sub

    ''' <summary>
    ''' Builds one keypad row at x = 411 + 52*column. Asc reads only the first character, so "0"–"9"
    ''' (codes 48–57) and "." become typing keys wired to Key_Click, while "C", "&lt;-", "+/-" and
    ''' the operators use the special images and KeyF_Click.
    ''' </summary>
    Private Sub GenKeysRows(ByVal rowNo As Integer, ByVal keys As String())
        For colNo As Integer = 0 To keys.Length - 1
            Dim btnK As New clsButton()
            btnK.Font = _btnFont
            btnK.Location = New Point(411 + ColsDistance * colNo, getRowTop(rowNo))
            btnK.Size = New Size(52, 52)
            btnK.Name = "kb_btn_small_r3_" & colNo.ToString
            btnK.Text = keys(colNo)
            btnK.TextMarginLeft = -2
            btnK.TextMarginTop = -2
            If (Asc(keys(colNo)) > 47 And Asc(keys(colNo)) < 58) Or keys(colNo).Equals(".") Then
                btnK.IMG_Normal = BG_kbn_key_small_n
                btnK.IMG_Normal_over = BG_kbn_key_small_a
                AddHandler btnK.Click, AddressOf Key_Click
            Else
                If keys(colNo) = "C" Then
                    btnK.ForeColor = Color.Red
                End If

                btnK.IMG_Normal = BG_kbn_key_smallSpec_n
                btnK.IMG_Normal_over = BG_kbn_key_smallSpec_a
                AddHandler btnK.Click, AddressOf KeyF_Click
            End If
            Me.Controls.Add(btnK)
        Next
    End Sub

    ''' <summary>
    ''' Row 1 gives 102, row 6 gives 102 + 5*52 = 362.
    ''' </summary>
    Private Function getRowTop(ByVal rowNo As Integer) As Integer

        Return RowsStart + (rowNo - 1) * RowsDistance
    End Function

#End Region

    ''' <summary>
    ''' Appends the pressed digit or "." to the display and reparses the active operand. Without a
    ''' pending operator the whole display is x1 and is range-checked; otherwise x2 is the text
    ''' after the last occurrence of func, e.g. "12 + 3" with "4" pressed gives x2 = Val("34").
    ''' </summary>
    Private Sub Key_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim key As String = CType(sender, clsButton).Text
            If key = "." And labDisplay.Text.EndsWith(".") Then Exit Sub
            ' A display of "0", or the first key after the dialog opens or an error, starts a new
            ' number instead of appending.
            If labDisplay.Text.Equals("0") Or _firstClick Then labDisplay.Text = "" : _firstClick = False
            If func.Equals("") Then
                If key = "." And labDisplay.Text.IndexOf(".") > -1 Then
                    Exit Sub
                End If
                labDisplay.Text &= key
                x1 = Val(labDisplay.Text)
                CheckRange(x1)
            Else
                ' Start of the second operand: index of the last operator plus its 3-character
                ' length.
                Dim f As Object = labDisplay.Text.LastIndexOf(func) + func.Length
                Dim tmp As String = labDisplay.Text.Substring(CInt(f))
                If key = "." And tmp.IndexOf(".") > -1 Then
                    Exit Sub
                End If
                labDisplay.Text &= key
                x2 = Val(tmp & key)
            End If
        Catch ex As Exception
            ' On any failure the display shows "Error" and the next digit starts a fresh number.
            writeLog("frmKeybordNum.Key_Click() text=" & labDisplay.Text & ";" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            func = ""
            labDisplay.Text = "Error"
            _firstClick = True
        End Try
    End Sub

    ''' <summary>
    ''' Handles clear, backspace, sign change, the four operators and "=". Any function key ends
    ''' first-click mode, so later digits append to the display.
    ''' </summary>
    Private Sub KeyF_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim key As String = CType(sender, clsButton).Text
            _firstClick = False
            Select Case key
                Case "C"
                    ResetCalc()
                Case "<-"
                    If func.Equals("") Then
                        ' Without an operator the last character is dropped and x1 reparsed; the
                        ' empty display is reset to "0" after the Select.
                        labDisplay.Text = labDisplay.Text.Remove(labDisplay.Text.Length - 1, 1)
                        x1 = Val(labDisplay.Text)
                        CheckRange(x1)
                    Else
                        ' The display holds "x1 op x2" with a 3-character operator. If a digit
                        ' follows the operator (e.g. "12 + 34": index 2 < 7-3), one digit is
                        ' dropped and x2 reparsed; otherwise (e.g. "12 + ") the operator itself is
                        ' removed and x1 becomes the only operand again.
                        Dim f As Object = labDisplay.Text.LastIndexOf(func)
                        If f < labDisplay.Text.Length - 3 Then
                            labDisplay.Text = labDisplay.Text.Remove(labDisplay.Text.Length - 1, 1)
                            x2 = Val(labDisplay.Text.Substring(f + 3))

                            ' onlyCheck=True only evaluates; display, x1 and func stay unchanged.
                            MakeOperation(True)
                        Else
                            labDisplay.Text = labDisplay.Text.Remove(labDisplay.Text.Length - 3, 3)
                            x2 = 0
                            func = ""
                            CheckRange(x1)
                        End If
                    End If
                    If labDisplay.Text.Equals("") Then labDisplay.Text = "0"
                Case "+/-"
                    If func.Equals("") Then
                        ' Negates the operand being typed and redraws the display from the numeric
                        ' values.
                        x1 *= -1
                        labDisplay.Text = x1.ToString
                        CheckRange(x1)
                    Else
                        x2 *= -1
                        labDisplay.Text = x1.ToString & func & x2.ToString
                    End If
                Case "+"
                    ' If no operator is pending, or one was just typed (display ends with a
                    ' space), the operator is set or replaced. Otherwise the pending operation is
                    ' evaluated first, so "2 + 3" then "*" shows "5 * ".
                    If func.Equals("") Or labDisplay.Text.EndsWith(" ") Then
                        labDisplay.Text = x1.ToString & " + "
                        func = " + "
                    Else
                        If MakeOperation() Then labDisplay.Text &= " + " : func = " + "
                    End If
                Case "-"
                    If func.Equals("") Or labDisplay.Text.EndsWith(" ") Then
                        labDisplay.Text = x1.ToString & " - "
                        func = " - "
                    Else
                        If MakeOperation() Then labDisplay.Text &= " - " : func = " - "
                    End If

                Case "*"
                    If func.Equals("") Or labDisplay.Text.EndsWith(" ") Then
                        labDisplay.Text = x1.ToString & " * "
                        func = " * "
                    Else
                        If MakeOperation() Then labDisplay.Text &= " * " : func = " * "
                    End If
                Case "/"
                    If func.Equals("") Or labDisplay.Text.EndsWith(" ") Then
                        labDisplay.Text = x1.ToString & " / "
                        func = " / "
                    Else
                        If MakeOperation() Then labDisplay.Text &= " / " : func = " / "
                    End If
                ' With nothing pending, MakeOperation repeats lastFunc with the kept x2: "2 + 3 ="
                ' shows 5, and pressing "=" again shows 8.
                Case "="
                    MakeOperation()
            End Select
        Catch ex As Exception
            writeLog("frmKeybordNum.KeyF_Click(): text=" & labDisplay.Text & ";" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            func = ""
            labDisplay.Text = "Error"
            _firstClick = True
        End Try
    End Sub

    ''' <summary>
    ''' Rounds x1 to the current format by formatting it and parsing the text back, then rechecks
    ''' it; with no format it does nothing.
    ''' </summary>
    Private Sub Format_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If _format.Equals("") Then Exit Sub
        If Not func.Equals("") Then MakeOperation()
        labDisplay.Text = x1.ToString(_format)
        x1 = Val(labDisplay.Text)
        CheckRange(x1)
    End Sub

    ''' <summary>
    ''' Evaluates x1 func x2 (or lastFunc when func is empty) into x. Division by zero leaves x
    ''' equal to x1. Unless onlyCheck, the result becomes x1, is shown and range-checked, and the
    ''' operator is kept as lastFunc. Returns False only when an exception occurs.
    ''' </summary>
    Private Function MakeOperation(Optional ByVal onlyCheck = False) As Boolean
        Dim fun As String
        Dim x As Single = x1 ' (Old value)

        Try
            If func.Equals("") Then
                fun = lastFunc
            Else
                fun = func
            End If
            Select Case fun
                Case " + "
                    x = x1 + x2
                Case " - "
                    x = x1 - x2
                Case " * "
                    x = x1 * x2
                Case " / "
                    If x2 <> 0 Then 'Protector di acquisizione di x2 nulla
                        x = x1 / x2
                    End If
            End Select
            If Not onlyCheck Then

                func = ""
                x1 = x
                labDisplay.Text = x.ToString()
                lastFunc = fun
                CheckRange(x)
            End If
            Return True
        Catch ex As Exception
            writeLog("frmKeybordNum.MakeOperation(): text=" & labDisplay.Text & ";" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            func = ""
            lastFunc = ""
            _firstClick = True
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Checks the minimum, then the maximum, then the format, showing the message for the first
    ''' rule that fails; the message text is looked up in arrLang by key.
    ''' </summary>
    Private Function CheckRange(ByVal val As Single) As Boolean
        Try
            If val < _min Then
                setError(CStr(arrLang.Item("frmKbdNum_006")))
                bolFormatRangeError = True
                Return False
            ElseIf val > _max Then
                setError(CStr(arrLang.Item("frmKbdNum_001")))
                bolFormatRangeError = True
                Return False
            Else
                If Not CheckFormat(val) Then bolFormatRangeError = True : Return False
                setError("")
                bolFormatRangeError = False
                Return True
            End If
        Catch ex As Exception
            writeLog("frmKeybordNum.CheckRange():" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks the value's text (sign removed) against _digits and _precision. With "##0.00" (3
    ''' digits, 2 decimals), 1234.5 fails because four digits come before the point, and 12.345
    ''' fails on three decimals; with precision 0 any decimal point fails.
    ''' </summary>
    Private Function CheckFormat(ByVal val As Single) As Boolean
        Try
            If Format = "" Then
                setError("")
                bolFormatRangeError = False
                Return True
            End If
            Dim tmp As String = val.ToString
            tmp = tmp.Replace("-", "")
            Dim p As Object = tmp.LastIndexOf(".")
            If _precision = 0 And p > -1 Then
                setError(CStr(arrLang.Item("frmKbdNum_002")))
                bolFormatRangeError = True
                Return False
            End If
            If _precision > 0 And p = -1 And tmp.Length > _digits Then
                setError(CStr(arrLang.Item("frmKbdNum_002")))
                bolFormatRangeError = True
                Return False
            End If
            If _precision > 0 And p > -1 AndAlso (tmp.Substring(0, p).Length > _digits Or tmp.Substring(p + 1).Length > _precision) Then
                setError(CStr(arrLang.Item("frmKbdNum_002")))
                bolFormatRangeError = True
                Return False
            End If
            setError("")
            bolFormatRangeError = False
            Return True
        Catch ex As Exception
            writeLog("frmKeybordNum.CheckFormat():" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            Return False
        End Try
    End Function

#Region " Events "
    ''' <summary>
    ''' Cancel evaluates any pending operation, then, if the value differs from OldNumber and passes
    ''' the checks, asks whether to keep it. YES closes as if OK was pressed, NO discards, and
    ''' CANCEL keeps the dialog open.
    ''' </summary>
    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        _okClick = False
        If Not func.Equals("") Then MakeOperation()
        If Not (OldNumber = x1) And Not bolFormatRangeError Then
            Dim dw As New mDecisionWindow(cDecisionWindow.YES_NO_CANCEL,
                                          cDecisionIco.EXCLAMATION,
                                          "Keyboard", CStr(arrLang.Item("frmUserPar_025")),
                                          False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            dw.ShowDialog()
            dw.Dispose()
            ' The answer is read from YesNoCancel after the decision window has closed.
            Select Case YesNoCancel
                Case Answer.YES
                    _okClick = True
                Case Answer.NO
                    _okClick = False
                Case Answer.CANCEL
                    Exit Sub
            End Select
        End If


        Me.Close()
    End Sub

    ''' <summary>
    ''' An out-of-range or badly formatted value keeps the dialog open with the error shown.
    ''' </summary>
    Private Sub OK_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not func.Equals("") Then MakeOperation()
        If Not CheckRange(x1) Then Exit Sub

        _okClick = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Converts x1, x2 (only when non-zero) and the working limits from the current unit to the
    ''' selected one, takes the new unit's format, and rounds everything to its precision. _unit is
    ''' updated only at the end because ChangeUnit still needs the old unit as source.
    ''' </summary>
    Private Sub cbUnits_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbUnits.SelectedIndexChanged
        ' Exits when the selected item equals the current unit, such as when EditNumber selects
        ' the unit it just assigned.
        If Unit.Equals(CType(cbUnits.SelectedItem, Unit)) Then Exit Sub
        Dim u As Unit = CType(cbUnits.SelectedItem, Unit)

        If Not func.Equals("") Then MakeOperation()

        x1 = ChangeUnit(x1, Me.Unit, u, False)
        If Not x2 = 0 Then
            x2 = ChangeUnit(x2, Me.Unit, u, True)
        End If
        ' Limits are written to _min/_max directly, so the labels are set below by hand rather
        ' than through the Minimum/Maximum setters.
        _min = ChangeUnit(_min, Me.Unit, u, False)
        _max = ChangeUnit(_max, Me.Unit, u, False)
        Me.Format = u.Format
        x1 = Math.Round(x1, _precision)
        x2 = Math.Round(x2, _precision)
        _min = Math.Round(_min, _precision)
        _max = Math.Round(_max, _precision)

        labDisplay.Text = x1.ToString
        labMinVal.Text = _min.ToString
        labMaxVal.Text = _max.ToString
        CheckRange(x1)
        _unit = u
    End Sub

    ''' <summary>
    ''' A non-empty message turns the display and error label red. If LastComment is empty, the
    ''' label's current text is saved first so it can be restored. An empty message turns them black
    ''' and puts back LastComment, passing it to textPart with the same font and width argument as
    ''' EditNumber.
    ''' </summary>
    Private Sub setError(ByVal msg As String)
        If Not msg.Equals("") Then
            If LastComment.Equals("") Then LastComment = labError.Text
            labDisplay.ForeColor = Color.Red
            labError.ForeColor = Color.Red
            labError.Text = textPart(msg, FontFromLogFont(Font_14px_bold), 364)
        Else
            labDisplay.ForeColor = Color.Black
            labError.ForeColor = Color.Black
            labError.Text = textPart(LastComment, FontFromLogFont(Font_14px_bold), 364)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Runs on KeyUp; releasing PrintScreen calls modMain.SnapShot.
    ''' </summary>
    Private Sub MainForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Select Case e.KeyCode
            Case Windows.Forms.Keys.PrintScreen
                modMain.SnapShot("pendrive", Nothing)

        End Select
    End Sub

End Class
