' Shows and edits the calibration of one measurement channel, identified by BlockNo. On each
' one-second timer tick, ReadPressNow reads the live value and signal, plus the user calibration
' stored in EEPROM at 256 + channel*16. Only when a refresh flag is set does it also read the
' factory copy at 512 + channel*16. Zeroing, SaveCalibration and restoreFactory write to the
' sensor and then set that flag so the factory labels are read again. BlockNo must be set before
' ShowDialog, because the block number and gas name feed every read and caption.
Option Explicit On 

Imports System.Drawing
Imports System.Windows.Forms

Public Class frmCalibrationElchem

    Private Const PRESS_FORMAT As String = "# ### ##0"
    Private Const SIGNAL_FORMAT As String = "# ### ##0"

    Private sngPressNow As Single
    Private sngPressSource As Single
    Private sngPressZero As Single

    ''' <summary>
    ''' True makes the next ReadPressNow read the three factory fields; it is set in New and after
    ''' each successful zeroing, save or restore, and cleared once they are read.
    ''' </summary>
    Private bolRefreshFactory As Boolean
    ''' <summary>
    ''' Set when any factory field holds an invalid value; restoreFactory refuses to copy while it
    ''' is True.
    ''' </summary>
    Private bolErrorFactory As Boolean

    ''' <summary>
    ''' Assigned only inside ReadPressNow, so it is valid only after that method has found the
    ''' block.
    ''' </summary>
    Private uBaseUnit As Unit
    ''' <summary>
    ''' Holds 10 raised to the unit's decimal places, e.g. DP = 2 gives 100, and divides raw counts
    ''' into display values.
    ''' </summary>
    Private intDP As Integer
    Private intCanal As Integer
    Private intModule As Integer

    Private Font1 As Font = FontFromLogFont(Font_24px_normal)
    Private Font4 As Font = FontFromLogFont(Font_18px_bold)

    Private blockNo_ As Integer
    Private strGasName As String

    Public Property BlockNo() As Integer
        Get
            Return blockNo_
        End Get
        Set(ByVal value As Integer)
            blockNo_ = value
            ' The gas name is cached here so captions and the status bar need no further lookup.
            strGasName = getBlockName(blockNo_)
        End Set
    End Property

    'grafika wyswietlacza
#Region "grafika"
    'menu gornej karty: down
    Public frmCalibrationPDif_lab1_bg As String = "frm_KalibPdif_lab1bg"
    Public frmCalibrationPDif_lab2_bg As String = "frm_KalibPdif_lab2bg"
    Public frmCalibrationPDif_lab3_bg As String = "frm_KalibPdif_lab3bg"
    Public frmCalibrationPDif_lab4_bg As String = "frm_KalibPdif_lab4bg"

    'menu gornej karty: buttons
    Public frmCalibrationPDif_btn1_on As String = "frm_KalibPdif_Klawisz_On"
    Public frmCalibrationPDif_btn1_off As String = "frm_KalibPdif_Klawisz_Off"

    Public frmCalibrationPDif_btn2_on As String = "frm_KalibPdif_Klawisz2_on"
    Public frmCalibrationPDif_btn2_off As String = "frm_KalibPdif_Klawisz2_off"
