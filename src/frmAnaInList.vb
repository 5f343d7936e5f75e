Option Explicit On

''' <summary>
''' The eight inputs of the analog-input module with their settings (AnaInSettings of the active
''' operator): the variable each one measures, the signal range taken to the value range, and the
''' value now (blocks 107..114), refreshed every second.
''' </summary>
Public Class frmAnaInList
    Inherits System.Windows.Forms.Form

    Private arrInputs(7) As clsLabel2
    Private arrValues(7) As clsLabel2
    Private WithEvents TimerRead As System.Windows.Forms.Timer

    Public Sub New()
        MyBase.New()
        Me.FormBorderStyle = FormBorderStyle.None
        Me.ClientSize = New Size(640, 430)
        Me.Location = New Point(0, 50)
        Me.BackColor = Color.FromArgb(140, 174, 198)
        Me.KeyPreview = True
        Me.TopMost = True

        Dim btnClose As New mGraphicButton
        btnClose.Name = "btnClose"
        btnClose.Location = New Point(0, 380)
        btnClose.Size = New Size(50, 50)
        btnClose.PlacementType = PlacementType.ONLY_ICO
        btnClose.IcoFilePath = "btn_46x46_cancel"
        AddHandler btnClose.Click, AddressOf FormClose
        Me.Controls.Add(btnClose)

        Dim lblInfo As New clsLabel2
        lblInfo.Size = New Size(640, 50)
        lblInfo.Location = New Point(0, 380)
        lblInfo.BackgroundImg = clsResources.getBitmap("bg_naviBar_1_5")
        Me.Controls.Add(lblInfo)

        Dim rec As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.AnaInSettings, "*", "AI_UID=@uid AND AI_SID=0", "", New Object() {"@uid", ActiveUserID})
        Dim bmpField As Bitmap = clsResources.getBitmap("frmIRInfo_field_620x40")
        For i As Integer = 0 To 7
            arrInputs(i) = New clsLabel2
            arrInputs(i).Name = "arrInputs" & i
            arrInputs(i).Size = New Size(620, 40)
            arrInputs(i).Location = New Point(10, 8 + i * 46)
            arrInputs(i).Font = FontFromLogFont(Font_14px_bold)
            arrInputs(i).TextAlign = clsLabel2.TextAlignType.MiddleLeft
            arrInputs(i).TextMarginLeft = 4
            arrInputs(i).BackgroundImg = bmpField
            arrInputs(i).Text = "#" & (i + 1) & "  ---"
            Me.Controls.Add(arrInputs(i))

            Dim lblRange As New clsLabel2
            lblRange.Size = New Size(250, 30)
            lblRange.Location = New Point(230, 5)
            lblRange.Font = FontFromLogFont(Font_14px_normal)
            lblRange.TextAlign = clsLabel2.TextAlignType.MiddleLeft
            arrInputs(i).Controls.Add(lblRange)

            arrValues(i) = New clsLabel2
            arrValues(i).Size = New Size(130, 30)
            arrValues(i).Location = New Point(485, 5)
            arrValues(i).Font = FontFromLogFont(Font_14px_bold)
            arrValues(i).TextAlign = clsLabel2.TextAlignType.MiddleRight
            arrValues(i).TextMarginRight = 3
            arrInputs(i).Controls.Add(arrValues(i))

            If rec IsNot Nothing Then
                Dim var As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.UserVariables, "*", "UV_ID=@id", "", New Object() {"@id", CInt(rec("AI_VAR_ID_" & i))})
                If var IsNot Nothing Then
                    arrInputs(i).Text = "#" & (i + 1) & "  " & CStr(var("UV_NAME")) & " (" & CStr(var("UV_SHORT_NAME")) & ")"
                    lblRange.Text = CSng(rec("AI_SIGNAL_MIN_" & i)) & " - " & CSng(rec("AI_SIGNAL_MAX_" & i)) & "  =>  " & _
                                    CSng(rec("AI_VALUE_MIN_" & i)) & " - " & CSng(rec("AI_VALUE_MAX_" & i)) & " " & CStr(var("UV_UNIT"))
                End If
            End If
        Next

        StatusBar.Text = arrLang("mMenuStr_150")
        Me.TimerRead = New System.Windows.Forms.Timer
        Me.TimerRead.Interval = 1000
        ReadValues()
        Me.TimerRead.Enabled = True
    End Sub

    ''' <summary>
    ''' The value of each input in its block's unit; "---" for an input without a block or whose
    ''' module does not answer (-32768).
    ''' </summary>
    Private Sub ReadValues()
        For i As Integer = 0 To 7
            Dim block As measurementBlock = pMeasureBlocks(107 + i)
            Dim intValue As Integer
            If block IsNot Nothing Then intValue = pBuffers.getLastValue(107 + i)
            If block Is Nothing OrElse intValue = -32768 Then
                arrValues(i).Text = "---"
            Else
                arrValues(i).Text = (intValue / 10 ^ block.baseUnit.DP).ToString(block.baseUnit.Format) & " " & block.baseUnit.Name
            End If
        Next
    End Sub

    Private Sub TimerRead_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerRead.Tick
        ReadValues()
    End Sub

    Private Sub FormClose(ByVal sender As Object, ByVal e As EventArgs)
        TimerRead.Enabled = False
        StatusBar.Text = ""
        Me.Close()
    End Sub

    Private Sub frmAnaInList_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.PrintScreen Then SnapShot("pendrive", Nothing)
    End Sub
End Class
