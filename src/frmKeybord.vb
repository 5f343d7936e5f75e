Imports System.Windows.Forms

''' <summary>
''' The on-screen text keyboard, the counterpart of frmKeybordNum: one form kept in
''' GlobalVariables.txtKeybord and opened through editString. Keys use the number keyboard's skin.
''' </summary>
Public Class frmKeybord
    Inherits System.Windows.Forms.Form

    Private Const RowsStart As Integer = 118
    Private Const RowsDistance As Integer = 52
    Private Const ColsStart As Integer = 8
    Private Const ColsDistance As Integer = 52
    Private Const DisplayLines As Integer = 2

    Private _keys_r1() As String = {"1", "2", "3", "4", "5", "6", "7", "8", "9", "0", "-", "<-"}
    Private _keys_r2() As String = {"q", "w", "e", "r", "t", "y", "u", "i", "o", "p", "(", ")"}
    Private _keys_r3() As String = {"a", "s", "d", "f", "g", "h", "j", "k", "l", "@", "/", ":"}
    Private _keys_r4() As String = {"z", "x", "c", "v", "b", "n", "m", ",", ".", "_", "+", ";"}
    Private _keys_r5() As String = {"Aa", "!", "?", "&", "=", "%", "#", "*", "$", "[", "]", "C"}

    Private _btnFont As Font
    Private _okClick As Boolean
    Private _text As String
    Private _oldText As String
    Private _password As Boolean

    Private BG_kbn_key_small_n, BG_kbn_key_small_a, BG_kbn_key_smallSpec_n, BG_kbn_key_smallSpec_a As Image

    Private labVariable As clsLabel2
    Private labDisplay As clsLabel2
    Private btnShift As clsButton
    Private btnEnter As clsButton

    ''' <summary>
    ''' Edits a text and returns it; Cancel returns the text as it came. A password is shown as
    ''' stars; a single-line text gets no Enter key; name is shown above the text.
    ''' </summary>
    Public Shared Function editString(ByVal text As String, Optional ByVal password As Boolean = False, Optional ByVal singleLine As Boolean = False, Optional ByVal name As String = "") As String
        If GlobalVariables.txtKeybord Is Nothing Then GlobalVariables.txtKeybord = New frmKeybord
        With GlobalVariables.txtKeybord
            ._text = text & ""
            ._oldText = ._text
            ._password = password
            ._okClick = False
            .btnEnter.Disabled = singleLine
            .labVariable.Text = name
            .ShowText()
            .ShowDialog()
            If ._okClick Then Return ._text
            Return ._oldText
        End With
    End Function

    Public Sub New()
        BG_kbn_key_small_n = clsResources.getBitmap("frm_NumKbd_key_small_Up")
        BG_kbn_key_small_a = clsResources.getBitmap("frm_NumKbd_key_small_Down")
        BG_kbn_key_smallSpec_n = clsResources.getBitmap("frm_NumKbd_key_smallSpec_Up")
        BG_kbn_key_smallSpec_a = clsResources.getBitmap("frm_NumKbd_key_smallSpec_Down")

        _btnFont = FontFromLogFont(Font_18px_normal)

        GenKeysRows(1, _keys_r1)
        GenKeysRows(2, _keys_r2)
        GenKeysRows(3, _keys_r3)
        GenKeysRows(4, _keys_r4)
        GenKeysRows(5, _keys_r5)

        btnEnter = AddLargeKey(0, "Enter", "frm_NumKbd_key_large", AddressOf KeyF_Click)
        AddLargeKey(2, " ", "frm_NumKbd_key_large", AddressOf Key_Click)
        AddLargeKey(8, "", "frm_NumKbd_key_OK", AddressOf OK_Click)
        AddLargeKey(10, "", "frm_NumKbd_key_Cancel", AddressOf Cancel_Click)

        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.labVariable = New clsLabel2
        Me.labDisplay = New clsLabel2
        Me.SuspendLayout()
        '
        'labVariable
        '
        Me.labVariable.BackColor = System.Drawing.Color.FromArgb(228, 238, 240)
        Me.labVariable.Font = FontFromLogFont(Font_24px_bold)
        Me.labVariable.Location = New System.Drawing.Point(ColsStart, 8)
        Me.labVariable.Name = "labVariable"
        Me.labVariable.Size = New System.Drawing.Size(624, 38)
        Me.labVariable.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        '
        'labDisplay
        '
        Me.labDisplay.BackColor = System.Drawing.Color.FromArgb(214, 220, 221)
        Me.labDisplay.Font = FontFromLogFont(Font_24px_normal)
        Me.labDisplay.Location = New System.Drawing.Point(ColsStart, 50)
        Me.labDisplay.Name = "labDisplay"
        Me.labDisplay.Size = New System.Drawing.Size(624, 62)
        Me.labDisplay.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        '
        'frmKeybord
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(640, 430)
        Me.ControlBox = False
        Me.BackColor = System.Drawing.Color.FromArgb(113, 147, 174)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(0, 50)
        Me.Name = "frmKeybord"
        Me.Text = "frmKeybord"
        Me.TopMost = True
        Me.Controls.Add(Me.labDisplay)
        Me.Controls.Add(Me.labVariable)
        Me.ResumeLayout(False)
    End Sub

