''' <summary>
''' Shows and edits the calibration of the measurement channel held in measure block 14 through a
''' small fixed-layout EEPROM area on its module. ReadPressNow runs once from the overloaded
''' ShowDialog and then every second from TimerRead. It shows the live pressure, the live signal and
''' the current calibration block (256 + channel*16). The factory block (512 + channel*16) is reread
''' only while bolRefreshFactory is set. The zeroing, one-point calibration and factory-restore
''' buttons act only when block 14 was found (bolIsPdiff) and TestMode is off. After a success each
''' of them sets bolRefreshFactory, so the next tick reloads the factory block.
''' </summary>
Public Class frmCalibrationPDif
    Private Const PRESS_FORMAT As String = "# ### ##0.0"
    Private Const SIGNAL_FORMAT As String = "# ### ##0"

    Private sngPressNow As Single
    Private sngPressSource As Single
    Private sngPressZero As Single
    Private bolRefreshFactory As Boolean
    Private bolErrorFactory As Boolean
    Private bolIsPdiff As Boolean
    Private uBaseUnit As Unit
    Private intDP As Integer
    Private intCanal As Integer
    Private intModule As Integer

#Region "Language dependents constants"
    Public frmCalibrationPDif_lab1_bg As String = "frm_KalibPdif_lab1bg"
    Public frmCalibrationPDif_lab2_bg As String = "frm_KalibPdif_lab2bg"
    Public frmCalibrationPDif_lab3_bg As String = "frm_KalibPdif_lab3bg"
    Public frmCalibrationPDif_lab4_bg As String = "frm_KalibPdif_lab4bg"

    Public frmCalibrationPDif_btn1_on As String = "frm_KalibPdif_Klawisz_On"
    Public frmCalibrationPDif_btn1_off As String = "frm_KalibPdif_Klawisz_Off"
    Public frmCalibrationPDif_btn2_on As String = "frm_KalibPdif_Klawisz2_on"
    Public frmCalibrationPDif_btn2_off As String = "frm_KalibPdif_Klawisz2_off"

#End Region

    ''' <summary>
    ''' Fonts are built once per form instance from the shared log-font definitions.
    ''' </summary>
    Private Font1 As Font = FontFromLogFont(Font_24px_normal)
    Private Font4 As Font = FontFromLogFont(Font_18px_bold)


    Public Sub New()
        'This call is required by the Windows Form Designer.

        InitializeComponent()
        ' The first ReadPressNow call reads the factory block; after that it is read again only
        ' when a button handler sets this flag.
        bolRefreshFactory = True
        strScreenName = "scr_CalibPdif"

        AddHandler btnHelpShow.Click, AddressOf ShowScreenHelp
    End Sub

    Private Sub FormShow()
        Call ReadPressParameters()
        Call ReadPressNow()

        ' The timer repeats ReadPressNow every 1000 ms until FormClose disables it.
        TimerRead.Interval = 1000
        TimerRead.Enabled = True
    End Sub

    Private Sub ReadPressParameters()
        ' ReadPressNow later overwrites these with EEPROM values when the reads succeed.
        sngPressZero = 111
        sngPressSource = 222
    End Sub

    Private Sub ReadPressNow()
        Dim bytVBuff(8) As Byte
        Dim sngVBuff As Single

        ' When block 14 is missing, the Else branch clears bolIsPdiff, and the three action
        ' buttons then do nothing.
        If pMeasureBlocks(14) Is Nothing = False Then

            If bolIsPdiff = False Then
                bolIsPdiff = True
                lblInfo.Text = ""
            End If
            uBaseUnit = pMeasureBlocks(14).baseUnit
            ' Scales raw integers to engineering units, e.g. DP = 1 gives 10, so a raw 1234 shows
            ' as 123.4.
            intDP = 10 ^ pMeasureBlocks(14).baseUnit.DP
            ' The high bits of the address select the module and the low nibble selects the
            ' channel, e.g. &H23 gives module 2, channel 3.
            intModule = pMeasureBlocks(14).address >> 4
            intCanal = pMeasureBlocks(14).address And &HF

            ' get pressDiffference value
            sngPressNow = pBuffers.getLastValue(14) / intDP
            If TestMode Then sngPressNow = 12.34
            labPressNow.Text = sngPressNow.ToString(PRESS_FORMAT)

            ' With this flag set, only the live pressure is refreshed, and the signal, calibration
            ' and factory reads are all skipped.
            If flgPdifFromPVDrv Then Exit Sub
            bytVBuff = pCom.GetResult_uVDig(intModule, intCanal, True, Nothing)
            If bytVBuff Is Nothing = False Then
                ' The three bytes from index 3 form a little-endian 24-bit value, and subtracting
                ' 8388608 centres it so raw &H800000 shows as 0.
                sngVBuff = (CInt(bytVBuff(5)) << 16 Or CInt(bytVBuff(4)) << 8 Or bytVBuff(3)) - 8388608
                labSignalNow.Text = sngVBuff.ToString(SIGNAL_FORMAT)
            End If

            'DateCalib
            bytVBuff = pCom.ReadMemory_EE(intModule, 256 + intCanal * 16 + 12, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
            Dim dtCalib As DateTime
            If bytVBuff Is Nothing = False Then
                ' The 16-bit day number in bytes 5 and 6 is read as an OLE Automation date; the
                ' stored value 36892 is shown as "auto" instead of a date.
                sngVBuff = (CInt(bytVBuff(6)) << 8 Or bytVBuff(5))
                dtCalib = DateTime.FromOADate(sngVBuff)
                If sngVBuff = 36892 Then
                    labDateCalib.Text = "auto"
                Else
                    labDateCalib.Text = dtCalib.ToString("dd-MM-yyyy")
                End If
            End If

            'PressCalib
            bytVBuff = pCom.ReadMemory_EE(intModule, 256 + intCanal * 16 + 2, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
            If bytVBuff Is Nothing = False Then
                ' The 16-bit pressure is offset by 32768 and then scaled, e.g. raw 33768 with
                ' intDP 10 gives 100.0.
                sngVBuff = ((CInt(bytVBuff(4)) << 8 Or bytVBuff(3)) - 32768) / intDP
                labPressCalib.Text = sngVBuff.ToString(PRESS_FORMAT)
            End If

            ' The source pressure is seeded from the stored calibration pressure only while the
            ' label is empty, so a value typed in ClickValue is not overwritten by later ticks.
            If labPressNew_val.Text.Equals("") AndAlso bytVBuff Is Nothing = False Then
                sngPressSource = sngVBuff
                labPressNew_val.Text = sngPressSource.ToString(PRESS_FORMAT)
            End If

            'singnalCalib
            bytVBuff = pCom.ReadMemory_EE(intModule, 256 + intCanal * 16 + 5, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
            If bytVBuff Is Nothing = False Then
                sngVBuff = (CInt(bytVBuff(5)) << 16 Or CInt(bytVBuff(4)) << 8 Or bytVBuff(3)) - 8388608
                labSignalCalib.Text = sngVBuff.ToString(SIGNAL_FORMAT)
            End If

            'SignalZero
            bytVBuff = pCom.ReadMemory_EE(intModule, 256 + intCanal * 16 + 9, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
            If bytVBuff Is Nothing = False Then
                ' The zero-point signal uses the same 24-bit centred decoding as the live signal.
                sngPressZero = (CInt(bytVBuff(5)) << 16 Or CInt(bytVBuff(4)) << 8 Or bytVBuff(3)) - 8388608
                labSignalZero.Text = sngPressZero.ToString(SIGNAL_FORMAT)
            End If

            '----------------------------------------------
            '            Factory BLOCK
            '----------------------------------------------
            If bolRefreshFactory Then
                'Press
                bytVBuff = pCom.ReadMemory_EE(intModule, 512 + intCanal * 16 + 2, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
                If bytVBuff Is Nothing = False Then
                    sngVBuff = (CInt(bytVBuff(4)) << 8 Or bytVBuff(3))
                    ' An all-ones 16-bit value counts as no factory data, so every factory label
                    ' is dashed and restoreFactory is blocked.
                    If sngVBuff = 65535 Then
                        labPressFactory.Text = "---"
                        labSignalFactory.Text = "---"
                        labDateFactory.Text = "---"
                        bolErrorFactory = True
                    Else
                        sngVBuff = (sngVBuff - 32768) / intDP
                        labPressFactory.Text = sngVBuff.ToString(PRESS_FORMAT)
                        bolErrorFactory = False
                    End If
                End If

                'Signal
                bytVBuff = pCom.ReadMemory_EE(intModule, 512 + intCanal * 16 + 5, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
                If bytVBuff Is Nothing = False Then
                    sngVBuff = (CInt(bytVBuff(5)) << 16 Or CInt(bytVBuff(4)) << 8 Or bytVBuff(3))
                    ' The earlier error is carried forward, so a bad pressure cell keeps the whole
                    ' factory block marked invalid even when the signal cell is valid.
                    If bolErrorFactory OrElse sngVBuff = 16777215 Then
                        labPressFactory.Text = "---"
                        labSignalFactory.Text = "---"
                        labDateFactory.Text = "---"
                        bolErrorFactory = True
                    Else
                        sngVBuff = sngVBuff - 8388608
                        labSignalFactory.Text = sngVBuff.ToString(SIGNAL_FORMAT)
                        bolErrorFactory = False
                    End If
                End If

                'DateFactory
                bytVBuff = pCom.ReadMemory_EE(intModule, 512 + intCanal * 16 + 12, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
                If bytVBuff Is Nothing = False Then
                    sngVBuff = CInt(bytVBuff(6)) << 8 Or bytVBuff(5)
                    Dim sngVBuff1 As DateTime = DateTime.FromOADate(sngVBuff)

                    ' A factory date later than now, or the all-ones value, also invalidates the
                    ' block. A read that returns Nothing leaves the previous bolErrorFactory
                    ' unchanged.
                    If bolErrorFactory OrElse sngVBuff1.CompareTo(DateTime.Now) > 0 Or sngVBuff = 65535 Then
                        labPressFactory.Text = "---"
                        labSignalFactory.Text = "---"
                        labDateFactory.Text = "---"
                        bolErrorFactory = True
                    Else
                        labDateFactory.Text = sngVBuff1.ToString("dd-MM-yyyy")
                        bolErrorFactory = False
                    End If

                End If

                ' Cleared after the attempt even when reads failed, so a failed factory read is
                ' not retried until a button handler sets the flag again.
                bolRefreshFactory = False
            End If
        Else
            bolIsPdiff = False
            lblInfo.Text = ""

        End If
    End Sub

    Private Sub TimerRead_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerRead.Tick
        Call ReadPressNow()
    End Sub

    Public Sub Zeroing(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZeroing.Click
        ' Nothing is sent in TestMode, because the live pressure there is the fixed value 12.34.
        If bolIsPdiff = False Or TestMode Then Exit Sub

        lblInfo.Text = ""
        If pCom.ZerujPdiff() Then
            lblInfo.Text = textPart(arrLang.Item("frmCalibPdif_010"), lblInfo.Font, 382)
            BeepLong()
            ' Zeroing may change the stored calibration, so the next tick rereads the factory
            ' block and its validity flag.
            bolRefreshFactory = True
        Else
            lblInfo.Text = textPart(arrLang.Item("frmCalibPdif_011"), lblInfo.Font, 382)
        End If
    End Sub

    Public Sub SaveCalibration(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalib.Click
        If bolIsPdiff = False Or TestMode Then Exit Sub

        lblInfo.Text = ""

        'ZAPIS BLOK
        Dim m1 As New mDecisionWindow(cDecisionWindow.YES_NO, cDecisionIco.QUESTION, arrLang.Item("frmCalibPdif_012"), arrLang.Item("frmCalibPdif_013"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
        m1.ShowDialog()
        m1.Dispose()

        ' YesNoCancel is filled by the decision window, so it has to be read after ShowDialog
        ' returns.
        Select Case YesNoCancel
            Case Constans.Answer.YES
                ' The source pressure is sent as a raw integer scaled back by intDP, e.g. 150.0
                ' with intDP 10 is sent as 1500.
                If pCom.onePointCalib(intModule, intCanal, CInt(sngPressSource * intDP), True, Nothing) Then
                    ' Today's whole OLE day number is stored as low byte then high byte, e.g.
                    ' 45000 is written as 200 and 175 and decodes back as 175*256 + 200. A leading
                    ' byte of 2 goes before them.
                    Dim today As Integer = Fix(Date.Now.ToOADate)
                    pCom.Save2BToEE(intModule, 256 + intCanal * 16 + 12, CByte(2), CByte(today And 255), CByte(today >> 8), True, Nothing)
                    lblInfo.Text = textPart(arrLang.Item("frmCalibPdif_014"), lblInfo.Font, 382)
                    BeepLong()
                    bolRefreshFactory = True
                Else
                    lblInfo.Text = textPart(arrLang.Item("frmCalibPdif_015"), lblInfo.Font, 382)
                End If
            Case Else
                Exit Sub
        End Select
    End Sub

    Public Sub restoreFactory(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFactoryCalib.Click
        If bolIsPdiff = False Or TestMode Then Exit Sub

        ' RESTORE FACTORY CALIB.
        lblInfo.Text = ""

        ' When the factory block failed validation in ReadPressNow, only an information box is
        ' shown and no EEPROM write is attempted.
        If bolErrorFactory Then
            Dim m As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.INFO, arrLang.Item("frmCalibPdif_012"), arrLang.Item("frmCalibPdif_016"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            m.ShowDialog()
            m.Dispose()
            Exit Sub
        End If

        Dim m1 As New mDecisionWindow(cDecisionWindow.YES_NO, cDecisionIco.QUESTION, arrLang.Item("frmCalibPdif_012"), arrLang.Item("frmCalibPdif_017"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
        m1.ShowDialog()
        m1.Dispose()
        Select Case YesNoCancel
            Case Constans.Answer.YES

                Dim bytVBuff(8) As Byte
                Dim bytErrorStep As Boolean = False

                ' Each of the 16 cells is read from the factory block and bytes 3 to 6 are written
                ' to the same offset in the current block. A failed read stops the loop, while a
                ' failed write only marks the error and the copy continues.
                For i As Integer = 0 To 15
                    bytVBuff = pCom.ReadMemory_EE(intModule, 512 + intCanal * 16 + i, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
                    If bytVBuff Is Nothing = False Then
                        If Not pCom.SavePageEE(intModule, 256 + intCanal * 16 + i, bytVBuff(3), bytVBuff(4), bytVBuff(5), bytVBuff(6), clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing) Then bytErrorStep = True
                    Else
                        bytErrorStep = True
                        Exit For
                    End If
                Next i
                If bytErrorStep Then
                    lblInfo.Text = textPart(arrLang.Item("frmCalibPdif_018"), lblInfo.Font, 382)
                Else
                    lblInfo.Text = textPart(arrLang.Item("frmCalibPdif_019"), lblInfo.Font, 382)
                    BeepLong()
                    bolRefreshFactory = True
                End If
            Case Else
                Exit Sub
        End Select
    End Sub


    Private Sub ClickValue(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles labPressNew_val.Click
        Dim strName As String = CType(sender, Control).Name

        ' The editor gets the current source value, the limits 500 and 2000, the caption and the
        ' base unit name, and it returns the text that was entered.
        Dim result As NumKbdResult = frmKeybordNum.EditNumber(sngPressSource.ToString, 500, 2000, labCaption_8.Text, uBaseUnit.Name, PRESS_FORMAT, True, False, "")
        If result.canceled Then Exit Sub
        ' Val parses the leading number of the returned text, and the label shows that text
        ' unchanged.
        sngPressSource = Val(result.number)
        labPressNew_val.Text = result.number
    End Sub

    Public Overloads Sub ShowDialog()
        StatusBar.Text = arrLang.Item("frmCalibPdif_020")
        ' FormShow reads the channel and starts the timer before the modal loop begins, so the
        ' labels are filled when the form first appears.
        FormShow()
        Me.TopMost = True
        MyBase.ShowDialog()
    End Sub

    Public Sub FormClose(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' The timer is stopped before closing so that no tick can read EEPROM for a closed form.
        TimerRead.Enabled = False
        StatusBar.Text = ""
        Me.Close()

        ' Set after the form closes, presumably so other code rechecks the CRC after any
        ' calibration change made here.
        bolUpdateCRC = True
    End Sub

    Private Sub SnapShotMe(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSnapShot.Click
        SnapShot("device", Nothing)
    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode
            Case Windows.Forms.Keys.Snapshot
                ' The Print Screen key saves a snapshot to "pendrive", while the snapshot button
                ' saves to "device".
                SnapShot("pendrive", Nothing)

        End Select
    End Sub

End Class
