Imports mPhoton_S
Imports Xunit

''' <summary>
''' The measuring job and the continuous mode's zeroing through clsCom on COM2, with the analyser
''' stand-in on the other end of a pty pair, in the program as its start sets it going.
''' </summary>
Public Class AnalyserTests
    <Fact>
    Public Sub MeasuringJobShowsTheValuesAndTheContinuousModeZeroes()
        Using p As New RunningProgram("sensor 1 0 O2_ELCH Procent 1 20.9", "sensor 3 0 CO_ELCH ppm 0 35")
            ' The zeroing 2 s after the warm-up instead of 14 min.
            ZeroingTime = 4
            Zero2Measure = 2
            ' Job 1 asks the CPU, jobs 5 and 13 take its reply into the blocks, job 8 shows them: O2
            ' with the decimal the sensor gives.
            WaitFor(Function() disp11.labValue.Text = "20.9")
            Assert.Equal(35, pBuffers.getLastValue(BLOCK_NUMBER.CO))

            ' After the warm-up the first zeroing takes the best method.
            WaitFor(Function() p.Log.Contains("CS3 > 06 40 BF 00 00 < E5"), 60)
        End Using
    End Sub
End Class
