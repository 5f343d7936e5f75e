Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports mPhoton_S

''' <summary>
''' The database as the program's start makes and opens it; each test starts the program's
''' database again on a copy of the one made once per test run.
''' </summary>
Public Class DataBaseTests
    Implements IDisposable

    ''' <summary>A second start: a fresh disk holding the made database and its mirror.</summary>
    Private Sub Reopen()
        NewDiskWithDatabase()
        NoDialog(AddressOf clsDataBase.InitBase)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        clsDataBase.Dispose()
    End Sub

    <Fact>
    Public Sub NewDatabaseHasEveryTableTheDefaultRowsAndAMirror()
        ' The copy takes the made database and its mirror.
        Reopen()
        Assert.Equal(55, clsDataBase.mCount(clsDataBase.TableName.Unit))
        Assert.Equal(24, clsDataBase.mCount(clsDataBase.TableName.Fuel))
        Assert.Equal(3, clsDataBase.mCount(clsDataBase.TableName.Person, "P_ACTIVE = 1"))
        Assert.Equal(8, clsDataBase.mCount(clsDataBase.TableName.IndexFile))
        Assert.True(clsDataBase.mCount(clsDataBase.TableName.Nation) > 200)
        Dim rec As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.TimeCycle, "*", "T_ID=1")
        Assert.Equal(#1/1/2008 8:00:00 AM#, rec("T_CYCLIC_M1_FULL_CYCLE_TIME_END"))
        Assert.True(clsDataBase.compareWithMirror())
    End Sub

    <Fact>
    Public Sub SecondStartReducesAndChecksWithoutError()
        Reopen()
        Assert.True(clsDataBase.mAddRecord(clsDataBase.TableName.Session, "S_DATE_CREATION, S_COUNT", "getdate(), 5") > 0)
        clsDataBase.Dispose()
        NoDialog(AddressOf clsDataBase.InitBase)
        Assert.Equal(1, clsDataBase.mCount(clsDataBase.TableName.Session))
        Assert.True(clsDataBase.compareWithMirror())
        ' A main file that is no database any more is replaced by its mirror at the next start.
        clsDataBase.Dispose()
        File.WriteAllText(Constans.strDB_FilePath, "not a database")
        NoDialog(AddressOf clsDataBase.InitBase)
        Assert.Equal(1, clsDataBase.mCount(clsDataBase.TableName.Session))
    End Sub

    <Fact>
    Public Sub StartWithLeftoverTablesStillMakesAMissingTable()
        ' More tables than the program has, as an older version may leave, and one of its own gone.
        Reopen()
        For i As Integer = 1 To 30
            Assert.True(clsDataBase.mExecuteQuery("CREATE TABLE Old_" & i & " (X int)"))
        Next
        Assert.True(clsDataBase.mExecuteQuery("DROP TABLE UserVariables"))
        clsDataBase.Dispose()
        NoDialog(AddressOf frmMain.StartBase)
        ' Made again, with its two default rows.
        Assert.Equal(2, clsDataBase.mCount(clsDataBase.TableName.UserVariables))
    End Sub

    <Fact>
    Public Sub LoadSettingsFillsTheGlobalsFromTheRows()
        Reopen()
        clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_TAVR, SET_PITOT_FACTOR, SET_DEMO_MODE, SET_MODBUS_PORT", "30, 1500, 1, 5020")
        clsDataBase.mSaveRecord(clsDataBase.TableName.TimeCycle, "T_ZEROING_TIME", "120", "T_ID = 1")
        LoadSettings()
        Assert.Equal(30, GlobalVariables.AVRtime)
        Assert.Equal(1.5, GlobalVariables.PitotFactor)
        Assert.True(GlobalVariables.DemoModeFromDB)
        Assert.Equal(5020, GlobalVariables.intTCPModbusPort)
        Assert.Equal(120, GlobalVariables.ZeroingTime)
        Assert.Equal(Constans.UnitSS.hPa, GlobalVariables.UnitPressAtm)
        Assert.Equal(CByte(3), GlobalVariables.O2Level)

        ' An operator's own row is made on first load, found through P_SETTINGS afterwards.
        LoadOperatorSettings(2)
        Dim intPS_ID As Integer = CInt(clsDataBase.mGetField(clsDataBase.TableName.Person, "P_SETTINGS", "P_ID = 2"))
        Assert.True(clsDataBase.mSaveRecord(clsDataBase.TableName.PersonSettings, "PS_O2_REL, PS_TEMP_UNIT", "11, 3", "PS_ID=" & intPS_ID))
        LoadOperatorSettings(2)
        Assert.Equal(CByte(11), GlobalVariables.O2Level)
        Assert.Equal(Constans.UnitSS.stF, GlobalVariables.UnitTemp)
    End Sub

    <Fact>
    Public Sub RecordIsAddedSavedReadAndDeleted()
        Reopen()
        Dim intID As Integer = clsDataBase.mAddRecord(clsDataBase.TableName.Person, "P_FIRST_NAME, P_LAST_NAME, P_TYPE", "'Ann', 'Lee', 1")
        Assert.True(intID > 3)
        Assert.True(clsDataBase.mSaveRecord(clsDataBase.TableName.Person, "P_LAST_LOG, P_LAST_NAME", "GETDATE(), 'Hara'", "P_ID=" & intID))
        Dim rec As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.Person, "*", "P_ID=" & intID)
        Assert.Equal("Hara", rec("P_LAST_NAME"))
        Assert.InRange(CDate(rec("P_LAST_LOG")), Date.Now.AddMinutes(-1), Date.Now.AddMinutes(1))
        Assert.True(clsDataBase.mDeleteRecords(clsDataBase.TableName.Person, "P_ID=" & intID))
        Assert.Null(clsDataBase.mGetRecord(clsDataBase.TableName.Person, "*", "P_ID=" & intID))
        Assert.True(clsDataBase.compareWithMirror())
    End Sub

    <Fact>
    Public Sub BadQueriesGiveTheCallersFailureValues()
        Reopen()
        Assert.Null(clsDataBase.mGetRecord(clsDataBase.TableName.Fuel, "F_NO_SUCH_COLUMN"))
        Assert.Equal(-1, clsDataBase.mCount(clsDataBase.TableName.Fuel, "F_ID = = 1"))
        Assert.False(clsDataBase.mExecuteQuery("DELETE FROM NoSuchTable"))
        Assert.Equal(0, clsDataBase.mAddRecord(clsDataBase.TableName.Fuel, "F_NO_SUCH_COLUMN", "1"))
        Assert.Null(clsDataBase.mGetFieldBySQL("SELECT F_NAME FROM Fuel", "F_NO_SUCH_COLUMN"))
    End Sub
End Class
