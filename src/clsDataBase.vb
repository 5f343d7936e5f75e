' Wraps a SQL Server Compact database file behind shared helpers that build SQL text from a table
' enum, field lists and WHERE/ORDER BY fragments, and return rows as Collection objects keyed by
' column name. InitBase must run first: it creates or opens the main file, trims old sessions,
' checks the structure, then copies the file to a mirror and opens a second connection to it.
' After that, mAddRecord and mDeleteRecords repeat each change on the mirror, while mExecuteQuery
' writes only to the main connection. When any step of preparing the main file throws, the mirror
' copy from the last start replaces it; with no mirror the user is sent to the backup restore
' window. The record helpers return Nothing, 0 or False without touching the database once
' bolWylaczProgram is set.
Imports System
Imports System.Data.SqlServerCe
Imports System.IO
Imports System.Threading
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic.Collection
Imports mPhoton_S.Constans
Imports mPhoton_S.MainDB

Partial Friend Class clsDataBase

    '//////// STRUKTURA BAZY DANYCH ////////
    Public Const DB_VERSION As Integer = 200
    ''' <summary>
    ''' Highest index into baza, so baza holds entries 0 to 24; the code indexes it with a TableName
    ''' value.
    ''' </summary>
    Public Shared intMaxTableIndex As Integer = 24
    ''' <summary>
    ''' Filled by DatabaseStructure; mAddRecord and mAddRecord2 read each table's przedrostek from
    ''' it to build the names of its _ID and _DATETIME columns.
    ''' </summary>
    Private Shared baza(intMaxTableIndex) As Tablica_DB       'Tablica informacyjna

    Private Shared intRegVersion As Integer = 100
    ''' <summary>
    ''' Main connection, used by every helper unless a connection is passed to mGetRecordsBySQL.
    ''' </summary>
    Private Shared connection As SqlCeConnection
    ''' <summary>
    ''' Connection to the mirror copy, where ExecuteOnMirror replays changes; it is Nothing until
    ''' InitBase opens it at its end, and equals the main connection while ReduceDataBase runs at
    ''' start-up.
    ''' </summary>
    Private Shared connectionMirror As SqlCeConnection
    Private Shared strSqlQuery As String
    Private Shared bolSqlExec As Boolean
    Private Shared bolSqlResult As Boolean

    Private Shared strPrevVersion_path As String = ""
    Public Shared Sub InitBase()
        Dim bolRestoreBase As Boolean = False
        Dim bolDecision As Boolean
        Try

            If Not System.IO.Directory.Exists(strDB_Path) Then
                System.IO.Directory.CreateDirectory(strDB_Path)
            End If
            If Not File.Exists(strDB_FilePath) Then
                'Baza nie istnieje! Stworz ja!
                mCreateDatabase()
                ' Marks a freshly created file: reduction is skipped, DatabaseCheckStructure is
                ' told the base is new, and the default pages are added.
                bolRestoreBase = True
            End If
            connection = New SqlCeConnection("Data Source=" & strDB_FilePath)
            OpenBase(Nothing)
            DatabaseStructure() 'Przygotowuje informacje o strukturze bazy danych
            'Rozpocznij reduction bazy
            If Not bolRestoreBase Then
                Try
                    ' With the mirror pointing at the main connection, mAddRecord skips its mirror
                    ' run during reduction, and mDeleteRecords replays each DELETE on the same
                    ' file, where no matching rows are left; the mirror file is recopied
                    ' afterwards anyway.
                    connectionMirror = connection
                    ReduceDataBase()
                Catch ex As Exception
                    ' A failed reduction, such as the archive copy meeting a file of the same
                    ' name, is only reported and start-up goes on.
                    MyMsgBox(cDecisionIco.EXCLAMATION, arrLang("mDecision_016"), "Unexpected error!" & vbNewLine & ex.Message)
                Finally
                    connectionMirror = Nothing
                End Try
            End If

            'Rozpocznij reorganizacje bazy danych
            DatabaseCheckStructure(bolRestoreBase)

            'Jeśli baza się nie istniała to stwórz domyślne strony wizualizacji
            If bolRestoreBase Then
                BazaDomyslna()
            End If

        Catch ex As Exception
            ' Any failure in the steps above lands here; the mirror file from the previous start
            ' is the fallback copy.
            If Not File.Exists(strDBmirror_FilePath) Then
                'Baza nie istnieje! Stworz ja!
                Dim frmDecision3 As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, arrLang("frmRestore_007"), arrLang("frmRestore_008"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                frmDecision3.ShowDialog()
                frmDecision3.Dispose()
                Dim frm As New frmRestore(False)
                frm.FileType_ = FileType.DataBaseBackup
                frm.ShowDialog()
                frm.Dispose()
            Else
                Try
                    ' The failed file is closed first, so that it can be replaced and reopened.
                    CloseBase()
                    File.Delete(strDB_FilePath)
                    ' File.Copy without overwrite, so the delete just before it is needed.
                    File.Copy(strDBmirror_FilePath, strDB_FilePath)
                    OpenBase(Nothing)
                Catch ex2 As Exception
                    Dim frmDecision3 As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, arrLang("frmRestore_007"), arrLang("frmRestore_008"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                    frmDecision3.ShowDialog()
                    frmDecision3.Dispose()
                    Dim frm As New frmRestore(False)
                    frm.FileType_ = FileType.DataBaseBackup
                    frm.ShowDialog()
                    frm.Dispose()
                End Try
            End If

        End Try

        ' Runs even after a failed restore; errors in copying or opening the mirror are ignored,
        ' and later mirror replays then fail and are only logged.
        Try
            'Skopiuj baze do bazy mirror
            File.Copy(strDB_FilePath, strDBmirror_FilePath, True)
            connectionMirror = New SqlCeConnection("Data Source=" & strDBmirror_FilePath)
            connectionMirror.Open()
        Catch ex As Exception

        Finally
            ' Reopens the main connection whatever happened above.
            OpenBase(Nothing)
        End Try

    End Sub
    ''' <summary>
    ''' Offers to archive and trim session data once the summed S_COUNT of all sessions reaches
    ''' 21600; at 43200 or more trimming happens whatever is answered. Before deleting it copies the
    ''' whole file to the backup folder and records the copy in IndexFile.
    ''' </summary>
    Public Shared Sub ReduceDataBase()
        Dim i As Integer, bolMarkedForDeleteAll As Boolean = False
        Dim SessionData() As Collection = Nothing
        Dim asw As Constans.Keyboard
        Dim PackageName As String

        'Pobierz sessory mogace podlegac kasowaniu (zaczynajac od najstarszych)
        SessionData = mGetRecords(TableName.Session, "S_ID, S_COUNT")
        If SessionData Is Nothing Then
            Exit Sub
        End If
        'Zlicz licznik rekordow
        intTotalRecords = 0
        ' mGetRecords stores every value as a String, so S_COUNT is converted back to a number by
        ' the addition.
        For i = 0 To SessionData.Length - 1
            intTotalRecords += SessionData(i).Item("S_COUNT")
        Next

        ' Example: a total of 50000 forces deletion; 30000 asks and deletes only if the first
        ' variant (DIGIT_0) is chosen; 15000 leaves the base untouched.
        If intTotalRecords >= 43200 Then
            asw = AskForArchive(arrLang("mDecision_165"), arrLang("mDecision_158"), "", "")
            bolMarkedForDeleteAll = True
        ElseIf intTotalRecords >= 21600 Then
            asw = AskForArchive(arrLang("mDecision_165"), arrLang("mDecision_166"), arrLang("mDecision_167"), "")
            If asw = Keyboard.DIGIT_0 Then
                bolMarkedForDeleteAll = True
            Else
                bolMarkedForDeleteAll = False
            End If
        End If

        If Not bolMarkedForDeleteAll Then Exit Sub

        ' Start absolute cleaning from database
        Dim InProgressForm As New ProgressObj(arrLang("mDecision_150"), arrLang("mDecision_151")) 'Usuwanie
        ' The progress window runs on its own thread so it keeps showing while this thread copies
        ' and deletes; the short sleep gives that thread a head start.
        Dim InProgressFormThread As New Thread(AddressOf InProgressForm.ShowProgress)
        InProgressFormThread.Start()
        Thread.Sleep(100)

        ' Name carries the current date and time to the second; the copy below does not overwrite,
        ' so an existing file of that name makes it throw and ends the reduction.
        PackageName = "mPhotonBase2_archive_" & Date.Now.ToString("yyyyMMdd") & "_" & Date.Now.ToString("HHmmss") & ".sdf"
        File.Copy(strDB_FilePath, strBackup_Path & PackageName)

        'Dodaj infile do bazy
        mAddRecord(TableName.IndexFile, "I_NAME, I_PATCH, I_TYPE, I_MODE", "'" & PackageName & "','" & strBackup_Path & PackageName & "', " & FileType.DataBaseBackup & ", 1")

        i = 0
        ' Deletes whole sessions until at most 10800 counted records remain. Example: 50000
        ' records in sessions of 5000 each remove 8 sessions, leaving 10000.
        Do While intTotalRecords > 10800
            'S Pobierz S_ID
            Dim S_ID As Integer
            S_ID = SessionData(i).Item("S_ID")

            'S Pobierz wszystkie rekordy sesji;  AnaInResults wzgl. AnaOutResults
            Dim SessionResults() As Collection
            ' The aggregate query yields one row; Collection is 1-based, so Item(1) is MIN and
            ' Item(2) is MAX R_ID, and every analysis result with an id in that range is deleted.
            SessionResults = mGetRecordsBySQL("SELECT MIN(R_ID), MAX(R_ID) FROM Result WHERE R_SESSION_1=" & S_ID.ToString)
            If SessionResults.Length > 0 Then
                If Not mExecuteQuery("DELETE FROM AnaInResults WHERE AIR_RES_ID BETWEEN " & SessionResults(0).Item(1) & " AND " & SessionResults(0).Item(2)) Then
                    MyMsgBox(cDecisionIco.EXCLAMATION, arrLang("mDecision_016"), arrLang("mDecision_055"))
                End If
                If Not mExecuteQuery("DELETE FROM AnaOutResults WHERE AOR_RES_ID BETWEEN " & SessionResults(0).Item(1) & " AND " & SessionResults(0).Item(2)) Then
                    MyMsgBox(cDecisionIco.EXCLAMATION, arrLang("mDecision_016"), arrLang("mDecision_055"))
                End If
            End If

            ' Settings and user variables are keyed by session id directly; mExecuteQuery runs
            ' these deletes on the main connection only.
            If Not mExecuteQuery("DELETE FROM AnaOutSettings WHERE AO_SID=" & S_ID) Then
                MyMsgBox(cDecisionIco.EXCLAMATION, arrLang("mDecision_016"), arrLang("mDecision_055"))
            End If
            If Not mExecuteQuery("DELETE FROM AnaInSettings WHERE AI_SID=" & S_ID) Then
                MyMsgBox(cDecisionIco.EXCLAMATION, arrLang("mDecision_016"), arrLang("mDecision_055"))
            End If
            If Not mExecuteQuery("DELETE FROM UserVariables WHERE UV_SID=" & S_ID) Then
                MyMsgBox(cDecisionIco.EXCLAMATION, arrLang("mDecision_016"), arrLang("mDecision_055"))
            End If

            'S Skasuj rekordy z tablic result i session
            mDeleteRecords(TableName.Result, "R_SESSION_1 = " & S_ID.ToString)
            ' The session row goes last, after everything keyed to it.
            mDeleteRecords(TableName.Session, "S_ID = " & S_ID.ToString)

            ' Same string-to-number conversion as in the sum above.
            intTotalRecords -= SessionData(i).Item("S_COUNT")

            i += 1
        Loop

        If Not InProgressForm Is Nothing Then InProgressForm.StopProgress()

    End Sub

    ''' <summary>
    ''' Shows the question with up to three answer variants as a modal, top-most dialog and returns
    ''' AdvAnswer as it stands once the dialog has closed.
    ''' </summary>
    Private Shared Function AskForArchive(ByVal strQuestion As String, ByVal strVariant1 As String, ByVal strVariant2 As String, ByVal strVariant3 As String) As Constans.Keyboard
        Dim frmDecision3 As New frmDecisionAdvanced(arrLang("mDecision_150"), strQuestion, strVariant1, strVariant2, strVariant3, True, clsLabel2.TextAlignType.MiddleCenter)
        frmDecision3.BringToFront()
        frmDecision3.TopMost = True
        frmDecision3.ShowDialog()
        frmDecision3.Dispose()
        Return AdvAnswer
    End Function
    Public Shared Function mAddRecord(ByVal bTablica As TableName, ByVal strPole As String, ByVal strWartosc As String, Optional ByVal params() As Object = Nothing) As Integer
        If bolWylaczProgram Then Return 0

        Dim Command As SqlCeCommand, intReturn As Integer
        mAddRecord = 0

        Command = New SqlCeCommand("", connection)
        ' Parameters stay on the command when ExecuteOnMirror moves it to the mirror, so both
        ' files get the same values.
        AddParams(Command, params)
        Try
            Dim strTableName As String, idField As String
            strTableName = NazwaTablicy(bTablica)
            With Command
                .CommandText = "INSERT INTO " & strTableName & _
                              " (" & strPole & _
                              ") VALUES (" & strWartosc & ")"
                .CommandType = CommandType.Text
                intReturn = .ExecuteNonQuery()
                ' While the mirror is the main connection (ReduceDataBase at start) the row is
                ' added once.
                If connectionMirror IsNot connection Then ExecuteOnMirror(Command, "mAddRecord")
            End With

            If intReturn = 1 Then
                idField = baza(bTablica).przedrostek & "_ID"

                ' For a table with przedrostek A this reads A_ID ordered by A_ID DESC and takes
                ' the first row.
                mAddRecord = mGetField(bTablica, idField, "", idField & " DESC")
                If mAddRecord > 0 Then Return mAddRecord
            End If

        Catch ex As Exception
            mAddRecord = 0
            Debug.WriteLine("mAddRecord: " & ex.Message & "[" & Command.CommandText & "]")
        Finally
            Command.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Fire-and-forget insert: puts the table's prefix_DATETIME column first with Date.Now in its
    ''' default text form, then runs the query through clsQuery.executeQuerry on a new thread, so
    ''' the caller gets no id and no error. Example: field X_V, value 5, prefix X gives INSERT INTO
    ''' ... (X_DATETIME ,X_V) VALUES ('current time',5).
    ''' </summary>
    Public Shared Sub mAddRecord2(ByVal bTablica As TableName, ByVal strPole As String, ByVal strWartosc As String, Optional ByVal params() As Object = Nothing)
        If bolWylaczProgram Then Exit Sub

        Dim intReturn As Integer
        intReturn = 0

        'Dodaj klamry
        If Not (strPole Is Nothing) Then
            ' The leading comma separates these from the datetime column; an empty list adds
            ' nothing, so only the time is inserted.
            If strPole.Length > 0 Then strPole = "," & strPole
        End If
        If Not (strWartosc Is Nothing) Then
            If strWartosc.Length > 0 Then strWartosc = "," & strWartosc
        End If

        'Zbuduj kwerende
        Dim nowQuery As New clsQuery("INSERT INTO " & NazwaTablicy(bTablica) & _
                                     " (" & (baza(bTablica).przedrostek & "_DATETIME " + strPole) & _
                                     ") VALUES ('" & Date.Now & "'" & strWartosc & ")", params)
        Dim nowExecute As New Thread(AddressOf nowQuery.executeQuerry)
        nowExecute.Start()

    End Sub

    ''' <summary>Binds the values of a statement's @names, given as name, value, name, value...</summary>
    Private Shared Sub AddParams(ByVal command As SqlCeCommand, ByVal params() As Object)
        If params Is Nothing Then Exit Sub
        ' Steps through name/value pairs; an odd trailing element has no partner and is skipped.
        ' Example: {"@n", 5, "@x"} binds only @n = 5.
        For i As Integer = 0 To params.Length - 2 Step 2
            command.Parameters.AddWithValue(CStr(params(i)), params(i + 1))
        Next
    End Sub

    ''' <summary>
    ''' Reads only the first row into a Collection keyed by column name; returns Nothing when no row
    ''' comes back or a SqlCeException occurs, while other exceptions reach the caller.
    ''' </summary>
    Public Shared Function mGetRecord(ByVal bTablica As TableName, Optional ByVal strPole As String = "*", Optional ByVal strWhere As String = "", Optional ByVal strOrderBy As String = "", Optional ByVal params() As Object = Nothing) As Collection
        If bolWylaczProgram Then Return Nothing

        'UWAGA: Funkcja pobiera tylko pierwszy rekord!  Id_Tablicy = Id_Rekordu
        'Var = mGetRecord("A_object", "A_name, A_id")
        'Var.Item(1) -> Nazwa
        'Var.Item(2) -> Ip
        Dim Collec As New Collection
        Dim intCount As Integer = 0

        Dim Command As SqlCeCommand = New SqlCeCommand("", connection)
        Dim DataReader As SqlCeDataReader = Nothing
        AddParams(Command, params)

        Try
            If strWhere.Length > 0 Then strWhere = " WHERE " & strWhere
            If strOrderBy.Length > 0 Then strOrderBy = " ORDER BY " & strOrderBy

            ' Makes sure the main connection is open before reading.
            OpenBase(Nothing)

            With Command

                .CommandText = "SELECT " & Trim(strPole) & " FROM " & NazwaTablicy(bTablica) & strWhere & strOrderBy
                DataReader = Command.ExecuteReader()

                If (DataReader.Read()) Then
                    intCount = DataReader.FieldCount - 1

                    For i As Integer = 0 To intCount
                        If DataReader.GetValue(i).ToString IsNot DBNull.Value Then ' potrzebne do przeskakiwania nulli
                            ' Collection keys must be unique, so a field list naming the same
                            ' column twice makes Add throw, and that exception is not caught here.
                            Collec.Add(DataReader.GetValue(i), DataReader.GetName(i).ToString, Nothing, Nothing)
                        End If
                    Next
                End If

            End With

        Catch ex As SqlCeException
            Debug.WriteLine("mGetRecord ex: " & ex.Message & "[" & Command.CommandText & "]")
            mGetRecord = Nothing
            Exit Function
        Finally
            Command.Dispose()
            If Not (DataReader Is Nothing) Then DataReader.Dispose()
        End Try

        If Collec.Count = 0 Then
            mGetRecord = Nothing
        Else
            mGetRecord = Collec
        End If
        Collec = Nothing

    End Function

    ''' <summary>
    ''' Runs any SELECT text and returns one Collection per row with values as the reader gives
    ''' them, DBNull included, or Nothing for no rows or a SqlCeException. A passed connection
    ''' replaces the main one and is opened through OpenBase.
    ''' </summary>
    Public Shared Function mGetRecordsBySQL(ByVal SQLquery As String, Optional ByVal dbConnection As SqlCeConnection = Nothing) As Array
        If bolWylaczProgram Then Return Nothing

        Dim Recordsets() As Collection = Nothing, _
                intCountRecords As Integer = 0, _
                intCountFields As Integer = 0, _
                Command As SqlCeCommand

        If Not dbConnection Is Nothing Then
            Command = New SqlCeCommand("", dbConnection)
        Else
            Command = New SqlCeCommand("", connection)
        End If

        Dim DataReader As SqlCeDataReader = Nothing
        Try

            ReDim Recordsets(0)
            OpenBase(dbConnection)

            With Command
                .CommandText = SQLquery
                DataReader = Command.ExecuteReader()

                Do While DataReader.Read()
                    ' The row count is not known beforehand, so the array grows by one per row.
                    ReDim Preserve Recordsets(intCountRecords)
                    Recordsets(intCountRecords) = New Collection
                    intCountFields = DataReader.FieldCount - 1

                    For i As Integer = 0 To intCountFields
                        Recordsets(intCountRecords).Add(DataReader.GetValue(i), DataReader.GetName(i).ToString, Nothing, Nothing)
                    Next
                    intCountRecords += 1
                Loop

            End With

        Catch ex As SqlCeException
            Debug.WriteLine("mGetRecordsBySLQ ex: " & ex.Message)
            mGetRecordsBySQL = Nothing
            Exit Function
        Finally
            Command.Dispose()
            If Not (DataReader Is Nothing) Then DataReader.Dispose()
        End Try

        If intCountRecords = 0 Then
            mGetRecordsBySQL = Nothing
        Else
            mGetRecordsBySQL = Recordsets
        End If
        Recordsets = Nothing

    End Function
    ''' <summary>
    ''' Runs a change already made on the main database again on the mirror. A failure there is
    ''' only logged: the change stands, and compareWithMirror finds the difference.
    ''' </summary>
    Private Shared Sub ExecuteOnMirror(ByVal command As SqlCeCommand, ByVal strCaller As String)
        Try
            ' The command keeps the mirror connection afterwards, so callers run it on the main
            ' file first.
            command.Connection = connectionMirror
            command.ExecuteNonQuery()
        Catch exMirror As Exception
            Debug.WriteLine(strCaller & " mirror ex: " & exMirror.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs a statement on the main connection only, with no mirror replay; the mirror catches up
    ''' when it is recopied at the next start. True on success, False on empty text, shutdown or any
    ''' error.
    ''' </summary>
    Public Shared Function mExecuteQuery(ByVal SQLquery As String) As Boolean
        If bolWylaczProgram Then Return False

        Dim Command As SqlCeCommand = New SqlCeCommand("", connection)
        If SQLquery Is Nothing Then Return False
        If SQLquery = "" Then Return False

        Try

            Command.CommandText = SQLquery
            Command.ExecuteNonQuery()
            mExecuteQuery = True

        Catch ex As Exception
            Debug.WriteLine("mExecuteQuery ex: " & ex.Message)
            mExecuteQuery = False
        Finally
            Command.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the named column of the first row, or Nothing for no row, DBNull, empty text or any
    ''' error, including a name the result lacks.
    ''' </summary>
    Public Shared Function mGetFieldBySQL(ByVal SQLquery As String, ByVal FieldName As String) As Object
        If bolWylaczProgram Then Return Nothing
        Dim Command As SqlCeCommand = New SqlCeCommand("", connection)
        Dim DataReader As SqlCeDataReader = Nothing
        Dim intOrdinal As Integer
        mGetFieldBySQL = Nothing

        If SQLquery Is Nothing Then Return Nothing
        If SQLquery = "" Then Return Nothing

        Try

            Command.CommandText = SQLquery
            DataReader = Command.ExecuteReader()

            If DataReader.Read Then
                intOrdinal = DataReader.GetOrdinal(FieldName)
                If DataReader.IsDBNull(intOrdinal) Then
                    mGetFieldBySQL = Nothing
                Else
                    mGetFieldBySQL = DataReader.GetValue(intOrdinal)
                End If

            End If

        Catch ex As Exception
            Debug.WriteLine("mGetFieldBySQL ex: " & ex.Message)
        Finally
            If Not DataReader Is Nothing Then DataReader.Dispose()
            Command.Dispose()
        End Try

    End Function

    Public Shared Function mDeleteRecords(ByVal bTablica As TableName, Optional ByVal strWhere As String = "") As Boolean
        'Przykład kasowania rekordów z bazy danych:
        'Call mDeleteRecords(A_objects, "A_id=" & intIdObject)

        If bolWylaczProgram Then Return False
        Dim Command As SqlCeCommand = New SqlCeCommand("", connection), _
                                            intReturn As Integer

        Try

            If Len(strWhere) > 0 Then
                ' Every WHERE in the text is removed before one is prepended, so callers may pass
                ' the filter with or without it: "WHERE A_id=5" becomes " WHERE A_id=5". An empty
                ' filter deletes every row of the table.
                strWhere = Replace(strWhere, "WHERE", "")
                strWhere = " WHERE " & Trim(strWhere)
            End If

            Command.CommandText = "DELETE FROM " + NazwaTablicy(bTablica) & strWhere
            intReturn = Command.ExecuteNonQuery()
            ' Replayed on the mirror even when nothing matched on the main file.
            ExecuteOnMirror(Command, "mDeleteRecords")

            ' True only if at least one row was deleted from the main file.
            If intReturn < 1 Then Return False

        Catch ex As SqlCeException
            Debug.WriteLine("mDeleteRecords ex: " & ex.Message)
            mDeleteRecords = False
            Exit Function
        Finally
            Command.Dispose()
        End Try

        Return True

    End Function
    ''' <summary>
    ''' Returns the first column of the first row, or Nothing for no row, DBNull or a
    ''' SqlCeException; mAddRecord uses it with a descending ORDER BY to fetch the newest id.
    ''' </summary>
    Public Shared Function mGetField(ByVal bTablica As TableName, ByVal strPole As String, Optional ByVal strWhere As String = "", Optional ByVal strOrderBy As String = "", Optional ByVal params() As Object = Nothing) As Object
        If bolWylaczProgram Then Return Nothing

        'UWAGA: Funkcja pobiera tylko pierwszy rekord! 
        'Var = mGetField(A_objects, "A_id", "", "A_objects.A_id DESC")
        Dim Command As SqlCeCommand = New SqlCeCommand("", connection)
        Dim DataReader As SqlCeDataReader = Nothing
        AddParams(Command, params)
        Try

            If strWhere.Length > 0 Then strWhere = " WHERE " & strWhere
            If strOrderBy.Length > 0 Then strOrderBy = " ORDER BY " & strOrderBy

            Command.CommandText = "SELECT " & Trim(strPole) & " FROM " & NazwaTablicy(bTablica) & strWhere & strOrderBy
            DataReader = Command.ExecuteReader()
            If DataReader.Read() Then
                If DataReader.GetValue(0) IsNot DBNull.Value Then ' potrzebne do przeskakiwania nulli
                    Return DataReader.GetValue(0)
                End If
            End If

        Catch ex As SqlCeException
            Debug.WriteLine("mGetField ex: " & ex.Message)
            mGetField = Nothing
            Exit Function
        Finally
            Command.Dispose()
            If Not (DataReader Is Nothing) Then DataReader.Dispose()
        End Try

        Return Nothing 'Jeśli nie udało się nic złapać

    End Function

    ''' <summary>
    ''' Unlike mGetRecordsBySQL, it sizes the array from a mCount call first and stores each value
    ''' as a String, with empty text replaced by a single space.
    ''' </summary>
    Public Shared Function mGetRecords(ByVal bTablica As TableName, Optional ByVal strPole As String = "*", Optional ByVal strWhere As String = "", Optional ByVal strOrderBy As String = "") As Array
        'mGetRecords - funkcja pobiera żądane rekordy z bazy.
        'strPole -> żądane oddzielone przecinkami (lub pole * przyjmuje domyślnie - wszystkie) Var = mGetRecords(A_objects, "", "")
        'strWhere -> filtr do kwerendy (może być domyślny "")
        'strOrderBy -> pole do sortowania (nazwa pola może być domyślna "" lub podana z nazwą kierunku: "A_name DES"

        'Zwraca: var(w)(2)
        'var(2)(2);

        If bolWylaczProgram Then Return Nothing
        Dim Collec() As Collection = Nothing, Record As String = "", _
               intCountColumns As Integer = 0, intCountRecords As Integer = 0, intCountAllRecords As Integer = 0, _
               Command As SqlCeCommand = New SqlCeCommand("", connection)
        Dim DataReader As SqlCeDataReader = Nothing
        Try
            If Len(strWhere) > 0 Then strWhere = " WHERE " & strWhere
            If Len(strOrderBy) > 0 Then strOrderBy = " ORDER BY " & strOrderBy

            'Najpierw pobierz ilość rekordów
            intCountAllRecords = mCount(bTablica, strWhere, Nothing)

            If intCountAllRecords > 0 Then
                ReDim Collec(intCountAllRecords - 1)
                Command.CommandText = "SELECT " & strPole & " FROM " & NazwaTablicy(bTablica) & strWhere & strOrderBy
                DataReader = Command.ExecuteReader()

                Do While DataReader.Read()
                    Collec(intCountRecords) = New Collection

                    intCountColumns = DataReader.FieldCount - 1
                    For i As Integer = 0 To intCountColumns

                        ' DBNull converts to empty text, so nulls are stored as a single space as
                        ' well.
                        If Len(DataReader.GetValue(i).ToString) > 0 Then
                            Record = DataReader.GetValue(i)
                        Else
                            Record = " "
                        End If
                        Collec(intCountRecords).Add(Record, DataReader.GetName(i).ToString, Nothing, Nothing)
                    Next
                    intCountRecords += 1

                Loop
            End If

        Catch ex As SqlCeException
            Debug.WriteLine("mGetRecords ex: " & ex.Message)
            mGetRecords = Nothing
            Exit Function
        Finally
            Command.Dispose()
            If Not (DataReader Is Nothing) Then DataReader.Dispose()
        End Try

        ' Returns Nothing rather than an empty array when the count is zero.
        If intCountAllRecords = 0 Then
            mGetRecords = Nothing
        Else
            mGetRecords = Collec
        End If
        Collec = Nothing
    End Function

End Class
