' Copies and deletes files whose paths are stored in the index-file table under I_PATCH and keyed
' by I_ID, and starts the cyclic work mode. CopyFileThread passes its arguments to
' CopyFileNoParams through the shared CopyFile_ fields. It shows a progress object on the main
' menu that is given CopyFileNoParams as its work, then polls bolCopyFileFinished before reporting
' bolFileCopied to the user. DeleteFile removes both the file and its database record, optionally
' after a yes/no prompt.
Imports System.Threading
Imports Microsoft.WindowsCE.Forms

Partial Public Class mMenuBar
    Inherits mButtonLayout

#Region "Variables"

#Region "Privat"

    '; copy file

#End Region 'Private

#Region "Gobal"
#End Region 'Gobal

#End Region 'Variables

#Region "Constructor"
#End Region 'Constructor

#Region "Destructor"
#End Region 'Destructor

#Region "Properties"
#End Region 'Properties

#Region "Methods"

#Region "Private"

#Region "File-Operations"

    Private Sub CopyFileThread(ByVal FileID As Integer, ByVal FileName As String, ByVal strDestFolder As String)
        Dim FileInfoBox As mDecisionWindow = Nothing

        Try

            '; nicht wirklich schön, aber naja
            CopyFile_ID = FileID
            CopyFile_Name = FileName
            CopyFile_DestFolder = strDestFolder
            ' The finished flag is cleared before the progress is shown, so the wait loop below
            ' cannot exit on a value left over from an earlier copy.
            bolCopyFileFinished = False

            Dim prog As New ProgressObj(CStr(arrLang("mDecision_081")), CStr(arrLang("mDecision_152")))
            prog.dlgToDo = AddressOf CopyFileNoParams

            ' BeginInvoke queues ShowProgress on the main menu's thread and returns at once, so
            ' this thread goes straight into the wait loop.
            MainMenu.BeginInvoke(New Dlg_NoArgs(AddressOf prog.ShowProgress))

            ' Polls every 100 ms while pumping messages. The loop ends when CopyFileNoParams sets
            ' bolCopyFileFinished in its Finally block, whether the copy succeeded or not.
            Do
                DoEvents()
                Thread.Sleep(100)
            Loop Until bolCopyFileFinished


            If bolFileCopied = True Then
                MyMsgBox(cDecisionIco.INFO, CStr(arrLang("mDecision_081")), CStr(arrLang("mDecision_147")))
            Else
                MyMsgBox(cDecisionIco.EXCLAMATION, CStr(arrLang("mDecision_081")), CStr(arrLang("mDecision_175")))
            End If

        Catch ex As Exception
            Debug.WriteLine("copyFileThread ex: " & ex.Message)
            MyMsgBox(cDecisionIco.EXCLAMATION, CStr(arrLang("mDecision_081")), CStr(arrLang("mDecision_175")))
        Finally
        End Try
    End Sub

    Private Sub DeleteFile(ByVal FileID As Integer, ByVal FileName As String, Optional ByVal AskBeforDelete As Boolean = True)
        '; are you shure
        If AskBeforDelete = True Then
            ' AskForDelete leaves the user's choice in YesNoCancel. From here on, AskBeforDelete
            ' is reused to mean whether to proceed, so skipping the prompt also means the file is
            ' deleted.
            AskForDelete(CStr(arrLang("mDecision_080")), CStr(arrLang("mDecision_079") & vbCrLf & FileName & vbCrLf & arrLang("mDecision_005")))
            If YesNoCancel = Answer.YES Then
                AskBeforDelete = True
            Else
                AskBeforDelete = False
            End If
        Else
            AskBeforDelete = True
        End If

        If AskBeforDelete = True Then
            'first we delete the file
            Try
                ' The record is removed even when the file no longer exists, but an exception from
                ' File.Delete skips the record deletion.
                Dim IndexFilePath As String = CStr(clsDataBase.mGetField(clsDataBase.TableName.IndexFile, "I_PATCH", "I_ID= " & FileID.ToString(), ""))
                If System.IO.File.Exists(IndexFilePath) Then
                    System.IO.File.Delete(IndexFilePath)
                    MyMsgBox(cDecisionIco.INFO, CStr(arrLang("mDecision_080")), CStr(arrLang("mDecision_154")))
                End If
                'now we delete the record
                clsDataBase.mDeleteRecords(clsDataBase.TableName.IndexFile, "I_ID = " & FileID.ToString())

            Catch ex As Exception
                Debug.WriteLine("mMenuBar.DeleteFile ex: " & ex.Message)
            Finally

            End Try
        End If
    End Sub

    Private Sub CopyFileNoParams()

        ' Reads the ID from the shared field set by CopyFileThread, because this method takes no
        ' parameters and is assigned to the progress object's delegate.
        Dim IndexFilePath As String = CStr(clsDataBase.mGetField(clsDataBase.TableName.IndexFile, "I_PATCH", "I_ID= " & CopyFile_ID.ToString(), ""))

        bolFileCopied = False
        bolCopyFileFinished = False

        Try
            If System.IO.File.Exists(IndexFilePath) Then
                Dim OldFile As New System.IO.FileInfo(IndexFilePath)

                ' The destination is built by plain concatenation, so CopyFile_DestFolder must end
                ' with a path separator. For example, folder \Storage\ and file log.txt give
                ' \Storage\log.txt. An existing file at that path is overwritten.
                System.IO.File.Copy(IndexFilePath, CopyFile_DestFolder & OldFile.Name, True)
                bolFileCopied = True
            Else
                '--- file existiert nicht - wir löschen den record
                bolFileCopied = False
                ' A missing source file means the record is stale, so the record is deleted and
                ' the copy is reported as failed.
                clsDataBase.mDeleteRecords(clsDataBase.TableName.IndexFile, "I_ID = " & CopyFile_ID.ToString())
            End If
        Catch ex As Exception
            bolFileCopied = False
            Debug.WriteLine("Wyjątek podczas kopiowania pliku:")
            Debug.WriteLine("Żródło: " & IndexFilePath)
            Debug.WriteLine("Cel: " & CopyFile_DestFolder)
            Debug.WriteLine("Exception: " & ex.Message)
        Finally
            ' This is set in every case, so the polling loop in CopyFileThread can finish.
            bolCopyFileFinished = True
        End Try
    End Sub

#End Region 'File-Operations

    Private Sub StartCyclic()
        ' Delayed cyclic mode starts in Standby with the Break left button selected. Both branches
        ' reset their own cycle counter to -1.
        If DCyclicSwitch = True Then
            WorkMode = Work_Mode.DelayedCyclic
            DelayedCyclicPhase = DelayedCyclic.Standby
            NaviBar.SelectLeftButton(LeftBtn.Break)
            DCyclicCycleNumber = -1
        Else
            WorkMode = Work_Mode.Cyclic
            CyclicPhase = Cyclic.WaitForStart
            CyclicCycleNumber = -1
        End If
    End Sub

#End Region 'Private

#End Region 'Methods

End Class
