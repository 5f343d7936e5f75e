Partial Class clsGraph

  ''' <summary>
  ''' Loads the result rows of cycle intSessCycle of session intSessionID (set by loadSession) into
  ''' a new pBuffers_tmp: one block for each value the first row holds (32767 = none), in the unit
  ''' and decimals the session stored (S_UNIT_n, S_DP_n), and the derived blocks computed with the
  ''' session's O2 reference, NO share and fuel. Then the result screens show it in the archive
  ''' colours; the left button goes back to live (frmMain.ServeLeftButton).
  ''' </summary>
  Private Shared Sub loadSession_th()
    Dim blocks(119) As measurementBlock
    Dim buf As clsBuffers = Nothing
    Dim drResults As SqlServerCe.SqlCeDataReader = Nothing
    Dim bolLoaded As Boolean
    Try
      Dim session As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.Session, "*", "S_ID = @id", "", New Object() {"@id", intSessionID})
      Dim fuel As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.Fuel, "*", "F_ID = @id", "", New Object() {"@id", session("S_FUEL")})
      Dim strWhere As String = "R_SESSION_1 = @id AND R_CYCLE_NUMBER = @cycle"
      Dim params() As Object = {"@id", intSessionID, "@cycle", intSessCycle}
      Dim count As Integer = clsDataBase.mCount(clsDataBase.TableName.Result, strWhere, Nothing, params)
      frmProgress.Invoke(New Dlg_IntArg(AddressOf setMax), count)

      buf = New clsBuffers(Math.Max(count, 1), blocks)
      If Not fuel Is Nothing Then buf.SetParameters(session("S_O2REL"), fuel("F_CO2_MAX"), session("S_NO_IN_NOX"), fuel("F_ALPHA"), fuel("F_A1"), fuel("F_B"))

      drResults = clsDataBase.mGetDataRecord(clsDataBase.TableName.Result, "*", strWhere, "R_ID", params)
      Dim bolFirst As Boolean = True
      Do While Not drResults Is Nothing AndAlso drResults.Read()
        For Each i As Integer In Enumerable.Range(0, 24).Concat({115})
          Dim value As Integer = CInt(drResults.Item("R_" & i.ToString & "_VALUE"))
          If bolFirst And value <> 32767 Then
            blocks(i) = New measurementBlock(i, i, session("S_UNIT_" & i.ToString), session("S_DP_" & i.ToString), 255)
            buf.CreateBuffer(i)
          End If
          buf.AddValueToBuffer(i, value)
        Next
        bolFirst = False
        frmProgress.Invoke(New Dlg_NoArgs(AddressOf addProgress))
      Loop

      modCalculations.InitDependsBlocks(buf)
      buf.initDependsBuffers()
      buf.refreshDependsBuffers()
      buf.updateDependAVR()
      bolLoaded = True
    Catch ex As Exception
      Debug.WriteLine("loadSession_th ex: " & ex.Message)
    Finally
      If Not drResults Is Nothing Then drResults.Dispose()
    End Try

    frmProgress.Invoke(New Dlg_NoArgs(Sub()
                                        closeProgress()
                                        bolCycleLoading = False
                                        If Not bolLoaded Then Exit Sub
                                        If Not pBuffers_tmp Is Nothing AndAlso Not pBuffers_tmp Is pBuffers Then pBuffers_tmp.Dispose()
                                        pBuffers_tmp = buf
                                        pMeasureBlocks_tmp = blocks
                                        NaviBar.SelectLeftButton(LeftBtn.ExitOffline)
                                        bolArchiveSession = True
                                        graph1_.Reset() : graph2_.Reset() : graph3_.Reset() : graph4_.Reset()
                                        mGraph.graph_.Reset()
                                        bigGraph.graph_.Reset()
                                        MainForm.setDisplayScheme(Colors_Scheme.RESULTS_ARCHIVE)
                                        MainForm.setDisplays()
                                      End Sub))
  End Sub

End Class
