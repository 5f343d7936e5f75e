Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports mPhoton_S

''' <summary>
''' Screens of the program driven as a finger would: taps on the controls the forms listen to,
''' made on the UI thread while the screens run their own modal loops.
''' </summary>
Public Class ScreenTests

    ''' <summary>What the start does before any screen opens: disk, skin, fonts and texts.</summary>
    Public Sub New()
        NewDisk()
        Directory.CreateDirectory(Constans.strData_Language_Path)
        clsResources.Init()
        clsLang.FontCreate()
        GlobalVariables.arrLang = New Hashtable
        clsLang.Language_LoadActive()
    End Sub

    ''' <summary>A tap: MouseDown, MouseUp and Click, as the control would get them.</summary>
    Private Shared Sub Tap(ctl As Control)
        Dim args As New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)
        For Each strName As String In {"OnMouseDown", "OnMouseUp", "OnClick"}
            GetType(Control).GetMethod(strName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctl, New Object() {args})
        Next
    End Sub

    ''' <summary>Runs act once, on the UI thread, as soon as a form of type T is shown.</summary>
    Private Shared Sub WhenShown(Of T As Form)(act As Action(Of T))
        Dim tim As New Timer With {.Interval = 100}
        AddHandler tim.Tick, Sub()
                                 Dim frm As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                                 If frm Is Nothing Then Return
                                 tim.Stop()
                                 act(frm)
                             End Sub
        tim.Start()
    End Sub

    <Fact>
    Public Sub QuestionBoxReturnsTheClickedAnswerWithItsTextFitted()
        Dim strFile As String = Constans.strData_Language_Path & "slang_xx.lng"
        File.WriteAllText(strFile, "txtLanguage||Test" & vbCrLf)
        GlobalVariables.arrLang("mDecision_110") = String.Join(" ", Enumerable.Repeat("Delete this language file now?", 8))
        Dim arrLines() As String = Nothing
        WhenShown(Of mDecisionWindow)(Sub(dlg)
                                          Dim board As clsLabel2 = dlg.Controls.OfType(Of clsLabel2)().First()
                                          arrLines = board.Text.Split(New String() {vbCrLf}, StringSplitOptions.None)
                                          Tap(dlg.Controls.OfType(Of mGraphicButton)().First(Function(b) b.Code = 90))
                                      End Sub)

        Assert.True(clsLang.Language_DeleteLang("xx"))

        Assert.False(File.Exists(strFile))
        Assert.True(arrLines.Length > 2)
        Using g As Graphics = Graphics.FromImage(New Bitmap(1, 1))
            Dim fnt As Font = modMain.FontFromLogFont(GlobalVariables.Font_24px_bold)
            Assert.All(arrLines, Sub(l) Assert.InRange(g.MeasureString(l, fnt).Width, 1, 351 - 4))
        End Using
    End Sub

    <Fact>
    Public Sub TextKeyboardTypesIntoTheAddressForm()
        GlobalVariables.Clock = New cClock
        GlobalVariables.StatusBar = New clsStatusBar
        Dim frm As New frmAddress
        For Each strKey As String In {"A_REGION", "A_CITY", "A_POSTCODE", "A_STREET", "A_EMAIL", "A_PHONE", "A_FAX", "A_COORDINATES_N", "A_COORDINATES_E"}
            frm.colDataAddress.Add("", strKey)
            frm.colDataAddressStart.Add("", strKey)
        Next
        WhenShown(Of frmAddress)(Sub(f)
                                     Tap(f.Controls("arrLabelParameters 1"))
                                     Tap(f.Controls("btnClose"))
                                 End Sub)
        WhenShown(Of frmKeybord)(Sub(kbd)
                                     For Each strKey As String In {"Aa", "o", "Aa", "s", "l", "o"}
                                         Tap(kbd.Controls.OfType(Of clsButton)().First(Function(b) b.Text = strKey))
                                     Next
                                     Tap(kbd.Controls("kb_btn_large_r6_8"))
                                 End Sub)

        frm.ShowDialog("", "", True)

        Assert.Equal("Oslo", frm.colDataAddress("A_CITY"))
    End Sub

End Class
