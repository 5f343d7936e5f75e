Imports System.IO

''' <summary>
''' Maintenance: the database backups the data-recovery level makes and lists, and switching the
''' device off at the end of the shutdown.
''' </summary>
Partial Public Module modMain

    ''' <summary>
    ''' Copies the database to backup\mPhotonBase2_bkp&lt;yyyyMMddHHmmss&gt;.sdf, whose number the
    ''' data-recovery bar 113 reads as the newest backup and frmRestore lists. With bolAutomatic the
    ''' copy is made only when the newest such backup is older than Settings.SET_DB_AUTO_BACKUP
    ''' weeks (0: never). True when a backup was made.
    ''' </summary>
    Public Function AutomaticDataBaseBackup(ByVal bolAutomatic As Boolean) As Boolean
        If bolAutomatic Then
            Dim intWeeks As Integer = CInt(clsDataBase.mGetField(TableName.Settings, "SET_DB_AUTO_BACKUP", "SET_ID=1", ""))
            If intWeeks = 0 Then Return False
            Dim strDue As String = "mPhotonBase2_bkp" & Date.Now.AddDays(-7 * intWeeks).ToString("yyyyMMddHHmmss") & ".sdf"
            If Directory.Exists(Constans.strBackup_Path) Then
                For Each strFile As String In Directory.GetFiles(Constans.strBackup_Path, "mPhotonBase2_bkp*.sdf")
                    If Path.GetFileName(strFile) Like "mPhotonBase2_bkp##############.sdf" AndAlso Path.GetFileName(strFile) > strDue Then Return False
                Next
            End If
        End If
        Dim strBackup As String = Constans.strBackup_Path & "mPhotonBase2_bkp" & Date.Now.ToString("yyyyMMddHHmmss") & ".sdf"
        clsDataBase.mBackupDatabase(strBackup)
        Return File.Exists(strBackup)
    End Function

    ''' <summary>
    ''' Asks the PC104 controller to cut the device's power 5 s on, which leaves the shutdown
    ''' time to close the serial line, and not to switch it on again (0).
    ''' </summary>
    Public Sub WylaczUrzadzenie()
        pCom.PC104_SwitchOff(5, 0)
    End Sub
End Module
