' Stand-in for System.Data.SqlServerCe (SQL Server Compact, the panel's database engine): the
' classes and members the program calls, handing on to SQLite through Mono.Data.Sqlite. It
' translates the SQL CE dialect the program sends (identity columns, getdate(), texts joined
' with +, a multi-column ALTER TABLE ADD, sp_rename, INFORMATION_SCHEMA.TABLES/COLUMNS) and
' stores date literals as 'yyyy-MM-dd HH:mm:ss', so that they sort and read back as Date.
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    ''' <summary>
    ''' A connection to one database file. Every use of the SQLite connection is serialised on
    ''' Lock, so commands may run from any thread.
    ''' </summary>
    Public Class SqlCeConnection
        Inherits System.ComponentModel.Component

        Private ReadOnly strPath As String
        Friend Inner As SqliteConnection
        Friend ReadOnly Lock As New Object

        Public Sub New(ByVal connectionString As String)
            strPath = FilePath(connectionString)
        End Sub

        ''' <summary>The file named after "Data Source=", with the panel's backslashes.</summary>
        Friend Shared Function FilePath(ByVal connectionString As String) As String
            Return connectionString.Substring(connectionString.IndexOf("=") + 1).Trim().Replace("\", "/")
        End Function

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Inner Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        ''' <summary>Opens an existing file only; a missing one is an error, as on the panel.</summary>
        Public Sub Open()
            SyncLock Lock
                If Inner IsNot Nothing Then Throw New InvalidOperationException("The connection is already open.")
                If Not File.Exists(strPath) Then Throw New SqlCeException("The database file cannot be found. [ Data Source = " & strPath & " ]")
                Inner = New SqliteConnection("Data Source=" & strPath)
                Inner.Open()
            End SyncLock
        End Sub

        Public Sub Close()
            SyncLock Lock
                If Inner IsNot Nothing Then Inner.Dispose()
                Inner = Nothing
            End SyncLock
        End Sub

        Public Function CreateCommand() As SqlCeCommand
            Return New SqlCeCommand("", Me)
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class SqlCeCommand
        Implements IDisposable

        Public Property CommandText As String
        Public Property CommandType As CommandType
        Public Property Connection As SqlCeConnection
        Public ReadOnly Property Parameters As New SqlCeParameterCollection

        Public Sub New(ByVal commandText As String, ByVal connection As SqlCeConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        ''' <summary>Rows changed by INSERT, UPDATE or DELETE; -1 for any other statement.</summary>
        Public Function ExecuteNonQuery() As Integer
            Dim intCount As Integer
            Run(False, intCount)
            Return intCount
        End Function

        ''' <summary>The rows are read at once, so several readers may be open on one connection.</summary>
        Public Function ExecuteReader() As SqlCeDataReader
            Return Run(True, 0)
        End Function

        Public Function ExecuteScalar() As Object
            Dim reader As SqlCeDataReader = ExecuteReader()
            If reader.Read() AndAlso reader.FieldCount > 0 Then Return reader.GetValue(0)
            Return Nothing
        End Function

        Private Function Run(ByVal bolReader As Boolean, ByRef intCount As Integer) As SqlCeDataReader
            If Connection Is Nothing Then Throw New InvalidOperationException("Connection property has not been initialized.")
            SyncLock Connection.Lock
                Dim cn As SqliteConnection = Connection.Inner
                If cn Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
                Dim statements As List(Of String) = Translate(CommandText)
                Dim result As SqlCeDataReader = Nothing
                ' The columns of a multi-column ALTER TABLE ADD are added together or not at all.
                If statements.Count > 1 Then
                    statements.Insert(0, "BEGIN")
                    statements.Add("COMMIT")
                End If
                Try
                    intCount = -1
                    For Each sql As String In statements
                        Using cmd As New SqliteCommand(sql, cn)
                            For Each p As KeyValuePair(Of String, Object) In Parameters.Values
                                cmd.Parameters.AddWithValue(p.Key, p.Value)
                            Next
                            If bolReader AndAlso statements.Count = 1 Then
                                Using rd As SqliteDataReader = cmd.ExecuteReader()
                                    result = New SqlCeDataReader(rd)
                                End Using
                            ElseIf Regex.IsMatch(sql, "^\s*(INSERT|UPDATE|DELETE)\s", RegexOptions.IgnoreCase) Then
                                intCount = cmd.ExecuteNonQuery()
                            Else
                                cmd.ExecuteNonQuery()
                            End If
                        End Using
                    Next
                Catch ex As Exception
                    If statements.Count > 1 Then
                        Try
                            Using cmd As New SqliteCommand("ROLLBACK", cn) : cmd.ExecuteNonQuery() : End Using
                        Catch
                        End Try
                    End If
                    Throw New SqlCeException(ex.Message, ex)
                End Try
                If bolReader AndAlso result Is Nothing Then result = New SqlCeDataReader(Nothing)
                Return result
            End SyncLock
        End Function

        ''' <summary>
        ''' The SQL CE text as one or more SQLite statements. Literals are left alone, except those
        ''' that hold a date as the program writes it ('yyyyMMdd HH:mm:ss' or CStr(Date)).
        ''' </summary>
        Private Shared Function Translate(ByVal sql As String) As List(Of String)
            Dim m As Match = Regex.Match(sql, "^\s*EXEC\s+sp_rename\s+'([^']*)'\s*,\s*'([^']*)'\s*$", RegexOptions.IgnoreCase)
            If m.Success Then Return New List(Of String) From {"ALTER TABLE " & m.Groups(1).Value & " RENAME TO " & m.Groups(2).Value}

            ' Even parts are SQL text, odd parts are the quoted literals between them.
            Dim parts() As String = Regex.Split(sql, "('(?:[^']|'')*')")
            For i As Integer = 0 To parts.Length - 1 Step 2
                Dim s As String = parts(i)
                s = Regex.Replace(s, "getdate\(\s*\)", "(datetime('now','localtime'))", RegexOptions.IgnoreCase)
                s = Regex.Replace(s, "\bint\s+primary\s+key\s+not\s+null\s+identity\b", "integer primary key autoincrement not null", RegexOptions.IgnoreCase)
                s = Regex.Replace(s, "INFORMATION_SCHEMA\.TABLES", "(SELECT name AS TABLE_NAME FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite%')", RegexOptions.IgnoreCase)
                s = Regex.Replace(s, "INFORMATION_SCHEMA\.COLUMNS", "(SELECT m.name AS TABLE_NAME, p.name AS COLUMN_NAME FROM sqlite_master m, pragma_table_info(m.name) p WHERE m.type='table')", RegexOptions.IgnoreCase)
                ' + next to a text literal joins texts.
                If i > 0 Then s = Regex.Replace(s, "^(\s*)\+", "$1||")
                If i < parts.Length - 1 Then s = Regex.Replace(s, "\+(\s*)$", "||$1")
                parts(i) = s
            Next
            For i As Integer = 1 To parts.Length - 1 Step 2
                Dim strText As String = parts(i).Substring(1, parts(i).Length - 2)
                Dim d As Date
                If Date.TryParseExact(strText, "yyyyMMdd HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, d) OrElse
                   Date.TryParseExact(strText, New String() {"G", "d", "T"}, CultureInfo.CurrentCulture, DateTimeStyles.NoCurrentDateDefault, d) Then
                    parts(i) = "'" & d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
                End If
            Next
            sql = String.Concat(parts)

            ' ALTER TABLE T ADD a ..., b ...: SQLite adds one column per statement.
            Dim result As New List(Of String)
            m = Regex.Match(sql, "^\s*ALTER\s+TABLE\s+(\S+)\s+ADD\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not m.Success Then
                result.Add(sql)
                Return result
            End If
            Dim intDepth As Integer, bolQuoted As Boolean, intStart As Integer
            Dim strColumns As String = m.Groups(2).Value
            For i As Integer = 0 To strColumns.Length
                Dim c As Char = If(i < strColumns.Length, strColumns(i), ","c)
                If c = "'"c Then bolQuoted = Not bolQuoted
                If c = "("c AndAlso Not bolQuoted Then intDepth += 1
                If c = ")"c AndAlso Not bolQuoted Then intDepth -= 1
                ' The end of the text ends the last column, even an unbalanced one (SQLite reports it).
                If (c = ","c AndAlso Not bolQuoted AndAlso intDepth = 0) OrElse i = strColumns.Length Then
                    If strColumns.Substring(intStart, i - intStart).Trim() <> "" Then
                        result.Add("ALTER TABLE " & m.Groups(1).Value & " ADD COLUMN " & strColumns.Substring(intStart, i - intStart).Trim())
                    End If
                    intStart = i + 1
                End If
            Next
            Return result
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>The values of the command's @names, bound to each SQLite statement it runs.</summary>
    Public Class SqlCeParameterCollection
        Friend ReadOnly Values As New List(Of KeyValuePair(Of String, Object))

        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Values.Add(New KeyValuePair(Of String, Object)(parameterName, value))
        End Sub
    End Class

    ''' <summary>
    ''' The rows of one query, read when the command ran. Whole numbers come back as Integer,
    ''' as from SQL CE's int columns, and datetime columns as Date.
    ''' </summary>
    Public Class SqlCeDataReader
        Implements IDisposable

        Private ReadOnly strNames() As String
        Private ReadOnly typTypes() As Type
        Private ReadOnly lstRows As New List(Of Object())
        Private intRow As Integer = -1

        Friend Sub New(ByVal rd As SqliteDataReader)
            Dim intCount As Integer = If(rd Is Nothing, 0, rd.FieldCount)
            ReDim strNames(intCount - 1)
            ReDim typTypes(intCount - 1)
            For i As Integer = 0 To intCount - 1
                strNames(i) = rd.GetName(i)
                typTypes(i) = rd.GetFieldType(i)
            Next
            Do While rd IsNot Nothing AndAlso rd.Read()
                Dim row(intCount - 1) As Object
                For i As Integer = 0 To intCount - 1
                    row(i) = rd.GetValue(i)
                    If TypeOf row(i) Is Long AndAlso CLng(row(i)) >= Integer.MinValue AndAlso CLng(row(i)) <= Integer.MaxValue Then row(i) = CInt(row(i))
                Next
                lstRows.Add(row)
            Loop
        End Sub

        Public Function Read() As Boolean
            intRow += 1
            Return intRow < lstRows.Count
        End Function

        Public ReadOnly Property FieldCount As Integer
            Get
                Return strNames.Length
            End Get
        End Property

        Public Function GetValue(ByVal i As Integer) As Object
            Return lstRows(intRow)(i)
        End Function

        Default Public ReadOnly Property Item(ByVal i As Integer) As Object
            Get
                Return GetValue(i)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Function GetName(ByVal i As Integer) As String
            Return strNames(i)
        End Function

        ''' <summary>An unknown column is an IndexOutOfRangeException, as the callers expect.</summary>
        Public Function GetOrdinal(ByVal name As String) As Integer
            For i As Integer = 0 To strNames.Length - 1
                If String.Equals(strNames(i), name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Throw New IndexOutOfRangeException(name)
        End Function

        Public Function GetFieldType(ByVal i As Integer) As Type
            Return typTypes(i)
        End Function

        Public Function IsDBNull(ByVal i As Integer) As Boolean
            Return GetValue(i) Is DBNull.Value
        End Function

        Public Function GetInt32(ByVal i As Integer) As Integer
            Return CInt(GetValue(i))
        End Function

        Public Function GetDateTime(ByVal i As Integer) As Date
            Return CDate(GetValue(i))
        End Function

        Public Sub Close()
            lstRows.Clear()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class SqlCeException
        Inherits Exception

        ''' <summary>One entry per error; the stand-in reports one.</summary>
        Public ReadOnly Property Errors As New List(Of String)

        Public Sub New(ByVal message As String, Optional ByVal inner As Exception = Nothing)
            MyBase.New(message, inner)
            Errors.Add(message)
        End Sub
    End Class

    Public Class SqlCeEngine
        Implements IDisposable

        Private ReadOnly strPath As String

        Public Sub New(ByVal connectionString As String)
            strPath = SqlCeConnection.FilePath(connectionString)
        End Sub

        ''' <summary>Creates the file as an empty database.</summary>
        Public Sub CreateDatabase()
            Using cn As New SqliteConnection("Data Source=" & strPath)
                cn.Open()
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
