' Brings the SQL Server Compact schema in line with the table descriptions in baza.
' DatabaseCheckStructure lists the existing tables and creates each missing described table with
' its prefix_ID identity and prefix_DATETIME columns. It then adds the named fields that have no
' column, using one ALTER TABLE per table. That ALTER runs on a worker thread, QueryExecute, which
' is handed its work through the shared strSqlQuery, bolSqlExec and bolSqlResult fields, while the
' calling thread polls the flag and shows progress estimated from the database file's growth. A
' Result table that still has an O2_VALUE column is first rebuilt by UpdateOldTableResult, which
' renames it, creates the new layout, copies the rows through mAddRecord and drops the old tables.
' The remaining helpers turn field codes and table enums into SQL text, format values for SQL
' literals, write a log file and run a query on both the main and the mirror connection.
Imports System.Data.SqlServerCe

Partial Class clsDataBase

#Region " Update Procedure "


    ' Sub: UpdateOldTableResult
    ' Procedura dokonuje zmiany nazwy starej tabeli Result
    ' tworzy nowa z nowymi kolumnami i przepisuje dane ze starej do nowej
    Private Shared Sub UpdateOldTableResult()

        ' Returns at once unless the shared connection is already open. The steps run in a fixed
        ' order: rename Result to Result_old, create the new Result, add its columns, copy the
        ' rows, drop the leftover tables, then add an index. A step that reports failure shows a
        ' message and returns without undoing earlier steps, so after the rename the old data
        ' stays only in Result_old.
        If connection.State <> ConnectionState.Open Then Return

        Dim intResult, intAdded, I, J, K, intCnt As Integer
        Dim strQuery, strName, strDataName, strDataValue As String
        Dim command As SqlCeCommand : Dim reader As SqlCeDataReader
        Dim frmW As mDecisionWindow


        strQuery = "" : reader = Nothing
        ' K = 250 is the last index of baza(1).pole scanned when the column list is built, so that
        ' array needs at least 251 slots.
        command = New SqlCeCommand("", connection) : frmW = Nothing : K = 250

        Try

            ' ############################
            ' Zmiana nazwy oryginalmej tabeli
            ' ############################
            strQuery = "EXEC sp_rename 'Result', 'Result_old'"
            command.CommandText = strQuery
            command.CommandType = CommandType.Text
            ' The affected-row count is converted to Boolean, so only a count of zero is treated
            ' as failure; any other value, negative included, counts as success.
            Dim bolResult As Boolean = (command.ExecuteNonQuery())

            If Not bolResult Then
                Dim f As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.INFO, GlobalVariables.arrLang.Item("update_006"), GlobalVariables.arrLang.Item("update_007") & "'Result'", False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                f.ShowDialog() : f.Dispose() : Return
            End If

            ' ## Utworzenie nowej tabeli ##
            strQuery = "CREATE TABLE Result (R_ID int primary key not null identity, R_DATETIME datetime not null default getdate())"
            OpenBase(Nothing) ' ### !!!
            command.CommandText = strQuery
            command.CommandType = CommandType.Text
            bolResult = (command.ExecuteNonQuery())

            If Not bolResult Then
                Dim f As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.INFO, GlobalVariables.arrLang.Item("update_006"), GlobalVariables.arrLang.Item("update_008") & "'Result'", False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                f.ShowDialog() : f.Dispose() : Return
            End If

            ' ## Dodanie kolumn ##
            strQuery = "ALTER TABLE Result ADD "
            For I = 0 To K
                If baza(1).pole(I).nazwa IsNot Nothing Then
                    ' Each named field becomes "prefix_NAME type NOT NULL DEFAULT value, " using
                    ' the prefix of baza(1), and slots whose name is Nothing are skipped. For
                    ' example, a field SESSION_1 of type 3 with default 0 adds "prefix_SESSION_1
                    ' int NOT NULL DEFAULT 0, ".
                    strQuery &= baza(1).przedrostek & "_" & baza(1).pole(I).nazwa & " " & TypPola(baza(1).pole(I).typ) & " NOT NULL DEFAULT " & baza(1).pole(I).domyslnie.ToString & ", "
                End If
            Next I
            ' Drops the ", " left after the last column definition.
            strQuery = Left(strQuery, Len(strQuery) - 2)

            command.CommandText = strQuery
            command.CommandType = CommandType.Text
            bolResult = (command.ExecuteNonQuery())

            If Not bolResult Then
                Dim f As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.INFO, GlobalVariables.arrLang.Item("update_006"), GlobalVariables.arrLang.Item("update_009") & "'Result'" & vbNewLine & vbNewLine & strQuery, True, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                f.ShowDialog() : f.Dispose() : Return
            End If


            ' ## Zapis wynikow ze starej tabeli do nowej ##
            command.CommandText = "SELECT COUNT(*) as Wynik FROM Result_old"
            reader = command.ExecuteReader
            ' The count only sizes the progress bar; it is read as text and converted to Integer.
            If reader.Read Then intResult = CType(reader.GetValue(0).ToString, Integer)
            reader.Dispose()


            ' ## Przepisanie danych ##
            frmW = New mDecisionWindow(cDecisionWindow.PROGRESS, cDecisionIco.SANDGLASS, GlobalVariables.arrLang.Item("update_006"), GlobalVariables.arrLang.Item("update_015"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            frmW.ProgressMin = 0 : frmW.ProgressMax = intResult + 1 : frmW.ProgressValue = 0
            frmW.BringToFront() : frmW.TopMost = True : frmW.Show() : frmW.Refresh()

            command.CommandText = "SELECT * FROM Result_old"
            reader = command.ExecuteReader
            While reader.Read

                ' progres
                frmW.ProgressValue += 1
                ' The status text is rewritten only on every tenth row (rows 10, 20, 30 and so
                ' on), so the window is redrawn once per ten rows rather than on each one.
                If frmW.ProgressValue Mod 10 = 0 Then
                    frmW.WindowText = GlobalVariables.arrLang.Item("update_015") & vbNewLine & GlobalVariables.arrLang.Item("update_013") & "Result" & GlobalVariables.arrLang.Item("update_014") & frmW.ProgressValue & "/" & intResult
                    frmW.Refresh()
                End If

                intCnt = reader.FieldCount - 1
                strDataName = "" : strDataValue = ""
                ' Starts at ordinal 1, so the first column of each Result_old row is never copied
                ' and the new table's identity assigns R_ID.
                For J = 1 To intCnt

                    ' Empty values, including DBNull, whose text is empty, are left out of the
                    ' insert, so those columns take the NOT NULL defaults defined above.
                    If (Len(reader.GetValue(J).ToString)) > 0 Then
                        ' The binary InStr finds "R_" anywhere in the name and is case-sensitive.
                        ' O2_VALUE becomes R_O2_VALUE, while R_DATETIME, and any name with R_
                        ' elsewhere in it, keeps its name.
                        If InStr(reader.GetName(J).ToString, "R_", CompareMethod.Binary) > 0 Then
                            strName = ""
                        Else
                            strName = "R_"
                        End If

                        strDataName = strDataName & strName & reader.GetName(J).ToString & ", "
                        ' Each value is written as a quoted literal. SqlLiteralText gives
                        ' culture-independent text and single quotes are doubled, so it's becomes
                        ' 'it''s' and 3.5 stays '3.5' under any regional setting.
                        strDataValue = strDataValue & "'" & Replace(SqlLiteralText(reader.GetValue(J)), "'", "''") & "', "
                    End If

                Next J

                ' Both lists lose their trailing ", " before going to mAddRecord as the column
                ' list and the value list.
                strDataName = Left(strDataName, Len(strDataName) - 2)
                strDataValue = Left(strDataValue, Len(strDataValue) - 2)

                intAdded = mAddRecord(clsDataBase.TableName.Result, strDataName, strDataValue)
                ' A result of zero or less from mAddRecord stops the copy with a message; rows
                ' already copied stay in the new Result.
                If intAdded <= 0 Then
                    Dim f As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.INFO, GlobalVariables.arrLang.Item("update_006"), GlobalVariables.arrLang.Item("update_010") & "'Result'" & vbNewLine & vbNewLine & strQuery, True, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                    f.ShowDialog() : f.Dispose() : Return
                End If

            End While
            reader.Dispose()

            frmW.Close() : frmW.Dispose()
            CloseBase(Nothing) : OpenBase(Nothing)

            ' These drops, and the drop of Result_old, check no result. If one throws, control
            ' jumps to the Catch and the later drops and the index are skipped.
            command.CommandText = "DROP TABLE Buffer"
            command.ExecuteNonQuery()
            command.CommandText = "DROP TABLE Marker"
            command.ExecuteNonQuery()
            command.CommandText = "DROP TABLE SnapShot"
            command.ExecuteNonQuery()
            command.CommandText = "DROP TABLE Variable"
            command.ExecuteNonQuery()


            ' ## Usuniecie starej tabeli ##
            command.CommandText = "DROP TABLE Result_old"
            command.ExecuteNonQuery()


            ' ## Dodatkowy Index ##
            strQuery = "CREATE INDEX r_index_1 ON Result (R_SESSION_1)"
            command.CommandText = strQuery
            command.CommandType = CommandType.Text
            bolResult = (command.ExecuteNonQuery())

        Catch exc As Exception
            ' Any exception is shown as its full text together with the last statement assigned to
            ' strQuery.
            Dim f As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, GlobalVariables.arrLang.Item("update_006"), exc.ToString & vbNewLine & vbNewLine & strQuery, True, clsLabel2.TextAlignType.TopLeft, Nothing, Nothing)
            f.ShowDialog() : f.Dispose()

        Finally
            ' Finally also runs after each early Return, so the progress window, an open reader
            ' and the command are released on those paths too.
            If Not frmW Is Nothing Then frmW.Close() : frmW.Dispose()
            If reader IsNot Nothing Then reader.Dispose()
            command.Dispose()
        End Try

    End Sub

    ' Sub: Tworzy nowe tabele lub dopisuje brakujace kolumny do istniejacych tabeli
    Private Shared Sub DatabaseCheckStructure(ByVal bolNewDataBase As Boolean)

        ' Jesli jest to nowa baza danych i nie zachodzi potrzeba przepisania danych z poprzedniej wersji to NOT table 

        If connection.State <> ConnectionState.Open Then Return

        ' Returns at once unless the connection is open. Builds a list of existing table names,
        ' then handles each description in baza(0..intMaxTableIndex) in turn. A missing table is
        ' created; for an existing one its columns are read and bolExistField marks which
        ' described fields already exist. The missing fields are then added with one ALTER TABLE.
        Dim I, J, K, intReader, intMaxField, intCnt, intProgress As Integer
        Dim longData, longDataReal As Long
        Dim strQuery, strColumnPrfx, strTableName, strError As String
        Dim bolResult As Boolean
        Dim reader As SqlCeDataReader
        Dim command As SqlCeCommand
        Dim frmW As mDecisionWindow


        ' inicjalizacja/przypisanie zmiennych
        strQuery = "" : reader = Nothing : K = 250
        command = New SqlCeCommand("", connection)

        ' tabela istniejacych tabel
        Dim strTableTemp(intMaxTableIndex) As String
        ' skrot do zaladowania wartosci z kolumn 
        Dim hshFieldsList As New Hashtable
        ' tymczasowa tabela status istniejacyh kolumn
        Dim bolExistField() As Boolean
        ' bolExistField holds one flag per pole slot, from 0 to K, and is reset for each table.
        ReDim bolExistField(K)
        ' okno postepu
        frmW = Nothing
        ' buffer bolExistField
        ReDim Preserve bolExistField(K)
        ' buffer dla do tworzenia tabeli Result
        Dim colReservedTableNames As Collection = Nothing


        Try

            ' sprawdzanie czy istnieje tabela w bazie danych jesli jest to tworz komendy ALTER
            If (bolNewDataBase) And (strPrevVersion_path <> "") Then
                ' tu jest przepisanie danych z poprzedniej wersji
                ' wybrane tabele sa kasowane i tworzone od nowa
                colReservedTableNames = New Collection
                ' Keys of a Visual Basic Collection are compared without regard to case, so
                ' Contains also matches a table listed as "result".
                colReservedTableNames.Add(Item:=1, Key:=NazwaTablicy(TableName.Result))
                colReservedTableNames.Add(Item:=1, Key:=NazwaTablicy(TableName.Session))
                colReservedTableNames.Add(Item:=1, Key:=NazwaTablicy(TableName.AnaInSettings))
                colReservedTableNames.Add(Item:=1, Key:=NazwaTablicy(TableName.SensorsSet))
            End If


            ' ############################
            ' ## ALTER TABLES / CREATE tables
            ' ############################

            ' ## lista tabel ##
            ' sprawdzanie czy tabela istnieje w bazie danych
            strQuery = "SELECT table_name FROM INFORMATION_SCHEMA.TABLES"
            OpenBase(Nothing)

            ' utworzenie i wykonanie komendy
            command.CommandText = strQuery
            reader = command.ExecuteReader

            ' przypisaneie listy tabel do tablicy strTableTemp
            intReader = 0
            ' Tables named in colReservedTableNames are dropped as they are read and kept out of
            ' strTableTemp, so the loop below finds them missing and creates them anew.
            While reader.Read

                ' zapisywanie nazw tabel do tabeli przejsciowej
                If reader.GetValue(0) IsNot DBNull.Value Then

                    strTableName = reader.GetValue(0).ToString

                    If colReservedTableNames IsNot Nothing Then

                        If colReservedTableNames.Contains(strTableName) Then
                            command.CommandText = "DROP TABLE " & strTableName
                            command.ExecuteNonQuery()
                        Else
                            ' The array starts with intMaxTableIndex+1 slots and grows by one slot
                            ' whenever a further name arrives.
                            If intReader > UBound(strTableTemp) Then ReDim Preserve strTableTemp(intReader)
                            strTableTemp(intReader) = strTableName ' rekord w tabeli tymczasowej
                            intReader += 1 ' Licznik indexow (pozycji tabeli tymczasowej)
                        End If

                    Else 
                        If intReader > UBound(strTableTemp) Then ReDim Preserve strTableTemp(intReader)
                        strTableTemp(intReader) = strTableName ' rekord w tabeli tymczasowej
                        intReader += 1 ' Licznik indexow (pozycji tabeli tymczasowej)
                    End If

                End If

            End While


            ' ## Tabele i kolumny ##
            For I = 0 To intMaxTableIndex

                ' The inner Try confines a failure to the current table: its message box is shown
                ' and the loop goes on with the next index.
                Try

                    ' jesli tabela ma odpowiednikiem
                    If (baza(I).nazwa IsNot Nothing) Then

                        ' ustawianie statusu istniejacych kolumn na FALSE
                        For J = 0 To K : bolExistField(J) = False : Next J

                        ' czy tablica baza(I).nazwa istnieje w bazie danych
                        bolResult = False
                        For J = 0 To UBound(strTableTemp)
                            ' Trailing slots that were never filled hold Nothing and do not match
                            ' a named table.
                            If baza(I).nazwa = strTableTemp(J) Then : bolResult = True : Exit For : End If
                        Next J


                        ' jesli tabela nie istnieje to tworz sie tabela
                        If Not bolResult Then

                            ' Tworzenie pierwszej kolumny, automatyczny index
                            strQuery = "CREATE TABLE " & baza(I).nazwa & " (" & baza(I).przedrostek & "_ID int primary key not null identity, " & baza(I).przedrostek & "_DATETIME datetime not null default getdate())"
                            ' The open reader is closed before a new command is created; on the
                            ' first pass this is the INFORMATION_SCHEMA.TABLES reader.
                            If (Not reader Is Nothing) Then : reader.Dispose() : End If

                            ' The old command is disposed and replaced by a new one built with the
                            ' new text on the shared connection.
                            If (Not command Is Nothing) Then : command.Dispose() : command = New SqlCeCommand(strQuery, connection) : End If

                            OpenBase(Nothing)

                            command.CommandType = CommandType.Text
                            bolResult = (command.ExecuteNonQuery())

                            ' statys napisania komendy
                            If Not bolResult Then
                                frmW = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.INFO, GlobalVariables.arrLang.Item("update_006"), GlobalVariables.arrLang.Item("update_011") & baza(I).nazwa & vbNewLine & vbNewLine & strQuery, True, clsLabel2.TextAlignType.TopLeft, Nothing, Nothing)
                                frmW.ShowDialog() : frmW.Dispose()
                                ' Returning from inside the Try still runs the outer Finally,
                                ' which closes the base and releases the command and the reader.
                                Return
                            End If

                        Else

                            ' ## Lista kolumn ## 
                            strQuery = "SELECT column_name FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = '" & baza(I).nazwa & "'"
                            If (Not reader Is Nothing) Then : reader.Dispose() : End If

                            If (Not command Is Nothing) Then : command.Dispose() : command = New SqlCeCommand(strQuery, connection) : End If

                            OpenBase(Nothing)

                            ' wykonanie czytania kolumn tabeli - kazda jedna tabela
                            reader = command.ExecuteReader
                            ' reinicjalizacja countera kolumn
                            intReader = 0
                            ' przypisaneie listy kolumn do hashtable
                            While reader.Read

                                ' Column names are stored under their positions 0, 1, 2 and so on
                                ' as keys; only the values are searched later, through
                                ' ContainsValue.
                                If Not (reader.GetValue(0) Is DBNull.Value) Then : hshFieldsList.Item(intReader) = CType(reader.GetValue(0).ToString, String) : End If

                                ' licznik kolumn
                                intReader += 1

                            End While


                            ' ## Dodawanie brakujacych kolumn ##
                            If baza(I).nazwa = "Result" And hshFieldsList.ContainsValue("O2_VALUE") Then

                                ' WARNING: tutaj przerobienie tabeli Result ################
                                UpdateOldTableResult()


                                ' ## Lista kolumn (ponownie) ## 
                                ' przetwarza nowa tabele result
                                strQuery = "SELECT column_name FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = '" & baza(I).nazwa & "'"
                                ' The columns are read again because the rebuilt table has a
                                ' different set of them.
                                If (Not reader Is Nothing) Then : reader.Dispose() : End If

                                If (Not command Is Nothing) Then : command.Dispose() : command = New SqlCeCommand(strQuery, connection) : End If

                                OpenBase(Nothing)


                                ' wykonanie czytania kolumn tabeli - kazda jedna tabela
                                reader = command.ExecuteReader
                                ' reinicjalizacja countera kolumn
                                intReader = 0
                                ' przypisaneie listy kolumn do hashtable
                                While reader.Read

                                    If Not (reader.GetValue(0) Is DBNull.Value) Then : hshFieldsList.Item(intReader) = CType(reader.GetValue(0).ToString, String) : End If

                                    ' licznik kolumn
                                    intReader += 1

                                End While

                            End If
                            ' ############ end; Result sprecial case

                            ' czy kolumna istnieje w tabeli
                            For J = 0 To K
                                ' A field counts as present when a column named prefix_field
                                ' exists, so prefix R and field VALUE_1 look for R_VALUE_1; the
                                ' string match is case-sensitive.
                                If hshFieldsList.ContainsValue(baza(I).przedrostek & "_" & baza(I).pole(J).nazwa) Then : bolExistField(J) = True : End If
                            Next J

                        End If


                        ' ilosc nowych kolumn (ktore nie istnieja 
                        intMaxField = 0
                        ' Counts the named fields that have no column. If 40 of the 251 slots are
                        ' named and 38 of those were found, intMaxField is 2 and the progress bar
                        ' runs from 0 to 3.
                        For J = 0 To K
                            If Not bolExistField(J) Then
                                If baza(I).pole(J).nazwa IsNot Nothing Then : intMaxField += 1 : End If
                            End If
                        Next J

                        ' For a table with no missing fields no ALTER runs and no window opens.
                        If intMaxField > 0 Then

                            ' ## Okienko info (progress bar) ##

                            frmW = New mDecisionWindow(cDecisionWindow.PROGRESS, cDecisionIco.SANDGLASS, GlobalVariables.arrLang.Item("update_006"), GlobalVariables.arrLang.Item("update_012"), True, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                            frmW.ProgressMin = 0 : frmW.ProgressMax = intMaxField + 1 : frmW.ProgressValue = 0
                            frmW.BringToFront() : frmW.TopMost = True : frmW.Show() : frmW.Refresh()


                            ' start stare ALTER Table
                            strColumnPrfx = baza(I).przedrostek ' przedrostek nazwy tabeli
                            strTableName = baza(I).nazwa
                            ' brak komenty - start
                            strQuery = "ALTER TABLE " & strTableName & " ADD "

                            For J = 0 To K
                                If Not bolExistField(J) Then
                                    ' Definitions are joined with "," and the default text goes in
                                    ' verbatim, so text defaults must carry their own quotes. For
                                    ' example, type 7, field NAME and default '' under prefix P
                                    ' give "P_NAME nvarchar(50) NOT NULL DEFAULT '',".
                                    If baza(I).pole(J).nazwa IsNot Nothing Then

                                        ' dodawanie nazwy kolumny
                                        strQuery &= strColumnPrfx & "_" & baza(I).pole(J).nazwa & " " & _
                                            TypPola(baza(I).pole(J).typ) & " NOT NULL DEFAULT " & baza(I).pole(J).domyslnie.ToString & ","
                                        ' Koniec nowe ALTER 

                                        ' progress bar
                                        strError = GlobalVariables.arrLang.Item("update_006") & vbNewLine & GlobalVariables.arrLang.Item("update_013") & strTableName & GlobalVariables.arrLang.Item("update_014") & frmW.ProgressValue & "/" & intMaxField
                                        ' The progress counter advances once per added field,
                                        ' before anything is executed; the text shows the count
                                        ' reached so far against intMaxField.
                                        frmW.ProgressValue += 1 : frmW.WindowText = strError : frmW.Refresh()

                                        ' The file size read for the last added field becomes the
                                        ' baseline for the growth estimate while the ALTER runs.
                                        longData = GetFileSize(Constans.strDB_FilePath) ' rozmiar pliku w SDF

                                        ' Execute Query - start
                                        bolSqlExec = True : Threading.Thread.Sleep(100)

                                    End If
                                End If
                            Next J

                            ' komunikat o postepie
                            strError = "" ' bufor

                            ' Execute Query - execute
                            If bolSqlExec Then

                                ' Removes the comma left after the last definition.
                                strQuery = strQuery.Substring(0, strQuery.Length - 1)
                                ' The statement and the result are handed to QueryExecute through
                                ' shared fields; bolSqlResult starts False so that only the worker
                                ' can report success.
                                strSqlQuery = strQuery : bolSqlResult = False ' komenda i wynik

                                ' thread start
                                Dim t As New Threading.Thread(AddressOf QueryExecute)
                                ' The ALTER runs on its own thread, so this thread can keep
                                ' pumping messages and updating the progress window while a large
                                ' table is altered.
                                t.Start()

                                ' Execute Query - wait for the end
                                Do
                                    ' DoEvents lets the window process messages between polls; the
                                    ' loop ends only when QueryExecute clears bolSqlExec in its
                                    ' Finally.
                                    DoEvents()

                                    ' watek nowa baza jest krotka nie ma czasu na refresh okienka percent, thread result
                                    If bolNewDataBase Then : Threading.Thread.Sleep(100)
                                    Else : Threading.Thread.Sleep(1000)
                                    End If

                                    ' Execute Query - done (get the result)
                                    If Not bolNewDataBase Then
                                        ' progress bar
                                        longDataReal = GetFileSize(Constans.strDB_FilePath)
                                        ' Progress is the file's growth measured against 110% of
                                        ' its starting size. Starting at 1,000,000 bytes and now
                                        ' at 1,550,000 gives 550,000 / 1,100,000 * 100 = 50; the
                                        ' Double result is rounded when it is assigned to the
                                        ' Integer.
                                        intProgress = ((longDataReal - longData) / (longData + (longData * 0.1))) * 100

                                        ' "hh" is a 12-hour clock with no AM/PM marker, so 01:00
                                        ' and 13:00 both show as 01.
                                        frmW.WindowText = strError & vbNewLine & vbNewLine & System.DateTime.Now.ToString("hh:mm:ss") & ", postep: " & intProgress & "%"
                                        frmW.Refresh()
                                    End If

                                    ' Execute Query - Break after done
                                    If Not bolSqlExec Then
                                        ' The worker's result is read only after the worker has
                                        ' cleared the flag.
                                        bolResult = bolSqlResult
                                        Exit Do
                                    End If
                                Loop

                            End If


                            ' Sql Compact powoduje problemy z Index Ot Range: 0 to -1. Parameter name: index 
                            '  gdy Table result dochodzi 2mb i wiecej ###
                            ' nowa baza jest krotka nie ma czasu na refresh okienka 
                            If Not bolNewDataBase Then
                                frmW.WindowText = strError & vbNewLine & vbNewLine & GlobalVariables.arrLang.Item("clsDB_003")
                                frmW.Refresh()
                            End If

                            ' The base is closed before the result is checked, whether or not the
                            ' ALTER succeeded.
                            CloseBase(Nothing)

                            ' statys napisania komendy
                            If Not bolResult Then
                                Dim f As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.INFO, GlobalVariables.arrLang.Item("update_006"), GlobalVariables.arrLang.Item("update_009") & baza(I).nazwa & vbNewLine & vbNewLine & strQuery, True, clsLabel2.TextAlignType.TopLeft, Nothing, Nothing)
                                f.ShowDialog() : f.Dispose()
                                ' Returning here also skips every remaining table.
                                Return
                            End If

                            ' progressbar
                            frmW.Close() : frmW.Dispose()

                        End If
                    End If
                    ' koniec===================
                Catch exc As Exception
                    ' Errors inside one table's handling show only the short message; the outer
                    ' handler shows the full exception text.
                    MsgBox(exc.Message, MsgBoxStyle.Critical, "[DatabasecheckStructure] Error in loop...")
                End Try

            Next I

        Catch exc As Exception
            ' Errors outside the per-table loop, such as one while reading the table list, end the
            ' whole check.
            frmW = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, GlobalVariables.arrLang.Item("update_006"), exc.ToString & vbNewLine & vbNewLine & strQuery, True, clsLabel2.TextAlignType.TopLeft, Nothing, Nothing)
            frmW.ShowDialog() : frmW.Dispose()

        Finally
            ' The base is closed however the method ends.
            CloseBase(Nothing)
            ' okienko postepu
            If (Not frmW Is Nothing) Then : frmW.Dispose() : frmW = Nothing : End If

            If (Not command Is Nothing) Then : DirectCast(command, IDisposable).Dispose() : command = Nothing : End If
            If (Not reader Is Nothing) Then : DirectCast(reader, IDisposable).Dispose() : reader = Nothing : End If
        End Try
    End Sub

    ' sub: save text to failure log file
    Private Shared Sub SaveTextToFile(ByVal strFile As String, ByVal strText As String)

        ' Appends one line of the form "[yyyy-MM-dd HH:mm:ss] text" to strFile; FileMode.Append
        ' creates the file if it does not exist. Any failure goes only to the debug output, so the
        ' caller never gets an exception from logging.
        Dim fs As IO.FileStream = Nothing
        Dim sw As IO.StreamWriter = Nothing

        Try

            fs = New IO.FileStream(strFile, IO.FileMode.Append)
            sw = New IO.StreamWriter(fs)
            ' "HH" is a 24-hour clock, so 01:00 and 13:00 are written differently.
            sw.WriteLine("[" & Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & "] " & strText)

        Catch exc As Exception : System.Diagnostics.Debug.WriteLine("WriteToFailureLog exc: " & exc.ToString)

        Finally

            ' The writer is flushed and closed first, which also closes the stream beneath it; the
            ' stream's own Close follows.
            If (Not sw Is Nothing) Then
                sw.Flush() : sw.Close() : sw = Nothing
            End If

            If (Not fs Is Nothing) Then
                fs.Close() : fs = Nothing
            End If
        End Try

    End Sub
    ' function: culture-independent text of a value for SQL
    Private Shared Function SqlLiteralText(ByVal value As Object) As String
        ' DateTime values are written in the invariant culture in the form yyyy-MM-dd HH:mm:ss, so
        ' the text does not depend on regional settings. Other values go through Convert.ToString
        ' with the invariant culture, so 3.5 is written with a dot, and DBNull gives empty text.
        If TypeOf value Is DateTime Then Return DirectCast(value, DateTime).ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
    End Function

    ' function: get file size
    Private Shared Function GetFileSize(ByVal strFile As String) As Long

        ' Returns the length in bytes, or 0 when the file does not exist, because the function
        ' result is never assigned in that case.
        Dim inf As New IO.FileInfo(strFile)
        If inf.Exists Then GetFileSize = inf.Length
        inf = Nothing
    End Function

    ' thread: execute sql command
    Private Shared Sub QueryExecute()

        ' Runs on the worker thread started by DatabaseCheckStructure, reading strSqlQuery and
        ' writing bolSqlResult. bolSqlExec is set True at the start and cleared in Finally, and
        ' clearing it is what releases the waiting loop.
        If connection.State <> ConnectionState.Open Then Return

        Dim intResult As Integer
        Dim command As SqlCeCommand = Nothing

        Try

            bolSqlExec = True : bolSqlResult = False
            command = New SqlCeCommand(strSqlQuery, connection) : command.CommandType = CommandType.Text

            OpenBase(Nothing)
            intResult = command.ExecuteNonQuery()
            If intResult > 0 Then bolSqlResult = True
            bolSqlResult = True

        Catch exc As Exception : MsgBox(exc.Message, MsgBoxStyle.Exclamation, "Unexpected SQL Error...")

        Finally
            ' Because the flag is cleared in Finally, it is also cleared after a SQL error, once
            ' the message box has been closed.
            bolSqlExec = False
            If command IsNot Nothing Then : DirectCast(command, IDisposable).Dispose() : command = Nothing : End If
        End Try

    End Sub


	' klasa przechowujaca zapytania -> w celu wysylania logu
    Private Class clsQuery

        ''' <summary>
        ''' Each clsQuery wraps one command on the shared connection, and the command can run only
        ''' once because executeQuerry disposes it.
        ''' </summary>
        Private command As SqlCeCommand

        Public Sub New(ByVal sql As String, Optional ByVal params() As Object = Nothing)
            command = connection.CreateCommand()
            ' Parameters are added through AddParams before the text is set; params may be left as
            ' Nothing.
            AddParams(command, params)
            command.CommandText = sql
            command.CommandType = CommandType.Text
        End Sub

        ' execute querry and set mirror connection to execute on mirror
        Public Sub executeQuerry()

            Try

                ' When the main connection is not open nothing runs on either connection, but
                ' Finally still disposes the command.
                If command.Connection.State <> ConnectionState.Open Then Return

                command.ExecuteNonQuery()
                ' The run on connectionMirror happens only when the first run succeeded, because a
                ' SqlCeException there jumps straight to the Catch; other exception types are not
                ' caught here.
                command.Connection = connectionMirror
                command.ExecuteNonQuery()

            Catch exc As Data.SqlServerCe.SqlCeException
                Diagnostics.Debug.WriteLine("executeQuerry error: " & exc.Message & vbNewLine & "SQL query: " & command.CommandText)
            Finally
                command.Dispose()
            End Try

        End Sub

    End Class
