' Copies the newest session of a previously installed database into the current one, together with
' that session's results, analyzer rows (AnaInResults), the AO settings, and an index entry for
' the old file. ImportDataFromOldDB drives the work. It opens a second connection to the old file
' and lets GetSameFields start the Session INSERT from matching columns. It finishes that
' statement with DP and UNIT columns taken from the first result row, then turns every result row
' into new INSERT statements. SQL text is built by hand in a string array, with column and value
' lists grown in step and their trailing separators trimmed before execution. CheckRecordExists is
' a separate helper that adds a default row when a lookup returns nothing.
#Region " Imports "

Imports System.Data.Common
Imports System.Data.SqlServerCe

Imports mPhoton_S.GlobalVariables
Imports mPhoton_S.Constans

#End Region

Partial Friend Class clsDataBase

#Region " Enums "


#End Region

#Region " defaultWindow "

#Region " Variables "

   '' baza opisujaca tabele aplikacji w bazie

   'ścieżka do pliku z bazy zainstalowanej poprzednio

#End Region


#End Region

   'sprawdza czy dana tabela posiada dany wp, jesli nie to go tworzy
   Private Shared Sub CheckRecordExists(ByVal bTable As TableName, ByVal strTestCondition As String, ByVal strDefFields As String, ByVal strDefValues As String)
      Dim Ans As Microsoft.VisualBasic.Collection = Nothing
      ' A Nothing result from mGetRecord is taken as "no matching row"; any other collection
      ' leaves the table untouched.
      Ans = mGetRecord(bTable, "*", strTestCondition, "")
      '****************************************************
      If (Ans Is Nothing) Then
         'Wpisu nie ma trzeba dodac!
         mAddRecord2(bTable, strDefFields, strDefValues)
      End If
   End Sub

   'domyślnie jeśli się nie uda zwraca false
   Private Shared Function GetSameFields(ByVal mRecord As SqlCeDataReader, ByVal table As TableName, ByRef strSQL() As String, ByVal start As Integer, Optional EndFieldsList As Boolean = True) As Boolean
      Dim ordinal As Integer
      Dim fieldName As String
      Dim przedrostek As String
      Dim ret As Boolean = False


      ' strSQL(start) is cleared even when no row is read, so a False return leaves it empty while
      ' start+1 and start+2 keep their old contents.
      strSQL(start) = ""

      ' Only one row is consumed, and the reader stays on it, so ImportDataFromOldDB can still
      ' read S_ID from the same row afterwards.
      If mRecord.Read Then
         przedrostek = baza(table).przedrostek
         '
         strSQL(start) = "INSERT INTO Session "
         strSQL(start + 1) = "("
         ' The value list always ends with an open quote ready for the next value; each appended
         ' value closes it and opens the next one with ','.
         strSQL(start + 2) = "VALUES ('"

         '
         For j = 2 To baza(table).pole.Length - 1
            'sprawdz czy zródlowy rekord ma takie samo pole jak wynikowa tabela
            'przyjmuj ze na drugiej pozycji jest zawsze wlasciwe pole
            fieldName = baza(table).pole(j).nazwa
            ' Entries with an empty name are skipped, and the loop starts at index 2, so the first
            ' two field entries are never copied.
            If fieldName = "" Then Continue For
            'nie może być tu błędu 
            Try
               ' GetOrdinal throws IndexOutOfRangeException for a column the reader lacks; that
               ' becomes -1, so the field is skipped and both lists stay aligned.
               ordinal = mRecord.GetOrdinal(przedrostek & "_" & fieldName)
            Catch ex As System.IndexOutOfRangeException
               ordinal = -1
            End Try

            If ordinal >= 0 Then
               ' GetName gives the source column's own name, which is used unchanged as the target
               ' column.
               strSQL(start + 1) &= mRecord.GetName(ordinal) & ","
               If mRecord.GetFieldType(ordinal).Name = "Boolean" Then
                  ' Booleans go unquoted: the pending open quote is removed, the value is written
                  ' as an integer, and a new quote is opened. For VALUES ('x',' a True field gives
                  ' VALUES ('x',-1,' because CInt(True) is -1 in VB.
                  strSQL(start + 2) = strSQL(start + 2).Remove(strSQL(start + 2).Length - 1, 1)
                  strSQL(start + 2) &= CInt(mRecord.GetValue(ordinal)) & ",'"
               Else
                  ' Appending "" turns the value into a string before single quotes are doubled
                  ' for the SQL literal; all non-Boolean values are sent quoted.
                  strSQL(start + 2) &= (mRecord.GetValue(ordinal) & "").Replace("'", "''") & "','"
               End If
            End If
         Next 'po polach danej opcji

         ' With EndFieldsList False both lists stay open, so the caller can append more columns
         ' and close the lists itself.
         If EndFieldsList Then
            strSQL(start + 1) = strSQL(start + 1).Remove(strSQL(start + 1).Length - 1, 1) & ")"
            ' Two characters are cut because the list ends with ',' plus an unused open quote:
            ' VALUES ('a','b',' becomes VALUES ('a','b').
            strSQL(start + 2) = strSQL(start + 2).Remove(strSQL(start + 2).Length - 2, 2) & ")"
         End If

         'kod bedzie sie wykonywal dla kazdej znalezionej opcji!!
         ret = True
      End If

      ' True means only that a row was read, not that any column matched.
      Return ret
   End Function

   ''' <summary>
   ''' Zaimportuj sesję z bazy o poprzedniej wersji 
   ''' dla bazy 0.0.8.0-0.0.8.9 i konwersja analizatora
   ''' </summary>
   ''' <remarks></remarks>
   Private Shared Sub ImportDataFromOldDB()
      ' Slots 0-2 hold the Session statement and are later reused for the settings copy, 3-5 hold
      ' each Result insert, and 6-8 hold each analyzer insert; each triple is statement head,
      ' column list, value list.
      Dim strSQL(54) As String

      ' cmd runs against the current database; SourceCommand reads the old file through
      ' connectionMirror.
      Dim cmd As New SqlCeCommand("", connection)
      Dim SourceCommand As SqlCeCommand = Nothing
      Dim mRecord As SqlCeDataReader = Nothing
      Dim mSesion_id As Integer
      Dim CreateAnalyzer As Boolean
      Dim First As Boolean
      Dim Ord As Integer
      Dim fName As String

      Dim result_count As Integer
      Dim ProgWin As mDecisionWindow = Nothing

      Try

         connectionMirror = New SqlCeConnection("Data Source=" & strPrevVersion_path)
         connectionMirror.Open()
         SourceCommand = New SqlCeCommand("", connectionMirror)
         connection.Open()

         'pobieram najnowszą sesje z bazy 
         SourceCommand.CommandText = "SELECT * FROM Session ORDER BY S_DATE_CREATION DESC"
         ' The newest-first order makes the single row that GetSameFields reads the latest
         ' session.
         mRecord = SourceCommand.ExecuteReader
         ' If the old file has no session, the result import is skipped, but the settings copy and
         ' the index entry below still run.
         If GetSameFields(mRecord, TableName.Session, strSQL, 0, False) Then
            mSesion_id = mRecord.GetValue(mRecord.GetOrdinal("S_ID"))
            mRecord.Dispose()


            SourceCommand.CommandText = "SELECT AI_ID FROM AnaInSettings WHERE AI_SID=" & mSesion_id.ToString
            mRecord = SourceCommand.ExecuteReader()
            ' An AnaInSettings row for this session decides whether every imported result also
            ' gets an AnaInResults row.
            If mRecord.Read Then 'jeśli na poprzedniej bazie 
               CreateAnalyzer = True
            End If


            'rozpoczynam zliczanie wyników !!! jeśli wyników jest dużo to trzeba utworzyć jakis screen z ladowaniem danych
            mRecord.Dispose()
            SourceCommand.CommandText = "SELECT COUNT(R_ID) FROM Result WHERE R_SESSION_1=" & mSesion_id
            mRecord = SourceCommand.ExecuteReader()
            If mRecord.Read Then
               result_count = mRecord.GetInt32(0)
            End If

            'okno z paskienm postepu
            ProgWin = New mDecisionWindow(cDecisionWindow.PROGRESS, cDecisionIco.SANDGLASS, arrLang("update_006"), arrLang("clsDB_002"), True, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            ' For example, 50 results give a maximum of 51, and the value ends at 50, one step per
            ' row read.
            ProgWin.ProgressMin = 0 : ProgWin.ProgressMax = result_count + 1 : ProgWin.ProgressValue = 0
            ProgWin.BringToFront() : ProgWin.TopMost = True
            ProgWin.Show()
            ProgWin.Refresh()

            mRecord.Dispose()
            SourceCommand.CommandText = "SELECT * FROM Result WHERE R_SESSION_1=" & mSesion_id
            mRecord = SourceCommand.ExecuteReader()

            First = True
            While mRecord.Read
               ProgWin.ProgressValue += 1

               ' The Session INSERT is completed and executed only with the first result row,
               ' because its DP and UNIT columns come from the Result table. A session with no
               ' result rows therefore writes no Session row.
               If First Then
                  ' Source columns use the block name from NazwaWgBloku, while target columns use
                  ' the block number. Blocks 0-23 and 115 are copied.
                  For i = 0 To 23
                     fName = "R_" & NazwaWgBloku(CByte(i)) & "_DP"
                     Try
                        Ord = mRecord.GetOrdinal(fName)
                        strSQL(1) &= "S_DP_" & i & ","
                        strSQL(2) &= mRecord.GetValue(Ord) & "','"
                     Catch ex As System.IndexOutOfRangeException
                        Ord = -1
                     End Try
                     fName = "R_" & NazwaWgBloku(CByte(i)) & "_UNIT"
                     Try
                        Ord = mRecord.GetOrdinal(fName)
                        strSQL(1) &= "S_UNIT_" & i & ","
                        strSQL(2) &= mRecord.GetValue(Ord) & "','"
                     Catch ex As System.IndexOutOfRangeException
                        Ord = -1
                     End Try
                  Next
                  'typ pomiaru
                  fName = "R_" & NazwaWgBloku(115) & "_DP"
                  Try
                     Ord = mRecord.GetOrdinal(fName)
                     strSQL(1) &= "S_DP_" & 115 & ","
                     strSQL(2) &= mRecord.GetValue(Ord) & "','"
                  Catch ex As System.IndexOutOfRangeException
                     Ord = -1
                  End Try
                  fName = "R_" & NazwaWgBloku(115) & "_UNIT"
                  Try
                     Ord = mRecord.GetOrdinal(fName)
                     strSQL(1) &= "S_UNIT_" & 115 & ","
                     strSQL(2) &= mRecord.GetValue(Ord) & "','"
                  Catch ex As System.IndexOutOfRangeException
                     Ord = -1
                  End Try

                  ' The lists are closed the same way as in GetSameFields: the last comma is
                  ' dropped, and the trailing ',' plus the open quote are replaced by ")".
                  strSQL(1) = strSQL(1).Remove(strSQL(1).Length - 1, 1) & ")"
                  strSQL(2) = strSQL(2).Remove(strSQL(2).Length - 2, 2) & ")"
                  strSQL(0) &= strSQL(1) & strSQL(2)

                  cmd.CommandText = strSQL(0)
                  cmd.ExecuteNonQuery()
                  First = False
               End If

               If CreateAnalyzer Then
                  strSQL(6) = "INSERT INTO AnaInResults "
                  strSQL(7) = "("
                  strSQL(8) = " VALUES("

                  'indeks
                  Try
                     Ord = mRecord.GetOrdinal("R_ID")
                     strSQL(7) &= "AIR_RES_ID,"
                     ' The id goes unquoted and is followed by ",'" to open the quote for the
                     ' first value.
                     strSQL(8) &= mRecord.GetValue(Ord) & ",'"
                  Catch ex As System.IndexOutOfRangeException
                     Ord = -1
                  End Try

                  'wartości
                  For k = 0 To 7
                     ' Value blocks 99 to 106 map to AIR_0_VALUE through AIR_7_VALUE.
                     fName = "R_" & NazwaWgBloku(CByte(99 + k)) & "_VALUE"
                     Try
                        Ord = mRecord.GetOrdinal(fName)
                        strSQL(7) &= "AIR_" & k & "_VALUE,"
                        strSQL(8) &= mRecord.GetValue(Ord) & "','"
                        ' A missing value column is skipped; CreateAnalyzer stays set, so later
                        ' results still get an analyzer row.
                        CreateAnalyzer = True 'czy byly jakiekolwiek wyniki
                     Catch ex As System.IndexOutOfRangeException
                        Ord = -1
                     End Try
                  Next

                  strSQL(7) = strSQL(7).Remove(strSQL(7).Length - 1, 1) & ")"
                  strSQL(8) = strSQL(8).Remove(strSQL(8).Length - 2, 2) & ")"
                  strSQL(6) &= strSQL(7) & strSQL(8)

                  cmd.CommandText = strSQL(6)
                  cmd.ExecuteNonQuery()
               End If

               strSQL(3) = "INSERT INTO Result "
               strSQL(4) = "(R_SESSION_1,"
               ' R_SESSION_1 is written as 1 in the new database, whatever the old session id was.
               strSQL(5) = " VALUES(1,'"

               'numer cyklu
               Try
                  Ord = mRecord.GetOrdinal("R_CYCLE_NUMBER")
                  strSQL(4) &= "R_CYCLE_NUMBER,"
                  strSQL(5) &= mRecord.GetValue(Ord) & "','"
               Catch ex As System.IndexOutOfRangeException
                  Ord = -1
               End Try


               ' The same block range as the Session DP/UNIT columns: 0-23, then 115.
               For j = 0 To 23
                  fName = "R_" & NazwaWgBloku(CByte(j)) & "_VALUE"
                  Try
                     Ord = mRecord.GetOrdinal(fName)
                     strSQL(4) &= "R_" & j.ToString & "_VALUE,"
                     strSQL(5) &= mRecord.GetValue(Ord) & "','"
                  Catch ex As System.IndexOutOfRangeException
                     Ord = -1
                  End Try
               Next
               'typ pomiaru
               fName = "R_" & NazwaWgBloku(115) & "_VALUE"
               Try
                  Ord = mRecord.GetOrdinal(fName)
                  strSQL(4) &= "R_" & 115.ToString & "_VALUE,"
                  strSQL(5) &= mRecord.GetValue(Ord) & "','"
               Catch ex As System.IndexOutOfRangeException
                  Ord = -1
               End Try

               strSQL(4) = strSQL(4).Remove(strSQL(4).Length - 1, 1) & ")"
               strSQL(5) = strSQL(5).Remove(strSQL(5).Length - 2, 2) & ")"
               strSQL(3) &= strSQL(4) & strSQL(5)

               cmd.CommandText = strSQL(3)
               cmd.ExecuteNonQuery()
            End While

            ' Setting ProgWin to Nothing stops the Finally block from closing the window a second
            ' time.
            ProgWin.Close() : ProgWin.Dispose() : ProgWin = Nothing
         End If

         ' The slots are reset for the settings copy: 0 for the Settings select list, 1 for the AO
         ' column list, 2 for the values.
         strSQL(0) = "" : strSQL(1) = "(" : strSQL(2) = " VALUES("

         'ustawienia (jest jeden rekord) tylko parametry AO
         For i = 0 To 15
            ' Sixteen blocks (40-55) with six columns each give 96 columns, and the two lists are
            ' built in the same order.
            strSQL(0) &= "SET_" & NazwaWgBloku(CByte(40 + i)) & "_SOURCE,"
            strSQL(1) &= "AO_" & (40 + i).ToString & "_SOURCE,"
            strSQL(0) &= "SET_" & NazwaWgBloku(CByte(40 + i)) & "_MINRANGE,"
            strSQL(1) &= "AO_" & (40 + i).ToString & "_MINRANGE,"
            strSQL(0) &= "SET_" & NazwaWgBloku(CByte(40 + i)) & "_MAXRANGE,"
            strSQL(1) &= "AO_" & (40 + i).ToString & "_MAXRANGE,"
            strSQL(0) &= "SET_" & NazwaWgBloku(CByte(40 + i)) & "_RANGE_TYPE,"
            strSQL(1) &= "AO_" & (40 + i).ToString & "_RANGE_TYPE,"
            strSQL(0) &= "SET_" & NazwaWgBloku(CByte(40 + i)) & "_WHEN_ERROR,"
            strSQL(1) &= "AO_" & (40 + i).ToString & "_WHEN_ERROR,"
            strSQL(0) &= "SET_" & NazwaWgBloku(CByte(40 + i)) & "_WHEN_VENTILATION,"
            strSQL(1) &= "AO_" & (40 + i).ToString & "_WHEN_VENTILATION,"
         Next
         ' The trailing comma of each list is replaced, by a space in the select list and by ") "
         ' in the column list.
         strSQL(0) = strSQL(0).Substring(0, strSQL(0).Length - 1) & " "
         strSQL(1) = strSQL(1).Substring(0, strSQL(1).Length - 1) & ") "

         ' cmd reads Settings from the current database, not from the old file.
         cmd.CommandText = "SELECT " & strSQL(0) & " FROM Settings"
         mRecord = cmd.ExecuteReader()
         If mRecord.Read Then
            For i = 0 To mRecord.FieldCount - 1
               ' Values are joined unquoted in reader order, which follows the SELECT list and so
               ' lines up with the AO column list.
               strSQL(2) &= mRecord.GetValue(i) & ","
            Next
            strSQL(2) = strSQL(2).Substring(0, strSQL(2).Length - 1) & ") "
            cmd.CommandText = "INSERT INTO AnaOutSettings " & strSQL(1) & strSQL(2)
            cmd.ExecuteNonQuery()
         End If

         ' The name is the old path with the backup folder part removed; I_TYPE is 3.
         cmd.CommandText = "INSERT INTO " & NazwaTablicy(TableName.IndexFile) & "(I_NAME,I_PATCH,I_TYPE,I_INFO)VALUES('" & strPrevVersion_path.Replace(strBackup_Path, "") & "','" & strPrevVersion_path & "'," & CByte(3) & ",'Created afted update to new version.')"
         cmd.ExecuteNonQuery()
      Catch ex As Exception
         ' Any failure only writes to the debug output; rows already inserted before it are not
         ' removed here.
         Debug.WriteLine("ImportDataFromOldDB: " & ex.Message)
      Finally
         ' Finally disposes the reader, the progress window, the old-file connection and its
         ' command; connection is not closed here.
         If Not mRecord Is Nothing Then mRecord.Dispose()
         If Not ProgWin Is Nothing Then ProgWin.Close() : ProgWin.Dispose()
         If Not connectionMirror Is Nothing Then connectionMirror.Dispose()
         If Not SourceCommand Is Nothing Then SourceCommand.Dispose()
      End Try
   End Sub

End Class
