' Exports stored measurement sessions to the active USB drive. The output is either a delimited
' Unicode text file of time-averaged values or a binary file with one fixed 256-byte record per
' stored result. ShowDialog loads one collection per session (CreateExportArray), restores the
' saved options from the registry (FormShow) and shows the form. The export button then runs
' ExportStartCsv or ExportStartRp on the UI thread. Both exporters write to a temp file in the
' root, copy it to the results folder on strActiveUSB and delete it, polling bolExitExport after
' each DoEvents so a cancel request can end the run. Each exporter's Finally resets the running
' and cancel flags and the progress bar, and FormClose writes the options back to the same
' registry key.
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.IO
Imports Microsoft.Win32
Imports System.Data.SqlServerCe
Imports ICSharpCode.SharpZipLib

Public Class frmExport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cancel request polled by both exporters after each DoEvents. ExportStartStop sets it while
    ''' an export runs, and each exporter's Finally clears it so the next export starts fresh.
    ''' </summary>
    Private bolExitExport As Boolean = False
    Private intID As String = 0
    ''' <summary>
    ''' One Collection per session, keyed by column name (S_ID, S_TYPE, S_UNIT_n, S_DP_n, F_CO2_MAX
    ''' and so on). It is filled by CreateExportArray and read by setFileName and both exporters; it
    ''' stays Nothing when no session matched.
    ''' </summary>
    Private arrSessionID() As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Analog-input settings row for the session being exported. ExportStartCsv reloads it per
    ''' session, and initAnaIns reads its AI_VAR_ID_n, AI_TYPE_n, AI_TILT_n and AI_SHIFT_n fields
    ''' for channels 0 to 7.
    ''' </summary>
    Private arrAnaInSettings As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' User variables of the current session keyed by UV_ID, used by initAnaIns to name and scale
    ''' analog channels; it is Nothing when the session has none.
    ''' </summary>
    Private arrUserVar As Microsoft.VisualBasic.Collection
    Private strFormTitle As String
    ''' <summary>
    ''' True while an exporter runs; ExportStartStop uses it to decide between starting an export
    ''' and requesting cancellation.
    ''' </summary>
    Private bolProcedureExport As Boolean
    ''' <summary>
    ''' Averaging window in seconds, kept between 2 and 3600 and made even by TimeAvrEdit. The CSV
    ''' export groups intTimeAvr / 2 result rows per output line, and the value also appears in CSV
    ''' file names.
    ''' </summary>
    Private intTimeAvr As Integer
    Private intPersonSettingsID As Integer
    Private bolDecimentalAsDot As Boolean
    Private lblFileName As clsLabel2
    Private WithEvents lblAvrTime As clsLabel2
    Private WithEvents cbFileType As ComboBox
    Private WithEvents cbTxtDelimiter As ComboBox
    Private WithEvents cbDecimalSep As ComboBox
    Private WithEvents btnAllresults As clsButton
    Private WithEvents btnCalculated As clsButton
    Private WithEvents btnExport As clsButton
    Private ProgressBar1 As System.Windows.Forms.ProgressBar
    ''' <summary>
    ''' Number format shared by the CSV value formatting. The decimal separator follows
    ''' cbDecimalSep, and NumberDecimalDigits is overwritten per block from its display precision.
    ''' </summary>
    Private nfiFormat As Globalization.NumberFormatInfo
    ''' <summary>
    ''' Column separator written between every quoted CSV field; it is set from cbTxtDelimiter, with
    ''' the "TAB" entry mapped to a tab character.
    ''' </summary>
    Private strTxtDelimiter As String
    Private btnSave As mGraphicButton

    Private lblInfo As clsLabel2
    ''' <summary>
    ''' Initial fonts, replaced in CreateForm by fonts built from the shared log-font definitions
    ''' before any control uses them.
    ''' </summary>
    Dim Font1 As Font = New Font("Arial", 17, FontStyle.Regular) '17 normal
    Dim Font4 As Font = New Font("Arial", 10, FontStyle.Regular) ' 10 normal
    ''' <summary>
    ''' Background colours for the read-only file-name label and the editable fields.
    ''' </summary>
    Dim clrParametryTlo As Color = Color.FromArgb(176, 181, 181)
    Dim clrParametryTloEdit As Color = Color.FromArgb(214, 220, 221)

    ''' <summary>
    ''' Binary output file and writer for the record export. They are fields rather than locals
    ''' because Save2Byte writes through bw, so bw must point at the record buffer before any
    ''' Save2Byte call.
    ''' </summary>
    Private fs As FileStream = Nothing
    Private bw As BinaryWriter = Nothing
    ''' <summary>
    ''' Block table indexed by block number, 120 slots (0 to 119). Slots 0 to 23 hold result blocks,
    ''' 99 to 106 analog inputs read from AnaInResults, 107 to 114 blocks built by initAnaIns, and
    ''' 115 the Eco block. It is cleared before each CSV session and in the CSV Finally.
    ''' </summary>
    Private arrExportMeasureBlocks(119) As measurementBlock
    ''' <summary>
    ''' Buffer set created per CSV session over arrExportMeasureBlocks; it holds the averaged values
    ''' and derived buffers and is disposed in the CSV Finally.
    ''' </summary>
    Private exportBuffers As clsBuffers

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Me.SuspendLayout()
        ' Fixed 640 x 430 layout; every control position in CreateForm assumes this size.
        Me.Size = New Size(640, 430)
        Me.Location = New Point(0, 50)
        Me.BackColor = Color.FromArgb(113, 147, 174)
        Me.KeyPreview = True


        ' Number format starts from the "en" culture with a comma separator and two decimals. Both
        ' settings are replaced later by the decimal-separator combo and the per-block precision.
        nfiFormat = System.Globalization.CultureInfo.CreateSpecificCulture("en").NumberFormat
        nfiFormat.NumberDecimalSeparator = ","
        nfiFormat.NumberDecimalDigits = 2

        ' CreateForm must run before the selections below, because it creates the combos and
        ' attaches their SelectedIndexChanged handlers.
        CreateForm()

        ' Selecting index 0 raises the handlers attached in CreateForm, so strTxtDelimiter starts
        ' as ";" and the decimal separator as ",". Without these lines strTxtDelimiter would stay
        ' Nothing until the user picked an item or FormShow restored one.
        cbTxtDelimiter.SelectedIndex = 0
        cbDecimalSep.SelectedIndex = 0

    End Sub
    ''' <summary>
    ''' Shadows the base ShowDialog so the caller can pick one session by ID or all sessions with
    ''' "*". The session list is loaded before FormShow because FormShow reads the first session's
    ''' averaging time.
    ''' </summary>
    Public Overloads Sub ShowDialog(Optional ByVal strSession As String = "*")
        strFormTitle = arrLang("frmExport_000")
        StatusBar.Text = strFormTitle
        CreateExportArray(strSession)
        FormShow()
        StatusBar.HideQuickMenuIco()
        ' Clears any cancel flag left from a previous showing of the same form instance before the
        ' modal loop starts.
        bolExitExport = False
        Me.TopMost = True ' ustawienie forgrounda WinCe 5 nie dziala
        MyBase.ShowDialog()
    End Sub
    ''' <summary>
    ''' Refreshes the averaging-time label and resets the progress bar to 0 of 100. It runs after
    ''' each export and after option changes.
    ''' </summary>
    Private Sub FormReload()


        Me.lblAvrTime.Text = Me.intTimeAvr & " s"

        Me.ProgressBar1.Minimum = 0
        Me.ProgressBar1.Maximum = 100
        Me.ProgressBar1.Value = 0
    End Sub
    ''' <summary>
    ''' Writes one binary file per selected session. Each result row becomes a 256-byte record built
    ''' in a MemoryStream through bw: header fields, a 40-byte fuel block, the serial number, unit
    ''' codes, raw, scaled and reference-corrected concentrations, then pressures and temperatures.
    ''' Multi-byte numbers are little-endian, and measured values carry a 0x8000 bias so the signed
    ''' range -32768..32767 fits an unsigned 16-bit word.
    ''' </summary>
    Private Sub ExportStartRp()

        ' Fuel block of 40 bytes written into every record. It keeps its contents from one row to
        ' the next, so when the fuel lookup returns Nothing the bytes of the previous fuel, or
        ' zeros at first, are written.
        Dim tabValue(39) As Byte
        Dim arrFuelInSession As Microsoft.VisualBasic.Collection
        Dim zapis As Date
        Dim sngTilt As Double
        Dim intZakres As Integer
        Dim intCounter As Integer = 0
        Dim intData As Integer
        Dim i As Integer
        Dim intZ As Integer = 0
        Dim drResults As SqlCeDataReader = Nothing
        Dim FileName As String
        Dim TempFile As String
        Dim strValue As String = ""
        Dim strBuffer As String = ""

        ' Temp file in the root of the device's file system. It is rebuilt per session and deleted
        ' after the copy to the USB drive.
        TempFile = "\TempExport.rp"
        FileName = ""
        ' Compared with the session's S_FUEL before each record; whenever the two differ, the fuel
        ' block is reloaded from the Fuel table.
        Dim intCurrentFuel As Integer = 0
        arrFuelInSession = Nothing

        Try
            Me.bolProcedureExport = True
            DoEvents()

            ' With no USB drive registered the method returns at once; the Finally block still
            ' resets the flags and the progress bar.
            If Not bolPenDrive Then
                ' Podłożenie dysku nie zostało zarejestrowane 
                Exit Sub
            End If
            DoEvents()

            If Me.bolExitExport Then
                Exit Sub
            End If

            Me.lblInfo.Text = ""

            For intZ = 0 To Me.arrSessionID.Length - 1
                If Me.bolExitExport Then Exit For
                ' Sets lblFileName for this session; the copy step below reads the name back from
                ' that label.
                setFileName(intZ)
                ProgressBar1.Value = 1
                If Val(Me.arrSessionID(intZ).Item("S_ID")) > 0 Then
                    ProgressBar1.Value += 1
                    ' The row count sets the progress maximum to the current value + rows + 1,
                    ' leaving room for one step per record plus the step just below.
                    i = clsDataBase.mCount(clsDataBase.TableName.Result, "R_SESSION_1 = " & Me.arrSessionID(intZ).Item("S_ID").ToString, Nothing)
                    If i > 0 Then
                        ProgressBar1.Maximum = ProgressBar1.Value + i + 1

                        ProgressBar1.Value += 1
                        DoEvents()
                        If Me.bolExitExport Then
                            Exit Sub
                        End If
                        ' The old temp file is removed first because FileMode.CreateNew throws
                        ' when the file already exists.
                        If System.IO.File.Exists(TempFile) Then
                            System.IO.File.Delete(TempFile)
                        End If

                        fs = New FileStream(TempFile, FileMode.CreateNew)
                        ' Records are collected in memory and written to the file in one piece
                        ' after the last row.
                        Dim ms As New MemoryStream(1024)
                        bw = New BinaryWriter(ms)

                        intCounter = 0
                        drResults = Nothing
                        drResults = clsDataBase.mGetDataRecord(clsDataBase.TableName.Result, "*", "R_SESSION_1 = " & Me.arrSessionID(intZ).Item("S_ID").ToString, "R_DATETIME")
                        ' Rows arrive ordered by R_DATETIME, so record numbers follow measurement
                        ' time.
                        Do While drResults.Read

                            ProgressBar1.Value += 1
                            strValue = ""

                            'zapisanie ID sesji do bufora
                            Save2Byte(CInt(drResults.Item("R_SESSION_1")))

                            intData = 0

                            ' Mode byte: Continous gives 0x24, XL gives 0x20, and 3XL gives 0x20
                            ' plus the row's cycle number (cycle 2 gives 0x22). Cyclic, nPoint,
                            ' TimeTable and any other mode leave it 0.
                            If Me.arrSessionID(intZ).Item("S_TYPE") = Constans.Work_Mode.Continous Then
                                intData = &H24
                            ElseIf Me.arrSessionID(intZ).Item("S_TYPE") = Constans.Work_Mode.XL Then
                                intData = &H20
                            ElseIf Me.arrSessionID(intZ).Item("S_TYPE") = Constans.Work_Mode._3XL Then
                                intData = &H20 + CByte(drResults.Item("R_CYCLE_NUMBER"))

                            ElseIf Me.arrSessionID(intZ).Item("S_TYPE") = Constans.Work_Mode.Cyclic Then
                            ElseIf Me.arrSessionID(intZ).Item("S_TYPE") = Constans.Work_Mode.nPoint Then
                            ElseIf Me.arrSessionID(intZ).Item("S_TYPE") = Constans.Work_Mode.TimeTable Then
                            End If

                            ' nadanie nr punktu pomiarowego
                            bw.Write(CByte(intData))
                            ' Running record number written as three bytes, lowest first. Record
                            ' 300 gives 44, 1, 0.
                            intCounter += 1
                            bw.Write(CByte(intCounter Mod &H100))
                            bw.Write(CByte(intCounter \ &H100))
                            bw.Write(CByte(intCounter \ &H10000))

                            'nadanie id Analizy
                            Save2Byte(CInt(Me.arrSessionID(intZ).Item("S_OPERATOR")))

                            'wpisanie œredniego czasu pomiaru
                            Save2Byte(CInt(Me.arrSessionID(intZ).Item("S_AVR_TIME")))
                            ' unit
                            Save2Byte(2, 255, uFreeUnit)
                            'O2 REL
                            Save2Byte(CInt(Me.arrSessionID(intZ).Item("S_O2REL")))

                            ' informacje o gazie
                            'Kod gazu:
                            Save2Byte(0)
                            ' typ gaz
                            Save2Byte(0)
                            'wpisanie czasu pomiaru
                            zapis = drResults.Item("R_DATETIME")

                            'sekundy
                            bw.Write(CByte(((zapis.Second \ 10) * &H10) + (zapis.Second Mod 10)))
                            'minuty
                            bw.Write(CByte(((zapis.Minute \ 10) * &H10) + (zapis.Minute Mod 10)))
                            'godziny
                            bw.Write(CByte(((zapis.Hour \ 10) * &H10) + (zapis.Hour Mod 10)))
                            'dni
                            bw.Write(CByte(((zapis.Day \ 10) * &H10) + (zapis.Day Mod 10)))
                            'miesiac
                            bw.Write(CByte(((zapis.Month \ 10) * &H10) + (zapis.Month Mod 10)))
                            'lata
                            bw.Write(CByte((((zapis.Year - 2000) \ 10) * &H10) + ((zapis.Year - 2000) Mod 10)))

                            'typ paliwa
                            If intCurrentFuel <> Me.arrSessionID(intZ).Item("S_FUEL") Then
                                ' Fuel block layout: bytes 0–19 hold the name padded with spaces,
                                ' 20–35 eight scaled 16-bit little-endian fields, 36 the unit, 37
                                ' the fuel ID and 38–39 zero. For example, F_HV 3000 × 10 = 30000
                                ' is stored as 48 then 117.
                                arrFuelInSession = clsDataBase.mGetRecord(clsDataBase.TableName.Fuel, "*", "F_ID=" & Me.arrSessionID(intZ).Item("S_FUEL").ToString, "")
                                If Not (arrFuelInSession Is Nothing) Then
                                    strBuffer = FuelName(arrFuelInSession.Item("F_NAME"))
                                    For i = 1 To 20
                                        ' Names longer than 20 characters are cut at 20; shorter
                                        ' ones are padded with spaces so the field is always 20
                                        ' bytes.
                                        If i <= strBuffer.Length Then
                                            tabValue(i - 1) = Asc(Mid(strBuffer, i, 1))
                                        Else
                                            tabValue(i - 1) = Asc(" ")
                                        End If
                                    Next i
                                    ' Scales differ per field (×10, ×10, ×10000, ×1000, ×100, ×1,
                                    ' ×100, ×100), and each scaled value is converted to an
                                    ' Integer before being split into low and high bytes. An
                                    ' F_CO2_MAX of 18.5 becomes 185, stored as 185 and 0.
                                    intData = arrFuelInSession.Item("F_CO2_MAX") * 10
                                    tabValue(20) = intData Mod &H100
                                    tabValue(21) = intData \ &H100

                                    intData = arrFuelInSession.Item("F_HV") * 10
                                    tabValue(22) = intData Mod &H100
                                    tabValue(23) = intData \ &H100

                                    intData = arrFuelInSession.Item("F_A1") * 10000
                                    tabValue(24) = intData Mod &H100
                                    tabValue(25) = intData \ &H100

                                    intData = arrFuelInSession.Item("F_B") * 1000
                                    tabValue(26) = intData Mod &H100
                                    tabValue(27) = intData \ &H100

                                    intData = arrFuelInSession.Item("F_ALPHA") * 100
                                    tabValue(28) = intData Mod &H100
                                    tabValue(29) = intData \ &H100

                                    intData = arrFuelInSession.Item("F_FUEL_O2_REL")
                                    tabValue(30) = intData Mod &H100
                                    tabValue(31) = intData \ &H100

                                    intData = arrFuelInSession.Item("F_VSS") * 100
                                    tabValue(32) = intData Mod &H100
                                    tabValue(33) = intData \ &H100

                                    intData = arrFuelInSession.Item("F_VAIR") * 100
                                    tabValue(34) = intData Mod &H100
                                    tabValue(35) = intData \ &H100

                                    tabValue(36) = arrFuelInSession.Item("F_UNIT")
                                    tabValue(37) = arrFuelInSession.Item("F_ID")

                                    tabValue(38) = 0
                                    tabValue(39) = 0


                                End If
                            End If

                            ' The whole 40-byte block is written for every record, whether or not
                            ' it was reloaded.
                            For i = 0 To 39
                                bw.Write(tabValue(i))
                            Next i

                            ' The serial number is read again for every record. Each of its first
                            ' eight characters goes through CByte as a number, so the field needs
                            ' eight digit characters; any other character throws and the export
                            ' ends in the Catch.
                            strBuffer = clsDataBase.mGetField(clsDataBase.TableName.Settings, "SET_SERIAL", "", "").ToString
                            For i = 1 To 8
                                bw.Write(CByte(Mid(strBuffer, i, 1)))
                            Next i

                            ' bajt sterujacy
                            bw.Write(CByte(1))

                            'zapis jednostki dla stezenia O2
                            intZakres = getBlockNo("O2")
                            ' Fifteen one-byte unit codes follow in a fixed order: O2, CO2, CH4,
                            ' CO, NO, NO2, CHx, SO2, H2S, H2, NH3, C2H6, C3H8, dew point and ECo.
                            ' getBlockNo must return 0 to 23 or 115, because only those S_UNIT_
                            ' keys are copied by CreateExportArray.
                            bw.Write(CByte(Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres))))
                            'zapis jednostki enn dla stezenia CO2
                            intZakres = getBlockNo("CO2!")
                            bw.Write(CByte(Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres))))
                            'zapis jednostki dla stezenia CH4
                            intZakres = getBlockNo("CH4")
                            bw.Write(CByte(Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres))))
                            'zapis jednostki dla stezenia CO
                            intZakres = getBlockNo("CO")
                            bw.Write(CByte(Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres))))

                            'zapis jednostki dla stezenia NO
                            intZakres = getBlockNo("NO")
                            bw.Write(CByte(Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres))))
                            'zapis jednostki dla stezenia NO2
                            intZakres = getBlockNo("NO2")
                            bw.Write(CByte(Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres))))
                            'zapis jednostki dla stezenia CHx
                            bw.Write(CByte(0))
                            'zapis jednostki dla stezenia SO2
                            intZakres = getBlockNo("SO2")
                            bw.Write(CByte(Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres))))
                            'zapis jednostki dla stezenia H2S
                            intZakres = getBlockNo("H2S")
                            bw.Write(CByte(Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres))))
                            'zapis jednostki dla stezenia H2
                            intZakres = getBlockNo("H2")
                            bw.Write(CByte(Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres))))
                            'zapis jednostki dla stezenia NH3
                            bw.Write(CByte(0))
                            'zapis jednostki dla stezenia C2H6
                            bw.Write(CByte(0))
                            'zapis jednostki dla stezenia C3H8
                            bw.Write(CByte(0))
                            'zapis jednostki dla punktu rosy
                            bw.Write(CByte(0))
                            'zapis jednostki dla ECo
                            bw.Write(CByte(0))


                            ' Forty zero bytes fill the block that follows the unit codes.
                            For i = 0 To 39
                                'CODE:
                                bw.Write(CByte(0))
                            Next i

                            ''zapisanie wartoœci stê¿enia dla poszczegolnych zakresow
                            'zakres O2
                            intZakres = getBlockNo("O2")
                            ' Measured values are biased by 0x8000 before storage. A raw -5
                            ' becomes 32763, written as 251, 127. The converting overload changes
                            ' the word from the session's unit code to the target unit when the
                            ' two codes differ.
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uProc)
                            'zakres CO2
                            intZakres = getBlockNo("CO2!")
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uProc)
                            'zakres CH4
                            intZakres = getBlockNo("CH4")
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uPPM)
                            'zakres CO
                            intZakres = getBlockNo("CO")
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uPPM)
                            'zakres NO
                            intZakres = getBlockNo("NO")
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uPPM)
                            'zakres NO2
                            intZakres = getBlockNo("NO2")
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uPPM)


                            'zakres CHx
                            Save2Byte(0, 255, uFreeUnit)
                            'zakres SO2
                            intZakres = getBlockNo("SO2")
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uPPM)
                            'zakres H2S
                            intZakres = getBlockNo("H2S")
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uPPM)
                            'zakres H2
                            intZakres = getBlockNo("H2")
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uPPM)

                            'zakres ECO
                            intZakres = 115 ' block no for Eco
                            ' Eco uses block 115 directly rather than getBlockNo; its S_UNIT_115
                            ' and R_115_VALUE keys are handled separately from blocks 0–23.
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uPPM)

                            ' zakres NH3
                            Save2Byte(0, 255, uFreeUnit)
                            'zakres C2H6
                            Save2Byte(0, 255, uFreeUnit)
                            'zakres C3H8
                            Save2Byte(0, 255, uFreeUnit)
                            ' zakres RUNAV
                            Save2Byte(0, 255, uFreeUnit)

                            ' zapisanie wartoœéci stê¿enia dla wyliczonego zakresu

                            Dim tabRequivalent(13) As Double

                            ' Per-gas multipliers for the two scaled sections below: index 0 feeds
                            ' CO, 1 NO, 2 NO2, 4 SO2, 5 H2S, 6 H2 and 7 ECO.
                            tabRequivalent(0) = 1.25
                            tabRequivalent(1) = 1.34
                            tabRequivalent(2) = 2.056
                            tabRequivalent(3) = 2.056
                            tabRequivalent(4) = 2.86
                            tabRequivalent(5) = 1.521
                            tabRequivalent(6) = 0.09
                            tabRequivalent(7) = 0.76
                            tabRequivalent(8) = 3.164
                            tabRequivalent(9) = 1.627
                            tabRequivalent(10) = 1
                            tabRequivalent(11) = 1


                            ' zakres CO
                            intZakres = getBlockNo("CO") ' block no for CO
                            ' Scaled section: raw value × multiplier, rounded by CInt, plus the
                            ' bias, with no unit conversion. CO 100 × 1.25 = 125 becomes 32893,
                            ' written as 125, 128.
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE") * tabRequivalent(0)) + &H8000)
                            'zakres NO
                            intZakres = getBlockNo("NO") ' block no for NO
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE") * tabRequivalent(1)) + &H8000)
                            'zakres NO2
                            intZakres = getBlockNo("NO2") ' block no for NO2
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE") * tabRequivalent(2)) + &H8000)
                            'zakres N2
                            Save2Byte(0)
                            'zakres SO2
                            intZakres = getBlockNo("SO2") ' block no for SO2
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE") * tabRequivalent(4)) + &H8000)
                            'zakres H2S
                            intZakres = getBlockNo("H2S") ' block no for H2S
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE") * tabRequivalent(5)) + &H8000)
                            'zakres H2
                            intZakres = getBlockNo("H2") ' block no for H2
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE") * tabRequivalent(6)) + &H8000)

                            'zakres ECO
                            intZakres = 115 ' block no for Eco
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE") * tabRequivalent(7)) + &H8000)

                            ' zakres NH3
                            Save2Byte(0, 255, uFreeUnit)
                            'zakres C2H6
                            Save2Byte(0, 255, uFreeUnit)
                            'zakres C3H8
                            Save2Byte(0, 255, uFreeUnit)
                            ' zakres RUNAV
                            Save2Byte(0, 255, uFreeUnit)

                            ' wartosci przeliczone na tlen odniesienia
                            intZakres = getBlockNo("O2")
                            ' Correction ratio (0.2095 − S_O2REL) / (0.2095 − O2 reading). With
                            ' S_O2REL 0.1095 and a reading of 0.1595 the ratio is 0.1 / 0.05 = 2,
                            ' so CO 100 is written as 100 × 1.25 × 2 = 250 plus the bias. A
                            ' reading equal to 0.2095 makes the divisor zero, and the later CInt
                            ' calls then throw.
                            sngTilt = (0.2095 - Me.arrSessionID(intZ).Item("S_O2REL")) / (0.2095 - drResults.Item("R_" & CStr(intZakres) & "_VALUE"))

                            ' zakres CO
                            intZakres = getBlockNo("CO")
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE") * tabRequivalent(0) * sngTilt) + &H8000)
                            'zakres NO
                            intZakres = getBlockNo("NO")
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE") * tabRequivalent(1) * sngTilt) + &H8000)
                            'zakres NO2
                            intZakres = getBlockNo("NO2")
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE") * tabRequivalent(2) * sngTilt) + &H8000)
                            'zakres N2
                            Save2Byte(0)
                            'zakres SO2
                            intZakres = getBlockNo("SO2")
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE") * tabRequivalent(4) * sngTilt) + &H8000)
                            'zakres H2S
                            intZakres = getBlockNo("H2S")
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE") * tabRequivalent(5) * sngTilt) + &H8000)
                            'zakres H2
                            intZakres = getBlockNo("H2")
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE") * tabRequivalent(6) * sngTilt) + &H8000)

                            'zakres ECO
                            intZakres = 115 ' block no for Eco
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE") * tabRequivalent(7) * sngTilt) + &H8000)

                            ' zakres NH3
                            Save2Byte(0)
                            'zakres C2H6
                            Save2Byte(0)
                            'zakres C3H8
                            Save2Byte(0)
                            ' zakres RUNAV
                            Save2Byte(0)

                            ' zakres Pdif
                            intZakres = getBlockNo("Pdif") 'zakres Pdif
                            ' Pressures are converted to uhPa and the temperatures below to uCelc,
                            ' each from its session unit code.
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uhPa)
                            ' zakres Pabs
                            intZakres = getBlockNo("Pabs") 'zakres Pabs
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uhPa)
                            ' zakres Tamb
                            intZakres = getBlockNo("Tamb") 'zakres Tamb
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uCelc)
                            ' zakres Tgas
                            intZakres = getBlockNo("Tgas") 'zakres Tgas
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uCelc)
                            ' zakres T1
                            intZakres = getBlockNo("T1") 'zakres T1
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uCelc)
                            ' zakres T2
                            intZakres = getBlockNo("T2") 'zakres T2
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uCelc)
                            ' zakres T3
                            intZakres = getBlockNo("T3") 'zakres T3
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uCelc)
                            ' zakres T4
                            intZakres = getBlockNo("T4") 'zakres T4
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uCelc)
                            ' zakres T5
                            intZakres = getBlockNo("T5") 'zakres T5
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uCelc)
                            ' zakres T6
                            intZakres = getBlockNo("T6") 'zakres T6
                            Save2Byte(CInt(drResults.Item("R_" & CStr(intZakres) & "_VALUE")) + &H8000, Me.arrSessionID(intZ).Item("S_UNIT_" & CStr(intZakres)), uCelc)

                            ' zakresy puste
                            Save2Byte(0, 255, uFreeUnit)
                            ' Seven empty words, then sixteen zero bytes, close the record. The
                            ' running total is 24 header bytes, 40 fuel, 8 serial, 1 control, 15
                            ' unit codes, 40 zeros, 30 raw, 24 scaled, 24 corrected, 20 pressure
                            ' and temperature and 14 empty, plus these 16, for 256 bytes per row.
                            Save2Byte(0, 255, uFreeUnit)
                            Save2Byte(0, 255, uFreeUnit)
                            Save2Byte(0, 255, uFreeUnit)
                            Save2Byte(0, 255, uFreeUnit)
                            Save2Byte(0, 255, uFreeUnit)
                            Save2Byte(0, 255, uFreeUnit)


                            For i = 0 To 15
                                bw.Write(CByte(0))
                            Next i

                            DoEvents()
                            ' A cancel here exits without copying; the temp file is left behind
                            ' and the Finally closes bw, fs and the reader.
                            If Me.bolExitExport Then
                                Exit Sub
                            End If
                        Loop
                        drResults.Close()
                        drResults = Nothing
                        ' The buffer must be copied to the file before bw is closed, because
                        ' closing the BinaryWriter also closes the MemoryStream it wraps.
                        ms.WriteTo(fs)
                        bw.Close()
                        bw = Nothing
                        fs.Close()
                        fs = Nothing
                        ms.Close()
                        ms = Nothing

                        DoEvents()
                        If Me.bolExitExport Then
                            Exit Sub
                        End If
                        ' Two more steps are added so the copy and the following steps still fit
                        ' under the maximum.
                        ProgressBar1.Maximum += 2
                        ProgressBar1.Value += 1
                        DoEvents()
                        If Me.bolExitExport Then
                            Exit Sub
                        End If
                        FileName = Me.lblFileName.Text
                        ' Copies into the results folder of the active USB drive, overwriting a
                        ' file of the same name.
                        File.Copy(TempFile, strActiveUSB & "mPhoton\results\" & FileName, True)
                        ' About one second of 50 ms pauses with DoEvents between the copy and
                        ' deleting the temp file, keeping the UI responsive.
                        For i = 1 To 20
                            System.Threading.Thread.Sleep(50)
                            DoEvents()
                        Next

                        System.IO.File.Delete(TempFile)
                    Else
                        ' A session with no results writes no file; the loop pauses two seconds
                        ' and moves on.
                        DoEvents()
                        System.Threading.Thread.Sleep(2000)

                    End If
                End If
            Next intZ

            ' Shown after the loop ends normally or through its Exit For cancel check; the Exit
            ' Sub cancel paths skip this message.
            MyMsgBox(cDecisionIco.INFO, arrLang("frmExport_000"), arrLang("frmExport_024"))
        Catch ex As Exception

            MyMsgBox(cDecisionIco.EXCLAMATION, arrLang("frmExport_000"), arrLang("frmExport_025"))
            ' Closed and set to Nothing here so the Finally's null-guarded closes do not act on
            ' them a second time.
            If Not fs Is Nothing Then
                fs.Close()
                fs = Nothing
            End If
            If Not bw Is Nothing Then
                bw.Close()
                bw = Nothing
            End If
        Finally
            If Not bw Is Nothing Then
                bw.Close()
                bw = Nothing
            End If
            If Not fs Is Nothing Then
                fs.Close()
                fs = Nothing
            End If
            If Not drResults Is Nothing Then
                drResults.Close()
                drResults = Nothing
            End If
            ' Clearing both flags lets the next button press start a new export, and FormReload
            ' resets the progress bar.
            Me.bolProcedureExport = False
            Me.bolExitExport = False
            FormReload()
        End Try
    End Sub
    ''' <summary>
    ''' Writes one little-endian 16-bit word through bw, converting from the unit code old_unit to
    ''' new_unit first when the codes differ. Any value outside 0..65535, before or after
    ''' conversion, is written as 0, 0, so each call adds exactly two bytes.
    ''' </summary>
    Private Sub Save2Byte(ByVal sngValue As Single, ByVal old_unit As Byte, ByVal new_unit As Unit)
        Dim bzero As New Unit
        If (sngValue > &HFFFF) Or (sngValue < 0) Then
            bw.Write(CByte(0))
            bw.Write(CByte(0))
        Else
            ' Conversion happens only when the codes differ. The result is rounded and
            ' range-checked again, and a converted value out of range becomes zero.
            If old_unit <> new_unit.PhotonCode Then
                sngValue = ChangeUnit(sngValue, getUnit(old_unit, bzero), new_unit, False)
                sngValue = CSng(Math.Round(sngValue))
                If (sngValue > &HFFFF) Or (sngValue < 0) Then sngValue = 0
            End If
            ' Low byte first: 1000 gives 1000 Mod 256 = 232 then 1000 \ 256 = 3.
            bw.Write(CByte(sngValue Mod &H100))
            bw.Write(CByte(sngValue \ &H100))
        End If
    End Sub
    ''' <summary>
    ''' Same two-byte little-endian write without unit conversion; values outside 0..65535 become 0,
    ''' 0.
    ''' </summary>
    Private Sub Save2Byte(ByVal sngValue As Single)
        If (sngValue > &HFFFF) Or (sngValue < 0) Then
            bw.Write(CByte(0))
            bw.Write(CByte(0))
        Else
            bw.Write(CByte(sngValue Mod &H100))
            bw.Write(CByte(sngValue \ &H100))
        End If
    End Sub
    ''' <summary>
    ''' Writes one delimited Unicode text file per selected session. The file starts with three
    ''' preamble lines and a header row, followed by one line per group of intTimeAvr / 2 results.
    ''' Each line carries the group's counters and times, then a value and unit column pair per
    ''' existing block, averaged over the group and passed through exportBuffers so derived values
    ''' are included.
    ''' </summary>
    Private Sub ExportStartCsv()

        Dim SWRITE As TextWriter = Nothing

        Dim TempFile As String
        Dim FileName As String
        Dim strValue As String = ""
        Dim strUnit As String = ""
        Dim strBuffer As String = ""
        Dim strExportBuffer As String = ""
        TempFile = "\TempExport.csv"
        FileName = ""

        ' Accumulators indexed 0 to 32: 0 to 23 for result blocks, 24 for block 115, and 25 to 32
        ' for analog channels 0 to 7, each mapped to block 99 + channel. MeasureStart holds the
        ' running sum and BufSize the count.
        Dim MeasureValue(32) As Double 'STEPFR
        Dim MeasureStart(32) As Double 'STEPTO

        ' Rows per output line. An averaging time of 10 s groups 5 rows; TimeAvrEdit keeps the
        ' time even, so the halving is exact.
        Dim MeasureAvr As Integer = CInt(Me.intTimeAvr / 2)
        Dim MeasureresultsNr As Integer
        Dim BufSize(32) As Integer
        Dim AvrCounter As Integer = 0
        Dim ResultCounter As Integer = 0
        Dim FirstResultReaded As Boolean = False
        Dim CurrentResultTime As Date = Date.Now
        Dim zapis As Date
        Dim CurrentValue As Double = 0
        Dim arrExportSessionsData() As Microsoft.VisualBasic.Collection = Nothing
        Dim arrExportHourAvr As Dictionary(Of String, ArrayList) = Nothing
        Dim CurrentAnaInResults As SqlCeDataReader = Nothing
        Dim drResults As SqlCeDataReader = Nothing
        Dim arrMeasureIntID As ArrayList = Nothing
        Dim intID As Integer
        Dim intZakress As Integer = 0


        Dim i, j As Integer


        Try
            Me.bolProcedureExport = True
            DoEvents()

            ' Without a registered USB drive the method returns at once; the Finally still resets
            ' the flags and buffers.
            If Not bolPenDrive Then
                ' Podłożenie dysku nie zostało zarejestrowane 
                Exit Sub
            End If
            DoEvents()

            If Me.bolExitExport Then
                Exit Sub
            End If

            Me.lblInfo.Text = ""

            For i = 0 To Me.arrSessionID.Length - 1
                If Me.bolExitExport Then Exit For
                ' Sets lblFileName for this session; the copy step reads the name from that label.
                setFileName(i)
                ProgressBar1.Value = 5
                If Val(Me.arrSessionID(i).Item("S_ID")) > 0 Then
                    ProgressBar1.Value += 1
                    MeasureresultsNr = clsDataBase.mCount(clsDataBase.TableName.Result, "R_SESSION_1 = " & Me.arrSessionID(i).Item("S_ID").ToString, Nothing)
                    If MeasureresultsNr > 0 Then
                        ' Blocks and buffers are rebuilt for each session, so units, precision and
                        ' analog settings never carry over from the previous one.
                        Array.Clear(arrExportMeasureBlocks, 0, arrExportMeasureBlocks.Length)
                        Me.exportBuffers = New clsBuffers(1, arrExportMeasureBlocks)
                        Me.exportBuffers.SetParameters(
                            Me.arrSessionID(i).Item("S_O2REL"),
                            Me.arrSessionID(i).Item("F_CO2_MAX"),
                            Me.arrSessionID(i).Item("S_NO_IN_NOX"),
                            Me.arrSessionID(i).Item("F_ALPHA"),
                            Me.arrSessionID(i).Item("F_A1"),
                            Me.arrSessionID(i).Item("F_B"))


                        Me.arrAnaInSettings = clsDataBase.mGetRecord(clsDataBase.TableName.AnaInSettings, "*", "AI_UID=" & Me.arrSessionID(i).Item("S_OPERATOR") & " AND AI_SID=" & Me.arrSessionID(i).Item("S_ID"), "")
                        ' Loads user variables shared by all operators (UV_UID 0) and those of the
                        ' session's operator. Only the first entry per UV_ID is kept, keyed by
                        ' that ID for lookups in initAnaIns.
                        arrExportSessionsData = clsDataBase.mGetRecords(clsDataBase.TableName.UserVariables, "*", "(UV_UID=0 OR UV_UID=" & Me.arrSessionID(i).Item("S_OPERATOR") & ") AND UV_SID=" & Me.arrSessionID(i).Item("S_ID"), "")
                        If Not arrExportSessionsData Is Nothing Then
                            Me.arrUserVar = New Microsoft.VisualBasic.Collection
                            For j = 0 To arrExportSessionsData.Length - 1
                                If Not Me.arrUserVar.Contains(arrExportSessionsData(j).Item("UV_ID")) Then Me.arrUserVar.Add(arrExportSessionsData(j), arrExportSessionsData(j).Item("UV_ID"))
                            Next
                        Else
                            Me.arrUserVar = Nothing
                        End If
                        ' A session with fewer rows than one averaging group gets a warning and no
                        ' file.
                        If MeasureresultsNr < MeasureAvr Then
                            MyMsgBox(cDecisionIco.EXCLAMATION, arrLang("frmExport_000"), arrLang("frmExport_018") & vbCrLf & arrLang("frmExport_019"))
                            Continue For
                        End If

                        ProgressBar1.Maximum = ProgressBar1.Value + MeasureresultsNr + 2
                        ProgressBar1.Value += 1
                        DoEvents()
                        If Me.bolExitExport Then
                            Exit Sub
                        End If
                        If System.IO.File.Exists(TempFile) Then
                            System.IO.File.Delete(TempFile)
                        End If


                        ' The file is opened for append, but it was just deleted, so each session
                        ' starts empty; the text is written as UTF-16.
                        SWRITE = New StreamWriter(TempFile, True, System.Text.Encoding.Unicode)

                        ResultCounter = 0
                        drResults = Nothing

                        drResults = clsDataBase.mGetDataRecord(clsDataBase.TableName.Result, "*", "R_SESSION_1 = " & Me.arrSessionID(i).Item("S_ID").ToString, "R_DATETIME")

                        Dim firstAnaInID As Integer
                        Dim lastAnaInID As Integer
                        ' The range of result IDs in this session is used to count matching analog
                        ' rows. rowsCount stays 0 when the session has a single result ID or no
                        ' analog rows, and analog blocks 99 to 106 are then not created.
                        CurrentAnaInResults = clsDataBase.mGetDataRecord(clsDataBase.TableName.Result, "MIN(R_ID), MAX(R_ID)", "R_SESSION_1=" & Me.arrSessionID(i).Item("S_ID").ToString, "")
                        If Not CurrentAnaInResults Is Nothing Then
                            If CurrentAnaInResults.Read() Then
                                firstAnaInID = CurrentAnaInResults.GetValue(0)
                                lastAnaInID = CurrentAnaInResults.GetValue(1)
                            End If
                            CurrentAnaInResults.Close()
                        End If

                        Dim rowsCount As Integer = 0

                        If lastAnaInID > firstAnaInID Then
                            rowsCount = clsDataBase.mGetField(clsDataBase.TableName.AnaInResults, "COUNT(AIR_RES_ID)", "AIR_RES_ID BETWEEN " & firstAnaInID & " AND " & lastAnaInID, "")
                        End If

                        ' Three preamble lines: the averaging time, the number of results and a
                        ' "---" separator.
                        strValue = arrLang("frmExport_021") & " :" & Me.intTimeAvr & "s"
                        SWRITE.WriteLine(strValue)
                        strValue = arrLang("frmExport_022") & ": " & CStr(MeasureresultsNr)
                        SWRITE.WriteLine(strValue)
                        strValue = "---"
                        SWRITE.WriteLine(strValue)

                        ProgressBar1.Value += 1

                        ' The first six header columns match the fixed fields written on each data
                        ' line. The per-block columns are appended while the first row is
                        ' processed.
                        strValue = """" & arrLang("frmExport_006") & """" & strTxtDelimiter
                        strValue &= """" & arrLang("frmExport_007") & " 1""" & strTxtDelimiter
                        strValue &= """" & arrLang("frmExport_007") & " 2""" & strTxtDelimiter
                        strValue &= """" & arrLang("frmExport_023") & """" & strTxtDelimiter
                        strValue &= """" & arrLang("frmExport_008") & """" & strTxtDelimiter
                        strValue &= """" & arrLang("frmExport_009") & """" & strTxtDelimiter

                        Do While drResults.Read
                            DoEvents()
                            If Me.bolExitExport Then
                                Exit Sub
                            End If
                            ProgressBar1.Value += 1
                            ResultCounter += 1
                            ' The first row of each group supplies the "from" time of its line.
                            If AvrCounter = 0 Then
                                CurrentResultTime = drResults.Item(1)
                            End If


                            ' The analog row is looked up by the result's ID in column 0 and
                            ' disposed at the end of each row.
                            CurrentAnaInResults = clsDataBase.mGetDataRecord(clsDataBase.TableName.AnaInResults, "*", "AIR_RES_ID = " & drResults.GetValue(0), "")
                            If Not CurrentAnaInResults Is Nothing Then
                                CurrentAnaInResults.Read()
                            End If
                            ' One pass over all 120 slots accumulates values for slots 0 to 32. On
                            ' the first row it also creates blocks and appends header columns. A
                            ' header column appears only if its block exists when the pass reaches
                            ' that slot; blocks 99 to 114 are created at slots 25 to 32, earlier
                            ' in the same pass.
                            For intZakress = 0 To Me.arrExportMeasureBlocks.Length - 1
                                DoEvents()
                                If Me.bolExitExport Then
                                    Exit Sub
                                End If

                                ' Slots 0 to 23 read result columns 5 to 28. Slot 24 reads column
                                ' 29 but stores into block 115.
                                If intZakress < 25 Then
                                    intID = intZakress
                                    If intZakress = 24 Then
                                        intID = 115
                                    End If
                                    CurrentValue = CInt(drResults.Item(5 + intZakress))

                                    ' 32767 marks a missing value. Unless All results is active it
                                    ' is left out of the sum and count, and on the first row the
                                    ' block is then not created.
                                    If CurrentValue = 32767 And Not btnAllresults.Active Then Continue For
                                    MeasureStart(intZakress) += CurrentValue
                                    BufSize(intZakress) += 1

                                    If ResultCounter = 1 Then
                                        Me.arrExportMeasureBlocks(intID) = New measurementBlock(intID, intID, Me.arrSessionID(i).Item("S_UNIT_" & intID.ToString), Me.arrSessionID(i).Item("S_DP_" & intID.ToString), 255)
                                    End If

                                ElseIf intZakress < 33 Then
                                    ' Slots 25 to 32 map to channels 0 to 7 and read AnaInResults
                                    ' columns 3 to 10.
                                    intID = intZakress Mod 25
                                    If Not CurrentAnaInResults Is Nothing Then

                                        CurrentValue = CDbl(CurrentAnaInResults.Item(intID + 3))
                                        If CurrentValue = 32767 And Not btnAllresults.Active Then Continue For
                                        MeasureStart(intZakress) += CurrentValue
                                        BufSize(intZakress) += 1
                                    End If

                                    If ResultCounter = 1 And rowsCount > 0 Then
                                        'ustawienie parametrow sondy
                                        Me.arrExportMeasureBlocks(99 + intID) = New AnaInBlock(99 + intID, intID, "uV", 0, 0)
                                    End If
                                End If
                                If ResultCounter = 1 Then
                                    ' At slot 25 of the first row, with Calculated active, the
                                    ' derived blocks and analog blocks 107 to 114 are set up
                                    ' before the pass reaches their slots.
                                    If (intZakress = 25) And btnCalculated.Active Then
                                        modCalculations.InitDependsBlocks(Me.exportBuffers)
                                        initAnaIns() 'ustawienie parametrow sondy
                                    End If
                                    ' Slots 24 to 39 get no header columns; block 115's columns
                                    ' are added when the pass reaches slot 115.
                                    If intZakress >= 24 And intZakress <= 39 Then
                                        Continue For
                                    End If

                                    If Me.arrExportMeasureBlocks(intZakress) Is Nothing Then
                                        Continue For
                                    End If
                                    Me.exportBuffers.CreateBuffer(intZakress, True)

                                    'OK
                                    If intZakress <> 98 Then
                                        'wpisanie nazwy gazu do paska tytolowego
                                        If intZakress = 1 Then
                                            strValue &= """" & clsDataBase.NazwaWgBloku(98) & ": " & arrLang("frmExport_010") & """" & strTxtDelimiter
                                            strValue &= """" & clsDataBase.NazwaWgBloku(98) & ": " & arrLang("frmExport_011") & """" & strTxtDelimiter
                                        Else
                                            strValue &= """" & Me.arrExportMeasureBlocks(intZakress).name & ": " & arrLang("frmExport_010") & """" & strTxtDelimiter
                                            strValue &= """" & Me.arrExportMeasureBlocks(intZakress).name & ": " & arrLang("frmExport_011") & """" & strTxtDelimiter

                                        End If
                                    End If
                                End If


                            Next ' ktory zakres
                            ' The header row is complete only after the first row's full pass, so
                            ' it is written here, followed by the derived-buffer setup.
                            If ResultCounter = 1 Then
                                SWRITE.WriteLine(strValue)
                                Me.exportBuffers.initDependsBuffers()

                            End If

                            AvrCounter += 1
                            ' A line is written when the group is full or the last row is reached,
                            ' so the final line may cover fewer rows; its row count appears in the
                            ' fourth column.
                            If AvrCounter >= MeasureAvr Or ResultCounter >= MeasureresultsNr Then '


                                ' Fixed fields: result number, group start time, this row's time,
                                ' rows in the group, then result columns 2 and 3.
                                strExportBuffer = """" & ResultCounter & """" & strTxtDelimiter
                                strExportBuffer &= """" & CurrentResultTime.ToString("yyyy-MM-dd HH:mm:ss") & """" & strTxtDelimiter
                                zapis = drResults.Item(1)
                                strExportBuffer &= """" & zapis.ToString("yyyy-MM-dd HH:mm:ss") & """" & strTxtDelimiter
                                strExportBuffer &= """" & CStr(AvrCounter) & """" & strTxtDelimiter


                                strExportBuffer &= """" & drResults(2) & """" & strTxtDelimiter
                                strExportBuffer &= """" & drResults(3) & """" & strTxtDelimiter

                                For intZakress = 0 To MeasureStart.Length - 1
                                    DoEvents()
                                    If Me.bolExitExport Then
                                        Exit Sub
                                    End If
                                    If intZakress > 24 And intZakress < 33 Then
                                        ' Slot to block mapping: 27 gives 99 + 2 = 101, slots
                                        ' below 24 keep their number, and 24 gives 115.
                                        intID = 99 + intZakress Mod 25
                                    ElseIf intZakress < 24 Then
                                        intID = intZakress
                                    Else
                                        intID = 115
                                    End If
                                    If Me.arrExportMeasureBlocks(intID) Is Nothing And Not btnAllresults.Active Then
                                        Continue For
                                    End If

                                    ' Rows 100, 102, 104, 106 and 108 average to 104. A slot with
                                    ' no counted rows gets 0x7FFF, and that value or −0x8000 sets
                                    ' the block's errors to 6.
                                    If BufSize(intZakress) > 0 Then
                                        CurrentValue = MeasureStart(intZakress) / BufSize(intZakress)
                                    Else
                                        CurrentValue = &H7FFF
                                    End If

                                    If (CurrentValue = -&H8000) Or (CurrentValue = &H7FFF) Then
                                        If (Me.arrExportMeasureBlocks(intID) IsNot Nothing) Then Me.arrExportMeasureBlocks(intID).errors = 6
                                    Else
                                        If (Me.arrExportMeasureBlocks(intID) IsNot Nothing) Then Me.arrExportMeasureBlocks(intID).errors = 0
                                    End If

                                    exportBuffers.AddValueToBuffer(intID, CInt(CurrentValue))

                                    ' Sums and counts restart for the next group.
                                    MeasureStart(intZakress) = 0
                                    BufSize(intZakress) = 0
                                Next
                                ' Runs after every direct value of the group is added, so derived
                                ' buffers use this group's averages.
                                Me.exportBuffers.refreshDependsBuffers()
                                ' Uses the same skip rules as the header (slots 24 to 39, slot 98
                                ' and missing blocks), so values line up with the header columns.
                                For intBlock As Integer = 0 To Me.arrExportMeasureBlocks.Length - 1
                                    Dim intNr1 As Integer = intBlock
                                    If intBlock >= 24 And intBlock <= 39 Then
                                        Continue For
                                    End If
                                    If Me.arrExportMeasureBlocks(intNr1) Is Nothing Or intBlock = 98 Then Continue For
                                    If intBlock = 1 And Not (Me.arrExportMeasureBlocks(98) Is Nothing) Then intNr1 = 98

                                    Dim intDP As Integer = Me.arrExportMeasureBlocks(intNr1).displayUnit.DP
                                    ' A precision from 1 to 254 sets that many decimals; anything
                                    ' else prints whole numbers.
                                    If intDP > 0 And intDP < 255 Then
                                        nfiFormat.NumberDecimalDigits = intDP
                                    Else
                                        nfiFormat.NumberDecimalDigits = 0
                                    End If

                                    CurrentValue = Me.exportBuffers.getLastAvrValue(intNr1)
                                    ' "---" is written for a missing-value average or for errors
                                    ' above 4, including the 6 set above.
                                    If (CurrentValue = -&H8000) Or (CurrentValue = &H7FFF) Or Me.arrExportMeasureBlocks(intNr1).errors > 4 Then

                                        strBuffer = "---"

                                    Else
                                        ' The stored integer is scaled by the block's precision.
                                        ' 2095 with precision 2 prints "20,95" with a comma
                                        ' separator or "20.95" with a dot.
                                        strBuffer = (CurrentValue / (10 ^ intDP)).ToString(nfiFormat)
                                    End If
                                    strUnit = Me.arrExportMeasureBlocks(intNr1).displayUnit.ToString
                                    strExportBuffer &= """" & strBuffer & """" & strTxtDelimiter
                                    strExportBuffer &= """" & strUnit & """" & strTxtDelimiter
                                Next intBlock
                                SWRITE.WriteLine(strExportBuffer)
                                ' AvrCounter back at 0 makes the next row set the next group's
                                ' start time.
                                CurrentResultTime = Date.Now
                                AvrCounter = 0

                            End If 'liczba elementow=liczba russltatow do wyliczania srednich
                            If Not CurrentAnaInResults Is Nothing Then
                                CurrentAnaInResults.Dispose()
                            End If

                        Loop 'do waith resulta
                        drResults.Close()
                        drResults = Nothing

                        ' The writer is closed before the copy so the whole text is on disk.
                        SWRITE.Close()
                        SWRITE = Nothing
                        DoEvents()
                        If Me.bolExitExport Then
                            Exit Sub
                        End If
                        ProgressBar1.Maximum += 2
                        ProgressBar1.Value += 1
                        DoEvents()
                        If Me.bolExitExport Then
                            Exit Sub
                        End If
                        FileName = Me.lblFileName.Text
                        ' Copies into the results folder of the active USB drive, overwriting a
                        ' file of the same name.
                        File.Copy(TempFile, strActiveUSB & "mPhoton\results\" & FileName, True)

                        ' About one second of 50 ms pauses with DoEvents before the temp file is
                        ' deleted.
                        For j = 1 To 20
                            System.Threading.Thread.Sleep(50)
                            DoEvents()
                        Next

                        System.IO.File.Delete(TempFile)
                    Else
                        ' A session with no results writes no file; the loop pauses two seconds
                        ' and moves on.
                        DoEvents()
                        System.Threading.Thread.Sleep(2000)
                    End If
                End If
            Next i


            MyMsgBox(cDecisionIco.INFO, arrLang("frmExport_000"), arrLang("frmExport_024"))
        Catch ex As Exception
            MyMsgBox(cDecisionIco.EXCLAMATION, arrLang("frmExport_000"), arrLang("frmExport_025"))
            ' The log line includes the slot index reached, to locate the block being processed.
            Debug.WriteLine("ExportStartCsv error: " & ex.Message & ControlChars.NewLine & vbTab & "z=" & intZakress.ToString)

        Finally
            ' Blocks and buffers are released here on every exit path, including cancel, and the
            ' flags are reset so the next press starts a new export.
            Me.bolProcedureExport = False
            Me.bolExitExport = False
            Array.Clear(arrExportMeasureBlocks, 0, arrExportMeasureBlocks.Length)
            If (Me.exportBuffers IsNot Nothing) Then
                Me.exportBuffers.Dispose()
            End If
            FormReload()
            If Not CurrentAnaInResults Is Nothing Then
                CurrentAnaInResults.Close()
                CurrentAnaInResults = Nothing
            End If

            If Not arrExportHourAvr Is Nothing Then
                arrExportHourAvr.Clear()
                arrExportHourAvr = Nothing
            End If

            If Not arrMeasureIntID Is Nothing Then
                arrMeasureIntID.Clear()
                arrMeasureIntID = Nothing
            End If
            If Not drResults Is Nothing Then
                drResults.Close()
                drResults = Nothing
            End If
            If Not arrExportSessionsData Is Nothing Then
                arrExportSessionsData = Nothing
            End If

            If Not SWRITE Is Nothing Then
                SWRITE.Close()
                SWRITE = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Restores the options saved by FormClose, using the current control values as defaults, and
    ''' sets the averaging time from the first session. Nothing changes when no session was loaded.
    ''' </summary>
    Private Sub FormShow()
        Dim arrDefaultValue As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection
        Dim objRegistry As Microsoft.Win32.RegistryKey

        If Not Me.arrSessionID Is Nothing AndAlso Me.arrSessionID.Length > 0 Then
            Me.intTimeAvr = Me.arrSessionID(0).Item("S_AVR_TIME")
            ' Out-of-range stored times (below 2 or above 3600) fall back to 2 seconds.
            If Me.intTimeAvr < 2 Or Me.intTimeAvr > 3600 Then Me.intTimeAvr = 2

            'reading registry for Form settings
            objRegistry = Registry.CurrentUser.CreateSubKey("Software\mPhoton\frmExport")
            If Not objRegistry Is Nothing Then
                Me.btnAllresults.Active = objRegistry.GetValue("AllResults", Me.btnAllresults.Active)
                Me.btnCalculated.Active = objRegistry.GetValue("Calcullated", Me.btnCalculated.Active)
                Me.cbFileType.SelectedIndex = objRegistry.GetValue("FileType", Me.cbFileType.SelectedIndex)
                Me.cbDecimalSep.SelectedIndex = objRegistry.GetValue("DecimalSep", Me.cbDecimalSep.SelectedIndex)
                Me.cbTxtDelimiter.SelectedIndex = objRegistry.GetValue("TxtDelimiter", Me.cbTxtDelimiter.SelectedIndex)

                If Not objRegistry Is Nothing Then
                    objRegistry.Flush()
                    objRegistry.Close()
                End If
            End If

            FormReload()
        End If
    End Sub

    ''' <summary>
    ''' Toggles the dot/comma flag and saves it to the person settings row identified by
    ''' intPersonSettingsID, then refreshes the form.
    ''' </summary>
    Private Sub DecimentalPointChange(ByVal sender As Object, ByVal e As MouseEventArgs)

        Me.bolDecimentalAsDot = Not Me.bolDecimentalAsDot
        clsDataBase.mSaveRecord(clsDataBase.TableName.PersonSettings, "PS_EXPORT_DEC_POINT", IIf(Me.bolDecimentalAsDot, "1", "0"), "PS_ID=" & Me.intPersonSettingsID.ToString)
        FormReload()
    End Sub
    ''' <summary>
    ''' The "TAB" entry is mapped to a tab character; ";" and "," are used as written.
    ''' </summary>
    Private Sub cbTxtDelimiter_changed(ByVal sender As Object, ByVal e As EventArgs)
        If cbTxtDelimiter.SelectedItem.Equals("TAB") Then
            strTxtDelimiter = vbTab
        Else
            strTxtDelimiter = cbTxtDelimiter.SelectedItem
        End If

    End Sub
    ''' <summary>
    ''' Changes only how CSV values are formatted; the binary export ignores it.
    ''' </summary>
    Private Sub cbDecimalSep_changed(ByVal sender As Object, ByVal e As EventArgs)
        nfiFormat.NumberDecimalSeparator = cbDecimalSep.SelectedItem
    End Sub
    ''' <summary>
    ''' Refreshes the shown file name for the first session, since the extension and suffix depend
    ''' on the type.
    ''' </summary>
    Private Sub cbFileType_changed(ByVal sender As Object, ByVal e As EventArgs)
        Me.setFileName(0)
    End Sub
    ''' <summary>
    ''' Edits the averaging time with the numeric keypad, limited to 2 to 3600 seconds. The shown
    ''' file name is not refreshed here; the new time appears in names when the export calls
    ''' setFileName.
    ''' </summary>
    Private Sub TimeAvrEdit(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim result As NumKbdResult = frmKeybordNum.EditNumber(Me.intTimeAvr.ToString, 2, 3600, arrLang("mMenuStr_013"), "s", "", True, True, arrLang("frmExport_Info_1"))
        If Not result.canceled Then

            Me.intTimeAvr = result.number
            ' Odd values are rounded up, 7 becoming 8, so the CSV export groups a whole number of
            ' rows (8 / 2 = 4).
            If Me.intTimeAvr Mod 2 > 0 Then
                Me.intTimeAvr += 1
            End If
            clsDataBase.mSaveRecord(clsDataBase.TableName.PersonSettings, "PS_EXPORT_AVR", Me.intTimeAvr.ToString, "PS_ID=" & Me.intPersonSettingsID.ToString)

        End If
        FormReload()
    End Sub

    ''' <summary>
    ''' Starts the export for the selected file type or, while one is running, requests cancellation
    ''' through bolExitExport.
    ''' </summary>
    Private Sub ExportStartStop(ByVal sender As Object, ByVal e As MouseEventArgs)

        If Not bolPenDrive Then
            Dim winNotifyExport As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.INFO, Me.strFormTitle, arrLang("frmExport_012"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            winNotifyExport.ShowDialog()
            winNotifyExport.Dispose()
            Exit Sub
        End If
        ' The export runs synchronously. Options are disabled for its duration and re-enabled
        ' after either exporter returns, including after a cancel or an error.
        If Not Me.bolProcedureExport Then
            Me.bolExitExport = False
            Me.blockForm(False)
            If cbFileType.SelectedIndex = 0 Then
                Me.ExportStartCsv()
            ElseIf cbFileType.SelectedIndex = 1 Then
                Me.ExportStartRp()
            End If
            Me.blockForm(True)
        Else
            Me.bolExitExport = True
        End If
    End Sub

    ''' <summary>
    ''' Saves the option controls as DWORD values under the key FormShow reads, clears the status
    ''' bar text and closes the form.
    ''' </summary>
    Public Sub FormClose(ByVal sender As Object, ByVal e As EventArgs)

        StatusBar.Text = ""
        Dim objRegistry As Microsoft.Win32.RegistryKey
        objRegistry = Registry.CurrentUser.CreateSubKey("Software\mPhoton\frmExport")
        If Not objRegistry Is Nothing Then
            objRegistry.SetValue("AllResults", Me.btnAllresults.Active, RegistryValueKind.DWord)
            objRegistry.SetValue("Calcullated", Me.btnCalculated.Active, RegistryValueKind.DWord)
            objRegistry.SetValue("FileType", Me.cbFileType.SelectedIndex, RegistryValueKind.DWord)
            objRegistry.SetValue("DecimalSep", Me.cbDecimalSep.SelectedIndex, RegistryValueKind.DWord)
            objRegistry.SetValue("TxtDelimiter", Me.cbTxtDelimiter.SelectedIndex, RegistryValueKind.DWord)
            If Not objRegistry Is Nothing Then
                objRegistry.Flush()
                objRegistry.Close()
            End If
        End If

        Me.Close()

    End Sub
    ''' <summary>
    ''' Builds the help text key from the last two characters of the clicked control's name, trimmed
    ''' of spaces. A name ending in "12" gives "frmExport_Info_12", and the text is passed through
    ''' textPart with the info label's font and 322.
    ''' </summary>
    Private Sub ClickLabel(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim nameLabel As String = DirectCast(sender, Control).Name
        Dim langTxtRef As String = "frmExport_Info_" & Trim(Strings.Right(nameLabel, 2))
        lblInfo.Text = textPart(arrLang(langTxtRef), lblInfo.Font, 322)
    End Sub
    Private Sub SnapShotMe(ByVal sender As Object, ByVal e As EventArgs)
        SnapShot("device", Nothing)
    End Sub

    ''' <summary>
    ''' Enables or disables every option control and the export button together.
    ''' </summary>
    Private Sub blockForm(ByVal enabled As Boolean)

        cbFileType.Enabled = enabled
        cbTxtDelimiter.Enabled = enabled
        cbDecimalSep.Enabled = enabled
        lblAvrTime.Enabled = enabled
        btnAllresults.Enabled = enabled
        btnCalculated.Enabled = enabled
        btnExport.Enabled = enabled

    End Sub

    ''' <summary>
    ''' Session names are trimmed of spaces, CR and LF. CSV names end with the averaging time,
    ''' binary names with the session's S_COUNT, and any other type index uses a fixed name.
    ''' sessionIndex must be a valid index into arrSessionID.
    ''' </summary>
    Private Sub setFileName(Optional ByVal sessionIndex As Integer = 0)
        'build correct Export File Name from structure : session_ sessionID _ session name _ Tavr s.ext
        ' session_1_test_2s.csv
        If Me.arrSessionID IsNot Nothing AndAlso Me.arrSessionID.Length > 0 Then
            Dim sessionName As String = Me.arrSessionID(sessionIndex).Item("S_NAME").ToString
            sessionName = sessionName.Trim(" "c, ControlChars.Cr, ControlChars.Lf)

            Select Case cbFileType.SelectedIndex
                Case 0
                    lblFileName.Text = "session_" & Me.arrSessionID(sessionIndex).Item("S_ID").ToString & "_" & sessionName & "_" & Me.intTimeAvr & "s.csv"
                Case 1  'rp
                    lblFileName.Text = "session_" & Me.arrSessionID(sessionIndex).Item("S_ID").ToString & "_" & sessionName & "_" & Me.arrSessionID(sessionIndex).Item("S_COUNT").ToString & ".rp"
                Case Else
                    lblFileName.Text = "Photon_export.csv"
            End Select
        End If

    End Sub
    ''' <summary>
    ''' Loads either all sessions with S_COUNT above 0 or the one whose ID equals Val(strSession).
    ''' It copies only the columns the exporters read into per-session collections: precision and
    ''' unit for blocks 0 to 23 and 115, plus four fuel parameters.
    ''' </summary>
    Private Sub CreateExportArray(ByVal strSession As String)
        Dim arrSessionData As Microsoft.VisualBasic.Collection()

        Me.arrSessionID = Nothing
        If strSession = "*" Then
            arrSessionData = clsDataBase.mGetRecords(clsDataBase.TableName.Session, "*", "S_COUNT > 0", "")
        Else
            arrSessionData = clsDataBase.mGetRecords(clsDataBase.TableName.Session, "*", "S_ID = " & Val(strSession), "")
        End If

        If Not arrSessionData Is Nothing Then
            ' ReDim Preserve on a Nothing array simply creates it with one slot per session row.
            ReDim Preserve arrSessionID(arrSessionData.Length - 1)
            For i As Integer = 0 To arrSessionData.Length - 1
                arrSessionID(i) = New Microsoft.VisualBasic.Collection
                arrSessionID(i).Add(arrSessionData(i).Item("S_ID"), "S_ID")
                arrSessionID(i).Add(arrSessionData(i).Item("S_NAME"), "S_NAME")
                arrSessionID(i).Add(arrSessionData(i).Item("S_DATE_CREATION"), "S_DATE_CREATION")
                arrSessionID(i).Add(arrSessionData(i).Item("S_COUNT"), "S_COUNT")
                arrSessionID(i).Add(arrSessionData(i).Item("S_OPERATOR"), "S_OPERATOR")
                arrSessionID(i).Add(arrSessionData(i).Item("S_TYPE"), "S_TYPE")
                arrSessionID(i).Add(arrSessionData(i).Item("S_AVR_TIME"), "S_AVR_TIME")
                arrSessionID(i).Add(arrSessionData(i).Item("S_O2REL"), "S_O2REL")
                arrSessionID(i).Add(arrSessionData(i).Item("S_NO_IN_NOX"), "S_NO_IN_NOX")
                For j As Byte = 0 To 23
                    arrSessionID(i).Add(arrSessionData(i).Item("S_DP_" & j.ToString), "S_DP_" & j.ToString)
                    arrSessionID(i).Add(arrSessionData(i).Item("S_UNIT_" & j.ToString), "S_UNIT_" & j.ToString)
                Next
                arrSessionID(i).Add(arrSessionData(i).Item("S_DP_" & (115).ToString), "S_DP_" & (115).ToString)
                arrSessionID(i).Add(arrSessionData(i).Item("S_UNIT_" & (115).ToString), "S_UNIT_" & (115).ToString)

                arrSessionID(i).Add(arrSessionData(i).Item("S_FUEL"), "S_FUEL")
                ' Fuel parameters come from the session's fuel row. When that row is missing the
                ' shared defaults are used, so CSV export always finds all four F_ keys.
                Dim arrFuelData As Microsoft.VisualBasic.Collection = clsDataBase.mGetRecord(clsDataBase.TableName.Fuel, "*", "F_ID=" & arrSessionData(i).Item("S_FUEL"), "")
                If Not arrFuelData Is Nothing Then
                    arrSessionID(i).Add(arrFuelData.Item("F_CO2_MAX"), "F_CO2_MAX")
                    arrSessionID(i).Add(arrFuelData.Item("F_A1"), "F_A1")
                    arrSessionID(i).Add(arrFuelData.Item("F_B"), "F_B")
                    arrSessionID(i).Add(arrFuelData.Item("F_ALPHA"), "F_ALPHA")
                Else
                    arrSessionID(i).Add(Fuel_CO2max, "F_CO2_MAX")
                    arrSessionID(i).Add(Fuel_A1, "F_A1")
                    arrSessionID(i).Add(Fuel_B, "F_B")
                    arrSessionID(i).Add(Fuel_Alpha, "F_ALPHA")
                End If
            Next
        End If
        ' Shows the first session's file name; setFileName does nothing when no session was
        ' loaded.
        setFileName(0) 'FOR FIRST SESSION
    End Sub

    ''' <summary>
    ''' Builds analog blocks 107 to 114 for channels 0 to 7 from the session's analog settings. A
    ''' channel whose variable ID matches a loaded user variable takes that variable's accuracy,
    ''' unit and names; otherwise it gets 3, "mA", "---" and an empty short name.
    ''' </summary>
    Private Sub initAnaIns()
        If Not Me.arrAnaInSettings Is Nothing Then
            Dim varId As String
            Dim arrAnaInVariable As Microsoft.VisualBasic.Collection
            Dim intZakres As Integer
            Dim strUnit As String
            Dim strName As String
            Dim strShortName As String
            For j As Integer = 0 To 7
                'read id variable from AnaInSetting
                varId = Me.arrAnaInSettings.Item("AI_VAR_ID_" & j.ToString)

                'Determine if user variable is selected
                If Not Me.arrUserVar Is Nothing AndAlso Me.arrUserVar.Contains(varId) Then
                    arrAnaInVariable = Me.arrUserVar.Item(varId)
                    intZakres = arrAnaInVariable.Item("UV_ACCURACY")
                    strUnit = arrAnaInVariable.Item("UV_UNIT")
                    strName = arrAnaInVariable.Item("UV_NAME")
                    strShortName = arrAnaInVariable.Item("UV_SHORT_NAME")
                Else
                    intZakres = 3
                    strUnit = "mA"
                    strName = "---"
                    strShortName = ""
                End If
                ' Each block also takes the channel's type, tilt and shift from the settings row
                ' before being stored at 107 + channel.
                Dim localAnaIn As New AnaInBlock(107 + j, j, strUnit, intZakres, Me.arrAnaInSettings.Item("AI_TYPE_" & j.ToString))
                localAnaIn.CalibGasName = strName
                localAnaIn.name = strShortName
                localAnaIn.Tilt = Me.arrAnaInSettings.Item("AI_TILT_" & j.ToString)
                localAnaIn.Shift = Me.arrAnaInSettings.Item("AI_SHIFT_" & j.ToString)
                Me.arrExportMeasureBlocks(107 + j) = localAnaIn

            Next
        End If
    End Sub
    ''' <summary>
    ''' Creates every control in code and wires its handlers. The bottom bar at y 380 holds 50-pixel
    ''' buttons; lblInfo and the bar picture box sit behind them because later-added controls are
    ''' placed lower in the z-order.
    ''' </summary>
    Private Sub CreateForm()

        Dim btnClose As mGraphicButton
        Dim btnScrollUp As mGraphicButton
        Dim btnScrollDown As mGraphicButton
        Dim btnSnapShot As mGraphicButton
        Dim btnHelp As mGraphicButton
        Dim lblExportGroup As clsLabel2
        Dim BelkaDolna As mStretchPictbox
        Dim ile As Integer

        SuspendLayout()

        ' Font1 and Font4 are replaced here, before any control is given a font.
        Font1 = FontFromLogFont(Font_24px_normal)
        Font4 = FontFromLogFont(Font_14px_bold)


        'poczatek paska z dolu 
        btnClose = New mGraphicButton
        btnClose.Name = "btnClose"
        btnClose.Text = ""
        btnClose.Location = New System.Drawing.Point(0, 380)
        btnClose.Size = New System.Drawing.Size(50, 50)
        btnClose.PlacementType = PlacementType.ONLY_ICO
        btnClose.IcoFilePath = "btn_46x46_cancel"
        Me.Controls.Add(btnClose)
        AddHandler btnClose.Click, AddressOf Me.FormClose
        btnScrollDown = New mGraphicButton()
        btnScrollDown.Name = "btnScrollUp"
        btnScrollDown.Text = ""
        btnScrollDown.Location = New System.Drawing.Point(590, 380)
        btnScrollDown.Size = New System.Drawing.Size(50, 50)
        btnScrollDown.PlacementType = PlacementType.ONLY_ICO
        btnScrollDown.IcoFilePath = "ico_46x46_up"
        btnScrollDown.GreyedIcoFilePath = "ico_46x46_up_OFF"
        btnScrollDown.Enabled = False
        Me.Controls.Add(btnScrollDown)

        btnScrollUp = New mGraphicButton
        btnScrollUp.Name = "btnScrollDown"
        btnScrollUp.Text = ""
        btnScrollUp.Location = New System.Drawing.Point(540, 380)
        btnScrollUp.Size = New System.Drawing.Size(50, 50)
        btnScrollUp.PlacementType = PlacementType.ONLY_ICO
        btnScrollUp.IcoFilePath = "ico_46x46_down"
        btnScrollUp.GreyedIcoFilePath = "ico_46x46_down_OFF"
        btnScrollUp.Enabled = False
        Me.Controls.Add(btnScrollUp)


        btnSnapShot = New mGraphicButton
        btnSnapShot.Name = "btnSnapShot"
        btnSnapShot.Text = ""
        btnSnapShot.Location = New System.Drawing.Point(490, 380)
        btnSnapShot.Size = New System.Drawing.Size(50, 50)
        btnSnapShot.PlacementType = PlacementType.ONLY_ICO
        btnSnapShot.IcoFilePath = "ico_46x46_snapshot"
        Me.Controls.Add(btnSnapShot)
        AddHandler btnSnapShot.Click, AddressOf Me.SnapShotMe


        btnHelp = New mGraphicButton
        btnHelp.Name = "btnHelpShow"
        btnHelp.Text = ""
        btnHelp.Location = New System.Drawing.Point(440, 380)
        btnHelp.Size = New System.Drawing.Size(50, 50)
        btnHelp.PlacementType = PlacementType.ONLY_ICO
        btnHelp.IcoFilePath = "ico_46x46_help"
        AddHandler btnHelp.Click, AddressOf ShowScreenHelp
        Me.Controls.Add(btnHelp)

        btnSave = New mGraphicButton()
        btnSave.Name = "btnSave"
        btnSave.Text = ""
        btnSave.Location = New System.Drawing.Point(390, 380)
        btnSave.Size = New System.Drawing.Size(50, 50)
        btnSave.PlacementType = PlacementType.ONLY_ICO
        btnSave.IcoFilePath = "btn_Save"
        btnSave.GreyedIcoFilePath = "ico_46x46_save_OFF"
        btnSave.Enabled = False
        Me.Controls.Add(btnSave)

        ' The info label spans the whole bottom bar; its left margin of 53 keeps text clear of the
        ' close button.
        Me.lblInfo = New clsLabel2()
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Text = ""
        Me.lblInfo.Font = FontFromLogFont(Font_12px_bold)
        Me.lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        Me.lblInfo.TextMarginLeft = 53
        Me.lblInfo.Size = New System.Drawing.Size(640, 50)
        Me.lblInfo.Location = New System.Drawing.Point(0, 380)
        Me.lblInfo.BackgroundImg = clsResources.getBitmap("bg_naviBar_1_5")
        Me.Controls.Add(Me.lblInfo)

        Me.lblFileName = New clsLabel2
        Me.lblFileName.Name = "lblFileName"
        Me.lblFileName.Text = "|------------------------------------------------|"
        Me.lblFileName.TextMarginLeft = 0
        Me.lblFileName.TextAlign = clsLabel2.TextAlignType.MiddleCenter
        Me.lblFileName.BackColor = clrParametryTlo
        Me.lblFileName.Font = Font4
        Me.lblFileName.Size = New System.Drawing.Size(296, 26)
        Me.lblFileName.Location = New System.Drawing.Point(327, 15)
        Me.lblFileName.BeepON = False
        Me.Controls.Add(Me.lblFileName)

        'selection box for file type
        Me.cbFileType = New ComboBox
        cbFileType.Name = "cbFileType"
        cbFileType.BackColor = clrParametryTloEdit
        cbFileType.Font = Font1
        cbFileType.Size = New System.Drawing.Size(298, 26)
        cbFileType.Location = New System.Drawing.Point(327, 65)
        cbFileType.Items.Add("*.CSV")
        cbFileType.Items.Add("*.RP")
        ' The type index is set before its handler is attached, so no file-name update runs while
        ' no sessions are loaded.
        cbFileType.SelectedIndex = 0
        AddHandler cbFileType.SelectedIndexChanged, AddressOf Me.cbFileType_changed
        Me.Controls.Add(Me.cbFileType)

        'Allresult
        Me.btnAllresults = New clsButton()
        Me.btnAllresults.Name = "btnAllresults"
        Me.btnAllresults.Text = arrLang("frmExport_003")
        Me.btnAllresults.TextMarginLeft = 35
        Me.btnAllresults.Monostable = False
        Me.btnAllresults.Text_Align = clsButton.TextAlignType.MiddleLeft
        Me.btnAllresults.IMG_Normal = clsResources.getBitmap("frmExport_checkBox1_n")
        Me.btnAllresults.IMG_Active = clsResources.getBitmap("frmExport_checkBox1_c")
        Me.btnAllresults.Font = Font4
        Me.btnAllresults.Size = New System.Drawing.Size(280, 36)
        Me.btnAllresults.Location = New Point(24, 196)
        Me.Controls.Add(btnAllresults)

        Me.btnCalculated = New clsButton()
        Me.btnCalculated.Name = "btnCalculated"
        Me.btnCalculated.Text = arrLang("frmExport_004")
        Me.btnCalculated.TextMarginLeft = 35
        Me.btnCalculated.Monostable = False
        Me.btnCalculated.Text_Align = clsButton.TextAlignType.MiddleLeft
        Me.btnCalculated.IMG_Normal = clsResources.getBitmap("frmExport_checkBox_n")
        Me.btnCalculated.IMG_Active = clsResources.getBitmap("frmExport_checkBox_c")
        Me.btnCalculated.Font = Font4
        Me.btnCalculated.Size = New System.Drawing.Size(280, 36)
        Me.btnCalculated.Location = New Point(24, 248)
        Me.Controls.Add(btnCalculated)

        ' AVR TIME
        Me.lblAvrTime = New clsLabel2()
        Me.lblAvrTime.Name = "lblAvrTime"
        Me.lblAvrTime.Text = "2s"
        Me.lblAvrTime.TextAlign = clsLabel2.TextAlignType.MiddleRight
        Me.lblAvrTime.Font = Font4
        Me.lblAvrTime.BackColor = clrParametryTloEdit
        Me.lblAvrTime.Size = New System.Drawing.Size(58, 26)
        Me.lblAvrTime.Location = New Point(36, 144)
        Me.lblAvrTime.BeepON = True
        Me.Controls.Add(Me.lblAvrTime)
        AddHandler Me.lblAvrTime.MouseUp, AddressOf Me.TimeAvrEdit


        'Text Dynamic camma 
        cbTxtDelimiter = New ComboBox
        cbTxtDelimiter.Name = "cbTxtDelimiter"
        cbTxtDelimiter.BackColor = clrParametryTloEdit
        cbTxtDelimiter.Font = Font1
        cbTxtDelimiter.Size = New System.Drawing.Size(60, 26)
        cbTxtDelimiter.Location = New System.Drawing.Point(326, 148)
        cbTxtDelimiter.Items.Add(";")
        cbTxtDelimiter.Items.Add(",")
        cbTxtDelimiter.Items.Add("TAB")
        AddHandler cbTxtDelimiter.SelectedIndexChanged, AddressOf Me.cbTxtDelimiter_changed
        Me.Controls.Add(Me.cbTxtDelimiter)
        'Text Dynamic Decimal 
        cbDecimalSep = New ComboBox
        cbDecimalSep.Name = "cbDecimalSep"
        cbDecimalSep.BackColor = clrParametryTloEdit
        cbDecimalSep.Font = Font1
        cbDecimalSep.Size = New System.Drawing.Size(60, 26)
        cbDecimalSep.Location = New System.Drawing.Point(325, 201)
        cbDecimalSep.Items.Add(",")
        cbDecimalSep.Items.Add(".")
        AddHandler cbDecimalSep.SelectedIndexChanged, AddressOf Me.cbDecimalSep_changed
        Me.Controls.Add(Me.cbDecimalSep)
        'Export Button
        Me.btnExport = New clsButton()
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Text = arrLang("frmExport_026")
        Me.btnExport.Text_Align = clsButton.TextAlignType.MiddleCenter
        Me.btnExport.IMG_Normal = clsResources.getBitmap("frm_KalibPdif_Klawisz2_off")
        Me.btnExport.IMG_Normal_over = clsResources.getBitmap("frm_KalibPdif_Klawisz2_on")
        Me.btnExport.Font = Font1
        Me.btnExport.Size = New System.Drawing.Size(120, 50)
        Me.btnExport.Location = New Point(260, 303)
        Me.Controls.Add(btnExport)
        AddHandler btnExport.Click, AddressOf Me.ExportStartStop


        'select export group
        For ile = 0 To 1
            lblExportGroup = New clsLabel2
            lblExportGroup.Name = "lblBar_" & ile
            lblExportGroup.Text = arrLang("frmExport_01" & (ile + 4))
            lblExportGroup.TextMarginLeft = 3
            lblExportGroup.TextAlign = clsLabel2.TextAlignType.MiddleLeft
            lblExportGroup.Font = Font1

            lblExportGroup.Size = New System.Drawing.Size(620, 40)
            lblExportGroup.Location = New Point(10, 10 + (50 * ile))
            lblExportGroup.BackgroundImg = clsResources.getBitmap("frmExport_LongBar")
            lblExportGroup.BeepON = False

            Me.Controls.Add(lblExportGroup)
        Next ile
        lblExportGroup = New clsLabel2
        lblExportGroup.Name = "lblAvrTiem"
        lblExportGroup.Text = arrLang("frmExport_016")
        lblExportGroup.TextMarginLeft = 75
        lblExportGroup.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        lblExportGroup.Font = Font4

        lblExportGroup.Size = New System.Drawing.Size(280, 36)
        lblExportGroup.Location = New Point(24, 141)
        lblExportGroup.BackgroundImg = clsResources.getBitmap("frmExport_field1")
        lblExportGroup.BeepON = False
        Me.Controls.Add(lblExportGroup)

        lblExportGroup = New clsLabel2
        lblExportGroup.Name = "lblTextDelimiter"
        lblExportGroup.Text = arrLang("frmExport_002")
        lblExportGroup.TextMarginLeft = 75
        lblExportGroup.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        lblExportGroup.Font = Font4

        lblExportGroup.Size = New System.Drawing.Size(280, 36)
        lblExportGroup.Location = New Point(316, 145)
        lblExportGroup.BackgroundImg = clsResources.getBitmap("frmExport_field2")
        lblExportGroup.BeepON = False
        Me.Controls.Add(lblExportGroup)


        lblExportGroup = New clsLabel2
        lblExportGroup.Name = "lblDecimalSep"
        lblExportGroup.Text = arrLang("frmExport_001")
        lblExportGroup.TextMarginLeft = 75
        lblExportGroup.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        lblExportGroup.Font = Font4

        lblExportGroup.Size = New System.Drawing.Size(280, 36)
        lblExportGroup.Location = New Point(316, 196)
        lblExportGroup.BackgroundImg = clsResources.getBitmap("frmExport_field3")
        lblExportGroup.BeepON = False
        Me.Controls.Add(lblExportGroup)

        ' Large panel behind the option controls, added after them so it stays underneath.
        lblExportGroup = New clsLabel2
        lblExportGroup.Name = "lblBar_2"
        lblExportGroup.Text = arrLang("frmExport_017")
        lblExportGroup.TextMarginTop = 3
        lblExportGroup.TextMarginLeft = 3
        lblExportGroup.TextAlign = clsLabel2.TextAlignType.TopLeft
        lblExportGroup.Font = Font1

        lblExportGroup.Size = New System.Drawing.Size(620, 190)
        lblExportGroup.Location = New Point(10, 110)
        lblExportGroup.BackgroundImg = clsResources.getBitmap("frmExport_OptionBg")
        lblExportGroup.BeepON = False

        Me.Controls.Add(lblExportGroup)

        ' progressbar
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.ProgressBar1.Minimum = 0
        Me.ProgressBar1.Maximum = 100
        Me.ProgressBar1.Value = 1
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(620, 20)
        Me.ProgressBar1.Location = New Point(10, 357)
        Me.Controls.Add(Me.ProgressBar1)

        ' Bottom bar image added last, so it lies behind every other control in the bar.
        BelkaDolna = New mStretchPictbox
        BelkaDolna.Name = "DolnaBelka"
        BelkaDolna.Location = New Point(0, 380)
        BelkaDolna.Size = New Size(640, 50)
        BelkaDolna.Image = clsResources.getBitmap("bg_menuBar")
        Me.Controls.Add(BelkaDolna)


    End Sub
    ''' <summary>
    ''' KeyPreview, set in the constructor, lets the form see the Snapshot key before the focused
    ''' control does.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Snapshot
                SnapShot("pendrive", Nothing)
        End Select
    End Sub
End Class
