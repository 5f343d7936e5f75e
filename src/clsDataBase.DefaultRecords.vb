' Seeds a newly created SQL Server Compact database with a default data set, or, when an earlier
' database path is set, hands off to ImportDataFromOldDB and returns without seeding. The seeding
' runs in a fixed order: 55 measurement units, 24 fuels, the country names from a comma list, one
' settings row, one time-cycle row, three persons, one company, one address, one default working
' object and eight template index entries. Every statement is a literal INSERT built by string
' concatenation and executed through a single SqlCeCommand on the shared connection. The first
' exception stops all later inserts and is only written to debug output. The Finally then disposes
' the command and closes the connection.
Imports System.Data.SqlServerCe

Partial Friend Class clsDataBase
    ''' <summary>
    ''' Returns nothing and lets no exception escape from the seeding path, so a caller cannot tell
    ''' whether all default rows were written.
    ''' </summary>
    Private Shared Sub BazaDomyslna()
        Dim NoRows As Integer
        ' Bounds 0 to 54 give 55 slots, exactly one per unit row. The fuel section reuses the same
        ' array for 24 rows, so slots 24 to 54 still hold unit text during the fuel loop. A new
        ' unit needs both this bound and the first loop bound raised. Otherwise the assignment
        ' throws IndexOutOfRangeException, which the general Catch swallows, and seeding stops.
        Dim sqlString(54) As String
        ' One command object serves every insert below; each step only swaps CommandText, so
        ' statements run strictly in source order on the shared connection.
        Dim cm_a As New SqlCeCommand("", connection)
        ' A non-empty previous-version path means data is imported instead of the defaults. This
        ' exit sits before the Try, so the Dispose and Close in the Finally apply only to the
        ' default-seeding path.
        If Not strPrevVersion_path = "" Then
            ImportDataFromOldDB()
            Exit Sub
        End If

        ' No transaction wraps these statements. A failure part way leaves the tables holding only
        ' the rows inserted before it, and nothing here removes them.
        Try
            'jednostki
            sqlString(0) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'ppm', 'part per milion', 'ppm', 1, 0, 1, 0, '' )"
            ' The U_TILT and U_SHIFT pairs in this list fit the relation value = base × U_TILT +
            ' U_SHIFT. For this row, 250 ppm × 0.0001 + 0 = 0.025 %.
            sqlString(1) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( '%', 'percent', 'ppm', 0.0001, 0, 1, 1, '' )"
            sqlString(2) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( '°C', 'degree centigrade', '°C', 1, 0, 1, 2, '' )"
            ' This is one of only two rows with a non-zero shift. 100 °C × 1.8 + 32 = 212 °F; the
            ' kelvin row gives 0 °C × 1 + 273.15 = 273.15 K.
            sqlString(3) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( '°F', 'degree Fahrenheit', '°C', 1.8, 32, 0, 3, '' )"
            sqlString(4) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'K', 'kelvin', '°C', 1, 273.15, 0, 21, '' )"
            sqlString(5) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 's', 'second', 's', 1, 0, 1, 24, '' )"
            ' Time factors are the reciprocals of the unit length in seconds: 120 s × 0.01666667 ≈
            ' 2 min, and 7200 s × 2.77778E-4 ≈ 2 h.
            sqlString(6) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'min', 'minute', 's', 0.01666667, 0, 0, 255, '' )"
            sqlString(7) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'h', 'hour', 's', 2.77778E-4, 0, 0, 255, '' )"
            sqlString(8) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'g/MJ', 'gram per gigajoule', 'g/MJ', 1, 0, 1,  5, '' )"
            sqlString(9) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'kg/GJ', 'kilogram per gigajoule', 'g/MJ', 1, 0, 0, 255, '' )"
            ' Chr(179) is concatenated into both U_NAME and U_BASE_UNIT. Every U_BASE_UNIT in this
            ' list equals, character for character, the U_NAME of some row in the list, so both
            ' must be built the same way. Chr takes the character from the current ANSI code page
            ' rather than from a literal in the source.
            sqlString(10) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'mg/Nm" + Chr(179) + "', 'miligram per normal cubic(meter)', 'mg/Nm" + Chr(179) + "', 1, 0, 1, 16, '' )"
            sqlString(11) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'g/Nm" + Chr(179) + "', 'gram per normal cubic(meter)', 'mg/Nm" + Chr(179) + "', 0.001, 0, 0, 255, '' )"
            sqlString(12) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'Pa', 'pascal', 'Pa', 1, 0, 1, 7, '' )"
            sqlString(13) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'hPa', 'hektopascal', 'Pa', 0.01, 0, 0, 6, '' )"
            sqlString(14) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'mbar', 'milibar', 'Pa', 0.01, 0, 0, 255, '' )"
            sqlString(15) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'bar', 'bar', 'Pa', 1E-5, 0, 0, 255, '' )"
            sqlString(16) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'PSI', 'pound per square inch', 'Pa', 1.45038E-4, 0, 0, 20, '' )"
            sqlString(17) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'mmH2O', 'mm water', 'Pa', 0.10197, 0, 0, 8, '' )"
            sqlString(18) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'cmH2O', 'cm water', 'Pa', 1.0197E-2, 0, 0, 255, '' )"
            ' Inside a VB string "" is one double-quote character, so this SQL literal stores the
            ' unit name as a double quote followed by H2O.
            sqlString(19) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( '""H2O', 'inch water', 'Pa', 4.0146E-3, 0, 0, 9, '' )"
            sqlString(20) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'mmHg', 'mm Hydrogenium', 'Pa', 7.5006E-3, 0, 0, 18, '' )"
            sqlString(21) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( '""Hg', 'inch Hydrogenium', 'Pa', 2.9530E-4, 0, 0, 255, '' )"
            sqlString(22) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'atm.', 'atmosphere', 'Pa', 9.8692E-6, 0, 0, 255, '' )"
            sqlString(23) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'm', 'meter', 'm', 1, 0, 1, 29, '' )"
            sqlString(24) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'cm', 'centimeter', 'm', 100, 0, 0, 255, '' )"
            sqlString(25) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'mm', 'milimeter', 'm', 1000, 0, 0, 255, '' )"
            ' The literal holds a single double-quote character, used alone as the unit name for
            ' inch.
            sqlString(26) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( '""', 'inch', 'm', 39.37, 0, 0, 255, '' )"
            sqlString(27) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'ft', 'feet', 'm', 3.2808, 0, 0, 255, '' )"
            sqlString(28) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'yd', 'yard', 'm', 1.0936, 0, 0, 255, '' )"
            sqlString(29) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'm" + Chr(178) + "', 'square meter', 'm" + Chr(178) + "', 1, 0, 1, 255, '' )"
            sqlString(30) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'sq ft', 'square feet', 'm" + Chr(178) + "', 10.7639, 0, 0, 255, '' )"
            sqlString(31) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'sq yd', 'square yard', 'm" + Chr(178) + "', 1.19599, 0, 0, 255, '' )"
            sqlString(32) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'm" + Chr(179) + "', 'cubic meter', 'm" + Chr(179) + "', 1, 0, 1, 25, '' )"
            sqlString(33) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'cu ft', 'cubic feet', 'm" + Chr(179) + "', 35.3147, 0, 0, 255, '' )"
            sqlString(34) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'l', 'liter', 'm" + Chr(179) + "', 1000, 0, 1, 26, '' )"
            sqlString(35) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'm/s', 'meter per second', 'm/s', 1, 0, 1, 10, '' )"
            sqlString(36) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'km/h', 'kilometer per hour', 'm/s', 3.6, 0, 0, 255, '' )"
            sqlString(37) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'mph', 'miles per hour', 'm/s', 2.2369, 0, 1, 255, '' )"
            sqlString(38) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'kg', 'kilogram', 'kg', 1, 0, 1, 28, '' )"
            sqlString(39) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'lb', 'pound', 'kg', 2.2046, 0, 0, 255, '' )"
            sqlString(40) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'MJ/kg', 'megaJoule per kilogram', 'MJ/kg', 1, 0, 1, 23, '' )"
            sqlString(41) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'MJ/m" + Chr(179) + "', 'megaJoule per cubic meter', 'MJ/kg', 1, 0, 1, 27, '' )"
            sqlString(42) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'm" + Chr(179) + "/kg', 'cubic meter per kilogram', 'm" + Chr(179) + "/kg', 1, 0, 1, 255, '' )"
            sqlString(43) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'm" + Chr(179) + "/m" + Chr(179) + "', 'cubic meter per cubic meter', 'm" + Chr(179) + "/kg', 1, 0, 0, 255, '' )"
            sqlString(44) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'V', 'Volt', 'V', 1, 0, 1, 12, '' )"
            sqlString(45) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'mV', 'milivolt', 'V', 1000, 0, 0, 11, '' )"
            sqlString(46) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'uV', 'microvolt', 'V', 1000000, 0, 0, 255, '' )"
            sqlString(47) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( '" + Chr(176) + "', 'degree of arc', '" + Chr(176) + "', 1, 0, 1, 255, '' )"
            ' In SQL a doubled apostrophe inside a literal is one apostrophe. Here '''' stores a
            ' single apostrophe as the name; the next row's '''''' stores two apostrophes.
            sqlString(48) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( '''', 'minute of arc', '" + Chr(176) + "', 60, 0, 0, 255, '' )"
            sqlString(49) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( '''''', 'second of arc', '" + Chr(176) + "', 3600, 0, 0, 255, '' )"
            ' Factors in this group are relative to the degree-of-arc base: 90° × 1.745E-2 ≈
            ' 1.5705 rad, and 2° × 60 = 120 minutes of arc.
            sqlString(50) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'rad', 'radian', '" + Chr(176) + "', 1.745E-2, 0, 0, 255, '' )"
            sqlString(51) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'l/h', 'liter per hour', 'l/h', 1, 0, 1, 30, '' )"
            sqlString(52) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'l/min', 'liter per minute', 'l/h', 16.67E-3, 0, 0, 255, '' )"
            sqlString(53) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'uA', 'microamper', 'uA', 1, 0, 1, 13, '' )"
            sqlString(54) = "INSERT INTO Unit (U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO)VALUES( 'mA', 'miliamper', 'uA', 0.001, 0, 0, 255, '' )"

            OpenBase(Nothing)
            ' The bound 54 must equal the last filled unit slot. A lower bound silently drops
            ' rows; a higher one reads past the array and throws.
            For NoRows = 0 To 54
                cm_a.CommandText = sqlString(NoRows)
                cm_a.CommandType = CommandType.Text
                cm_a.ExecuteNonQuery()
            Next NoRows


            'paliwa

            sqlString(0) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_001', 1, 0, 15.4, 42.7, 0.5, 0.007, 52, 3, 10.53, 11.2, 48.2, 28, '' )"
            sqlString(1) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_002', 1, 0, 11.7, 35.9, 0.37, 0.009, 32, 3, 8.56, 9.54, 56.2, 25, '' )"
            sqlString(2) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_003', 1, 0, 13.1, 16.1, 0.35, 0.011, 32, 3, 3.61, 3.9, 60.2, 25, '' )"
            sqlString(3) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_004', 1, 0, 10.2, 17.4, 0.29, 0.011, 32, 3, 3.86, 4.28, 64.5, 25, '' )"
            sqlString(4) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_005', 1, 0, 14, 93.2, 0.42, 0.008, 32, 3, 22.3, 24.36, 55.2, 25, '' )"
            sqlString(5) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_006', 1, 0, 15.7, 41.8, 0.4567, 0.005, 52, 3, 10.44, 11.15, 0, 28, '' )"
            sqlString(6) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_007', 1, 0, 15.3, 41.8, 0.59, 0, 52, 3, 10.53, 11.2, 47.2, 28, '' )"
            sqlString(7) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_008', 1, 0, 15.9, 41, 0.61, 0, 52, 3, 10.08, 10.73, 0, 28, '' )"
            sqlString(8) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_009', 1, 0, 18, 37.7, 0.65, 0, 52, 3, 9.32, 9.66, 0, 28, '' )"
            sqlString(9) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_010', 1, 0, 12.1, 35.9, 0.46, 0, 32, 3, 8.56, 9.54, 0, 25, '' )"
            sqlString(10) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_011', 1, 0, 10, 16.1, 0.38, 0, 32, 3, 3.61, 3.9, 0, 25, '' )"
            sqlString(11) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_012', 1, 0, 13.7, 93.2, 0.5, 0, 32, 3, 22.3, 24.36, 0, 25, '' )"
            sqlString(12) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_013', 1, 0, 13.7, 93.2, 0.475, 0, 32, 3, 22.3, 24.36, 0, 25, '' )"
            sqlString(13) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_014', 1, 0, 14.1, 123.8, 0.5, 0, 32, 3, 26.69, 32.31, 0, 25, '' )"
            sqlString(14) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_015', 1, 0, 14.1, 123.8, 0.475, 0, 32, 3, 26.69, 32.31, 0, 25, '' )"
            sqlString(15) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_016', 1, 0, 11.7, 35.9, 0.78, 0, 32, 3, 8.54, 9.56, 0, 25, '' )"
            sqlString(16) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_017', 1, 0, 11.7, 35.9, 0.71, 0, 32, 3, 8.54, 9.56, 0, 25, '' )"
            sqlString(17) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_018', 1, 0, 18.8, 31.5, 0.683, 0, 69, 11, 7.92, 8.11, 44.5, 28, '' )"
            sqlString(18) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_019', 1, 0, 18.5, 30.3, 0.672, 0, 69, 11, 7.7, 7.91, 44.5, 28, '' )"
            sqlString(19) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_020', 1, 0, 19.1, 8.16, 1.113, 0, 69, 11, 4.01, 4.09, 0, 28, '' )"
            sqlString(20) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_021', 1, 0, 19.1, 9.26, 0.988, 0, 69, 11, 4.01, 4.09, 0, 28, '' )"
            sqlString(21) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_022', 1, 0, 19.4, 15.6, 0.65, 0, 69, 11, 3.87, 3.9, 55.7, 28, '' )"
            ' This is the only fuel inserted with F_MODE 1; every other row uses 0.
            sqlString(22) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_023', 1, 1, 19.1, 9.3, 0.988, 0, 69, 10, 4.01, 4.09, 0, 28, '' )"
            ' This is the only row with F_CO2_MAX 0; its F_INFO text is stored as given.
            sqlString(23) = "INSERT INTO Fuel (F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO)VALUES( 'fuel_name_024', 1, 0, 0, 9.3, 0.988, 0, 69, 10, 4.01, 4.09, 0, 28, 'Fuel with CO2max=0. For test only.' )"


            OpenBase(Nothing)
            ' The bound 23 matches the 24 fuel strings. Raising it without adding fuel strings
            ' would execute the leftover unit INSERTs still sitting in slots 24 and above,
            ' duplicating those units.
            For NoRows = 0 To 23
                cm_a.CommandText = sqlString(NoRows)
                cm_a.CommandType = CommandType.Text
                cm_a.ExecuteNonQuery()
            Next NoRows


            'kraje
            Dim ln As String = "United States,Canada,Mexico,Afghanistan,Albania,Algeria,Andorra,Angola,Anguilla,Antarctica,Antigua and Barbuda,Argentina,Armenia,Aruba,Ascension Island,Australia,Austria,Azerbaijan,Bahamas,Bahrain,Bangladesh,Barbados,Belarus,Belgium,Belize,Benin,Bermuda,Bhutan,Bolivia,Bophuthatswan,Bonia-Herzegovina,Botswana,Bouvet Island,Brazil,British Indian Ocean,British Virgin Islands,Brunei Darussalam,Bulgaria,Burkina Faso,Burundi,Cambodia,Cameroon,Cape Verde Island,Cayman Islands,Central Africa,Chad,Channel Islands,Chile,China,Christmas Island,Cocos(Keeling) Islands,Colombia,Comoros Islands,Congo,Cook Islands,Costa Rica,Croatia,Cuba,Cyprus,Czech Republic,Denmark,Djibouti,Dominica,Dominican Republic,Easter Island,Ecuador,Egypt,El Salvador,England,Equatorial Guinea,Estonia,Ethiopia,Falkland Islands,Faeroe Islands,Fiji,Finland,France,French Guyana,French Polynesia,Gabon,Gambia,Georgia Republic,Germany,Gibraltar,Greece,Greenland,Grenada,Guadeloupe (French),Guatemala,Guernsey Island,Guinea Bissau,Guinea,Guyana,Haiti,Heardand McDonald Isls,Honduras,Hong Kong,Hungary,Iceland,India,Iran,Iraq,Ireland,Isle of Man,Israel,Italy,IvoryCoast,Jamaica,Japan,Jersey Island,Jordan,Kazakhstan,Kenya,Kiribati,Kuwait,Laos,Latvia,Lebanon,Lesotho,Liberia,Libya,Liechtenstein,Lithuania,Luxembourg,Macao,Macedonia,Madagascar,Malawi,Malaysia,Maldives,Mali,Malta,Martinique (French),Mauritania,Mauritius,Mayotte,Micronesia,Moldavia,Monaco,Mongolia,Montenegro,Montserrat,Morocco,Mozambique,Myanmar,Namibia,Nauru,Nepal,Netherlands Antilles,Netherlands,New Caledonia (French),New Zealand,Nicaragua,Niger,Niue,Norfolk Island,North Korea,Northern Ireland,Norway,Oman,Pakistan,Panama,Papua New Guinea,Paraguay,Peru,Philippines,Pitcairn Island,Poland,Polynesia (French),Portugal,Qatar,Reunion Island,Romania,Russia,Rwanda,S.Georgia Sandwich Isls,Sao Tome,San Marino,Saudi Arabia,Scotland,Senegal,Serbia,Seychelles,Shetland,Sierra Leone,Singapore,Slovak Republic,Slovenia,Solomon Islands,Somalia,South Africa,South Korea,Spain,Sri Lanka,St. Helena,St. Lucia,St. Pierre Miquelon,St. Martins,St. Kitts Nevis Anguilla,St. Vincent Grenadines,Sudan,Suriname,Svalbard Jan Mayen,Swaziland,Sweden,Switzerland,Syria,Tajikistan,Taiwan,Tahiti,Tanzania,Thailand,Togo,Tokelau,Tonga,Trinidad and Tobago,Tunisia,Turkmenistan,Turks and Caicos Isls,Tuvalu,Uganda,Ukraine,United Arab Emirates,Uruguay,Uzbekistan,Vanuatu,Vatican City State,Venezuela,Vietnam,Virgin Islands (Brit),Wales,Wallis Futuna Islands,Western Sahara,Western Samoa,Yemen,Yugoslavia,Zaire,Zambia,Zimbabwe,Turkey"
            ' Split keeps any spaces around each name and yields empty entries for doubled or
            ' trailing commas; both cases are handled in the loop.
            Dim arLine() As String
            arLine = ln.Split(New Char() {","c})
            Dim elem As String
            For Each elem In arLine
                ' Blank entries are skipped and the trimmed name goes straight into the SQL
                ' literal, so a name containing an apostrophe would end the literal early. Rows
                ' are inserted in list order, which starts with the three North American entries
                ' rather than alphabetically.
                If Not elem.Trim = "" Then
                    cm_a.CommandText = "INSERT INTO Nation (N_NAME) VALUES('" & Trim(elem) & "')"
                    cm_a.CommandType = CommandType.Text
                    cm_a.ExecuteNonQuery()
                End If
            Next elem

            'ustawienia
            Dim SET_DEV_NAME As String
            ' This value is later concatenated, inside quotes, into the SET_DEVICE_NAME column of
            ' the settings row.
            SET_DEV_NAME = "Photon III"

            SET_DEV_NAME = "Photon III"

            ' There are 76 column names and 76 values, matched only by position. A column added or
            ' removed in the list needs a value added or removed at the same place. DB_VERSION
            ' fills SET_DB_VERSION, SET_LAST_DB_VERSION and SET_FACTORY_DB_VERSION. The executing
            ' assembly's version string fills both SET_LAST_FIRMWARE and SET_FACTORY_FIRMWARE, so
            ' they start out equal.
            cm_a.CommandText = "INSERT INTO Settings (SET_DB_VERSION, SET_COUNTRY_DEFAULT, SET_ACTIVE_FUEL, SET_TAVR, SET_NO_IN_NOX, SET_PUMP2, SET_PITOT_FACTOR, " _
            & " SET_PDIFF_SOURCE, SET_O2_REL, SET_TEMP_UNIT, SET_PRESS_ATM_UNIT, SET_PRESS_DIFF_UNIT, SET_PUMP, SET_LANGUAGE, SET_DATA_FORMAT, SET_TIME_FORMAT, " _
            & "SET_SERVICE, SET_SERIAL, SET_FIRMWARE, SET_DEVICE_NAME, SET_ACTIVE_USER, SET_ACTIVE_CLIENT, SET_ACTIVE_OBJECT, SET_ACTIVE_SESSION, " _
            & "SET_R1_D0, SET_R1_D1, SET_R1_D2, SET_R1_D3, SET_R1_D4, SET_R1_D5, SET_R1_D6, SET_R1_D7, SET_R2_D0, SET_R2_D1, SET_R2_D2, SET_R2_D3, SET_R2_D4, SET_R2_D5, SET_R2_D6," _
            & " SET_R2_D7, SET_R2_D8, SET_R2_D9, SET_R2_D10, SET_R2_D11, SET_R3_D0, SET_R3_D1, SET_R3_D2, SET_R3_D3, SET_O2_SOURCE, SET_BACKLIGHT, SET_DRYER_REQUIRED, SET_F12REACTION, " _
            & "SET_DEMO_MODE, SET_MAIN_TAMB_SENS, SET_MAIN_TGAS_SENS, SET_ANALYSER_PROBE_TYPE, SET_DRYER_PROBE_TYPE, SET_NO_IN_NOX_SOURCE, SET_DRYER_POMP, SET_DRYER_POMP_ONOFF, SET_DRYER_PPOMP, " _
            & "SET_DRYER_PPOMP_ONOFF, SET_DRYER_COOLER1, SET_DRYER_COOLER1_ONOFF, SET_DRYER_COOLER2, SET_DRYER_COOLER2_ONOFF,SET_DRYER_HOSE, SET_DRYER_HOSE_ONOFF, SET_DRYER_FILTER, " _
            & "SET_DRYER_FILTER_ONOFF, SET_PUMP_WORK_MODE, SET_PUMP_1_MODE, SET_LAST_FIRMWARE, SET_FACTORY_FIRMWARE, SET_LAST_DB_VERSION, SET_FACTORY_DB_VERSION ) VALUES(" _
            & DB_VERSION & ", 69, 1, 2, 95, 150, 1291, 1, 3, 2, 6, 6, 100, 0, 0, 0, 1, '12345678', " _
            & "'v0.0.1', '" & SET_DEV_NAME & "', 1, 1, 1, 1, 0, 5, 7, 57, 98, 17, 93, 91, 0, 98, 59, 86, 6, 10, 7, 8, 62, 65, 68, 71, 0, 17, 91, " _
            & "5, 0, 15, 1, 0, 0, 1, 1, 0, 0, 0, 100, 1, 16, 1, 10, 1, 10, 1, 101, 1, 101, 1, 0, 2, '" _
            & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString() & "' , '" _
            & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString() & "', " _
            & DB_VERSION & ", " & DB_VERSION & " )"
            cm_a.CommandType = CommandType.Text
            cm_a.ExecuteNonQuery()

            'cykle
            Dim komenda1, komenda2 As String
            ' komenda1 collects column names and komenda2 the matching values. They are grown in
            ' the same loop step, so their items stay aligned by position.
            komenda1 = ""
            komenda2 = ""

            'Pętle
            For nCycl As Integer = 1 To 4
                ' 4 cycles × 25 modes gives 100 passes. Each pass adds two columns and two values,
                ' for 200 generated column-value pairs.
                For nMode As Integer = 0 To 24
                    ' For nCycl = 2 and nMode = 3 this appends "T_PERIOD_M2_3_SET ,
                    ' T_PERIOD_M2_3_VALUE, ", and the value line appends a 0 for the SET column
                    ' and a fixed timestamp literal for the VALUE column.
                    komenda1 = komenda1 + "T_PERIOD_M" + nCycl.ToString + "_" + nMode.ToString + "_SET , T_PERIOD_M" + nCycl.ToString + "_" + nMode.ToString + "_VALUE, "
                    komenda2 = komenda2 + "0, '20080101 00:00:00', "
                Next
            Next

            ' Each pass ends its text with ", ", so cutting the last two characters removes the
            ' final separator before the lists are closed with ")". This relies on the loops
            ' running at least once; with empty strings, Left would get a negative length and
            ' throw.
            komenda1 = Left(komenda1, komenda1.Length - 2)
            komenda2 = Left(komenda2, komenda2.Length - 2)

            ' The fixed part lists 35 columns with 35 matching values, and the generated lists add
            ' 200 more, for 235 in total. The four cyclic end-time columns take quoted timestamp
            ' text, while all other fixed values are plain numbers.
            cm_a.CommandText = "INSERT INTO TimeCycle (T_ZEROING_TIME, T_CYCLIC_MEMORY_INDEX, T_ZERO2ZERO, T_XL_TIME, T_3XL_TIME, T_BEFORE_MEASUREMENT_TIME, " _
            & "T_CYCLIC_M1_FULL_TIME, T_CYCLIC_M1_MEASURMENT_TIME, T_CYCLIC_M1_FULL_CYCLE_TIME_END, T_CYCLIC_M1_ZEROING_TIME_CYCLIC, T_CYCLIC_M2_FULL_TIME, " _
            & "T_CYCLIC_M2_MEASURMENT_TIME, T_CYCLIC_M2_FULL_CYCLE_TIME_END, T_CYCLIC_M2_ZEROING_TIME_CYCLIC, T_CYCLIC_M3_FULL_TIME, T_CYCLIC_M3_MEASURMENT_TIME, " _
            & "T_CYCLIC_M3_FULL_CYCLE_TIME_END, T_CYCLIC_M3_ZEROING_TIME_CYCLIC, T_CYCLIC_M4_FULL_TIME, T_CYCLIC_M4_MEASURMENT_TIME, T_CYCLIC_M4_FULL_CYCLE_TIME_END, " _
            & "T_CYCLIC_M4_ZEROING_TIME_CYCLIC, T_PERIOD_MEMORY_INDEX, T_PERIOD_M1_FULL_TIME, T_PERIOD_M1_MEASURMENT_TIME, T_PERIOD_M1_ZEROING_TIME_PERIOD, " _
            & "T_PERIOD_M2_FULL_TIME, T_PERIOD_M2_MEASURMENT_TIME, T_PERIOD_M2_ZEROING_TIME_PERIOD, T_PERIOD_M3_FULL_TIME, T_PERIOD_M3_MEASURMENT_TIME, " _
            & "T_PERIOD_M3_ZEROING_TIME_PERIOD, T_PERIOD_M4_FULL_TIME, T_PERIOD_M4_MEASURMENT_TIME, T_PERIOD_M4_ZEROING_TIME_PERIOD, " + komenda1 + ")VALUES " _
            & "( 900, 1, 3600, 300, 300, 60, 3600, 600, '20080101 08:00:00', 300, 3600, 900, '20080101 12:00:00', 600, 7200, 900, '20080101 16:00:00', 900, 7200, 1800, " _
            & "'20080101 20:00:00', 900, 1, 3600, 600, 300, 3600, 900, 600, 7200, 900, 900, 7200, 1800, 900, " + komenda2 + ")"
            cm_a.CommandType = CommandType.Text
            cm_a.ExecuteNonQuery()

            'person
            cm_a.CommandText = "INSERT INTO Person ( P_LAST_LOG, P_OWNER_ID, P_FIRST_NAME, P_LAST_NAME, P_ADDRESS, P_IMAGE, P_INFO, P_TYPE, " _
            & "P_PASSWORD, P_PHONE, P_EMAIL, P_MODE) VALUES( '20071023 14:23:13', 0, '_GUEST', ' ', 0, 0, '', 0, '', '', '', 0)"
            ' The row just built is the guest entry: first name _GUEST, a single-space last name,
            ' and P_ADDRESS, P_TYPE and P_MODE all 0.
            cm_a.CommandType = CommandType.Text
            cm_a.ExecuteNonQuery()

            ' The two rows after the guest share P_OWNER_ID 0 and P_ADDRESS 1 but use P_MODE 1.
            ' The second of them also sets P_IMAGE and P_TYPE to 1.
            cm_a.CommandText = "INSERT INTO Person ( P_LAST_LOG, P_OWNER_ID, P_FIRST_NAME, P_LAST_NAME, P_ADDRESS, P_IMAGE, P_INFO, P_TYPE, " _
            & "P_PASSWORD, P_PHONE, P_EMAIL, P_MODE) VALUES( '20080223 11:13:36', 0, 'Graham', 'Chapman', 1, 0, '', 0, '', '', '', 1)"
            cm_a.CommandType = CommandType.Text
            cm_a.ExecuteNonQuery()

            cm_a.CommandText = "INSERT INTO Person ( P_LAST_LOG, P_OWNER_ID, P_FIRST_NAME, P_LAST_NAME, P_ADDRESS, P_IMAGE, P_INFO, P_TYPE, " _
            & "P_PASSWORD, P_PHONE, P_EMAIL, P_MODE) VALUES('20080608 08:00:16', 0, 'Bruce', 'Wayne', 1, 1, '', 1, '', '', '', 1)"
            cm_a.CommandType = CommandType.Text
            cm_a.ExecuteNonQuery()

            'firm
            cm_a.CommandText = "INSERT INTO Company (C_OWNER_ID, C_NAME, C_NIP, C_WWW, C_ADDRESS, C_PERSON, C_INFO, C_TYPE, C_IMAGE, C_MODE)" _
            & "VALUES(0, 'lorlatro electronics', '00000000', 'www.lorlatro.example',1 , 1, '', 1, 1, 0)"
            ' The company row just built is matched to its columns by position. C_ADDRESS,
            ' C_PERSON, C_TYPE and C_IMAGE are written as the numeric literal 1.
            cm_a.CommandType = CommandType.Text
            cm_a.ExecuteNonQuery()

            'address
            cm_a.CommandText = "INSERT INTO Address ( A_COUNTRY, A_REGION, A_CITY, A_POSTCODE, A_STREET, A_EMAIL, A_FAX, A_PHONE, A_COORDINATES_N, A_COORDINATES_E, A_IMAGE )" _
            & "VALUES(1, '', 'Sampletown', '1000', 'Example Street 1', 'sales@lorlatro.example', '+43 1 5550100 22', '+43 1 5550100', '48.000000', '16.000000', 0)"
            ' The address row stores its coordinates as quoted text, not as numbers. A_COUNTRY is
            ' the numeric literal 1.
            cm_a.CommandType = CommandType.Text
            cm_a.ExecuteNonQuery()

            'object (last working object - default)
            cm_a.CommandText = "INSERT INTO Object ( O_OWNER_ID, O_NAME, O_X, O_Y, O_D, O_N, O_R, O_O, O_FORM, O_FUEL_NAME, O_ADDRESS, O_PERSON, O_FIRM, O_IMAGE, O_INFO, O_MODE ) " _
            & "VALUES (0, '_Default working object', 100, 100, 100, 1, 0, 50, 0, 1, 1, 1, 1, 0, '', 0)"
            ' The default working object takes the numeric literal 1 for O_FUEL_NAME, O_ADDRESS,
            ' O_PERSON and O_FIRM. O_X, O_Y and O_D are each 100.
            cm_a.CommandType = CommandType.Text
            cm_a.ExecuteNonQuery()

            'templates
            cm_a.CommandText = "INSERT INTO IndexFile (I_NAME, I_PATCH, I_TYPE, I_INFO, I_MODE) VALUES ('Schema', '" & strData_Templates_Path & "prnTemplate.xsd', " _
            & Constans.FileType.Tmpl_Schema & ", 'Scheme for XML templates files.', 0 )"
            ' The schema entry is written first, pointing at prnTemplate.xsd in the same templates
            ' folder. The seven rows that follow each pair one XML template file with its FileType
            ' value.
            cm_a.CommandType = CommandType.Text
            cm_a.ExecuteNonQuery()

            ' strData_Templates_Path is joined directly to the file name in every template
            ' row, so it must already end with a path separator. The descriptions use a
            ' backtick instead of an apostrophe, because an apostrophe would close the SQL
            ' literal. The FileType member is written into the SQL as its numeric value.
            cm_a.CommandText = "INSERT INTO IndexFile (I_NAME, I_PATCH, I_TYPE, I_INFO, I_MODE) VALUES ('Default person', '" & strData_Templates_Path & "tmplPerson.xml', " _
            & Constans.FileType.Tmpl_Person & ", 'Default person`s data printing template.', 0 )"
            cm_a.CommandType = CommandType.Text
            cm_a.ExecuteNonQuery()

            cm_a.CommandText = "INSERT INTO IndexFile (I_NAME, I_PATCH, I_TYPE, I_INFO, I_MODE) VALUES ('Default PrtScr', '" & strData_Templates_Path & "tmplPrintScr.xml', " _
            & Constans.FileType.Tmpl_Printscreen & ", 'Default print screen printing template.', 0 )"
            cm_a.CommandType = CommandType.Text
            cm_a.ExecuteNonQuery()

            cm_a.CommandText = "INSERT INTO IndexFile (I_NAME, I_PATCH, I_TYPE, I_INFO, I_MODE) VALUES ('Default object', '" & strData_Templates_Path & "tmplObject.xml', " _
            & Constans.FileType.Tmpl_Object & ", 'Default working object`s data printing template.', 0 )"
            cm_a.CommandType = CommandType.Text
            cm_a.ExecuteNonQuery()

            cm_a.CommandText = "INSERT INTO IndexFile (I_NAME, I_PATCH, I_TYPE, I_INFO, I_MODE) VALUES ('Default image', '" & strData_Templates_Path & "tmplImage.xml', " _
            & Constans.FileType.Tmpl_Image & ", 'Default template for images printing.', 0 )"
            cm_a.CommandType = CommandType.Text
            cm_a.ExecuteNonQuery()

            cm_a.CommandText = "INSERT INTO IndexFile (I_NAME, I_PATCH, I_TYPE, I_INFO, I_MODE) VALUES ('Default results', '" & strData_Templates_Path & "tmplResults.xml', " _
            & Constans.FileType.Tmpl_Results & ", 'Default results printing template.', 0 )"
            cm_a.CommandType = CommandType.Text
            cm_a.ExecuteNonQuery()

            cm_a.CommandText = "INSERT INTO IndexFile (I_NAME, I_PATCH, I_TYPE, I_INFO, I_MODE) VALUES ('Default fuel', '" & strData_Templates_Path & "tmplFuel.xml', " _
            & Constans.FileType.Tmpl_Fuel & ", 'Default fuel`s data printing template.', 0 )"
            cm_a.CommandType = CommandType.Text
            cm_a.ExecuteNonQuery()

            cm_a.CommandText = "INSERT INTO IndexFile (I_NAME, I_PATCH, I_TYPE, I_INFO, I_MODE) VALUES ('Default company', '" & strData_Templates_Path & "tmplFirm.xml', " _
            & Constans.FileType.Tmpl_Firm & ", 'Default company`s data printing template.', 0 )"
            cm_a.CommandType = CommandType.Text
            cm_a.ExecuteNonQuery()

        Catch ex_SqlException As SqlCeException
            ' SqlCeException derives from Exception, so this specific Catch must stay above the
            ' general one or it would never be reached. Only the message is kept, and
            ' Debug.WriteLine is dropped entirely from builds without the DEBUG symbol.
            Debug.WriteLine("BazaDomyslna ex: " & ex_SqlException.Message)
        Catch ex As Exception
            ' Catches everything else, such as an array index past the bound or a null reference.
            ' The message goes only to debug output, and the remaining inserts are skipped.
            Debug.WriteLine("BazaDomyslna exx: " & ex.Message)
        Finally
            ' Runs on success and after either Catch, so the command is released however the
            ' seeding ends.
            cm_a.Dispose()
            ' After this point the shared connection is closed whether or not seeding succeeded,
            ' so later callers must open it again before using it.
            If connection.State = ConnectionState.Open Then connection.Close()
        End Try

    End Sub


End Class