#End Region

    ' function: nazwa tablicy w bazie danych
    Friend Shared Function NazwaTablicy(ByVal intNazwaTablicy As TableName) As String
        ' Table names are the enum member names, except Object_tab, which maps to "Object";
        ' TableName.Result gives "Result".
        If intNazwaTablicy = TableName.Object_tab Then Return "Object"
        Return intNazwaTablicy.ToString
    End Function

    ' function: typ pola w SQL
    Private Shared Function TypPola(ByVal FieldType As Byte) As String
        Dim strType As String
        ' Codes 0 to 9 follow the FieldType enum; any other byte, including 10 (f_text), maps to
        ' ntext.
        Select Case FieldType
            Case 0 : strType = "bit"
            Case 1 : strType = "tinyint"
            Case 2 : strType = "smallint"
            Case 3 : strType = "int"
            Case 4 : strType = "real"
            Case 5 : strType = "datetime"
            Case 6 : strType = "nvarchar(20)"
            Case 7 : strType = "nvarchar(50)"
            Case 8 : strType = "nvarchar(100)"
            Case 9 : strType = "nvarchar(255)"
            Case Else : strType = "ntext"
        End Select
        Return strType
    End Function

    ' typy pol
    Private Enum FieldType As Byte
        ''' <summary>
        ''' Each value is the code that TypPola switches on, so a new member needs a matching Case
        ''' there.
        ''' </summary>
        f_bit = 0
        f_byte = 1
        f_small_integer = 2
        f_integer = 3
        f_real = 4
        f_datetime = 5
        f_text_20 = 6
        f_text_50 = 7
        f_text_100 = 8
        f_text_255 = 9
        f_text = 10
    End Enum

    ' opis pola tabeli
    Private Structure Pole_DB
        ''' <summary>
        ''' Describes one column. nazwa is joined to the table prefix as prefix_nazwa, typ goes to
        ''' TypPola, and domyslnie is inserted verbatim after DEFAULT; a slot whose nazwa is Nothing
        ''' is ignored.
        ''' </summary>
        Public nazwa As String
        Public typ As FieldType
        Public domyslnie As String
    End Structure

    ' nazwy tabel
    Public Enum TableName As Byte
        ''' <summary>
        ''' NazwaTablicy turns these members into table names. UpdateOldTableResult reads baza(1)
        ''' for the Result table, which matches Result = 1.
        ''' </summary>
        Buffer = 0
        Result = 1
        Settings = 2
        Nation = 3
        Session = 4
        Fuel = 5
        Object_tab = 6
        Unit = 7
        Company = 8
        Person = 9
        PersonSettings = 10
        Sensors = 11
        IndexFile = 12
        Address = 13
        WorkLog = 14
        SensorsSet = 15
        TimeCycle = 16
        IRCorrections = 17
        UserVariables = 18
        AnaInSettings = 19
        AnaInResults = 20
        AnaOutSettings = 21
        AnaOutResults = 22
        Upgrades = 23
        DigitIOs = 24
    End Enum

    ' opis tabeli
    Private Structure Tablica_DB
        ''' <summary>
        ''' nazwa is the table name and przedrostek is the column prefix used for prefix_ID,
        ''' prefix_DATETIME and each field. pole is scanned from index 0 to 250.
        ''' </summary>
        Public nazwa As String
        Public przedrostek As String
        Public pole() As Pole_DB
    End Structure

End Class
