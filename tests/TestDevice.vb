Imports System.IO
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh device disk for a test: a temporary folder stands for "\Hard Disk\", and every path of
''' Constans is rebuilt from it as the program's clsResources.InitFolders does.
''' </summary>
Public Module TestDevice
    Public Function NewDisk() As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "mphoton-" & Guid.NewGuid().ToString("N")) & "/"
        Directory.CreateDirectory(root & "Tools")
        mPhoton_S.Constans.strHardDisk = root
        mPhoton_S.clsResources.InitFolders()
        ' InitFolders leaves these three on the panel's root; they follow the test's disk.
        mPhoton_S.Constans.strDBmirror_FilePath = mPhoton_S.Constans.strDB_Path & "BaseMirror.sdf"
        mPhoton_S.Constans.strDBAutoBackup_FilePath = mPhoton_S.Constans.strBackup_Path & "mPhotonBase2_bkp_Auto.sdf"
        mPhoton_S.Constans.strFailurelogPath = mPhoton_S.Constans.strPhoton_Path & "FailureLog.txt"
        Return root
    End Function
End Module
