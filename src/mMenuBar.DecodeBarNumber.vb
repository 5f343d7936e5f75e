' Configures one menu bar from a numeric menu code by picking its behaviour, its icons and, for
' some codes, the value it shows. DecodeBarNumber first calls one of IniNextLevelBar,
' IniNextLevelBarPSWD, IniExecuteFunctionBar or IniMultiSelBar, then sets icon paths or bitmaps,
' check state and ValueData or ValueText from module-level settings. Fixed codes come first.
' Ranges bounded by PhotonMenu start and length values then map list rows (fuels, clients, users,
' objects, companies, files, gases, sessions, languages, archives) to bars, reading each row's
' fields. Some codes also read device memory or update the database, so the result can depend on
' hardware and database state.
Option Explicit On


Partial Public Class mMenuBar
    Inherits mButtonLayout

    ''' <summary>
    ''' Sets up this bar for one menu code; a Number that matches no branch leaves the bar
    ''' unchanged, because the Select has no Case Else.
    ''' </summary>
    Protected Sub DecodeBarNumber(ByVal Number As Integer)
        ' VB Select Case runs only the first matching branch, so a Number that matches a literal
        ' case never reaches the PhotonMenu range branches further down, even if a range covers
        ' it. The order of distinct literal cases (15 sits between 8 and 9) does not affect which
        ' branch runs.
        Select Case Number
            Case 0
                'glowne_sekcje_Pomiary
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_glowne_pomiary"
            Case 1
                'glowne_sekcje_Parametry
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_glowne_Parametry"
            Case 2
                'glowne_sekcje_Alarmy
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_glowne_"
            Case 3
                'glowne_sekcje_Nastawy
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_glowne_NastawyAnaliz"
            Case 4
                'glowne_sekcje_NastawyTune
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_glowne_NastawySuszarki"
            Case 5
                'glowne_sekcje_TrybPracy
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_glowne_TrybyPracy"
            Case 6
                'glowne_sekcje_BazaDanych
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_glowne_BazaDanych"
            Case 7
                'glowne_sekcje_Wydruki
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_glowne_Wydruki"
            Case 8
                'glowne_sekcje_Archiwum
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_glowne_Archiwum"

            ' Case 15 is grouped with the main sections here, apart from its numeric neighbours 14
            ' and 16.
            Case 15
                'glowne_sekcje_Serwis
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_glowne_NastawySerwisowe"
            Case 9
                'glowne_sekcje_Operator
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_glowne_Operator"

            ' In codes 10 to 13 a greyed icon path is set as well as the left icon; codes 10 and
            ' 11, and codes 12 and 13, get identical settings.
            Case 10
                Me.IniNextLevelBar()
                Me.GreyedIcoFilePath = "ico_46x46_m_right_OFF"
                Me.LeftIcoFilePath = "btn_46x46_Wyjścia_Downnalogowe"
            Case 11
                Me.IniNextLevelBar()
                Me.GreyedIcoFilePath = "ico_46x46_m_right_OFF"
                Me.LeftIcoFilePath = "btn_46x46_Wyjścia_Downnalogowe"
            Case 12
                Me.IniNextLevelBar()
                Me.GreyedIcoFilePath = "ico_46x46_m_right_OFF"
                Me.LeftIcoFilePath = "ico_46x46_AnaIns"
            Case 13
                Me.IniNextLevelBar()
                Me.GreyedIcoFilePath = "ico_46x46_m_right_OFF"
                Me.LeftIcoFilePath = "ico_46x46_AnaIns"
            Case 14
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_46x46_Odzyskiwanie_danych"

            Case 16
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_down_WyborPaliwa"
            Case 17
                ' In codes 17 to 22 the multi-select bar is given its own code and shows the
                ' current module setting as ValueData. AddSelectedShowEnabled is switched off so
                ' no extra selection marker is added.
                Me.IniMultiSelBar(17)
                Me.LeftIcoFilePath = "btn_t_usred"
                Me.AddSelectedShowEnabled = False
                Me.ValueData = AVRtime
            Case 18
                Me.IniMultiSelBar(18)
                Me.LeftIcoFilePath = "btn_down_NOwNOx"
                Me.AddSelectedShowEnabled = False
                Me.ValueData = NOinNOx
            Case 19
                Me.IniMultiSelBar(19)
                Me.LeftIcoFilePath = "btn_down_O2ref"
                Me.AddSelectedShowEnabled = False
                Me.ValueData = O2Level
            Case 20
                Me.IniMultiSelBar(20)
                Me.LeftIcoFilePath = "btn_down_Jedn_Temp"
                Me.AddSelectedShowEnabled = False
                Me.ValueData = UnitTemp
            Case 21
                Me.IniMultiSelBar(21)
                Me.LeftIcoFilePath = "btn_down_Jedn_Downtm"
                Me.AddSelectedShowEnabled = False
                Me.ValueData = UnitPressAtm
            Case 22
                Me.IniMultiSelBar(22)
                Me.LeftIcoFilePath = "btn_down_Jedn_rozn"
                Me.AddSelectedShowEnabled = False
                Me.ValueData = UnitPressDiff

            Case 23
                Me.IniNextLevelBar()
                ' This assigns a bitmap loaded through clsResources directly instead of a path in
                ' LeftIcoFilePath, the same split seen in later branches between LeftIcoImage and
                ' LeftIcoFilePath.
                Me.LeftIcoImage = clsResources.getBitmap("btn_46x46_KalibGazu")

            Case 24
                ' Codes 24 to 29 set up execute-function bars; 24 and 25 use the same icon.
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_Zerowania_ZeroGas"
            Case 25
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_Zerowania_ZeroGas"
            Case 26
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_Zerowania_ZeroPdif"
            Case 27
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_Zerowania_ZeroPflow"
            Case 28
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_Zerowania_Restart"
                ' Code 28 greys the text and sets Enabled to False directly instead of calling
                ' DisableBar as codes 30, 88 and others do.
                Me.TextColor = Color.Gray
                Me.Enabled = False
            Case 29
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_Status"
                ' Code 29 also replaces the right-hand icon with a bitmap.
                Me.IcoImage = clsResources.getBitmap("ico_46x46_right_plaski")
            Case 30
                ' Code 30 makes no Ini call: it sets the left icon path and then disables the bar.
                Me.LeftIcoFilePath = "btn_m_glowne_PomiaryTemp"
                Me.DisableBar()
            Case 31
                Me.IniMultiSelBar(31)
                Me.LeftIcoFilePath = "btn_m_glowne_pump_1"
                Me.AddSelectedShowEnabled = False
            Case 32
                Me.IniMultiSelBar(32)
                Me.LeftIcoFilePath = "btn_m_glowne_Podswietl"
                Me.AddSelectedShowEnabled = False

            Case 33
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_jezyk"
                Me.AddSelectedShowEnabled = False
            Case 34
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_glowne_zegar"

            Case 35
                Me.IniNextLevelBar()
            Case 36
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_glowne_ObiektyPrzemys"

            Case 37
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_Klienci"

            Case 38
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_BazaDanych_Paliwa"
            Case 39
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_Operatorzy"
            Case 40
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_BazaDanych_zapisanePliki"
            Case 41
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_firma_baza"

            Case 42
                Me.IniMultiSelBar(42)
                ' Codes 42 to 47 share one right-hand bitmap and differ only in the left bitmap.
                ' Code 44 alone starts checked (IsChecked True); the others start unchecked.
                Me.LeftIcoImage = clsResources.getBitmap("btn_praca_ciagla")
                Me.IcoImage = clsResources.getBitmap("btn_tryb_pracy_w_toku")
                Me.IsChecked = False
                Me.AddSelectedShowEnabled = False
            Case 43 'MeasureCyclic
                Me.IniMultiSelBar(43)
                Me.LeftIcoImage = clsResources.getBitmap("btn_pomiar_cykliczny")
                Me.IcoImage = clsResources.getBitmap("btn_tryb_pracy_w_toku")
                Me.IsChecked = False
                Me.AddSelectedShowEnabled = False
            Case 44 'MeasureTimeTable
                Me.IniMultiSelBar(44)
                Me.LeftIcoImage = clsResources.getBitmap("btn_pomiar_Terminarz")
                Me.IcoImage = clsResources.getBitmap("btn_tryb_pracy_w_toku")
                Me.IsChecked = True
                Me.AddSelectedShowEnabled = False
            Case 45 'MeasureXL
                Me.IniMultiSelBar(45)
                Me.LeftIcoImage = clsResources.getBitmap("btn_XL")
                Me.IcoImage = clsResources.getBitmap("btn_tryb_pracy_w_toku")
                Me.IsChecked = False
                Me.AddSelectedShowEnabled = False
            Case 46 'MeasureTripleXL
                Me.IniMultiSelBar(46)
                Me.LeftIcoImage = clsResources.getBitmap("btn_rowne_tlo_3xl")
                Me.IcoImage = clsResources.getBitmap("btn_tryb_pracy_w_toku")
                Me.IsChecked = False
                Me.AddSelectedShowEnabled = False
            Case 47 'MeasureNpoint
                Me.IniMultiSelBar(47)
                Me.LeftIcoImage = clsResources.getBitmap("btn_nPoint")
                Me.IcoImage = clsResources.getBitmap("btn_tryb_pracy_w_toku")
                Me.IsChecked = False
                Me.AddSelectedShowEnabled = False

            Case 48
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_glowne_KalibEkranu2"
            Case 49
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_KalibrPdif"
            Case 50
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_46x46_KalibElch"
            Case 51
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_46x46_KalibIR"

            Case 52
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_Zerowania_ZeroGas"

            Case 53
                ' Code 53 shows a value read from the device. The bar is enabled only when the
                ' read succeeds; otherwise it shows 0 and "---".
                Me.IniMultiSelBar(53)
                Me.LeftIcoFilePath = "btn_m_Zerowania_ZeroGas"
                Me.AddSelectedShowEnabled = False
                ' The read needs measure block 1. Without it the memory request is skipped and the
                ' placeholder is shown.
                If pMeasureBlocks(1) Is Nothing = False Then
                    ' The block address is shifted right by 4 before it is passed as the read
                    ' start, and 264 bytes are requested from the EEPROM over the CS3_IR_CPU
                    ' route. A Nothing result is treated as a failed read.
                    Dim data() As Byte = pCom.ReadMemory_EE(pMeasureBlocks(1).address >> 4, 264, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
                    If data Is Nothing = False Then
                        ' Bytes 3 and 4 form a little-endian 16-bit value. For example, data(3)=44
                        ' and data(4)=1 give 44 + 256 = 300, shown as "300ppm".
                        Me.ValueData = data(3) + data(4) * 256
                        Me.ValueText = Me.ValueData.ToString + "ppm"
                        Me.EnableBar()
                    Else
                        Me.ValueData = 0
                        Me.ValueText = "---"
                    End If
                Else
                    Me.ValueData = 0
                    Me.ValueText = "---"
                End If
            Case 54
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_pusty"
                ' ValueData keeps the raw LambdaEquationType. The text shows the arrLang entry
                ' "mMenuStr_138" only for BY_CO2; any other value shows "mMenuStr_139".
                Me.ValueData = LambdaEquationType
                If LambdaEquationType = Constans.LambdaCompute.BY_CO2 Then
                    Me.ValueText = arrLang("mMenuStr_138")
                Else
                    Me.ValueText = arrLang("mMenuStr_139")
                End If

            Case 55
                ' Code 55 is the only code in this method that uses the password variant of the
                ' next-level setup.
                Me.IniNextLevelBarPSWD()
                Me.LeftIcoFilePath = "btn_Password"

            Case 56
                Me.IniExecuteFunctionBar()
                ' Codes 56 to 71 are execute-function bars that differ only in icon; several share
                ' an icon (62/63, 64/65, 56/66/67, 57/68, 59/69, 58/70).
                Me.LeftIcoFilePath = "btn_46x46_KalibCO"
            Case 57
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_KalibNO"
            Case 58
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_KalibNO2"
            Case 59
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_KalibSO2"
            Case 60
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_KalibH2S"
            Case 61
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_KalibNH3"
            Case 62
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_KalibCO2"
            Case 63
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_KalibCO2"
            Case 64
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_KalibCH4"
            Case 65
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_KalibCH4"
            Case 66
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_KalibCO"
            Case 67
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_KalibCO"
            Case 68
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_KalibNO"
            Case 69
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_KalibSO2"
            Case 70
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_KalibNO2"
            Case 71
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_KalibN2O"

            Case 88
                Me.LeftIcoFilePath = "btn_46x46_KalibrPflow"
                ' Code 88 sets an icon and disables the bar without any Ini call.
                Me.DisableBar()

            Case 85
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_Switchoff"
                ' Codes 85, 82, 86 and 84 turn a Boolean setting into ValueData 1 for True and 0
                ' for False.
                If TurnOffProgram Then
                    Me.ValueData = 1
                Else
                    Me.ValueData = 0
                End If
            Case 82
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_glowne_NastawySuszarki"
                If bolDryerRequired Then
                    Me.ValueData = 1
                Else
                    Me.ValueData = 0
                End If
            Case 73
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "ico_46x46_czasMiedzyZerowaniami"
                ' VB "/" is floating-point division, so a stored value of 90 gives 1.5 rather than
                ' being truncated. Code 72 and code 83 divide by 60 in the same way.
                Me.ValueData = Zero2ZeroTime / 60
            Case 86
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "ico_46x46_Demo"
                If TestMode Then
                    Me.ValueData = 1
                Else
                    Me.ValueData = 0
                End If
            Case 87
                ' Codes 87, 74 to 80 and 83 make no Ini call and set no icon; they change only
                ' ValueData, so any other bar properties stay as they were before this call.
                Me.ValueData = PitotFactor

            Case 72
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_czas_zerowania"
                Me.ValueData = ZeroingTime / 60

            Case 74
                Me.ValueData = LeakageTestDelayTime

            Case 75
                Me.ValueData = LeakageTestDurationTime
            Case 76
                ' The stored value is divided by 10 before display; for example 25 gives 2.5.
                ' Codes 77, 79 and 80 scale the same way, and code 91 divides by 100.
                Me.ValueData = MaxLeakageTestPressDrop / 10

            Case 83
                Me.ValueData = Zero2Measure / 60
            Case 84
                Me.IniExecuteFunctionBar()
                If bolRS232Transparent Then
                    Me.ValueData = 1
                Else
                    Me.ValueData = 0
                End If
            Case 81
                Me.IniMultiSelBar(Number)
                ' Code 81 passes Number itself to IniMultiSelBar, as the list ranges below do, and
                ' gives the bar an unchecked state with the OK bitmap on the right.
                Me.IsChecked = False
                Me.AddSelectedShowEnabled = False
                Me.IcoImage = clsResources.getBitmap("btn_OK")
            Case 77
                Me.ValueData = intCooler1ThresholdTemp / 10
            Case 78
                ' Code 78 always shows 0, whatever the settings.
                Me.ValueData = 0
            Case 79
                Me.ValueData = intHoseThresholdTemp / 10
            Case 80
                Me.ValueData = intHoseSO2ThresholdTemp / 10
            Case 89
                Me.DisableBar()
            Case 91
                Me.ValueData = intDeltaWarmingFactor / 100
                Me.DisableBar()
            Case 90
                ' The warming mode becomes a display code: Auto gives 1, DeltaWarming gives 2, and
                ' any other mode gives 0. The bar is then disabled, like codes 89, 91 and 92.
                Select Case enWarmingMode
                    Case Constans.WarmingMode.Auto
                        Me.ValueData = 1
                    Case Constans.WarmingMode.DeltaWarming
                        Me.ValueData = 2
                    Case Else
                        Me.ValueData = 0
                End Select
                Me.DisableBar()
            Case 92
                Me.ValueData = OffOnGapTime
                Me.DisableBar()

            Case 93
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_czujnik_temp_gazu"
                ' Codes 93 to 96 show the current probe or sensor setting as ValueData on an
                ' execute-function bar; 94 and 95 share an icon.
                Me.ValueData = MainTgasSens

            Case 94
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_Termopary"
                Me.ValueData = AnalyserProbeType

            Case 95
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_Termopary"
                Me.ValueData = DryerProbeType

            Case 96
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_czujnik_temp_otoczenia"
                Me.ValueData = MainTambSens

            Case 97
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_Termistora"
            Case 98
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_Termistora"
            Case 99 ' Drukuj wyniki z menu głównego
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_glowne_WydrukPlikuWydruku"
            Case 100 'drukuj screenshot z menu głównego
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_glowne_WydrukZrzutuEkranu"
            Case 101 'drukuj wyniki/screenshot z menu głównego
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_glowne_WydrukWynikow"
            Case 102 'pliki obrazka
                Me.IniNextLevelBar()
                ' Codes 102 to 104 load bitmaps directly, while 105 and 106 set icon paths.
                Me.LeftIcoImage = clsResources.getBitmap("btn_m_glowne_plikiObrazka")
            Case 103 'pliki wydruku
                Me.IniNextLevelBar()
                Me.LeftIcoImage = clsResources.getBitmap("btn_m_glowne_plikiWydruku")
            Case 104 'pliki szablonu
                Me.IniNextLevelBar()
                Me.LeftIcoImage = clsResources.getBitmap("btn_m_glowne_plikiSzablonu")
            Case 105 'pliki wszystkie
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_glowne_plikiWszystkieZarejestrow"
            Case 106 'archiwum bazy danych
                Me.IniNextLevelBar()
                Me.LeftIcoFilePath = "btn_m_glowne_plikiArchiwumDB"
            Case 107
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_glowne_Operator"
            Case 108
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_firma"
            Case 109
                ' Codes 109 and 114 are multi-select bars; the nearby 107, 108 and 110 to 113, and
                ' 115, are execute-function bars.
                Me.IniMultiSelBar(109)
                Me.LeftIcoFilePath = "btn_m_firma"
                Me.AddSelectedShowEnabled = False
            Case 110 'wykryty obiekt z menu głównego
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_glowne_ObiektyPrzemys1"
            Case 111 'odzyskiwanie firmware
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_Odzyskiwanie_firmware"
            Case 112 'odzyskiwanie bazy danych
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_Odzyskiwanie_bazy_danych"
            Case 113 'backupbazy
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_Backup_bazy_danych"
            Case 114
                Me.IniMultiSelBar(114)
                Me.LeftIcoFilePath = "btn_46x46_Auto_BAckup_bazy_danych"
                Me.AddSelectedShowEnabled = False
            Case 115
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_46x46_Backup_bazy_danych"

            ' Each fuel-list code maps to row Number - FuelListStart of ActiveFuelsTable. With
            ' FuelListStart = 500 and FuelListLength = 4, codes 500 to 503 map to rows 0 to 3.
            Case PhotonMenu.FuelListStart To PhotonMenu.FuelListStart + PhotonMenu.FuelListLength - 1
                Me.IniMultiSelBar(Number)
                Me.IsChecked = False
                Me.AddSelectedShowEnabled = False
                ' An F_MODE of 0 selects the alternative fuel bitmap; any other value gives the
                ' plain one.
                If PhotonMenu.ActiveFuelsTable(Number - PhotonMenu.FuelListStart)("F_MODE") = 0 Then
                    Me.LeftIcoImage = clsResources.getBitmap("btn_paliwo_UpotEdit")
                Else
                    Me.LeftIcoImage = clsResources.getBitmap("btn_paliwo")
                End If
                Me.IcoImage = clsResources.getBitmap("btn_OK")
            ' The upper bound ends at Length - 2, which leaves the last code of the block for the
            ' add bar below. The row index is the offset from FuelDBListStart, but the row is
            ' still read from ActiveFuelsTable.
            Case PhotonMenu.FuelDBListStart To PhotonMenu.FuelDBListStart + PhotonMenu.FuelDBListLength - 2
                Me.IniMultiSelBar(Number)
                Me.IsChecked = False
                Me.AddSelectedShowEnabled = False
                If PhotonMenu.ActiveFuelsTable(Number - PhotonMenu.FuelDBListStart)("F_MODE") = 0 Then
                    Me.LeftIcoImage = clsResources.getBitmap("btn_paliwo_UpotEdit")
                Else
                    Me.LeftIcoImage = clsResources.getBitmap("btn_paliwo")
                End If
                Me.IcoImage = clsResources.getBitmap("btn_OK")
            ' The last code of the fuel database block is the execute-function "add" bar with a
            ' flat right-hand icon.
            Case PhotonMenu.FuelDBListStart + PhotonMenu.FuelDBListLength - 1
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_BazaDanych_Paliwa_Add"
                Me.IcoFilePath = "ico_46x46_right_plaski"

            ' Client rows occupy every code but the last in their block; with ClientsLevelStart =
            ' 200 and ClientsLevelLength = 5, codes 200 to 203 are clients and 204 is the add bar.
            Case PhotonMenu.ClientsLevelStart To PhotonMenu.ClientsLevelStart + PhotonMenu.ClientsLevelLength - 2
                Me.IniMultiSelBar(Number)
                Me.IsChecked = False
                Me.AddSelectedShowEnabled = False


                ' A P_MODE of 0 selects the restricted-client bitmap. Unlike users and objects,
                ' client bars set no right-hand icon here.
                If PhotonMenu.ClientsList(Number - PhotonMenu.ClientsLevelStart)("P_MODE") = 0 Then
                    Me.LeftIcoImage = clsResources.getBitmap("btn_m_Klient_Zakaz")
                Else
                    Me.LeftIcoImage = clsResources.getBitmap("ico_46x46_user")
                End If
            Case PhotonMenu.ClientsLevelStart + PhotonMenu.ClientsLevelLength - 1
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_Klienci_Add"
                Me.IcoFilePath = "ico_46x46_right_plaski"


            Case PhotonMenu.UsersLevelStart To PhotonMenu.UsersLevelStart + PhotonMenu.UsersLevelLength - 2
                Me.IniMultiSelBar(Number)
                Me.IsChecked = False
                Me.AddSelectedShowEnabled = False
                ' User rows follow the same pattern, with P_MODE 0 choosing the restricted bitmap
                ' and a fixed right-hand bitmap set afterwards.
                If PhotonMenu.UsersList(Number - PhotonMenu.UsersLevelStart)("P_MODE") = 0 Then
                    Me.LeftIcoImage = clsResources.getBitmap("btn_m_Operatorzy_Zakaz")
                Else
                    Me.LeftIcoImage = clsResources.getBitmap("btn_m_glowne_Operator")
                End If
                Me.IcoImage = clsResources.getBitmap("btn_userWybrany")
            Case PhotonMenu.UsersLevelStart + PhotonMenu.UsersLevelLength - 1
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_Operatorzy_Add"
                Me.IcoFilePath = "ico_46x46_right_plaski"

            Case PhotonMenu.ObjectsLevelStart To PhotonMenu.ObjectsLevelStart + PhotonMenu.ObjectsLevelLength - 2
                Me.IniMultiSelBar(Number)
                Me.IsChecked = False
                Me.AddSelectedShowEnabled = False


                ' Object rows check O_MODE; company rows below check C_MODE and template rows
                ' check I_MODE, each with 0 choosing the restricted bitmap.
                If PhotonMenu.ObjectsList(Number - PhotonMenu.ObjectsLevelStart)("O_MODE") = 0 Then
                    Me.LeftIcoImage = clsResources.getBitmap("btn_m_glowne_ObiektyPrzemys_Zakaz")
                Else
                    Me.LeftIcoImage = clsResources.getBitmap("btn_m_glowne_ObiektyPrzemys1")
                End If
                Me.IcoImage = clsResources.getBitmap("btn_OK")
            Case PhotonMenu.ObjectsLevelStart + PhotonMenu.ObjectsLevelLength - 1
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_glowne_ObiektyPrzemys_ADD"
                Me.IcoFilePath = "ico_46x46_right_plaski"

            Case PhotonMenu.CompanyLevelStart To PhotonMenu.CompanyLevelStart + PhotonMenu.CompanyLevelLength - 2
                ' Company rows, unlike fuel, client, user and object rows, do not reset IsChecked
                ' here.
                Me.IniMultiSelBar(Number)
                Me.AddSelectedShowEnabled = False
                If PhotonMenu.CompanyList(Number - PhotonMenu.CompanyLevelStart)("C_MODE") = 0 Then
                    Me.LeftIcoImage = clsResources.getBitmap("btn_m_firma_zakaz")
                Else
                    Me.LeftIcoImage = clsResources.getBitmap("btn_m_firma")
                End If
            Case PhotonMenu.CompanyLevelStart + PhotonMenu.CompanyLevelLength - 1
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_firma_baza_add"
                Me.IcoFilePath = "ico_46x46_right_plaski"

            ' Image-file rows reserve the last code for an add bar, but printout files, screenshot
            ' files, gases, sessions and archives use their whole range for rows, with no add
            ' slot.
            Case PhotonMenu.ImageFilesLevelStart To PhotonMenu.ImageFilesLevelStart + PhotonMenu.ImageFilesLevelLength - 2
                Me.IniMultiSelBar(Number)
                Me.AddSelectedShowEnabled = False
                Me.LeftIcoImage = clsResources.getBitmap("btn_m_glowne_plikiObrazka")
            Case PhotonMenu.ImageFilesLevelStart + PhotonMenu.ImageFilesLevelLength - 1
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_glowne_plikiObrazkaAdd"

            Case PhotonMenu.PrintoutFilesLevelStart To PhotonMenu.PrintoutFilesLevelStart + PhotonMenu.PrintoutFilesLevelLength - 1
                Me.IniMultiSelBar(Number)
                Me.AddSelectedShowEnabled = False
                Me.LeftIcoImage = clsResources.getBitmap("btn_m_glowne_plikiWydruku")
            Case PhotonMenu.TemplateFilesLevelStart To PhotonMenu.TemplateFilesLevelStart + PhotonMenu.TemplateFilesLevelLength - 2
                Me.IniMultiSelBar(Number)
                Me.AddSelectedShowEnabled = False
                If PhotonMenu.TemplateFilesList(Number - PhotonMenu.TemplateFilesLevelStart)("I_MODE") = 0 Then
                    Me.LeftIcoImage = clsResources.getBitmap("btn_m_glowne_plikiSzablonu_zakaz")
                Else
                    Me.LeftIcoImage = clsResources.getBitmap("btn_m_glowne_plikiSzablonu")
                End If
            Case PhotonMenu.TemplateFilesLevelStart + PhotonMenu.TemplateFilesLevelLength - 1
                Me.IniExecuteFunctionBar()
                Me.LeftIcoFilePath = "btn_m_glowne_plikiSzablonuAdd"
            Case PhotonMenu.PrintScrFilesLevelStart To PhotonMenu.PrintScrFilesLevelStart + PhotonMenu.PrintScrFilesLevelLength - 1
                Me.IniMultiSelBar(Number)
                Me.AddSelectedShowEnabled = False
                Me.LeftIcoImage = clsResources.getBitmap("btn_m_glowne_plikiObrazka")
            Case PhotonMenu.GasListLevelStart To PhotonMenu.GasListLevelStart + PhotonMenu.GasListLevelLength - 1
                Me.IniMultiSelBar(Number)
                Me.AddSelectedShowEnabled = False
                Me.LeftIcoImage = clsResources.getBitmap("btn_46x46_KalibGazu")

            Case PhotonMenu.SessionsLevelStart To PhotonMenu.SessionsLevelStart + PhotonMenu.SessionsLevelLength - 1
                Me.IniMultiSelBar(Number)
                Me.AddSelectedShowEnabled = False

                ' A session row without an S_TYPE field gets neither an icon nor a duration text;
                ' only the multi-select setup above applies.
                If PhotonMenu.SessionsList(Number - PhotonMenu.SessionsLevelStart).Contains("S_TYPE") Then
                    Dim SType As Constans.Work_Mode
                    ' Continous, Cyclic and DelayedCyclic, TimeTable, XL, _3XL and nPoint each
                    ' pick a left bitmap; Cyclic and DelayedCyclic share one. Any other S_TYPE
                    ' leaves the left icon unset.
                    Select Case PhotonMenu.SessionsList(Number - PhotonMenu.SessionsLevelStart)("S_TYPE")
                        Case Constans.Work_Mode.Continous
                            Me.LeftIcoImage = clsResources.getBitmap("btn_praca_ciagla")
                        Case Constans.Work_Mode.Cyclic
                            Me.LeftIcoImage = clsResources.getBitmap("btn_pomiar_cykliczny")
                        Case Constans.Work_Mode.DelayedCyclic
                            Me.LeftIcoImage = clsResources.getBitmap("btn_pomiar_cykliczny")
                        Case Constans.Work_Mode.TimeTable
                            Me.LeftIcoImage = clsResources.getBitmap("btn_pomiar_Terminarz")
                        Case Constans.Work_Mode.XL
                            Me.LeftIcoImage = clsResources.getBitmap("btn_XL")
                        Case Constans.Work_Mode._3XL
                            Me.LeftIcoImage = clsResources.getBitmap("btn_rowne_tlo_3xl")
                        Case Constans.Work_Mode.nPoint
                            Me.LeftIcoImage = clsResources.getBitmap("btn_nPoint")
                    End Select
                    Dim SID As Integer = PhotonMenu.SessionsList(Number - PhotonMenu.SessionsLevelStart)("S_ID")
                    SType = PhotonMenu.SessionsList(Number - PhotonMenu.SessionsLevelStart)("S_TYPE")
                    ' The session whose ID equals session_1ID always has its time recomputed and
                    ' is never written back. Every other session uses the stored S_DURATION when
                    ' it is non-zero.
                    If SID <> session_1ID Then
                        Dim seclen As Integer = PhotonMenu.SessionsList(Number - PhotonMenu.SessionsLevelStart)("S_DURATION")
                        ' A zero S_DURATION counts as not yet stored: the time is computed with
                        ' FindSessionTime and saved as whole seconds, rounded, to the Session
                        ' table row with that S_ID. A failed save only writes a debug message, and
                        ' the computed text is shown anyway.
                        If seclen = 0 Then
                            Dim Sessiontime As System.TimeSpan = FindSessionTime(SID)
                            If clsDataBase.mSaveRecord(clsDataBase.TableName.Session, "S_DURATION", Math.Round(Sessiontime.TotalSeconds, 0).ToString, "S_ID = " + SID.ToString) = False Then
                                System.Diagnostics.Debug.WriteLine("Błąd aktualizacji czasu trwania sesji!!!")
                            End If
                            ' Fix truncates total minutes and Seconds is the 0 to 59 remainder, so
                            ' 125.7 seconds shows as 2 min and 5 s. This branch and the
                            ' current-session branch append to the existing ValueText, while the
                            ' stored-duration branch replaces it.
                            Me.ValueText = Me.ValueText + Fix(Sessiontime.TotalMinutes).ToString + NazwaJednostki(Constans.UnitSS.min) + " " + Sessiontime.Seconds.ToString + NazwaJednostki(Constans.UnitSS.s)
                        Else
                            ' Integer division and Mod split the stored seconds; for example
                            ' seclen = 125 gives 125 \ 60 = 2 and 125 Mod 60 = 5.
                            Me.ValueText = Fix(seclen \ 60).ToString + NazwaJednostki(Constans.UnitSS.min) + " " + (seclen Mod 60).ToString + NazwaJednostki(Constans.UnitSS.s)
                        End If
                    Else
                        Dim Sessiontime As System.TimeSpan = FindSessionTime(SID)
                        Me.ValueText = Me.ValueText + Fix(Sessiontime.TotalMinutes).ToString + NazwaJednostki(Constans.UnitSS.min) + " " + Sessiontime.Seconds.ToString + NazwaJednostki(Constans.UnitSS.s)
                    End If
                End If
            Case PhotonMenu.LangsLevelStart To PhotonMenu.LangsLevelStart + PhotonMenu.LangsLevelLength - 2
                Me.IniMultiSelBar(Number)
                Me.AddSelectedShowEnabled = False
                Me.IcoImage = clsResources.getBitmap("btn_OK")
                ' The flag bitmap is loaded only when the language entry names a non-empty flag;
                ' otherwise the left icon is left as it was.
                If Len(clsLang.arrLangAvailable(Number - PhotonMenu.LangsLevelStart).flag) > 0 Then
                    Me.LeftIcoImage = clsResources.getBitmap(clsLang.arrLangAvailable(Number - PhotonMenu.LangsLevelStart).flag)
                End If
                ' Language bars hide their value text, so only the icons identify the language.
                Me.ValueTextVisible = False
            ' This range starts at the same code as the one above, which already takes every code
            ' up to Length - 2, so only the final code of the block, Start + Length - 1, reaches
            ' here. That code gets only a left icon path, with no Ini call.
            Case PhotonMenu.LangsLevelStart To PhotonMenu.LangsLevelStart + PhotonMenu.LangsLevelLength - 1
                Me.LeftIcoFilePath = "rowne-tlo-jezyk-add"
            Case PhotonMenu.ArchiveDBLevelStart To PhotonMenu.ArchiveDBLevelStart + PhotonMenu.ArchiveDBLevelLength - 1
                ' Archive rows all use the same bitmap, set on a multi-select bar for every code
                ' in the block.
                Me.IniMultiSelBar(Number)
                Me.AddSelectedShowEnabled = False
                Me.LeftIcoImage = clsResources.getBitmap("btn_m_glowne_plikiObrazka")

        End Select

    End Sub

End Class