#Region "Functions"
    Private Sub GenKeysRows(ByVal rowNo As Integer, ByVal keys As String())
        For colNo As Integer = 0 To keys.Length - 1
            Dim btnK As New clsButton()
            btnK.Font = _btnFont
            btnK.Location = New Point(ColsStart + ColsDistance * colNo, getRowTop(rowNo))
            btnK.Size = New Size(52, 52)
            btnK.Name = "kb_btn_small_r" & rowNo.ToString & "_" & colNo.ToString
            btnK.Text = keys(colNo)
            btnK.TextMarginLeft = -2
            btnK.TextMarginTop = -2
            ' Single characters are typed; the longer names are the function keys.
            If keys(colNo).Length = 1 And keys(colNo) <> "C" Then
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
            ' Shift stays down, typing capitals, until it is tapped again.
            If keys(colNo) = "Aa" Then
                btnShift = btnK
                btnShift.Monostable = False
                btnShift.IMG_Active = BG_kbn_key_smallSpec_a
                btnShift.IMG_Active_Over = BG_kbn_key_smallSpec_a
            End If
            Me.Controls.Add(btnK)
        Next
    End Sub

    ''' <summary>A 105-pixel key in row 6 from column colNo, with the skin images named imgName & "_Up"/"_Down".</summary>
    Private Function AddLargeKey(ByVal colNo As Integer, ByVal key As String, ByVal imgName As String, ByVal handler As EventHandler) As clsButton
        Dim btnK As New clsButton()
        btnK.Font = _btnFont
        btnK.Location = New Point(ColsStart + ColsDistance * colNo, getRowTop(6))
        btnK.Size = New Size(105, 52)
        btnK.Name = "kb_btn_large_r6_" & colNo.ToString
        btnK.Text = key
        btnK.IMG_Normal = clsResources.getBitmap(imgName & "_Up")
        btnK.IMG_Normal_over = clsResources.getBitmap(imgName & "_Down")
        btnK.TextMarginLeft = -2
        btnK.TextMarginTop = -2
        AddHandler btnK.Click, handler
        Me.Controls.Add(btnK)
        Return btnK
    End Function

    Private Function getRowTop(ByVal rowNo As Integer) As Integer
        Return RowsStart + (rowNo - 1) * RowsDistance
    End Function

    ''' <summary>Shows the last lines of the text, wrapped to the display; a password as stars.</summary>
    Private Sub ShowText()
        Dim strShown As String = _text
        If _password Then strShown = New String("*"c, _text.Length)
        Dim arrLines() As String = textPart(strShown & "_", labDisplay.Font, labDisplay.Width - 8).Split(New String() {vbCrLf}, StringSplitOptions.None)
        Dim intFirst As Integer = Math.Max(0, arrLines.Length - DisplayLines)
        labDisplay.Text = String.Join(vbCrLf, arrLines, intFirst, arrLines.Length - intFirst)
    End Sub
#End Region

#Region " Events "
    Private Sub Key_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim key As String = CType(sender, clsButton).Text
        If btnShift.Active Then key = key.ToUpper
        _text &= key
        ShowText()
    End Sub

    Private Sub KeyF_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Select Case CType(sender, clsButton).Text
            Case "C"
                _text = ""
            Case "<-"
                If _text.EndsWith(vbCrLf) Then
                    _text = _text.Remove(_text.Length - 2)
                ElseIf _text.Length > 0 Then
                    _text = _text.Remove(_text.Length - 1)
                End If
            Case "Enter"
                _text &= vbCrLf
        End Select
        ShowText()
    End Sub

    ''' <summary>
    ''' As on the number keyboard, a changed text brings a question: YES keeps the edit, NO drops
    ''' it and CANCEL goes back to the keyboard.
    ''' </summary>
    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        _okClick = False
        If Not _text.Equals(_oldText) Then
            Select Case QuestionBoxYNC("Keyboard", CStr(arrLang.Item("frmUserPar_025")))
                Case Answer.YES
                    _okClick = True
                Case Answer.CANCEL
                    Exit Sub
            End Select
        End If
        Me.Close()
    End Sub

    Private Sub OK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        _okClick = True
        Me.Close()
    End Sub

    Private Sub frmKeybord_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.PrintScreen Then modMain.SnapShot("pendrive", Nothing)
    End Sub
#End Region

End Class
