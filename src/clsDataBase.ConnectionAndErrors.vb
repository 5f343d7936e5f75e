' Manages the class's SQL Server Compact connections and seeds a fixed set of rows into the
' MODBUSRegisters table. OpenBase and CloseBase act on a given connection or, when none is passed,
' on the shared connection field, opening only a closed one and closing only an open one. The
' seeding routine builds its INSERT statements in an array, opens the connection and runs them one
' by one through a single reused command. Dispose closes and then disposes both the shared and
' mirror connections, and two helpers report exceptions to the debug output and message boxes.
Imports System.ComponentModel
Imports System.Data.SqlServerCe

Partial Friend Class clsDataBase
#Region "Funkcje pomocnicze"
    Private Shared Sub subUzupelnijMODBUSRegisters(Optional ByVal dbConnection As SqlCeConnection = Nothing)
        Dim cmdSelect As SqlCeCommand
        ' The array holds up to 55 statements; only the first iLiczba entries are filled and run.
        Dim polecenia(54) As String

        Dim iLiczba As Integer
        If dbConnection Is Nothing Then dbConnection = connection
        cmdSelect = New SqlCeCommand("", dbConnection)
        ' iLiczba counts the filled entries, so after the six inserts it is 6 and the loop below
        ' runs indices 0 through 5.
        iLiczba = 0
        polecenia(iLiczba) = "INSERT INTO MODBUSRegisters (REG_Register_NO, REG_VAR_NAME_HI, REG_VAR_NAME_LO, REG_VAR_TYPE, REG_PROC_NAME)VALUES( '40000', 'ActiveFuelIDHi', 'ActiveFuelIDLo', 1, '')"
        iLiczba += 1
        polecenia(iLiczba) = "INSERT INTO MODBUSRegisters (REG_Register_NO, REG_VAR_NAME_HI, REG_VAR_NAME_LO, REG_VAR_TYPE, REG_PROC_NAME)VALUES( '40001', 'ActiveFuelIDHi', 'ActiveFuelIDLo', 1, '')"
        iLiczba += 1
        polecenia(iLiczba) = "INSERT INTO MODBUSRegisters (REG_Register_NO, REG_VAR_NAME_HI, REG_VAR_NAME_LO, REG_VAR_TYPE, REG_PROC_NAME)VALUES( '40002', 'ActiveFuelIDHi', 'ActiveFuelIDLo', 1, '')"
        iLiczba += 1
        polecenia(iLiczba) = "INSERT INTO MODBUSRegisters (REG_Register_NO, REG_VAR_NAME_HI, REG_VAR_NAME_LO, REG_VAR_TYPE, REG_PROC_NAME)VALUES( '40003', 'ActiveFuelIDHi', 'ActiveFuelIDLo', 2, '')"
        iLiczba += 1
        polecenia(iLiczba) = "INSERT INTO MODBUSRegisters (REG_Register_NO, REG_VAR_NAME_HI, REG_VAR_NAME_LO, REG_VAR_TYPE, REG_PROC_NAME)VALUES( '40005', 'ActiveFuelIDHi', 'ActiveFuelIDLo', 3, '')"
        iLiczba += 1
        polecenia(iLiczba) = "INSERT INTO MODBUSRegisters (REG_Register_NO, REG_VAR_NAME_HI, REG_VAR_NAME_LO, REG_VAR_TYPE, REG_PROC_NAME)VALUES( '40008', 'ActiveFuelIDHi', 'ActiveFuelIDLo', 4, 'PrzykladNazwaProcedury')"
        iLiczba += 1
        ' Opens the given connection, or the shared one when none is given, which is still open on
        ' return, so a later CloseBase call is needed to release it.
        Try
        OpenBase(dbConnection)
        For i As Integer = 0 To iLiczba - 1
            cmdSelect.CommandText = polecenia(i)
            cmdSelect.CommandType = CommandType.Text
            ' A failing statement throws out of the loop, so the later inserts are not run, though
            ' Finally still disposes the command.
            cmdSelect.ExecuteNonQuery()
        Next
        Finally
            cmdSelect.Dispose()
        End Try
    End Sub

    Private Shared Sub OpenBase(Optional ByVal dbConnection As SqlCeConnection = Nothing)
        If dbConnection Is Nothing Then
            ' Only a Closed connection is opened, so calling this on an already open connection
            ' does nothing.
            If connection.State = ConnectionState.Closed Then
                connection.Open()
            End If
        Else
            If dbConnection.State = ConnectionState.Closed Then
                dbConnection.Open()
            End If
        End If
    End Sub
    Public Shared Sub CloseBase(Optional ByVal dbConnection As SqlCeConnection = Nothing)
        If dbConnection Is Nothing Then
            If connection.State = ConnectionState.Open Then
                connection.Close()
            End If
        Else
            If dbConnection.State = ConnectionState.Open Then
                dbConnection.Close()
            End If
        End If
    End Sub
    Public Shared Sub Dispose()
        CloseBase()
        ' If connectionMirror is Nothing, CloseBase falls back to the shared connection, which was
        ' just closed, so this call then has no effect.
        CloseBase(connectionMirror)
        If connection IsNot Nothing Then
            ' Each connection is closed before it is disposed; the fields are not cleared and
            ' still refer to the disposed objects afterwards.
            CType(connection, Component).Dispose()
        End If

        If connectionMirror IsNot Nothing Then
            CType(connectionMirror, Component).Dispose()
        End If

    End Sub
#End Region

#Region "Debuggnig"
    Private Shared Sub DisplaySqlErrors(ByVal exception As SqlCeException)
        Debug.WriteLine("DisplaySqlErrors ex: " & exception.Message)
        For i As Integer = 0 To exception.Errors.Count - 1
            ' Each entry in the exception's Errors collection goes to the debug output and to its
            ' own message box, so several errors mean several dialogs in a row.
            Debug.WriteLine("Index #" & i.ToString() & "Error: " & exception.Errors(i).ToString() & Chr(13) & Chr(10))
            MsgBox("Index # " & i.ToString & ": Errors: " & exception.Errors(i).ToString & Chr(13) & Chr(10))
        Next
    End Sub
    Private Shared Sub DisplayErrors(ByVal exception As Exception)
        ' Only the message text is reported, not the stack trace or any inner exception.
        Debug.WriteLine("Errors: " & exception.Message.ToString & Chr(13) & Chr(10))
        MsgBox("Errors: " & exception.Message.ToString & Chr(13) & Chr(10))
    End Sub
#End Region

End Class
