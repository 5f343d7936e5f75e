' The tests call clsDataBase, a Friend class, directly.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Tests")>

Partial Friend Class clsDataBase

    ''' <summary>
    ''' I_TYPE values (Constans.FileType) of the IndexFile rows that level 12's bars count, each
    ''' that of the files its level lists: images, printouts, templates (from Tmpl_Results up),
    ''' screenshots and database archives. BitMap is an image too.
    ''' </summary>
    Public Enum ImageType As Byte
        BitMap = FileType.Image
        General = FileType.Image
        Calibration = FileType.Printout
        Scans = FileType.Tmpl_Results
        Report = FileType.PrintScreen
        NetRaport = FileType.DataBaseBackup
    End Enum

    ''' <summary>
    ''' Describes every table of TableName in baza(): name, column prefix and the columns after
    ''' &lt;P&gt;_ID and &lt;P&gt;_DATETIME, which DatabaseCheckStructure creates and adds. A table's
    ''' columns start at pole(2), as GetSameFields expects, and keep this order: Result is read by
    ''' position as Item(5 + k) = R_k_VALUE and Item(29) = R_115_VALUE, AnaInResults as
    ''' Item(3 + k) = AIR_k_VALUE. Defaults are verbatim SQL; Settings columns default to the
    ''' values BazaDomyslna writes, result values to 32767, the code's "no value".
    ''' </summary>
    Private Shared Sub DatabaseStructure()
        Dim i, j As Integer

        DodajTablice(TableName.Buffer, "B")

        DodajTablice(TableName.Result, "R")
        DodajPola(TableName.Result, FieldType.f_integer, "0", "SESSION_1", "SESSION_2", "CYCLE_NUMBER")
        For i = 0 To 23
            DodajPola(TableName.Result, FieldType.f_integer, "32767", i & "_VALUE")
        Next
        DodajPola(TableName.Result, FieldType.f_integer, "32767", "115_VALUE")

        DodajTablice(TableName.Settings, "SET")
        DodajPola(TableName.Settings, FieldType.f_integer, DB_VERSION.ToString, "DB_VERSION", "LAST_DB_VERSION", "FACTORY_DB_VERSION")
        DodajPola(TableName.Settings, FieldType.f_integer, "69", "COUNTRY_DEFAULT")
        DodajPola(TableName.Settings, FieldType.f_integer, "1", "ACTIVE_FUEL", "ACTIVE_USER", "ACTIVE_CLIENT", "ACTIVE_OBJECT", "ACTIVE_SESSION", "HOME_COMPANY", "SERVICE", "PDIFF_SOURCE", "DRYER_REQUIRED", "MAIN_TAMB_SENS", "MAIN_TGAS_SENS", "MODBUS_ADDR")
        DodajPola(TableName.Settings, FieldType.f_integer, "2", "TAVR", "TEMP_UNIT", "PUMP_1_MODE")
        DodajPola(TableName.Settings, FieldType.f_integer, "95", "NO_IN_NOX")
        DodajPola(TableName.Settings, FieldType.f_integer, "150", "PUMP2")
        DodajPola(TableName.Settings, FieldType.f_integer, "1291", "PITOT_FACTOR")
        DodajPola(TableName.Settings, FieldType.f_integer, "3", "O2_REL")
        DodajPola(TableName.Settings, FieldType.f_integer, "6", "PRESS_ATM_UNIT", "PRESS_DIFF_UNIT")
        DodajPola(TableName.Settings, FieldType.f_integer, "100", "PUMP", "DRYER_POMP")
        DodajPola(TableName.Settings, FieldType.f_integer, "0", "LANGUAGE", "DATA_FORMAT", "TIME_FORMAT", "O2_SOURCE", "F12REACTION", "DEMO_MODE", "ANALYSER_PROBE_TYPE", "DRYER_PROBE_TYPE", "NO_IN_NOX_SOURCE", "PUMP_WORK_MODE", "LAMBDA_EQUATION", "LAST_USER", "PRINTOUT_NO", "DB_AUTO_BACKUP")
        DodajPola(TableName.Settings, FieldType.f_text_20, "'12345678'", "SERIAL")
        DodajPola(TableName.Settings, FieldType.f_text_50, "''", "FIRMWARE", "DEVICE_NAME", "LAST_FIRMWARE", "FACTORY_FIRMWARE")
        ' Result tiles, as BazaDomyslna fills them.
        Dim arrTiles() As String = {"R1_D0", "0", "R1_D1", "5", "R1_D2", "7", "R1_D3", "57", "R1_D4", "98", "R1_D5", "17", "R1_D6", "93", "R1_D7", "91", _
                                    "R2_D0", "0", "R2_D1", "98", "R2_D2", "59", "R2_D3", "86", "R2_D4", "6", "R2_D5", "10", "R2_D6", "7", "R2_D7", "8", _
                                    "R2_D8", "62", "R2_D9", "65", "R2_D10", "68", "R2_D11", "71", "R3_D0", "0", "R3_D1", "17", "R3_D2", "91", "R3_D3", "5"}
        For i = 0 To arrTiles.Length - 1 Step 2
            DodajPola(TableName.Settings, FieldType.f_integer, arrTiles(i + 1), arrTiles(i))
        Next
        DodajPola(TableName.Settings, FieldType.f_integer, "15", "BACKLIGHT")
        DodajPola(TableName.Settings, FieldType.f_integer, "1", "DRYER_POMP_ONOFF", "DRYER_PPOMP_ONOFF", "DRYER_COOLER1_ONOFF", "DRYER_COOLER2_ONOFF", "DRYER_HOSE_ONOFF", "DRYER_FILTER_ONOFF")
        DodajPola(TableName.Settings, FieldType.f_integer, "16", "DRYER_PPOMP")
        DodajPola(TableName.Settings, FieldType.f_integer, "10", "DRYER_COOLER1", "DRYER_COOLER2")
        DodajPola(TableName.Settings, FieldType.f_integer, "101", "DRYER_HOSE", "DRYER_FILTER")
        ' Service values in the units SaveServiceSettings stores: tenths of °C and hPa, seconds.
        DodajPola(TableName.Settings, FieldType.f_integer, "50", "COLLER1_THRESHOLD_TEMP")
        DodajPola(TableName.Settings, FieldType.f_integer, "1500", "HOSE_THRESHOLD_TEMP", "HOSE_SO2_THRESHOLD_TEMP")
        DodajPola(TableName.Settings, FieldType.f_integer, "30", "LEAKAGE_TEST_DELAY")
        DodajPola(TableName.Settings, FieldType.f_integer, "60", "LEAKAGE_TEST_TIME")
        DodajPola(TableName.Settings, FieldType.f_integer, "125", "LEAKAGE_TEST_DROP")
        DodajPola(TableName.Settings, FieldType.f_integer, "502", "MODBUS_PORT")
        ' Display unit (U_PHOTON_CODE: 0 ppm, 1 %) of each gas block the gas list and the IR
        ' calibration offer; O2, CO2 and the high ranges are in %.
        For i = 0 To 13
            DodajPola(TableName.Settings, FieldType.f_integer, IIf(i <= 4, "1", "0").ToString, "BLOCK" & i & "_UNIT")
        Next
        ' The gas list sets the unit of the computed CO2 (block 98) on the bar of measured CO2.
        DodajPola(TableName.Settings, FieldType.f_integer, "1", "BLOCK98_UNIT")

        DodajTablice(TableName.Nation, "N")
        DodajPola(TableName.Nation, FieldType.f_text_50, "''", "NAME")

        DodajTablice(TableName.Session, "S")
        DodajPola(TableName.Session, FieldType.f_datetime, "'20080101 00:00:00'", "DATE_CREATION")
        DodajPola(TableName.Session, FieldType.f_integer, "0", "OBJECT", "FUEL", "O2REL", "NO_IN_NOX", "AVR_TIME", "OPERATOR")
        DodajPola(TableName.Session, FieldType.f_text_50, "''", "NAME")
        DodajPola(TableName.Session, FieldType.f_integer, "0", "TYPE", "COUNT")
        DodajPola(TableName.Session, FieldType.f_text_255, "''", "INFO")
        DodajPola(TableName.Session, FieldType.f_integer, "0", "DURATION")
        For i = 0 To 24
            j = IIf(i = 24, 115, i)
            DodajPola(TableName.Session, FieldType.f_integer, "0", "UNIT_" & j, "DP_" & j)
        Next

        DodajTablice(TableName.Fuel, "F")
        DodajPola(TableName.Fuel, FieldType.f_text_50, "''", "NAME")
        DodajPola(TableName.Fuel, FieldType.f_integer, "1", "ACTIVE")
        DodajPola(TableName.Fuel, FieldType.f_integer, "0", "MODE")
        DodajPola(TableName.Fuel, FieldType.f_real, "0", "CO2_MAX", "HV", "A1", "B", "ALPHA", "FUEL_O2_REL", "VSS", "VAIR", "TD")
        DodajPola(TableName.Fuel, FieldType.f_integer, "0", "UNIT")
        DodajPola(TableName.Fuel, FieldType.f_text_255, "''", "INFO")

        DodajTablice(TableName.Object_tab, "O")
        DodajPola(TableName.Object_tab, FieldType.f_integer, "0", "OWNER_ID")
        DodajPola(TableName.Object_tab, FieldType.f_text_50, "''", "NAME")
        DodajPola(TableName.Object_tab, FieldType.f_integer, "0", "X", "Y", "D", "N", "R", "O", "FORM", "FUEL_NAME", "ADDRESS", "PERSON", "FIRM", "IMAGE")
        DodajPola(TableName.Object_tab, FieldType.f_text_255, "''", "INFO")
        DodajPola(TableName.Object_tab, FieldType.f_integer, "0", "MODE")
        DodajPola(TableName.Object_tab, FieldType.f_integer, "1", "ACTIVE")

        DodajTablice(TableName.Unit, "U")
        DodajPola(TableName.Unit, FieldType.f_text_20, "''", "NAME")
        DodajPola(TableName.Unit, FieldType.f_text_50, "''", "NAME_FULL")
        DodajPola(TableName.Unit, FieldType.f_text_20, "''", "BASE_UNIT")
        DodajPola(TableName.Unit, FieldType.f_real, "1", "TILT")
        DodajPola(TableName.Unit, FieldType.f_real, "0", "SHIFT")
        DodajPola(TableName.Unit, FieldType.f_integer, "0", "BASE_EXIST")
        DodajPola(TableName.Unit, FieldType.f_integer, "255", "PHOTON_CODE")
        DodajPola(TableName.Unit, FieldType.f_text_255, "''", "INFO")

        DodajTablice(TableName.Company, "C")
        DodajPola(TableName.Company, FieldType.f_integer, "0", "OWNER_ID")
        DodajPola(TableName.Company, FieldType.f_text_100, "''", "NAME")
        DodajPola(TableName.Company, FieldType.f_text_20, "''", "NIP")
        DodajPola(TableName.Company, FieldType.f_text_100, "''", "WWW")
        DodajPola(TableName.Company, FieldType.f_integer, "0", "ADDRESS", "PERSON")
        DodajPola(TableName.Company, FieldType.f_text_255, "''", "INFO")
        DodajPola(TableName.Company, FieldType.f_integer, "0", "TYPE", "IMAGE", "MODE")
        DodajPola(TableName.Company, FieldType.f_integer, "1", "ACTIVE")

        DodajTablice(TableName.Person, "P")
        DodajPola(TableName.Person, FieldType.f_datetime, "'20080101 00:00:00'", "LAST_LOG")
        DodajPola(TableName.Person, FieldType.f_integer, "0", "OWNER_ID")
        DodajPola(TableName.Person, FieldType.f_text_50, "''", "FIRST_NAME", "LAST_NAME")
        DodajPola(TableName.Person, FieldType.f_integer, "0", "ADDRESS", "IMAGE")
        DodajPola(TableName.Person, FieldType.f_text_255, "''", "INFO")
        DodajPola(TableName.Person, FieldType.f_integer, "0", "TYPE")
        DodajPola(TableName.Person, FieldType.f_text_50, "''", "PASSWORD", "PHONE")
        DodajPola(TableName.Person, FieldType.f_text_100, "''", "EMAIL")
        DodajPola(TableName.Person, FieldType.f_integer, "0", "MODE")
        DodajPola(TableName.Person, FieldType.f_integer, "1", "ACTIVE")
        ' PS_ID of the person's PersonSettings row; 0 until LoadOperatorSettings makes one.
        DodajPola(TableName.Person, FieldType.f_integer, "0", "SETTINGS")

        DodajTablice(TableName.PersonSettings, "PS")
        DodajPola(TableName.PersonSettings, FieldType.f_integer, "2", "TEMP_UNIT", "EXPORT_AVR")
        DodajPola(TableName.PersonSettings, FieldType.f_integer, "6", "PRESS_ATM_UNIT", "PRESS_DIFF_UNIT")
        DodajPola(TableName.PersonSettings, FieldType.f_integer, "3", "O2_REL")
        DodajPola(TableName.PersonSettings, FieldType.f_integer, "95", "NO_IN_NOX")
        DodajPola(TableName.PersonSettings, FieldType.f_integer, "0", "O2_SOURCE", "NO_IN_NOX_SOURCE", "DATA_FORMAT", "TIME_FORMAT", "EXPORT_DEC_POINT")

        DodajTablice(TableName.Sensors, "SEN")

        DodajTablice(TableName.IndexFile, "I")
        DodajPola(TableName.IndexFile, FieldType.f_text_100, "''", "NAME")
        DodajPola(TableName.IndexFile, FieldType.f_text_255, "''", "PATCH")
        DodajPola(TableName.IndexFile, FieldType.f_integer, "0", "TYPE")
        DodajPola(TableName.IndexFile, FieldType.f_text_255, "''", "INFO")
        DodajPola(TableName.IndexFile, FieldType.f_integer, "0", "MODE", "PRINT_NO", "PRINT_PAGE")
        DodajPola(TableName.IndexFile, FieldType.f_text_100, "''", "TMPL_NAME")

        DodajTablice(TableName.Address, "A")
        DodajPola(TableName.Address, FieldType.f_integer, "0", "COUNTRY")
        DodajPola(TableName.Address, FieldType.f_text_50, "''", "REGION", "CITY")
        DodajPola(TableName.Address, FieldType.f_text_20, "''", "POSTCODE")
        DodajPola(TableName.Address, FieldType.f_text_100, "''", "STREET", "EMAIL")
        DodajPola(TableName.Address, FieldType.f_text_50, "''", "FAX", "PHONE")
        DodajPola(TableName.Address, FieldType.f_text_20, "''", "COORDINATES_N", "COORDINATES_E")
        DodajPola(TableName.Address, FieldType.f_integer, "0", "IMAGE")

        DodajTablice(TableName.WorkLog, "W")
        DodajPola(TableName.WorkLog, FieldType.f_integer, "0", "EVENT", "WARM_STATUS", "WARM_TEMP", "SESSION", "AMB_TEMP", "MODE")

        DodajTablice(TableName.SensorsSet, "SS")

        DodajTablice(TableName.TimeCycle, "T")
        DodajPola(TableName.TimeCycle, FieldType.f_integer, "0", "ZEROING_TIME", "CYCLIC_MEMORY_INDEX", "ZERO2ZERO", "XL_TIME", "3XL_TIME", "BEFORE_MEASUREMENT_TIME")
        For i = 1 To 4
            DodajPola(TableName.TimeCycle, FieldType.f_integer, "0", "CYCLIC_M" & i & "_FULL_TIME", "CYCLIC_M" & i & "_MEASURMENT_TIME")
            DodajPola(TableName.TimeCycle, FieldType.f_datetime, "'20080101 00:00:00'", "CYCLIC_M" & i & "_FULL_CYCLE_TIME_END")
            DodajPola(TableName.TimeCycle, FieldType.f_integer, "0", "CYCLIC_M" & i & "_ZEROING_TIME_CYCLIC")
        Next
        DodajPola(TableName.TimeCycle, FieldType.f_integer, "0", "PERIOD_MEMORY_INDEX")
        For i = 1 To 4
            DodajPola(TableName.TimeCycle, FieldType.f_integer, "0", "PERIOD_M" & i & "_FULL_TIME", "PERIOD_M" & i & "_MEASURMENT_TIME", "PERIOD_M" & i & "_ZEROING_TIME_PERIOD")
        Next
        For i = 1 To 4
            For j = 0 To 24
                DodajPola(TableName.TimeCycle, FieldType.f_integer, "0", "PERIOD_M" & i & "_" & j & "_SET")
                DodajPola(TableName.TimeCycle, FieldType.f_datetime, "'20080101 00:00:00'", "PERIOD_M" & i & "_" & j & "_VALUE")
            Next
        Next

        DodajTablice(TableName.IRCorrections, "IRC")
        DodajPola(TableName.IRCorrections, FieldType.f_integer, "0", "SID", "RANGE", "CURRENT", "OPERATOR", "ZERO_GAS", "ZERO_SIGNAL_1", "ZERO_SIGNAL_2", "REF_GAS", "REF_SIGNAL_1", "REF_SIGNAL_2")

        DodajTablice(TableName.UserVariables, "UV")
        DodajPola(TableName.UserVariables, FieldType.f_integer, "0", "UID", "SID")
        DodajPola(TableName.UserVariables, FieldType.f_text_50, "''", "NAME")
        DodajPola(TableName.UserVariables, FieldType.f_text_20, "''", "SHORT_NAME", "UNIT")
        DodajPola(TableName.UserVariables, FieldType.f_integer, "0", "ACCURACY")

        DodajTablice(TableName.AnaInSettings, "AI")
        DodajPola(TableName.AnaInSettings, FieldType.f_integer, "0", "UID", "SID")
        For i = 0 To 7
            DodajPola(TableName.AnaInSettings, FieldType.f_integer, "0", "VAR_ID_" & i)
            DodajPola(TableName.AnaInSettings, FieldType.f_real, "0", "SIGNAL_MIN_" & i)
            DodajPola(TableName.AnaInSettings, FieldType.f_real, "20", "SIGNAL_MAX_" & i)
            DodajPola(TableName.AnaInSettings, FieldType.f_real, "0", "VALUE_MIN_" & i)
            DodajPola(TableName.AnaInSettings, FieldType.f_real, "20", "VALUE_MAX_" & i)
            DodajPola(TableName.AnaInSettings, FieldType.f_integer, "1", "TYPE_" & i)
            DodajPola(TableName.AnaInSettings, FieldType.f_real, "1", "TILT_" & i)
            DodajPola(TableName.AnaInSettings, FieldType.f_real, "0", "SHIFT_" & i)
        Next

        DodajTablice(TableName.AnaInResults, "AIR")
        DodajPola(TableName.AnaInResults, FieldType.f_integer, "0", "RES_ID")
        For i = 0 To 7
            DodajPola(TableName.AnaInResults, FieldType.f_integer, "32767", i & "_VALUE")
        Next

        DodajTablice(TableName.AnaOutSettings, "AO")
        DodajPola(TableName.AnaOutSettings, FieldType.f_integer, "0", "UID", "SID")
        For i = 40 To 55
            DodajPola(TableName.AnaOutSettings, FieldType.f_integer, "0", i & "_SOURCE", i & "_MINRANGE", i & "_MAXRANGE", i & "_RANGE_TYPE", i & "_WHEN_ERROR", i & "_WHEN_VENTILATION")
        Next

        DodajTablice(TableName.AnaOutResults, "AOR")
        DodajPola(TableName.AnaOutResults, FieldType.f_integer, "0", "RES_ID")
        For i = 40 To 55
            DodajPola(TableName.AnaOutResults, FieldType.f_integer, "32767", i & "_VALUE")
        Next

        DodajTablice(TableName.Upgrades, "UP")
        DodajPola(TableName.Upgrades, FieldType.f_integer, "0", "PREVIOUS", "CURRENT", "UPDATE_TYPE")

        DodajTablice(TableName.DigitIOs, "DIO")
        For i = 0 To 7
            DodajPola(TableName.DigitIOs, FieldType.f_integer, "0", "IN" & i & "_FUNC", "IN" & i & "_POL", "OUT" & i & "_FUNC", "OUT" & i & "_POL", "OUT" & i & "_TSRC", "OUT" & i & "_TV1", "OUT" & i & "_TV2")
        Next
    End Sub

    ''' <summary>Starts the description of a table, with room for 249 columns (pole(2) to pole(250)).</summary>
    Private Shared Sub DodajTablice(ByVal bTablica As TableName, ByVal strPrzedrostek As String)
        baza(bTablica).nazwa = NazwaTablicy(bTablica)
        baza(bTablica).przedrostek = strPrzedrostek
        baza(bTablica).pole = New Pole_DB(250) {}
    End Sub

    ''' <summary>Appends columns of one type and default to a table, in the order given.</summary>
    Private Shared Sub DodajPola(ByVal bTablica As TableName, ByVal typ As FieldType, ByVal strDomyslnie As String, ByVal ParamArray strNazwy() As String)
        Dim j As Integer = 2
        For Each strNazwa As String In strNazwy
            Do While baza(bTablica).pole(j).nazwa IsNot Nothing
                j += 1
            Loop
            baza(bTablica).pole(j).nazwa = strNazwa
            baza(bTablica).pole(j).typ = typ
            baza(bTablica).pole(j).domyslnie = strDomyslnie
        Next
    End Sub

End Class
