Imports System.Linq
Imports mPhoton_S
Imports Xunit

''' <summary>
''' The measuring and zeroing orders through clsCom on COM2, with the analyser stand-in on the other
''' end of a pty pair, in the program as its start sets it going.
''' </summary>
Public Class AnalyserTests
    <Fact>
    Public Sub MeasuringBlockAndZeroingComeThroughCOM2()
        Using p As New RunningProgram("sensor 1 0 O2_ELCH Procent 1 20.9", "sensor 3 0 CO_ELCH ppm 0 35")
            ' Job 1 asks the CPU, jobs 5 and 13 take its reply into the blocks.
            WaitFor(Function() pBuffers.getSize_ValueBuf(BLOCK_NUMBER.CO) > 0)
            Assert.Equal(320, GlobalVariables.results.Length)
            ' address, -, code, value + 32768 (LE), decimals + 1, unit; then 0 ends the list
            Assert.Equal(New Byte() {&H10, 0, 1, &HD1, &H80, 2, 1, 0, 0, 0, &H30, 0, 9, 35, &H80, 1, 0, 0, 0, 0, 0},
                         GlobalVariables.results.Skip(20).Take(21).ToArray())
            Assert.Equal(209, pBuffers.getLastValue(BLOCK_NUMBER.O2))
            Assert.Equal(35, pBuffers.getLastValue(BLOCK_NUMBER.CO))

            Assert.True(pCom.makeZeroing(clsCom.ZeroingCodes.SensorsZeroingBestMethod))
            Assert.Contains("CS3 > 06 40 BF 00 00 < E5", p.Log)
        End Using
    End Sub
End Class
