Imports System.Data.SqlServerCe

Partial Friend Class clsDataBase

#Region "Data records"

    ''' <summary>
    ''' Get data records from table.
    ''' </summary>
    ''' <param name="bTablica">
    ''' Table index.
    ''' </param>
    ''' <param name="strPole">
    ''' Table fields.
    ''' </param>
    ''' <param name="strWhere">
    ''' Query string parameter.
    ''' </param>
    ''' <param name="strOrderBy">
    ''' Filed for records order.
    ''' </param>
    ''' <returns>
    ''' SqlCeDataReader.
    ''' </returns>
    ''' <remarks>
    ''' Get data records from table.
    ''' </remarks>
    Public Shared Function mGetDataRecord(ByVal bTablica As TableName, Optional ByVal strPole As String = "*", _
                                       Optional ByVal strWhere As String = "", Optional ByVal strOrderBy As String = "", Optional ByVal params() As Object = Nothing) As SqlCeDataReader
        If bolWylaczProgram Then Return Nothing
        Dim intCount As Integer = 0
        Dim strSQL As String = ""
        Dim SqlCommTmp As New SqlCeCommand("", connection)
        Dim SqlDr As SqlCeDataReader = Nothing

        Try
            '----------------------------------------------------------------------------------------------------------
            '----------------------------------------------------------------------------------------------------------
            If Len(strWhere) > 0 Then strWhere = " WHERE " & strWhere
            If Len(strOrderBy) > 0 Then strOrderBy = " ORDER BY " & strOrderBy
            intCount = mCount(bTablica, strWhere, Nothing, params)
            If intCount > 0 Then
                AddParams(SqlCommTmp, params)
                SqlCommTmp.CommandText = "SELECT " & strPole & " FROM " & NazwaTablicy(bTablica) & strWhere & strOrderBy
                SqlDr = SqlCommTmp.ExecuteReader
                Return SqlDr
            End If
            Return Nothing
            '----------------------------------------------------------------------------------------------------------
            '----------------------------------------------------------------------------------------------------------
        Catch ex As SqlCeException
            Debug.WriteLine("mGetRecords ex: " & ex.Message)
            Return Nothing
        Finally
            SqlCommTmp.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Save data to record.
    ''' </summary>
    ''' <param name="bTablica">
    ''' Table index.
    ''' </param>
    ''' <param name="strPole">
    ''' Table fields.
    ''' </param>
    ''' <param name="strWartosc">
    ''' Value of updating filed.
    ''' </param>
    ''' <param name="strWhere">
    ''' Query string parameter.
    ''' </param>
    ''' <returns>
    ''' Boolen.
    ''' </returns>
    ''' <remarks>
    ''' Only one filed coud be updated at the time.
    ''' </remarks>
    Public Shared Function mSaveRecord(ByVal bTablica As TableName, ByVal strPole As String, ByVal strWartosc As String, _
                                       Optional ByVal strWhere As String = "SET_ID=1", Optional ByVal params() As Object = Nothing) As Boolean
        If bolWylaczProgram Then Return False
        Dim bReturn As Boolean = False
        Dim strSQL As String = ""
        Dim intValue As Integer = 0
        Dim SqlCommTmp As New SqlCeCommand("", connection)

        Try
            '----------------------------------------------------------------------------------------------------------
            '----------------------------------------------------------------------------------------------------------

            '----------------------------------------------------------------------------------------------------------
            '----------------------------------------------------------------------------------------------------------
            If InStr(strPole, ",") > 0 Then
                '----------------------------------------------------------------------------------------------------------
                '----------------------------------------------------------------------------------------------------------
                Dim lstPola As ArrayList
                Dim lstWartosci As ArrayList
                Dim i As Integer
                strSQL = ""
                lstPola = PodzielText(strPole)
                lstWartosci = PodzielText(strWartosc)
                strSQL = "UPDATE " & NazwaTablicy(bTablica) & " SET "
                If lstPola.Count <> lstWartosci.Count Then
                    MsgBox("Zle okreslone pola w zapytaniu do bazy." & vbCrLf & "Funkcja: mSaveRecord." & vbCrLf & strSQL & strPole & " = " & strWartosc, MsgBoxStyle.Critical)
                    Return bReturn
                End If
                For i = 0 To lstPola.Count - 1
                    strSQL = strSQL & lstPola(i) & "=" & lstWartosci(i) & ", "
                Next
                strSQL = Microsoft.VisualBasic.Left(strSQL, Len(strSQL) - 2)
                strSQL &= " WHERE " & strWhere
                '----------------------------------------------------------------------------------------------------------
                '----------------------------------------------------------------------------------------------------------
            Else
                strSQL = "UPDATE " & NazwaTablicy(bTablica) & " SET " & strPole & "=" & strWartosc & " WHERE " & strWhere
            End If
            '----------------------------------------------------------------------------------------------------------
            '----------------------------------------------------------------------------------------------------------
            SqlCommTmp.CommandText = strSQL
            SqlCommTmp.CommandType = CommandType.Text
            AddParams(SqlCommTmp, params)
            intValue = SqlCommTmp.ExecuteNonQuery()
            If intValue = 1 Then
                bReturn = True
            End If
            ExecuteOnMirror(SqlCommTmp, "mSaveRecord")
            '----------------------------------------------------------------------------------------------------------
            '----------------------------------------------------------------------------------------------------------
        Catch ex As Exception
            bReturn = False
            Debug.WriteLine("mSaveRecord ex: " & ex.Message)
        Finally
            SqlCommTmp.Dispose()
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Number of records in table.
    ''' </summary>
    ''' <param name="bTablica">
    ''' Table index.
    ''' </param>
    ''' <param name="strWhere">
    ''' Query string parameter.
    ''' </param>
    ''' <returns>
    ''' Integer.
    ''' </returns>
    ''' <remarks>
    ''' Number of records in table
    ''' </remarks>
    Public Shared Function mCount(ByVal bTablica As TableName, Optional ByVal strWhere As String = "", Optional ByVal dbConnection As SqlCeConnection = Nothing, Optional ByVal params() As Object = Nothing) As Integer
        If bolWylaczProgram Then Return 0
        Dim intCount As Integer = 0
        Dim strSQL As String = ""
        Dim SqlCommTmp As SqlCeCommand
        Dim SqlDr As SqlCeDataReader = Nothing

        If dbConnection IsNot Nothing Then
            SqlCommTmp = New SqlCeCommand("", dbConnection)
        Else
            SqlCommTmp = New SqlCeCommand("", connection)
        End If
        Try
            '----------------------------------------------------------------------------------------------------------
            '----------------------------------------------------------------------------------------------------------
            If Len(strWhere) > 0 Then
                strWhere = Replace(strWhere, "WHERE", "")
                strWhere = " WHERE " & Trim(strWhere)
            End If
            '-----------------------------------------
            OpenBase(dbConnection)
            AddParams(SqlCommTmp, params)
            SqlCommTmp.CommandText = "SELECT COUNT(*) as Wynik FROM " & NazwaTablicy(bTablica) & strWhere
            SqlDr = SqlCommTmp.ExecuteReader
            If SqlDr.Read Then
                intCount = SqlDr.GetValue(0).ToString
            End If
            Return intCount
            '----------------------------------------------------------------------------------------------------------
            '----------------------------------------------------------------------------------------------------------
        Catch ex As SqlCeException
            Debug.WriteLine("mCount ex: " & ex.Message)
            Return -1
        Finally
            SqlCommTmp.Dispose()
            If SqlDr IsNot Nothing Then SqlDr.Dispose()
        End Try
    End Function

    '=================================================================================================================================================
    '=================================================================================================================================================
    '=================================================================================================================================================
    Public Shared Function compareWithMirror() As Boolean
        Dim bolDBintegrity As Boolean = True
        Dim iCount1 As Integer
        Dim iCount2 As Integer

        Dim dtLastUpdate1 As Date
        Dim dtLastUpdate2 As Date

        Dim col() As Collection

        '-------------------------------------

        For i As Integer = 0 To intMaxTableIndex
            If baza(i).nazwa Is Nothing Then Continue For

            Try
                'get counts
                iCount1 = mCount(i)
                iCount2 = mCount(i, "", connectionMirror)

                'get lastupdates
                col = mGetRecordsBySQL("SELECT MAX(" & baza(i).przedrostek & "_DATETIME) FROM " & baza(i).nazwa, Nothing)
                If col IsNot Nothing AndAlso Not col(0)(1).Equals(DBNull.Value) Then
                    dtLastUpdate1 = CDate(col(0)(1))
                Else
                    dtLastUpdate1 = Nothing
                End If
                If col IsNot Nothing Then Array.Clear(col, 0, col.Length)

                col = mGetRecordsBySQL("SELECT MAX(" & baza(i).przedrostek & "_DATETIME) FROM " & baza(i).nazwa, connectionMirror)
                If col IsNot Nothing AndAlso Not col(0)(1).Equals(DBNull.Value) Then
                    dtLastUpdate2 = CDate(col(0)(1))
                Else
                    dtLastUpdate2 = Nothing
                End If
                If col IsNot Nothing Then Array.Clear(col, 0, col.Length)

                'compare
                If (iCount2 = iCount1 And dtLastUpdate1.Equals(dtLastUpdate2)) Then Continue For

            Catch ex As Exception
                bolDBintegrity = False
            End Try

            Dim t1 As Date = IO.File.GetLastWriteTime(strDB_FilePath)
            Dim t2 As Date = IO.File.GetLastWriteTime(strDBmirror_FilePath)

            Return False

        Next

        Return bolDBintegrity
    End Function

#End Region

#Region "Database file management"

    '===============================================================================================================================
    '      Sozdaniie kopii bazi dannih
    '===============================================================================================================================
    ''' <summary>
    ''' Make backup database file mPhotonBase2.sdf
    ''' </summary>
    ''' <param name="strBackupFile">
    ''' Optional path to Backup_path (strDB_Path) folder.
    ''' </param>
    ''' <remarks>
    ''' Make backup database file mPhotonBase2.sdf
    ''' </remarks>
    Public Shared Sub mBackupDatabase(Optional ByVal strBackupFile As String = "")
        '--------------------------------------
        Try
            If IO.File.Exists(strDB_FilePath) = False Then
            Else
                If Len(strBackupFile) < 1 Then
                    strBackupFile = Replace(strDB_FilePath, "mPhotonBase2.sdf", (Microsoft.VisualBasic.Left("mPhotonBase2.sdf", (Len("mPhotonBase2.sdf") - 4)) & "_backup_" & Date.Now.ToString("yyyyMMddHHmmss") & ".sdf"))
                End If
                IO.File.Copy(strDB_FilePath, strBackupFile, True)
            End If
        Catch ex As Exception
            MsgBox(arrLang("clsDB_001") & vbCrLf & ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Backup")
        End Try
    End Sub

    '===============================================================================================================================
    '      Vosstanovienie kopii bazi dannih
    '===============================================================================================================================
    ''' <summary>
    ''' Recover database from backup
    ''' </summary>
    ''' <param name="strBackupFilePath">
    ''' Path to backup file.
    ''' </param>
    ''' <param name="bolNewDB">
    ''' Create new database file.
    ''' </param>
    ''' <returns>
    ''' Boolean.
    ''' </returns>
    ''' <remarks>
    ''' Recover database from backup
    ''' </remarks>
    Public Shared Function mRecoverDatabase(ByVal strBackupFilePath As String, Optional ByVal bolNewDB As Boolean = False) As Boolean
        Try
            If IO.File.Exists(strBackupFilePath) = False And bolNewDB = False Then Return False
            Dim Decision As New mDecisionWindow(cDecisionWindow.YES_NO, cDecisionIco.QUESTION, arrLang("frmRestore_001"), arrLang("frmRestore_009"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            Decision.ShowDialog()
            Decision.Dispose()
            Select Case YesNoCancel
                Case Answer.YES
                    bolTimerEnabled = False ' wymagane przed usypianiem watkow
                    CloseBase(Nothing)
                    CloseBase(connectionMirror)
                    If bolNewDB Then
                        IO.File.Delete(strDB_FilePath)
                        InitBase()
                        LoadSettings()
                    Else
                        '-----------------------------------
                        IO.File.Copy(strBackupFilePath, strDB_FilePath, True)
                        '------------------------------------------------------   
                        OpenBase(Nothing)
                        InitBase()
                        LoadSettings()
                    End If
                    Return True
            End Select
        Catch ex As Exception
            Return False
        Finally
            If MainForm IsNot Nothing Then bolTimerEnabled = True
        End Try
    End Function

    '===============================================================================================================================
    '      Sozdaniie tablic
    '===============================================================================================================================
    ''' <summary>
    ''' Create database file.
    ''' </summary>
    ''' <returns>
    ''' Boolean.
    ''' </returns>
    ''' <remarks>
    ''' Create database file.
    ''' </remarks>
    Public Shared Function mCreateDatabase() As Boolean
        Try
            If IO.File.Exists(strDB_FilePath) Then
                Dim strBackupFile As String = Replace(strDB_FilePath, "mPhotonBase2.sdf", (Microsoft.VisualBasic.Left("mPhotonBase2.sdf", (Len("mPhotonBase2.sdf") - 4)) & "_backup_" & Date.Now.ToString("yyyyMMddHHmmss") & ".sdf"))
                mBackupDatabase(strBackupFile)
                If Not IO.File.Exists(strBackupFile) OrElse (New IO.FileInfo(strBackupFile)).Length <> (New IO.FileInfo(strDB_FilePath)).Length Then Return False
                IO.File.Delete(strDB_FilePath)
            End If
            '-----------------------------------------------------------------------------------------------------------
            If IO.File.Exists(strDB_FilePath) = False Then
                'Update database version if needed
                If IO.File.Exists(strDB_Path & "mPhotonBase.sdf") Then

                    connection = New SqlCeConnection("Data Source=" & strDB_Path & "mPhotonBase.sdf")
                    OpenBase(Nothing)
                    Dim sqlCommand As New SqlCeCommand("", connection)
                    sqlCommand.CommandText = "SELECT column_name FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='Result' AND column_name='R_O2_DP'"
                    Dim col_count As String = CStr(sqlCommand.ExecuteScalar)
                    sqlCommand.Dispose()
                    CloseBase(Nothing)
                    connection.Dispose()
                    connection = Nothing

                    If col_count = "R_O2_DP" Then
                        strPrevVersion_path = strBackup_Path & Replace("mPhotonBase.sdf", ".sdf", "_backup_" & Date.Now.ToString("yyyyMMddHHmmss") & ".sdf")
                    End If
                End If

                If strPrevVersion_path <> "" Then
                    IO.File.Copy(strDB_Path & "mPhotonBase.sdf", strPrevVersion_path, True)
                    IO.File.Move(strDB_Path & "mPhotonBase.sdf", strDB_FilePath)
                Else
                    Dim new_db As New SqlCeEngine("Data Source=" & strDB_FilePath)
                    new_db.CreateDatabase()
                    new_db.Dispose()
                    Return True
                End If
            End If
        Catch ex As SqlCeException
            Debug.WriteLine("mCreateDatabase ex: " & ex.Message)
        End Try
        Return False
    End Function

    '===============================================================================================================================
    '     Sprawdza czy istnieje plik bazy danych
    '===============================================================================================================================
    ''' <summary>
    ''' Checks for exists database file.
    ''' </summary>
    ''' <returns>
    ''' Boolean.
    ''' </returns>
    ''' <remarks>
    ''' Checks for exists database file.
    ''' </remarks>
    Public Shared Function mIsDataBase() As Boolean
        Return IO.File.Exists(strDB_FilePath)
    End Function

#End Region

#Region "Other"

    '===============================================================================================================================
    '   NazwaWgBloku
    '===============================================================================================================================
    ''' <summary>
    ''' Function read name of destination block by code.
    ''' </summary>
    ''' <param name="Blok">
    ''' Código de destino
    ''' </param>
    ''' <returns>
    ''' String.
    ''' </returns>
    ''' <remarks>
    ''' Funcion lee el nombre del bloque de destino por código.
    ''' </remarks>
    Public Shared Function NazwaWgBloku(ByVal Blok As Byte) As String
        Select Case Blok
            Case 0 : Return "O2"
            Case 1 : Return "CO2Photon"
            Case 2 : Return "CH4"
            Case 3 : Return "COhigh"
            Case 4 : Return "H2high"
            Case 5 : Return "CO"
            Case 6 : Return "NO"
            Case 7 : Return "SO2"
            Case 8 : Return "H2S"
            Case 9 : Return "H2"
            Case 10 : Return "NO2"
            Case 11 : Return "N2O"
            Case 12 : Return "CO2low"
            Case 13 : Return "CH4low"
            Case 14 : Return "Pdif"
            Case 15 : Return "Pabs"
            Case 16 : Return "Tamb"
            Case 17 : Return "Tgas"
            Case 18 : Return "T1"
            Case 19 : Return "T2"
            Case 20 : Return "T3"
            Case 21 : Return "T4"
            Case 22 : Return "T5"
            Case 23 : Return "T6"
            Case 24 : Return "Tint"
            Case 25 : Return "Tair"
            Case 26 : Return "TcompPhoton"
            Case 27 : Return "TcompDryer"
            Case 28 : Return "TambPhoton"
            Case 29 : Return "TambDryer"
            Case 30 : Return "TgasPhoton"
            Case 31 : Return "TgasDryer"
            Case 32 : Return "Pflow"
            Case 33 : Return "GasFlow1"
            Case 34 : Return "GasFlow2"
            Case 35 : Return "THoseDryer"
            Case 36 : Return "TFilterDryer"
            Case 37 : Return "TCooler1Dryer"
            Case 38 : Return "TCooler2Dryer"
            Case 39 : Return "PressGas"
            Case 40 : Return "Iout1"
            Case 41 : Return "Iout2"
            Case 42 : Return "Iout3"
            Case 43 : Return "Iout4"
            Case 44 : Return "Iout5"
            Case 45 : Return "Iout6"
            Case 46 : Return "Iout7"
            Case 47 : Return "Iout8"
            Case 48 : Return "Uout1"
            Case 49 : Return "Uout2"
            Case 50 : Return "Uout3"
            Case 51 : Return "Uout4"
            Case 52 : Return "Uout5"
            Case 53 : Return "Uout6"
            Case 54 : Return "Uout7"
            Case 55 : Return "Uout8"
            Case 56 : Return "CxHy"
            Case 57 : Return "NOx"
            Case 58 : Return "COmas"
            Case 59 : Return "COrel"
            Case 60 : Return "COu"
            Case 61 : Return "NOmas"
            Case 62 : Return "NOrel"
            Case 63 : Return "NOu"
            Case 64 : Return "NO2mas"
            Case 65 : Return "NO2rel"
            Case 66 : Return "NO2u"
            Case 67 : Return "SO2mas"
            Case 68 : Return "SO2rel"
            Case 69 : Return "SO2u"
            Case 70 : Return "H2Smas"
            Case 71 : Return "H2Srel"
            Case 72 : Return "H2Su"
            Case 73 : Return "H2mas"
            Case 74 : Return "H2rel"
            Case 75 : Return "H2u"
            Case 76 : Return "N2Omas"
            Case 77 : Return "N2Orel"
            Case 78 : Return "N2Ou"
            Case 79 : Return "CO2low_mas"
            Case 80 : Return "CO2low_rel"
            Case 81 : Return "CO2low_u"
            Case 82 : Return "CH4low_mas"
            Case 83 : Return "CH4low_rel"
            Case 84 : Return "CH4low_u"
            Case 85 : Return "NOx_mas"
            Case 86 : Return "NOx_rel"
            Case 87 : Return "NOx_u"
            Case 88 : Return "Flow"
            Case 89 : Return "SL"
            Case 90 : Return "SCO"
            Case 91 : Return "ETA"
            Case 92 : Return "ETA1"
            Case 93 : Return "Lambda"
            Case 94 : Return "EAF"
            Case 95 : Return "ToxicIndex"
            Case 96 : Return "DewPoint"
            Case 97 : Return "GasDensity"
            Case 98 : Return "CO2"
            Case 99 : Return "AnaIn_1"
            Case 100 : Return "AnaIn_2"
            Case 101 : Return "AnaIn_3"
            Case 102 : Return "AnaIn_4"
            Case 103 : Return "AnaIn_5"
            Case 104 : Return "AnaIn_6"
            Case 105 : Return "AnaIn_7"
            Case 106 : Return "AnaIn_8"
            Case 107 : Return "AIn_1"
            Case 108 : Return "AIn_2"
            Case 109 : Return "AIn_3"
            Case 110 : Return "AIn_4"
            Case 111 : Return "AIn_5"
            Case 112 : Return "AIn_6"
            Case 113 : Return "AIn_7"
            Case 114 : Return "AIn_8"
            Case 115 : Return "NH3"
            Case 116 : Return "NH3_mas"
            Case 117 : Return "NH3_rel"
            Case 118 : Return "NH3_u"
            Case 119 : Return "GasPress"
            Case Else : Return "---"
        End Select
    End Function

    '-----------------------------------------------------------------------------------------
    '                       READ LANGUAGE INDEX
    '-----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Reads the selected language index
    ''' </summary>
    ''' <returns>
    ''' Integer.
    ''' </returns>
    ''' <remarks>
    ''' Reads the selected language index.
    ''' </remarks>
    Public Shared Function LanguageSetRead() As Integer
        Dim FileHandler As IO.FileStream
        Dim File As IO.BinaryReader
        Dim LngSet As Integer = 0
        If IO.File.Exists(langIndexPath) = False Then Return 0
        FileHandler = New IO.FileStream(langIndexPath, IO.FileMode.Open, IO.FileAccess.Read)
        File = New IO.BinaryReader(FileHandler)
        LngSet = File.ReadByte
        File.Close()
        File = Nothing
        FileHandler.Close()
        FileHandler = Nothing
        Return LngSet
    End Function

    ''' <summary>
    ''' Partition the text and puts it in the list.
    ''' </summary>
    ''' <param name="strText">
    ''' string separated with commas.
    ''' </param>
    ''' <returns>
    ''' List of the separated elements.
    ''' </returns>
    ''' <remarks>
    ''' Partition the text and puts it in the list.
    ''' Inside a quoted string ('String') a single quote is replaced with a backtick.
    ''' </remarks>
    Private Shared Function PodzielText(ByVal strText As Object) As ArrayList
        Dim lista As New ArrayList
        Dim string_flaga As Boolean = False
        Dim b As Integer
        Dim strElement As String = Nothing
        Dim bReturn As ArrayList = Nothing
        Dim licznik As Integer = 0
        strText = Trim(strText)
        b = Len(strText)

        For i As Integer = 1 To b
            Dim c As Char = Mid(strText, i, 1)
            '-------------------------------------------
            c = Replace(c, "\", "\\")
            If c = "'" And string_flaga = False Then
                strElement &= c
                string_flaga = True
            Else
                If c = "'" And string_flaga = True Then
                    If Mid(strText, i + 1, 1) = "," Then
                        lista.Add(strElement & c)
                        string_flaga = False
                        strElement = ""
                        i += 1
                        licznik += 1
                    Else
                        If i <> b Then
                            c = Replace(c, "'", "`")
                        End If
                        strElement &= c
                    End If
                Else
                    If c = "," And string_flaga = False Then
                        lista.Add(strElement)
                        strElement = ""
                        licznik += 1
                    Else
                        strElement &= c
                    End If
                End If
            End If
        Next
        '------------------------------------------
        If Len(strElement) > 0 Then lista.Add(strElement)
        bReturn = lista
        lista = Nothing
        Return bReturn
    End Function

    '======================================================================================================================================================
    '======================================================================================================================================================
    '======================================================================================================================================================
    ''' <summary>
    ''' Check and adds to database new default values.
    ''' </summary>
    ''' <remarks>
    ''' Checks whether the record is in the database. If not, then adds. Use this function when after upgrading the program has new predifined values.
    ''' </remarks>
    Public Shared Sub CheckDefaultRecords()
        '-----------------Units--------------
        CheckRecordExists(TableName.Unit, "U_NAME = 'mA'", _
                          "U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO", _
                          _
                        "'mA', " & _
                        "'miliamper', " & _
                        "'uA', " & _
                        "0.001, " & _
                        "0, " & _
                        "0, " & _
                        "255, " & _
                        "''")
        '-------------
        CheckRecordExists(TableName.Unit, "U_NAME = 'uA'", _
                          "U_NAME, U_NAME_FULL, U_BASE_UNIT, U_TILT, U_SHIFT, U_BASE_EXIST, U_PHOTON_CODE, U_INFO", _
                          _
                        "'uA', " & _
                        "'microamper', " & _
                        "'uA', " & _
                        "1, " & _
                        "0, " & _
                        "1, " & _
                        "13, " & _
                        "''")
        '----------------Printing templates----------------
        'Schema
        CheckRecordExists(TableName.IndexFile, "I_NAME = 'Schema'", _
                          "I_NAME, I_PATCH, I_TYPE, I_INFO, I_MODE", _
                        "'Schema', " & _
                        "'" & strData_Templates_Path & "prnTemplate.xsd', " & _
                        CByte(199) & ", " & _
                        "'Scheme for XML templates files.', " & _
                        "0")
        'Person
        CheckRecordExists(TableName.IndexFile, "I_NAME = 'Default person'", _
                          "I_NAME, I_PATCH, I_TYPE, I_INFO, I_MODE", _
                        "'Default person', " & _
                        "'" & strData_Templates_Path & "tmplPerson.xml', " & _
                        CByte(102) & ", " & _
                        "'Default person`s data printing template.', " & _
                        "0")
        'PrtScr
        CheckRecordExists(TableName.IndexFile, "I_NAME = 'Default PrtScr'", _
                          "I_NAME, I_PATCH, I_TYPE, I_INFO, I_MODE", _
                        "'Default PrtScr', " & _
                        "'" & strData_Templates_Path & "tmplPrintScr.xml', " & _
                        CByte(105) & ", " & _
                        "'Default print screen printing template.', " & _
                        "0")
        'Object
        CheckRecordExists(TableName.IndexFile, "I_NAME = 'Default object'", _
                          "I_NAME, I_PATCH, I_TYPE, I_INFO, I_MODE", _
                        "'Default object', " & _
                        "'" & strData_Templates_Path & "tmplObject.xml', " & _
                        CByte(104) & ", " & _
                        "'Default working object`s data printing template.', " & _
                        "0")
        'Image
        CheckRecordExists(TableName.IndexFile, "I_NAME = 'Default image'", _
                          "I_NAME, I_PATCH, I_TYPE, I_INFO, I_MODE", _
                        "'Default image', " & _
                        "'" & strData_Templates_Path & "tmplImage.xml', " & _
                        CByte(107) & ", " & _
                        "'Default template for images printing.', " & _
                        "0")
        'Results
        CheckRecordExists(TableName.IndexFile, "I_NAME = 'Default results'", _
                          "I_NAME, I_PATCH, I_TYPE, I_INFO, I_MODE", _
                        "'Default results', " & _
                        "'" & strData_Templates_Path & "tmplResults.xml', " & _
                        CByte(100) & ", " & _
                        "'Default results printing template.', " & _
                        "0")
        'Fuel
        CheckRecordExists(TableName.IndexFile, "I_NAME = 'Default fuel'", _
                          "I_NAME, I_PATCH, I_TYPE, I_INFO, I_MODE", _
                        "'Default fuel', " & _
                        "'" & strData_Templates_Path & "tmplFuel.xml', " & _
                        CByte(101) & ", " & _
                        "'Default fuel`s data printing template.', " & _
                        "0")
        'Firm
        CheckRecordExists(TableName.IndexFile, "I_NAME = 'Default company'", _
                          "I_NAME, I_PATCH, I_TYPE, I_INFO, I_MODE", _
                        "'Default company', " & _
                        "'" & strData_Templates_Path & "tmplFirm.xml', " & _
                        CByte(103) & ", " & _
                        "'Default company`s data printing template.', " & _
                        "0")
        '-------------Fuel 024 (testing)--------------
        CheckRecordExists(TableName.Fuel, "F_NAME = 'fuel_name_024'", _
                          "F_NAME, F_ACTIVE, F_MODE, F_CO2_MAX, F_HV, F_A1, F_B, F_ALPHA, F_FUEL_O2_REL, F_VSS, F_VAIR, F_TD, F_UNIT, F_INFO", _
                        "'fuel_name_024', " & _
                        "1, " & _
                        "0, " & _
                        "0, " & _
                        "9.3, " & _
                        "0.988, " & _
                        "0, " & _
                        "69, " & _
                        "10, " & _
                        "4.01, " & _
                        "4.09, " & _
                        "0, " & _
                        "28, " & _
                        "'Fuel with CO2max=0. For test only.'")
        '--------------INCOMING DATA OBJECT------------------------------------
        CheckRecordExists(TableName.UserVariables, "UV_SHORT_NAME='I'", _
                        "UV_UID, UV_NAME, UV_SHORT_NAME, UV_UNIT, UV_ACCURACY", _
                        "0,'Current','I','mA',3")
        CheckRecordExists(TableName.UserVariables, "UV_SHORT_NAME='U'", _
                        "UV_UID, UV_NAME, UV_SHORT_NAME, UV_UNIT, UV_ACCURACY", _
                        "0,'Voltage','U','V',3")
        '---------------------------
        CheckRecordExists(TableName.DigitIOs, "DIO_ID=1", _
                          "", _
                          "")
    End Sub

#End Region

End Class
