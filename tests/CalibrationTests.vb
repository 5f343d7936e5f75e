Imports System.IO
Imports System.Windows.Forms
Imports mPhoton_S
Imports Xunit

''' <summary>
''' Screens opened as their menu bars open them, on the running program's UI thread, and driven
''' by taps; the test thread waits for what they show.
''' </summary>
Public Module Screens
    ''' <summary>Runs show on the UI thread without waiting and returns the screen T once shown.</summary>
    Public Function Open(Of T As Form)(ByVal show As Action) As T
        MainForm.BeginInvoke(New MethodInvoker(Sub() show()))
        Return Shown(Of T)()
    End Function

    Public Function Shown(Of T As Form)() As T
        Dim frm As T = Nothing
        WaitFor(Function()
                    frm = Application.OpenForms.OfType(Of T)().LastOrDefault(Function(f) f.Visible)
                    Return frm IsNot Nothing
                End Function)
        Return frm
    End Function

    ''' <summary>Taps the named control of frm on the UI thread, without waiting for what it opens.</summary>
    Public Sub TapOn(ByVal frm As Form, ByVal strName As String)
        TapOn(frm.Controls.Find(strName, True).First())
    End Sub

    Public Sub TapOn(ByVal ctl As Control)
        ctl.BeginInvoke(New MethodInvoker(Sub() Tap(ctl)))
    End Sub

    ''' <summary>Answers the question box that comes up with Yes.</summary>
    Public Sub AnswerYes()
        Dim dlg As mDecisionWindow = Shown(Of mDecisionWindow)()
        TapOn(dlg.Controls.OfType(Of mGraphicButton)().First(Function(b) b.Code = 90))
        WaitFor(Function() Not dlg.Visible)
    End Sub

    Public Function TextOf(ByVal frm As Form, ByVal strName As String) As String
        Return CStr(frm.Invoke(New Func(Of String)(Function() frm.Controls.Find(strName, True).First().Text)))
    End Function

    ''' <summary>
    ''' Closes every modal screen still open, and stops the quick menu's hiding timer, which would
    ''' otherwise tick into the closed program.
    ''' </summary>
    Public Sub CloseAll()
        MainForm.Invoke(New MethodInvoker(Sub()
                                              For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).Reverse().ToArray()
                                                  f.Close()
                                              Next
                                              QuickMenu.Hide()
                                          End Sub))
        WaitFor(Function() Not Application.OpenForms.Cast(Of Form).Any(Function(x) x.Modal AndAlso x.Visible))
    End Sub
End Module

''' <summary>
''' Calibration and service (issue 13) with the program running against the analyser stand-in.
''' </summary>
Public Class CalibrationTests
    Private Const CO As String = "sensor 3 0 CO_ELCH ppm 0 35"

    <Fact>
    Public Sub ElchemZeroAndSpanAreKeptByTheSensor()
        ' The sensor's present calibration: 50 ppm (+ 32768) at EEPROM page 256 + 2.
        Using p As New RunningProgram(CO, "mem 3 0 258 0x32 0x80")
            Try
                Dim frm As frmCalibrationElchem = Open(Of frmCalibrationElchem)(Sub() Call New frmCalibrationElchem With {.BlockNo = BLOCK_NUMBER.CO}.ShowDialog())
                TapOn(frm, "btnZeroing")
                WaitFor(Function() p.Log.Contains("CS3 > 0A 03 05 00 00 80"))
                TapOn(frm, "btnCalib")
                AnswerYes()
                WaitFor(Function() p.Log.Contains("CS3 > 0A 03 06 00 32 80"))
                ' The sensor now holds the signal of both (35) and the calibration date.
                WaitFor(Function() TextOf(frm, "labSignalZero").Trim() = "35" AndAlso TextOf(frm, "labSignalCalib").Trim() = "35")
                Assert.Equal("50", TextOf(frm, "labPressCalib").Trim())
                Assert.Equal(Date.Today.ToString("dd-MM-yyyy"), TextOf(frm, "labDateCalib"))
            Finally
                CloseAll()
            End Try
        End Using
    End Sub
End Class
