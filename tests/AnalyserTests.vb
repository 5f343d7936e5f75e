Imports System.Diagnostics
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Threading
Imports mPhoton_S
Imports Xunit

''' <summary>
''' The measuring and zeroing orders through clsCom on COM2, with the analyser stand-in on the other
''' end of a pty pair, joined as the start joins them.
''' </summary>
Public Class AnalyserTests
    <Fact>
    Public Sub MeasuringBlockAndZeroingComeThroughCOM2()
        Dim strDir As String = NewDisk()
        Dim strOldDir As String = Environment.CurrentDirectory
        File.WriteAllLines(strDir & "input.txt", {"sensor 1 0 O2_ELCH Procent 1 20.9", "sensor 3 0 CO_ELCH ppm 0 35"})
        Dim socat As Process = Start("socat", "pty,raw,echo=0,link=COM2 pty,raw,echo=0,link=COM2.analyser", strDir)
        Dim analyser As Process = Nothing
        Dim com As clsCom = Nothing
        Try
            WaitFor(Function() File.Exists(strDir & "COM2.analyser"))
            analyser = Start("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Analyser.exe") & " COM2.analyser input.txt orders.log", strDir)
            WaitFor(Function() File.Exists(strDir & "orders.log") AndAlso File.ReadAllText(strDir & "orders.log").Contains("listening"))
            Environment.CurrentDirectory = strDir
            GlobalVariables.mainCPUSettingsOrder = New Byte(19) {}
            GlobalVariables.mainCPUSettings = New Byte(19) {}
            GlobalVariables.Modules = New ModulInfo(11) {}
            GlobalVariables.arrCRCToUpdate = New FlashExclude(11) {}
            GlobalVariables.results = Nothing
            com = New clsCom()
            GetType(GlobalVariables).GetField("pCom", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, com)

            com.IR_Settings()
            WaitFor(Function() GlobalVariables.results IsNot Nothing)
            Assert.Equal(320, GlobalVariables.results.Length)
            ' address, -, code, value + 32768 (LE), decimals + 1, unit; then 0 ends the list
            Assert.Equal(New Byte() {&H10, 0, 1, &HD1, &H80, 2, 1, 0, 0, 0, &H30, 0, 9, 35, &H80, 1, 0, 0, 0, 0, 0},
                         GlobalVariables.results.Skip(20).Take(21).ToArray())

            Assert.True(com.makeZeroing(clsCom.ZeroingCodes.SensorsZeroingBestMethod))
            Assert.Contains("CS3 > 06 40 BF 00 00 < E5", File.ReadAllText(strDir & "orders.log"))
        Finally
            Environment.CurrentDirectory = strOldDir
            If com IsNot Nothing Then
                com.bolStopThreads = True
                com.ClosePort()
                ' The interrupt thread may still wait for a PC104 order that the stopped sending
                ' thread never serves; as background threads they do not hold the runner.
                For Each strField As String In {"sendingThread", "irqThread"}
                    CType(GetType(clsCom).GetField(strField, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(com), Thread).IsBackground = True
                Next
            End If
            For Each p As Process In {analyser, socat}
                If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill()
                If p IsNot Nothing Then p.WaitForExit()
            Next
        End Try
    End Sub

    Private Shared Function Start(ByVal strFile As String, ByVal strArgs As String, ByVal strDir As String) As Process
        Return Process.Start(New ProcessStartInfo(strFile, strArgs) With {.WorkingDirectory = strDir, .UseShellExecute = False})
    End Function

    Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim dtEnd As DateTime = DateTime.Now.AddSeconds(10)
        While Not condition() AndAlso DateTime.Now < dtEnd
            Thread.Sleep(20)
        End While
        Assert.True(condition())
    End Sub
End Class