#End Region

    Sub New()
        InitializeComponent() 'This must be called.
        bolRefreshFactory = True
    End Sub

    ''' <summary>
    ''' ReadPressNow runs before initLabels because it is what assigns uBaseUnit, whose Name the
    ''' captions use.
    ''' </summary>
    Private Sub FormShow()
        ReadPressNow()
        initLabels()
        Me.TimerRead.Interval = 1000
        Me.TimerRead.Enabled = True
    End Sub

    Private Sub initLabels()
        labCaption_3.Text = strGasName & " [" & uBaseUnit.Name & "]"
        labCaption_8.Text = arrLang("frmCalibElchem_002") & " " & strGasName & " [" & uBaseUnit.Name & "]"
    End Sub

    ''' <summary>
    ''' The reply buffers are read from byte 3 onward. 16-bit values are little-endian in bytes 3-4
    ''' (bytes 5-6 for the date), and 24-bit values take bytes 3-5. A Nothing reply leaves that
    ''' label unchanged.
    ''' </summary>
    Private Sub ReadPressNow()
        Dim rxBuf() As Byte
        Dim toDate As Date
        Dim dataInt As Single

        ' If the block does not exist, nothing is read and every label keeps its text.
        If GlobalVariables.pMeasureBlocks(blockNo_) Is Nothing Then
            Return
        End If

        ReDim rxBuf(8)

        uBaseUnit = GlobalVariables.pMeasureBlocks(blockNo_).baseUnit
        intDP = CType(10 ^ GlobalVariables.pMeasureBlocks(blockNo_).baseUnit.DP, Integer)

        ' Splits the block address into nibbles, e.g. &H23 gives module 2 and channel 3.
        intModule = GlobalVariables.pMeasureBlocks(blockNo_).address >> 4
        intCanal = GlobalVariables.pMeasureBlocks(blockNo_).address And &HF

        sngPressNow = GlobalVariables.pBuffers.getLastValue(blockNo_) / intDP
        labPressNow.Text = sngPressNow.ToString(uBaseUnit.Format)

        rxBuf = GlobalVariables.pCom.GetResult_uVDig(CType(intModule, Byte), CType(intCanal, Byte), True, Nothing)

        If Not (rxBuf Is Nothing) Then
            ' The 24-bit reading is offset by 8388608, so raw bytes 10 00 80 (bytes 3, 4, 5) give
            ' 8388624 - 8388608 = 16.
            dataInt = (CInt(rxBuf(5)) << 16 Or CInt(rxBuf(4)) << 8 Or rxBuf(3)) - 8388608
            labSignalNow.Text = dataInt.ToString(SIGNAL_FORMAT)
        End If

        rxBuf = GlobalVariables.pCom.ReadMemory_EE(CType(intModule, Byte), 256 + (intCanal * 16) + 12, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)

        If Not (rxBuf Is Nothing) Then
            ' The stored date is a whole-day count in OLE Automation form, written by
            ' SaveCalibration.
            dataInt = CType(CInt(rxBuf(6)) << 8 Or rxBuf(5), Single)
            toDate = toDate.FromOADate(dataInt)

            ' A stored day count equal to 36892 is shown as "auto" instead of as a date.
            If dataInt = 36892 Then
                labDateCalib.Text = "auto"
            Else
                labDateCalib.Text = toDate.ToString("dd-MM-yyyy")
            End If
        End If

        rxBuf = GlobalVariables.pCom.ReadMemory_EE(CType(intModule, Byte), 256 + (intCanal * 16) + 2, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)

        If Not (rxBuf Is Nothing) Then
            ' Pressures are stored with an offset of 32768 in units of 1/intDP, e.g. raw 32868
            ' with intDP 100 gives (32868 - 32768) / 100 = 1.
            dataInt = CType((CInt(rxBuf(4)) << 8 Or rxBuf(3)) - 32768, Integer) / intDP
            labPressCalib.Text = dataInt.ToString(uBaseUnit.Format)
        End If

        ' The entry field is seeded from the stored calibration pressure only while it is empty,
        ' so a value the user typed is not overwritten by later ticks.
        If labPressNew_val.Text.Equals("") AndAlso Not (rxBuf Is Nothing) Then
            sngPressSource = dataInt
            labPressNew_val.Text = sngPressSource.ToString(uBaseUnit.Format)
        End If

        rxBuf = GlobalVariables.pCom.ReadMemory_EE(CType(intModule, Byte), 256 + (intCanal * 16) + 5, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)

        If Not (rxBuf Is Nothing) Then
            dataInt = (CInt(rxBuf(5)) << 16 Or CInt(rxBuf(4)) << 8 Or rxBuf(3)) - 8388608
            labSignalCalib.Text = dataInt.ToString(SIGNAL_FORMAT)
        End If

        rxBuf = GlobalVariables.pCom.ReadMemory_EE(CType(intModule, Byte), 256 + (intCanal * 16) + 9, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)

        If Not (rxBuf Is Nothing) Then
            ' Offset 9 holds the zero-point signal, decoded the same way as the other 24-bit
            ' signals.
            sngPressZero = (CInt(rxBuf(5)) << 16 Or CInt(rxBuf(4)) << 8 Or rxBuf(3)) - 8388608
            labSignalZero.Text = sngPressZero.ToString(SIGNAL_FORMAT)
        End If

        If bolRefreshFactory Then
            ' The factory region mirrors the user layout at offset 512 instead of 256, so channel
            ' 3 uses 560..575 against 304..319.
            rxBuf = GlobalVariables.pCom.ReadMemory_EE(CType(intModule, Byte), 512 + (intCanal * 16) + 2, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)

            If Not (rxBuf Is Nothing) Then
                dataInt = CType(CInt(rxBuf(4)) << 8 Or rxBuf(3), Integer)

                ' 65535 is the all-ones 16-bit value; it blanks all three factory labels and marks
                ' the factory set invalid.
                If dataInt = 65535 Then
                    labPressFactory.Text = "---"
                    labSignalFactory.Text = "---"
                    labDateFactory.Text = "---"
                    bolErrorFactory = True
                Else
                    dataInt = (dataInt - 32768) / intDP
                    labPressFactory.Text = dataInt.ToString(uBaseUnit.Format)
                    bolErrorFactory = False
                End If
            End If

            rxBuf = GlobalVariables.pCom.ReadMemory_EE(CType(intModule, Byte), 512 + (intCanal * 16) + 5, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)

            If Not (rxBuf Is Nothing) Then
                dataInt = CType(CInt(rxBuf(5)) << 16 Or CInt(rxBuf(4)) << 8 Or rxBuf(3), Integer)

                If dataInt = 16777215 Then
                    labPressFactory.Text = "---"
                    labSignalFactory.Text = "---"
                    labDateFactory.Text = "---"
                    bolErrorFactory = True
                ElseIf Not bolErrorFactory Then
                    dataInt = (CType(dataInt, Integer) - 8388608)
                    labSignalFactory.Text = dataInt.ToString(SIGNAL_FORMAT)
                    bolErrorFactory = False
                End If
            End If

            rxBuf = GlobalVariables.pCom.ReadMemory_EE(CType(intModule, Byte), 512 + (intCanal * 16) + 12, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)

            If Not (rxBuf Is Nothing) Then
                dataInt = CType(CInt(rxBuf(6)) << 8 Or rxBuf(5), Integer)
                toDate = toDate.FromOADate(dataInt)

                ' A factory date later than today also invalidates the whole factory set.
                If toDate > Date.Now Or dataInt = 65535 Then
                    labPressFactory.Text = "---"
                    labSignalFactory.Text = "---"
                    labDateFactory.Text = "---"
                    bolErrorFactory = True
                ElseIf Not bolErrorFactory Then
                    labDateFactory.Text = toDate.ToString("dd-MM-yyyy")
                    bolErrorFactory = False
                End If
            End If

            'odczyt oryginalnych danych raz w trakcie wyswietlania - konie wyswietlania po zmianie pompy nie czytamy
            'wszystko co zmieniamy na niskim poziomie tj. poprzez ubu jest zaciagmem z pamieci.
            'zmiany wprowadzane przez urzytkownika nie
            bolRefreshFactory = False
        End If
    End Sub

    Private Sub TimerRead_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerRead.Tick
        ReadPressNow()
    End Sub

    ''' <summary>
    ''' The result of sensorZeroing decides between the success and failure messages. On success the
    ''' factory labels are re-read on the next tick.
    ''' </summary>
    Public Sub Zeroing(ByVal sender As System.Object, ByVal e As System.EventArgs)
        lblInfo.Text = ""

        If GlobalVariables.pCom.sensorZeroing(CType(intModule, Byte), CType(intCanal, Byte), 0, True, Nothing) Then
            lblInfo.Text = textPart(arrLang("frmCalibPdif_010"), lblInfo.Font, 382)
            BeepLong()

            bolRefreshFactory = True
        Else
            lblInfo.Text = textPart(arrLang("frmCalibPdif_011"), lblInfo.Font, 382)
        End If
    End Sub

    Public Sub SaveCalibration(ByVal sender As System.Object, ByVal e As System.EventArgs)
        lblInfo.Text = ""
        ' The dialog reports the user's choice through GlobalVariables.YesNoCancel, which is read
        ' after it closes; any answer other than YES does nothing.
        Dim testBox As New mDecisionWindow(cDecisionWindow.YES_NO, cDecisionIco.QUESTION, arrLang("frmCalibPdif_012"), arrLang("frmCalibPdif_013"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
        testBox.ShowDialog()
        testBox.Dispose()

        Select Case GlobalVariables.YesNoCancel
            Case Constans.Answer.YES
                ' The entered pressure is sent in raw units, e.g. 1.5 with intDP 100 becomes 150.
                If GlobalVariables.pCom.onePointCalib(CType(intModule, Byte), CType(intCanal, Byte), CType(sngPressSource * intDP, Integer), True, Nothing) Then
                    Dim fromDate As Date
                    Dim toDate As Integer

                    fromDate = Date.Now
                    ' Fix drops the time of day, so only the whole-day count is kept and stored as
                    ' low byte then high byte at offset 12, which ReadPressNow decodes.
                    toDate = CType(Fix(fromDate.ToOADate), Integer)

                    GlobalVariables.pCom.Save2BToEE(CType(intModule, Byte), 256 + (intCanal * 16) + 12, CType(2, Byte), CType(toDate And &HFF, Byte), CType(toDate >> 8, Byte), True, Nothing)

                    lblInfo.Text = textPart(arrLang("frmCalibPdif_014"), lblInfo.Font, 382)
                    BeepLong()

                    bolRefreshFactory = True
                Else
                    lblInfo.Text = textPart(arrLang("frmCalibPdif_015"), lblInfo.Font, 382)
                End If
        End Select
    End Sub

    Public Sub restoreFactory(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim strpageTx() As Byte
        Dim errorRead As Boolean
        Dim iPage As Integer

        lblInfo.Text = ""

        ' When the factory data was read as invalid, only an information box is shown and no
        ' EEPROM page is copied.
        If bolErrorFactory Then
            Dim testBoxError As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.INFO, arrLang("frmCalibPdif_012"), arrLang("frmCalibPdif_016"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            testBoxError.ShowDialog()
            testBoxError.Dispose()

            Return
        End If

        Dim testBox As New mDecisionWindow(cDecisionWindow.YES_NO, cDecisionIco.QUESTION, arrLang("frmCalibPdif_012"), arrLang("frmCalibPdif_017"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
        testBox.ShowDialog()
        testBox.Dispose()

        Select Case GlobalVariables.YesNoCancel
            Case Constans.Answer.YES
                ReDim strpageTx(8)
                errorRead = False

                ' Copies the channel's 16 factory pages one by one into the matching user pages,
                ' taking data bytes 3-6 of each read reply.
                For iPage = 0 To 15 Step 1
                    strpageTx = GlobalVariables.pCom.ReadMemory_EE(CType(intModule, Byte), 512 + (intCanal * 16) + iPage, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)

                    If Not (strpageTx Is Nothing) Then
                        ' A failed write marks the error but the remaining pages are still copied,
                        ' whereas a failed read stops the loop at once.
                        If Not GlobalVariables.pCom.SavePageEE(CType(intModule, Byte), 256 + (intCanal * 16) + iPage, strpageTx(3), strpageTx(4), strpageTx(5), strpageTx(6), clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing) Then errorRead = True
                    Else
                        errorRead = True
                        Exit For
                    End If
                Next

                ' Success is reported only if all 16 pages were both read and written.
                If errorRead Then
                    lblInfo.Text = textPart(arrLang("frmCalibPdif_018"), lblInfo.Font, 382)
                Else
                    lblInfo.Text = textPart(arrLang("frmCalibPdif_019"), lblInfo.Font, 382)
                    BeepLong()

                    bolRefreshFactory = True
                End If
        End Select
    End Sub

    Private Sub ClickValue(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim nazwa As String = CType(sender, Control).Name
        Dim result As NumKbdResult

        ' A cancelled edit leaves both the stored value and the label unchanged.
        result = frmKeybordNum.EditNumber(sngPressSource.ToString, 20, 20000, labCaption_8.Text, uBaseUnit.Name, uBaseUnit.Format, True, False, "")
        If result.canceled Then Exit Sub
        ' The numeric value goes through Val, while the label keeps the keyboard's own text.
        sngPressSource = CType(Val(result.number), Single)
        labPressNew_val.Text = result.number
    End Sub

    ''' <summary>
    ''' Hides the base ShowDialog so the status bar, first reading and timer are set up before the
    ''' modal loop starts. MyBase.ShowDialog then blocks until the form closes.
    ''' </summary>
    Public Sub ShowDialog()
        GlobalVariables.StatusBar.Text = strGasName & " " & arrLang("frmCalibElchem_001")
        FormShow()

        Me.TopMost = True

        MyBase.ShowDialog()
    End Sub

    Public Sub FormClose(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The timer is stopped first, so no tick reads the device after the form closes.
        Me.TimerRead.Enabled = False

        GlobalVariables.StatusBar.Text = ""
        Me.Close()

        'ustawienie flagi opuszczenia urzadzenia
        GlobalVariables.bolUpdateCRC = True
    End Sub

    Private Sub SnapShotMe(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SnapShot("device", Nothing)
    End Sub

    ''' <summary>
    ''' PrintScreen saves a snapshot to "pendrive", while SnapShotMe uses "device".
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.PrintScreen
                SnapShot("pendrive", Nothing)
        End Select
    End Sub

End Class
