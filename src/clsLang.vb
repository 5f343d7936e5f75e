' Loads the program's interface texts from key||value language files, merges the chosen language
' over a default table into the shared arrLang lookup, and manages which language is active. At
' startup Language_LoadActive reads the default file, gets the active marker from the current
' user's registry, reads that marker's file (or the default file again when it is missing), and
' then lets Lang_TableCheck lay it over the defaults. Language_ReadAvailable scans the language
' folder to build the list of markers offered to the user, and the copy and delete helpers re-scan
' it after they change files. The shared strPath and intLinia hold the file and line last handled,
' so the load error dialog can report them. FontCreate separately fills the program's shared font
' descriptions.
Option Explicit On 
Imports System.IO
Imports System.text
Imports System.runtime.interopservices
Imports Microsoft.Win32
Imports Microsoft.WindowsCE.Forms


Public Class clsLang

#Region "DECLARACIONS"

    ''' <summary>
    ''' Holds one entry per language file found, excluding the default file. It is left untouched
    ''' when the language folder does not exist, and it becomes an empty array rather than Nothing
    ''' when the folder holds no usable file.
    ''' </summary>
    Public Shared arrLangAvailable() As LangProperty 'Languages properties available when Language_ReadAvailable() was run

    'Next 3 strings are used to proper set active language and write it on status
    Public Shared strLangActive As String = ""   'Has marker of active language. Example "gb".
    ''' <summary>
    ''' Template for a language file name: SlangFile swaps XXX for a marker, so marker "gb" gives
    ''' "slang_gb.lng".
    ''' </summary>
    Private Const strLangFile As String = "slang_XXX.lng"
    Public Shared strLangFile_Default As String = Constans.strData_Language_Path & "slang_default.lng"
    Public Shared strLangFile_User As String = Constans.strData_Language_Path & "slang_user.lng"
    Private Shared strLangFile_Active As String = "" 'can have different file name if exists external (user) language file
    ''' <summary>
    ''' Key/value records parsed from the default file by Load_Default; Lang_TableCheck uses them as
    ''' the base layer of arrLang.
    ''' </summary>
    Private Shared arrDefault() As LangTable
    ''' <summary>
    ''' Key/value records parsed from the active language file, or from the default file when the
    ''' active file is missing; Lang_TableCheck lays them over arrDefault.
    ''' </summary>
    Private Shared arrActive() As LangTable
    ''' <summary>
    ''' Index of the line last parsed by CreateLangTable, or of the record last merged by
    ''' Lang_TableCheck; the load error dialog prints it.
    ''' </summary>
    Private Shared intLinia As Integer
    ''' <summary>
    ''' Path of the file last opened, or the stage name "arrLang create" during merging; the load
    ''' error dialog prints it after a failure.
    ''' </summary>
    Private Shared strPath As String

    ''' <summary>
    ''' Describes one language file offered to the user: a display name read from inside the file,
    ''' the marker taken from its file name, its full path, and a resource key for its flag image,
    ''' or "" when there is none.
    ''' </summary>
    Structure LangProperty
        Public name As String
        Public marker As String
        Public path As String
        Public flag As String
    End Structure

    ''' <summary>
    ''' One parsed line of a language file: the text before the first "||" and the text between the
    ''' first and the second.
    ''' </summary>
    Structure LangTable
        Public key As String
        Public value As String
    End Structure

#End Region

#Region "METODE DE CONSTRUCTIE LIMBA"

    ''' <summary>
    ''' Rebuilds arrLangAvailable from the *.lng files in the language folder. Each file name is
    ''' lowercased and stripped of "slang_" and ".lng" to get its marker, so "Slang_FR.lng" gives
    ''' "fr". The display name and flag key for each entry are then looked up from that marker.
    ''' </summary>
    Public Shared Sub Language_ReadAvailable()

        If IO.Directory.Exists(Constans.strData_Language_Path) Then

            Dim LangDirInfo As DirectoryInfo = New DirectoryInfo(Constans.strData_Language_Path)
            Dim LangInfos As FileInfo() = LangDirInfo.GetFiles("*.lng")
            Dim strLang As String
            Dim intLastRecord As Integer
            For i As Integer = 0 To LangInfos.Length - 1

                ' The default file is only the base layer under every language, so it is never
                ' offered as a choice of its own.
                If LangInfos(i).Name.ToLower = "slang_default.lng" Then Continue For

                strLang = LangInfos(i).Name.ToLower
                ' Replace removes every occurrence, not just a prefix, so any "slang_" or ".lng"
                ' inside the rest of the name is stripped as well.
                strLang = Replace(strLang, "slang_", "")
                strLang = Replace(strLang, ".lng", "")

                ' A file named exactly "slang_.lng" leaves an empty marker and is skipped, so no
                ' entry would point back to the template name.
                If Len(strLang) > 0 Then
                    ' The array grows by one for each kept file; intLastRecord counts entries
                    ' written, so index 0 is filled first.
                    ReDim Preserve arrLangAvailable(intLastRecord)
                    arrLangAvailable(intLastRecord).marker = strLang
                    arrLangAvailable(intLastRecord).name = Language_GetFullName(strLang)
                    arrLangAvailable(intLastRecord).path = LangInfos(i).FullName
                    arrLangAvailable(intLastRecord).flag = CheckFlagFile(strLang)
                    intLastRecord += 1
                End If
            Next
            ' Without this line the array would stay Nothing after a scan that finds nothing, and
            ' callers reading its Length would fail.
            If intLastRecord = 0 Then arrLangAvailable = New LangProperty() {}
        End If
    End Sub

    ''' <summary>
    ''' Builds arrLang for the active language. The steps must run in this order: the defaults are
    ''' loaded first, the active marker is read before Load_Active builds a path from it, and
    ''' Lang_TableCheck needs both arrays filled. With ProgressShow set, a progress window built
    ''' from arrLang texts tracks the steps. Any exception closes that window and shows a message
    ''' with strPath and intLinia, which point to the file and line that failed.
    ''' </summary>
    Public Shared Sub Language_LoadActive(Optional ByVal ProgressShow As Boolean = False)

        Dim ObjProgressForm As mDecisionWindow = Nothing

        Try
            If ProgressShow Then
                ObjProgressForm = New mDecisionWindow(cDecisionWindow.PROGRESS, _
                                                      cDecisionIco.SANDGLASS, _
                                                        arrLang("mDecision_065"), _
                                                        arrLang("mDecision_064"), _
                                                        False, _
                                                        clsLabel2.TextAlignType.MiddleCenter, _
                                                        Nothing, _
                                                        Nothing)
                ' The value is raised five times in all, once before each load step, so the bar
                ' never reaches its maximum of 6 before the window closes.
                ObjProgressForm.ProgressMax = 6
                ObjProgressForm.Show()
                ObjProgressForm.Refresh()
                ObjProgressForm.ProgressValue += 1
            End If

            If ProgressShow Then ObjProgressForm.ProgressValue += 1
            Load_Default()   'load default language in array: arrDefault
            If ProgressShow Then ObjProgressForm.ProgressValue += 1
            ' Language_GetActive never returns an empty string, falling back to "gb", so
            ' Load_Active always has a marker to build a file name from.
            strLangActive = Language_GetActive()  'read active language that is stored in registry
            If ProgressShow Then ObjProgressForm.ProgressValue += 1
            Load_Active()   'read language file and assign next vars: File, arrActive
            If ProgressShow Then ObjProgressForm.ProgressValue += 1
            ' Works only on the two arrays loaded above; it reads no file itself.
            Lang_TableCheck()    'first check if all keys from default exists in active, if not add them; also assign default value if not exist on active
            If ProgressShow Then
                ObjProgressForm.Close()
                ObjProgressForm.Dispose()
            End If

        Catch ex As Exception
            ' The window may be Nothing when ProgressShow is false or when the failure came from
            ' building it, so it is closed only if it exists.
            If Not (ObjProgressForm Is Nothing) Then
                ObjProgressForm.Close()
                ObjProgressForm.Dispose()
            End If
            ' This dialog uses fixed English text rather than arrLang keys, because arrLang may be
            ' empty or only partly built after a failed load.
            Dim obfrmDecision As mDecisionWindow = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, _
                                                                      cDecisionIco.EXCLAMATION, _
                                                                        "National texts load", _
                                                                        "Loading the language texts from the file: " & ControlChars.NewLine _
                                                                        & strPath & ControlChars.NewLine _
                                                                        & " unsuccessful! " & ControlChars.NewLine _
                                                                        & "(line:" & intLinia & ")", _
                                                                        False, _
                                                                        clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            Call obfrmDecision.ShowDialog()
            Call obfrmDecision.Dispose()
        End Try

    End Sub

#End Region

#Region "UTILIZARE LIMBA"

    'Export the language file active on phone inducing changes made on arrLang because of missing changes or new langauge texts
    'Before export be sure all changes are synchronized with data in arrLang
    Public Shared Function Language_ExportFile(ByVal strMarker As String) As Boolean
        ' Rewrites a language file in the layout of the default file and saves it to the USB
        ' drive. Each default line whose key exists in the marker's file is replaced by that
        ' file's line. Each default line whose key is missing keeps its default text plus a "|'|"
        ' note, which ParseLine strips on reload. Returns True only when the final write succeeds;
        ' any exception, including a key repeated in the source file that makes Hashtable.Add
        ' throw, returns False.
        Dim frmProgress As mDecisionWindow = Nothing
        Dim strFilePath As String = ""
        Dim strTextDefault As String = ""
        ' Maps each key in the marker's file to its line index, so the default lines can be
        ' swapped for translated lines while keeping the default file's order, comments and blank
        ' lines.
        Dim hashKeyOrder As New Hashtable
        Try
            Language_ExportFile = False
            ' Export needs the removable drive; without it the user is told and the function
            ' returns False before anything is read.
            If Not bolPenDrive Then
                Call MyMsgBox(cDecisionIco.EXCLAMATION, arrLang("frmStatus_044"), arrLang("frmExport_012"))
                Exit Function
            End If

            strFilePath = Constans.strData_Language_Path & SlangFile(strMarker)
            strPath = strFilePath
            If Not IO.File.Exists(strFilePath) Then
                Call MyMsgBox(cDecisionIco.EXCLAMATION, arrLang("frmExport_000"), arrLang("mDecision_102"))
                Exit Function
            End If


            frmProgress = New mDecisionWindow(cDecisionWindow.PROGRESS, _
                                                  cDecisionIco.SANDGLASS, _
                                                    arrLang("frmExport_000"), _
                                                    arrLang("frmExport_017"), _
                                                    False, _
                                                  clsLabel2.TextAlignType.MiddleCenter, _
                                                    Nothing, _
                                                    Nothing)
            frmProgress.ProgressMax = 10
            frmProgress.Show()
            frmProgress.Refresh()

            frmProgress.ProgressValue += 1

            ' The variable is reused: it first holds the text of the marker's file, then the
            ' default file's text.
            strTextDefault = readFile_text(strFilePath)

            frmProgress.ProgressValue += 1

            Dim arrLinesActive() As String = Split(strTextDefault, vbCrLf)

            frmProgress.ProgressValue += 1

            Dim objLangRecordActive As LangTable

            For i As Integer = 0 To arrLinesActive.Length - 1

                ' Parsed without value processing, since only the key is needed here; lines are
                ' not trimmed, so leading spaces stay part of the key.
                objLangRecordActive = Parse_LineToText(arrLinesActive(i))
                If Len(objLangRecordActive.key) > 0 Then hashKeyOrder.Add(objLangRecordActive.key, i)

            Next

            frmProgress.ProgressValue += 1

            strFilePath = strLangFile_Default
            strPath = strFilePath
            strTextDefault = readFile_text(strFilePath)
            frmProgress.ProgressValue += 1
            Dim arrLinesDefault() As String = Split(strTextDefault, vbCrLf)

            frmProgress.ProgressValue += 1

            Dim objLangRecordDefault As LangTable

            For i As Integer = 0 To arrLinesDefault.Length - 1

                objLangRecordDefault = Parse_LineToText(arrLinesDefault(i))
                If Len(objLangRecordDefault.key) > 0 Then
                    If hashKeyOrder.ContainsKey(objLangRecordDefault.key) Then
                        ' The whole raw line from the marker's file is copied, including any
                        ' trailing "|'|" comment, not just its value.
                        arrLinesDefault(i) = arrLinesActive(CInt(hashKeyOrder(objLangRecordDefault.key)))
                    Else
                        'line needs to be created as default and translate into current language in order to be in export file
                        arrLinesDefault(i) = arrLinesDefault(i) & "        |'| !!! default value (english)"
                    End If

                End If

            Next


            frmProgress.ProgressValue += 1


            Dim strLinia As String = ""
            Dim bolEliminateEmpty As Boolean = False

            ' Blank lines are handled in turns: the first blank of a run is dropped and the next
            ' one kept. So a single blank line disappears, two become one, and three become one.
            For i As Integer = 0 To arrLinesDefault.Length - 1

                'Eliminate double empty lines to be one
                If Not (bolEliminateEmpty) And Len(arrLinesDefault(i)) <= 0 Then
                    bolEliminateEmpty = True
                Else
                    strLinia = strLinia & arrLinesDefault(i) & vbCrLf
                    bolEliminateEmpty = False
                End If
            Next
            frmProgress.ProgressValue += 1

            ' The output path is the language folder with its hard disk root replaced by the
            ' active USB root, keeping the same file name as the source.
            strPath = Replace(Constans.strData_Language_Path, Constans.strHardDisk, GlobalVariables.strActiveUSB) & SlangFile(strMarker)
            Language_ExportFile = writeFile_text(strPath, strLinia, True)
            frmProgress.ProgressValue += 1

        Catch ex As Exception
            Language_ExportFile = False
        Finally
            If Not (frmProgress Is Nothing) Then
                frmProgress.Close()
                frmProgress.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' If remove changes made by USER absorbs it in a new dictionary for the active language
    ''' </summary>
    Public Shared Function Language_CreateUserLang(ByVal strMarker As String) As Boolean
        Try
            Language_CreateUserLang = False
            strPath = Constans.strData_Language_Path & SlangFile(strMarker)
            If IO.File.Exists(strPath) Then

                If IO.File.Exists(strLangFile_User) Then
                    Call QuestionBoxYN(arrLang("mDecision_106"), _
                                       arrLang("mDecision_115"))
                    If YesNoCancel <> Constans.Answer.YES Then
                        Language_CreateUserLang = True
                        Exit Function
                    End If

                End If
                ' Overwrite is True, so an existing user file is replaced once the user has
                ' agreed.
                IO.File.Copy(strPath, strLangFile_User, True)
                ' Re-scanning adds the new "user" entry to arrLangAvailable, so menus built from
                ' it can offer it at once.
                Language_ReadAvailable()

                If IO.File.Exists(strLangFile_User) Then Language_CreateUserLang = True
            End If

        Catch ex As Exception
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Deletes the marker's language file after the user confirms it, then re-scans the folder.
    ''' Declining returns True without deleting anything. A missing file, or a file still present
    ''' after Delete, returns False, and so does any exception, because the empty Catch swallows it.
    ''' </summary>
    Public Shared Function Language_DeleteLang(ByVal strMarker As String) As Boolean
        Try
            Language_DeleteLang = False
            strPath = Constans.strData_Language_Path & SlangFile(strMarker)
            If IO.File.Exists(strPath) Then

                Call QuestionBoxYN(arrLang("mDecision_109"), _
                                       arrLang("mDecision_110"))
                If YesNoCancel <> Constans.Answer.YES Then
                    Language_DeleteLang = True
                    Exit Function
                End If

                IO.File.Delete(strPath)
                If Not IO.File.Exists(strPath) Then
                    Language_ReadAvailable()
                    Language_DeleteLang = True
                End If
            End If

        Catch ex As Exception
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Reads the display name of a language from its own file: the text after "txtLanguage||" (or
    ''' "txtUser||" for marker "user") up to the next carriage return, searched only in the first
    ''' 100 characters. For "txtLanguage||Xyz" followed by CR, idxStart becomes 13 past the match,
    ''' and Mid takes the three characters "Xyz". If the tag is missing, or the line is not ended
    ''' within those 100 characters, the marker itself is returned.
    ''' </summary>
    Public Shared Function Language_GetFullName(ByVal strMarker As String) As String
        Dim FindAfter As String
        Dim idxStart As Integer
        Dim idxEnd As Integer

        If strMarker = "user" Then
            FindAfter = "txtUser||"
        Else
            FindAfter = "txtLanguage||"
        End If

        ' This local hides the shared strPath, so reading a name here leaves the path shown by the
        ' load error dialog unchanged.
        Dim strPath As String = Constans.strData_Language_Path & SlangFile(strMarker)

        Dim strSource As String = readFile_text(strPath, 0, 100)

        idxStart = strSource.IndexOf(FindAfter)
        If idxStart >= 0 Then
            idxStart = idxStart + FindAfter.Length
            idxEnd = strSource.IndexOf(ControlChars.Cr, idxStart)
            ' idxStart is zero-based but Mid counts from 1, hence the + 1.
            If idxEnd >= idxStart Then Language_GetFullName = Mid(strSource, idxStart + 1, idxEnd - idxStart)
        End If
        ' The return value is still Nothing when no name was found, and Len(Nothing) is 0, so the
        ' marker is returned in that case.
        If Len(Language_GetFullName) <= 0 Then Language_GetFullName = strMarker

    End Function

    ''' <summary>
    ''' Stores the marker under the current user's registry key, updates strLangActive, and returns
    ''' True only if reading the value back through Language_GetActive gives the same marker. The
    ''' arrLang texts are not reloaded here; that needs Language_LoadActive.
    ''' </summary>
    Public Shared Function Language_SetActive(ByVal strMarker) As Boolean

        Dim key As RegistryKey
        key = Registry.CurrentUser.OpenSubKey("Software\mPhoton\", True)
        key.SetValue("LangActive", strMarker, RegistryValueKind.String)
        strLangActive = strMarker
        If Language_GetActive = strMarker Then
            Language_SetActive = True
        Else
            Language_SetActive = False
        End If

        If Not key Is Nothing Then
            key.Flush()
            key.Close()
        End If

    End Function

    ''' <summary>
    ''' Returns the stored active marker, creating the registry key if needed. When the value is
    ''' missing or empty, "gb" is written and returned. The Finally block makes any failure,
    ''' including an exception, also return "gb", so callers never get an empty marker.
    ''' </summary>
    Public Shared Function Language_GetActive() As String
        Language_GetActive = ""
        Try
            Dim key As RegistryKey
            key = Registry.CurrentUser.OpenSubKey("Software\mPhoton\", True)
            If key Is Nothing Then key = Registry.CurrentUser.CreateSubKey("Software\mPhoton\")
            If Not key Is Nothing Then
                Language_GetActive = key.GetValue("LangActive")
                If Len(Language_GetActive) <= 0 Then
                    key.SetValue("LangActive", "gb", RegistryValueKind.String)
                    Language_GetActive = "gb"
                End If
                key.Flush()                'close registry after write
                key.Close()                'close registry after write
            End If
        Catch ex As Exception
        Finally
            If Len(Language_GetActive) <= 0 Then Language_GetActive = "gb"
        End Try

    End Function

#End Region

#Region "SUBROUTINES"

    ''' <summary>
    ''' strMarker is untyped, so CStr turns whatever is passed into text before it goes into the
    ''' template.
    ''' </summary>
    Private Shared Function SlangFile(ByVal strMarker) As String
        SlangFile = Replace(strLangFile, "XXX", CStr(strMarker))
    End Function

    ''' <summary>
    ''' Splits one language file line at "||" into key and value. Empty lines, lines starting with
    ''' an apostrophe, and lines without "||" give an empty key, which callers treat as "skip". Only
    ''' the first two parts are used, so "a||b||c" gives key "a" and value "b". With bolParseValue,
    ''' the value also goes through ParseLine for comments and line breaks; without it the raw text
    ''' is kept.
    ''' </summary>
    Private Shared Function Parse_LineToText(ByVal strLinia As String, Optional ByVal bolParseValue As Boolean = False) As LangTable
        Dim arrLinia() As String
        With Parse_LineToText
            .key = ""
            .value = ""

            If Len(strLinia) > 0 Then

                ' The apostrophe test sees the first character only; CreateLangTable trims lines
                ' before calling, so indented comment lines are caught there too.
                If Mid(strLinia, 1, 1) = "'" Then Exit Function '###############################comentarii

                If strLinia.IndexOf("||") >= 0 Then 'if not a comment then...

                    arrLinia = Split(strLinia, "||")

                    If arrLinia.Length > 1 Then

                        ' A line such as "||text" leaves the key empty, so it is dropped like a
                        ' comment.
                        If arrLinia(0).Length > 0 Then .key = arrLinia(0)
                        If bolParseValue Then
                            If arrLinia(1).Length > 0 Then .value = ParseLine(arrLinia(1))
                        Else
                            .value = arrLinia(1)
                        End If

                    End If

                End If

            End If

        End With
    End Function

    ''' <summary>
    ''' Turns a raw value into display text. Anything from "|'|" on is an inline comment and is cut
    ''' off, with the rest trimmed. Each "|NL|" becomes a CR LF line break, and segments that are
    ''' blank after trimming are dropped. Example: "a |NL| b |'| note" gives "a " CR LF " b",
    ''' because only the whole text is trimmed, not each segment.
    ''' </summary>
    Private Shared Function ParseLine(ByVal strText As String) As String
        Dim idxFound As Integer
        Dim arrLines() As String

        idxFound = strText.IndexOf("|'|")
        If idxFound > -1 Then strText = Trim(Mid(strText, 1, idxFound))

        idxFound = strText.IndexOf("|NL|")
        If idxFound > -1 Then
            arrLines = Split(strText, "|NL|")
            strText = ""
            For i As Integer = 0 To arrLines.Length - 1
                ' A break follows every kept segment except the last one in the array, so "a|NL|"
                ' gives "a" followed by CR LF, since the empty last segment is skipped after the
                ' break was already added.
                If Len(Trim(arrLines(i))) > 0 Then strText = strText & arrLines(i) & IIf(i = arrLines.Length - 1, "", vbCrLf)
            Next
        End If

        Return strText
    End Function

    ''' <summary>
    ''' Returns "flag_" plus the marker when clsResources.obKeys contains that key, otherwise "", so
    ''' a language with no matching flag resource gets an empty flag.
    ''' </summary>
    Private Shared Function CheckFlagFile(ByVal strMarker As String) As String
        CheckFlagFile = ""
        Dim strFlagMarker As String = "flag_" & strMarker
        If clsResources.obKeys.Contains(strFlagMarker) Then
            CheckFlagFile = strFlagMarker
        End If
    End Function

    ''' <summary>
    ''' Rebuilds arrLang: every default record is added first, then each active record either
    ''' replaces the default value when the text differs or is added when its key is new. A key
    ''' missing from the active file therefore shows its default text. When the active file fell
    ''' back to the default file, both layers are the same and nothing changes.
    ''' </summary>
    Private Shared Sub Lang_TableCheck()
        Dim strValueDefault, strValueActive As String
        strValueDefault = ""
        strValueActive = ""
        ' Sets the stage name and index reported by the load error dialog if a merge step throws.
        strPath = "arrLang create"
        intLinia = 0

        arrLang.Clear()

        'Add in arrLang all records from default dictionary
        For i As Integer = 0 To arrDefault.Length - 1
            arrLang.Add(arrDefault(i).key, arrDefault(i).value)
        Next

        'Go through records of active dictionary and add keys and values if not exist in arrLang (values of active WILL override default) 
        If arrActive.Length > 0 Then

            For i As Integer = 0 To arrActive.Length - 1

                intLinia = i
                If arrLang.ContainsKey(arrActive(i).key) Then

                    strValueActive = arrLang.Item(arrActive(i).key)
                    ' The entry is removed and added again instead of having its value assigned,
                    ' so the active value replaces the default one.
                    If Not (String.Equals(strValueActive, arrActive(i).value)) Then
                        'remove key from default and add key from active (rectify default value / translation if exists in active)
                        arrLang.Remove(arrActive(i).key)
                        arrLang.Add(arrActive(i).key, arrActive(i).value)
                    End If
                Else

                    arrLang.Add(arrActive(i).key, arrActive(i).value)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Builds the active file path from strLangActive, which must already be set, and falls back to
    ''' the default file when that path does not exist. It then parses the chosen file into
    ''' arrActive.
    ''' </summary>
    Private Shared Sub Load_Active()
        Dim strText As String = ""

        strLangFile_Active = Constans.strData_Language_Path & SlangFile(strLangActive)
        strPath = strLangFile_Active
        Try
            If Not IO.File.Exists(strPath) Then
                strLangFile_Active = strLangFile_Default
                strPath = strLangFile_Default
            End If
        Catch ex As Exception
        End Try

        ' Lines are split on CR LF only, so a file with bare LF line ends would be read as one
        ' line.
        strText = readFile_text(strLangFile_Active)

        Dim arrLinies() As String = Split(strText, vbCrLf)

        arrActive = CreateLangTable(arrLinies)


    End Sub

    ''' <summary>
    ''' Parses the default language file into arrDefault and sets strPath first, so a parsing
    ''' failure names this file.
    ''' </summary>
    Private Shared Sub Load_Default()
        Dim strText As String = ""

        strPath = strLangFile_Default

        strText = readFile_text(strLangFile_Default)

        Dim arrLinies() As String = Split(strText, vbCrLf)

        arrDefault = CreateLangTable(arrLinies)


    End Sub

    ''' <summary>
    ''' Keeps only the lines that yield a key, in file order, with values already processed by
    ''' ParseLine. The array grows by one element for each kept record. A table with no keyed lines
    ''' is returned as Nothing. intLinia follows the line being parsed, so an exception leaves it
    ''' pointing at the failing line.
    ''' </summary>
    Private Shared Function CreateLangTable(ByVal tabLinie() As String) As Array

        Dim objLangRecord As LangTable
        Dim arrLangTable() As LangTable = Nothing
        Dim intLastRecord As Integer = 0
        intLinia = 0
        For i As Integer = 0 To tabLinie.Length - 1

            intLinia = i
            objLangRecord = Parse_LineToText(Trim(tabLinie(i)), True)

            If Len(objLangRecord.key) > 0 Then
                ReDim Preserve arrLangTable(intLastRecord)
                arrLangTable(intLastRecord).key = objLangRecord.key
                arrLangTable(intLastRecord).value = objLangRecord.value
                intLastRecord += 1
            End If

        Next

        Return arrLangTable
    End Function

    ''' <summary>
    ''' Returns the whole file, or with intCount &gt; 0 at most intCount characters read into a
    ''' fresh buffer. intIndex is the offset inside that buffer, not inside the file. Unread buffer
    ''' slots stay as null characters in the result. A missing file or a read error gives "".
    ''' </summary>
    Private Shared Function readFile_text(ByVal strPath As String, Optional ByVal intIndex As Integer = 0, Optional ByVal intCount As Integer = 0) As String
        Dim fs As FileStream = Nothing
        Dim sr As StreamReader = Nothing
        Dim c() As Char
        readFile_text = ""
        Try
            If IO.File.Exists(strPath) Then
                fs = New FileStream(strPath, FileMode.Open, FileAccess.Read)
                sr = New StreamReader(fs)
                If intCount > 0 Then
                    ReDim c(intCount - 1)
                    ' Read may return fewer characters than asked for; its count is not used, so
                    ' the string always has intCount characters.
                    sr.Read(c, intIndex, intCount)
                    readFile_text = New String(c)
                Else
                    readFile_text = sr.ReadToEnd
                End If
            End If

        Catch ex As Exception
        Finally
            ' The reader is closed before the stream it wraps, and each is closed only if it was
            ' created.
            If Not (sr Is Nothing) Then sr.Close()
            If Not (fs Is Nothing) Then fs.Close()
        End Try
    End Function

    ''' <summary>
    ''' Writes strText to strPath and returns True once Write has returned; any exception gives
    ''' False. With Overwrite set, an existing file is deleted first, so CreateNew makes a fresh
    ''' file.
    ''' </summary>
    Private Shared Function writeFile_text(ByVal strPath As String, ByVal strText As String, ByVal Overwrite As Boolean) As Boolean
        Dim sw As StreamWriter = Nothing
        Dim fs As FileStream = Nothing
        writeFile_text = False

        Try

            If Overwrite And IO.File.Exists(strPath) Then IO.File.Delete(strPath)
            If Not IO.File.Exists(strPath) Then
                fs = New FileStream(strPath, FileMode.CreateNew)
            Else
                fs = New FileStream(strPath, FileMode.Open)
            End If
            sw = New StreamWriter(fs) 'open the file
            sw.Write(strText)  'write in the file
            writeFile_text = True

        Catch ex As Exception
        Finally
            If Not (sw Is Nothing) Then sw.Close()
            If Not (fs Is Nothing) Then fs.Close()
        End Try

    End Function


    ''' <summary>
    ''' Fills the shared font description records used for drawing text. Each size has normal, bold
    ''' and italic variants, sharing one face and the default character set. The printer variants
    ''' use their own face, and the 24 px printer fonts also turn anti-aliasing off. It only assigns
    ''' fields, so it must run before any code draws with these fonts.
    ''' </summary>
    Public Shared Sub FontCreate()

        Dim strFontName As String = "Arial Unicode MS"
        Dim intCharSet As LogFontCharSet = LogFontCharSet.Default

        Font_12px_normal.Height = 15
        Font_12px_normal.Width = 4
        Font_12px_normal.Escapement = 0
        Font_12px_normal.Orientation = 0
        Font_12px_normal.Weight = LogFontWeight.DontCare
        Font_12px_normal.Italic = 0
        Font_12px_normal.Underline = 0
        Font_12px_normal.StrikeOut = 0
        Font_12px_normal.OutPrecision = LogFontPrecision.Default
        Font_12px_normal.ClipPrecision = LogFontClipPrecision.Default
        Font_12px_normal.Quality = LogFontQuality.ClearType
        Font_12px_normal.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_12px_normal.CharSet = intCharSet
        Font_12px_normal.FaceName = strFontName

        Font_12px_bold.Height = 16
        Font_12px_bold.Width = 5
        Font_12px_bold.Escapement = 0
        Font_12px_bold.Orientation = 0
        Font_12px_bold.Weight = LogFontWeight.Bold
        Font_12px_bold.Italic = 0
        Font_12px_bold.Underline = 0
        Font_12px_bold.StrikeOut = 0
        Font_12px_bold.OutPrecision = LogFontPrecision.Default
        Font_12px_bold.ClipPrecision = LogFontClipPrecision.Default
        Font_12px_bold.Quality = LogFontQuality.ClearType
        Font_12px_bold.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_12px_bold.CharSet = intCharSet
        Font_12px_bold.FaceName = strFontName

        Font_12px_italic.Height = 15
        Font_12px_italic.Width = 4
        Font_12px_italic.Escapement = 0
        Font_12px_italic.Orientation = 0
        Font_12px_italic.Weight = LogFontWeight.DontCare
        Font_12px_italic.Italic = 1
        Font_12px_italic.Underline = 0
        Font_12px_italic.StrikeOut = 0
        Font_12px_italic.OutPrecision = LogFontPrecision.Default
        Font_12px_italic.ClipPrecision = LogFontClipPrecision.Default
        Font_12px_italic.Quality = LogFontQuality.ClearType
        Font_12px_italic.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_12px_italic.CharSet = intCharSet
        Font_12px_italic.FaceName = strFontName


        Font_14px_normal.Height = 16
        Font_14px_normal.Width = 5
        Font_14px_normal.Escapement = 0
        Font_14px_normal.Orientation = 0
        Font_14px_normal.Weight = LogFontWeight.DontCare
        Font_14px_normal.Italic = 0
        Font_14px_normal.Underline = 0
        Font_14px_normal.StrikeOut = 0
        Font_14px_normal.OutPrecision = LogFontPrecision.Default
        Font_14px_normal.ClipPrecision = LogFontClipPrecision.Default
        Font_14px_normal.Quality = LogFontQuality.ClearType
        Font_14px_normal.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_14px_normal.CharSet = intCharSet
        Font_14px_normal.FaceName = strFontName

        Font_14px_bold.Height = 16
        Font_14px_bold.Width = 6
        Font_14px_bold.Escapement = 0
        Font_14px_bold.Orientation = 0
        Font_14px_bold.Weight = LogFontWeight.Bold
        Font_14px_bold.Italic = 0
        Font_14px_bold.Underline = 0
        Font_14px_bold.StrikeOut = 0
        Font_14px_bold.OutPrecision = LogFontPrecision.Default
        Font_14px_bold.ClipPrecision = LogFontClipPrecision.Default
        Font_14px_bold.Quality = LogFontQuality.ClearType
        Font_14px_bold.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_14px_bold.CharSet = intCharSet
        Font_14px_bold.FaceName = strFontName

        Font_14px_italic.Height = 16
        Font_14px_italic.Width = 5
        Font_14px_italic.Escapement = 0
        Font_14px_italic.Orientation = 0
        Font_14px_italic.Weight = LogFontWeight.DontCare
        Font_14px_italic.Italic = 1
        Font_14px_italic.Underline = 0
        Font_14px_italic.StrikeOut = 0
        Font_14px_italic.OutPrecision = LogFontPrecision.Default
        Font_14px_italic.ClipPrecision = LogFontClipPrecision.Default
        Font_14px_italic.Quality = LogFontQuality.ClearType
        Font_14px_italic.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_14px_italic.CharSet = intCharSet
        Font_14px_italic.FaceName = strFontName

        Font_18px_normal.Height = 20
        Font_18px_normal.Width = 6
        Font_18px_normal.Escapement = 0
        Font_18px_normal.Orientation = 0
        Font_18px_normal.Weight = LogFontWeight.DontCare
        Font_18px_normal.Italic = 0
        Font_18px_normal.Underline = 0
        Font_18px_normal.StrikeOut = 0
        Font_18px_normal.OutPrecision = LogFontPrecision.Default
        Font_18px_normal.ClipPrecision = LogFontClipPrecision.Default
        Font_18px_normal.Quality = LogFontQuality.ClearType
        Font_18px_normal.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_18px_normal.CharSet = intCharSet
        Font_18px_normal.FaceName = strFontName

        Font_18px_bold.Height = 20
        Font_18px_bold.Width = 7
        Font_18px_bold.Escapement = 0
        Font_18px_bold.Orientation = 0
        Font_18px_bold.Weight = LogFontWeight.Bold
        Font_18px_bold.Italic = 0
        Font_18px_bold.Underline = 0
        Font_18px_bold.StrikeOut = 0
        Font_18px_bold.OutPrecision = LogFontPrecision.Default
        Font_18px_bold.ClipPrecision = LogFontClipPrecision.Default
        Font_18px_bold.Quality = LogFontQuality.ClearType
        Font_18px_bold.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_18px_bold.CharSet = intCharSet
        Font_18px_bold.FaceName = strFontName

        Font_18px_italic.Height = 20
        Font_18px_italic.Width = 6
        Font_18px_italic.Escapement = 0
        Font_18px_italic.Orientation = 0
        Font_18px_italic.Weight = LogFontWeight.DontCare
        Font_18px_italic.Italic = 1
        Font_18px_italic.Underline = 0
        Font_18px_italic.StrikeOut = 0
        Font_18px_italic.OutPrecision = LogFontPrecision.Default
        Font_18px_italic.ClipPrecision = LogFontClipPrecision.Default
        Font_18px_italic.Quality = LogFontQuality.ClearType
        Font_18px_italic.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_18px_italic.CharSet = intCharSet
        Font_18px_italic.FaceName = strFontName

        Font_20px_normal.Height = 22
        Font_20px_normal.Width = 7
        Font_20px_normal.Escapement = 0
        Font_20px_normal.Orientation = 0
        Font_20px_normal.Weight = LogFontWeight.DontCare
        Font_20px_normal.Italic = 0
        Font_20px_normal.Underline = 0
        Font_20px_normal.StrikeOut = 0
        Font_20px_normal.OutPrecision = LogFontPrecision.Default
        Font_20px_normal.ClipPrecision = LogFontClipPrecision.Default
        Font_20px_normal.Quality = LogFontQuality.ClearType
        Font_20px_normal.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_20px_normal.CharSet = intCharSet
        Font_20px_normal.FaceName = strFontName

        Font_20px_bold.Height = 22
        Font_20px_bold.Width = 8
        Font_20px_bold.Escapement = 0
        Font_20px_bold.Orientation = 0
        Font_20px_bold.Weight = LogFontWeight.Bold
        Font_20px_bold.Italic = 0
        Font_20px_bold.Underline = 0
        Font_20px_bold.StrikeOut = 0
        Font_20px_bold.OutPrecision = LogFontPrecision.Default
        Font_20px_bold.ClipPrecision = LogFontClipPrecision.Default
        Font_20px_bold.Quality = LogFontQuality.ClearType
        Font_20px_bold.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_20px_bold.CharSet = intCharSet
        Font_20px_bold.FaceName = strFontName

        Font_20px_italic.Height = 22
        Font_20px_italic.Width = 7
        Font_20px_italic.Escapement = 0
        Font_20px_italic.Orientation = 0
        Font_20px_italic.Weight = LogFontWeight.DontCare
        Font_20px_italic.Italic = 1
        Font_20px_italic.Underline = 0
        Font_20px_italic.StrikeOut = 0
        Font_20px_italic.OutPrecision = LogFontPrecision.Default
        Font_20px_italic.ClipPrecision = LogFontClipPrecision.Default
        Font_20px_italic.Quality = LogFontQuality.ClearType
        Font_20px_italic.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_20px_italic.CharSet = intCharSet
        Font_20px_italic.FaceName = strFontName

        ' Same settings as Font_20px_bold except for the face name, which is fixed here rather
        ' than taken from strFontName.
        Font_20px_printer_bold.Height = 22
        Font_20px_printer_bold.Width = 8
        Font_20px_printer_bold.Escapement = 0
        Font_20px_printer_bold.Orientation = 0
        Font_20px_printer_bold.Weight = LogFontWeight.Bold
        Font_20px_printer_bold.Italic = 0
        Font_20px_printer_bold.Underline = 0
        Font_20px_printer_bold.StrikeOut = 0
        Font_20px_printer_bold.OutPrecision = LogFontPrecision.Default
        Font_20px_printer_bold.ClipPrecision = LogFontClipPrecision.Default
        Font_20px_printer_bold.Quality = LogFontQuality.ClearType
        Font_20px_printer_bold.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_20px_printer_bold.CharSet = intCharSet
        Font_20px_printer_bold.FaceName = "SIMHEI"

        Font_24px_normal.Height = 26
        Font_24px_normal.Width = 8
        Font_24px_normal.Escapement = 0
        Font_24px_normal.Orientation = 0
        Font_24px_normal.Weight = LogFontWeight.DontCare
        Font_24px_normal.Italic = 0
        Font_24px_normal.Underline = 0
        Font_24px_normal.StrikeOut = 0
        Font_24px_normal.OutPrecision = LogFontPrecision.Default
        Font_24px_normal.ClipPrecision = LogFontClipPrecision.Default
        Font_24px_normal.Quality = LogFontQuality.ClearType
        Font_24px_normal.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_24px_normal.CharSet = intCharSet
        Font_24px_normal.FaceName = strFontName

        Font_24px_bold.Height = 26
        Font_24px_bold.Width = 10
        Font_24px_bold.Escapement = 0
        Font_24px_bold.Orientation = 0
        Font_24px_bold.Weight = LogFontWeight.Bold
        Font_24px_bold.Italic = 0
        Font_24px_bold.Underline = 0
        Font_24px_bold.StrikeOut = 0
        Font_24px_bold.OutPrecision = LogFontPrecision.Default
        Font_24px_bold.ClipPrecision = LogFontClipPrecision.Default
        Font_24px_bold.Quality = LogFontQuality.ClearType
        Font_24px_bold.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_24px_bold.CharSet = intCharSet
        Font_24px_bold.FaceName = strFontName

        Font_24px_italic.Height = 26
        Font_24px_italic.Width = 8
        Font_24px_italic.Escapement = 0
        Font_24px_italic.Orientation = 0
        Font_24px_italic.Weight = LogFontWeight.DontCare
        Font_24px_italic.Italic = 1
        Font_24px_italic.Underline = 0
        Font_24px_italic.StrikeOut = 0
        Font_24px_italic.OutPrecision = LogFontPrecision.Default
        Font_24px_italic.ClipPrecision = LogFontClipPrecision.Default
        Font_24px_italic.Quality = LogFontQuality.ClearType
        Font_24px_italic.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_24px_italic.CharSet = intCharSet
        Font_24px_italic.FaceName = strFontName

        ' The 24 px printer fonts use NonAntiAliased quality instead of ClearType, unlike the
        ' screen fonts above.
        Font_24px_printer_bold.Height = 25
        Font_24px_printer_bold.Width = 11
        Font_24px_printer_bold.Escapement = 0
        Font_24px_printer_bold.Orientation = 0
        Font_24px_printer_bold.Weight = LogFontWeight.Bold
        Font_24px_printer_bold.Italic = 0
        Font_24px_printer_bold.Underline = 0
        Font_24px_printer_bold.StrikeOut = 0
        Font_24px_printer_bold.OutPrecision = LogFontPrecision.Default
        Font_24px_printer_bold.ClipPrecision = LogFontClipPrecision.Default
        Font_24px_printer_bold.Quality = LogFontQuality.NonAntiAliased
        Font_24px_printer_bold.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_24px_printer_bold.CharSet = intCharSet
        Font_24px_printer_bold.FaceName = "SIMHEI"

        Font_24px_printer_normal.Height = 25
        Font_24px_printer_normal.Width = 12
        Font_24px_printer_normal.Escapement = 0
        Font_24px_printer_normal.Orientation = 0
        Font_24px_printer_normal.Weight = LogFontWeight.Normal
        Font_24px_printer_normal.Italic = 0
        Font_24px_printer_normal.Underline = 0
        Font_24px_printer_normal.StrikeOut = 0
        Font_24px_printer_normal.OutPrecision = LogFontPrecision.Default
        Font_24px_printer_normal.ClipPrecision = LogFontClipPrecision.Default
        Font_24px_printer_normal.Quality = LogFontQuality.NonAntiAliased
        Font_24px_printer_normal.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_24px_printer_normal.CharSet = intCharSet
        Font_24px_printer_normal.FaceName = "SIMHEI"

        Font_28px_normal.Height = 30
        Font_28px_normal.Width = 9
        Font_28px_normal.Escapement = 0
        Font_28px_normal.Orientation = 0
        Font_28px_normal.Weight = LogFontWeight.DontCare
        Font_28px_normal.Italic = 0
        Font_28px_normal.Underline = 0
        Font_28px_normal.StrikeOut = 0
        Font_28px_normal.OutPrecision = LogFontPrecision.Default
        Font_28px_normal.ClipPrecision = LogFontClipPrecision.Default
        Font_28px_normal.Quality = LogFontQuality.ClearType
        Font_28px_normal.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_28px_normal.CharSet = intCharSet
        Font_28px_normal.FaceName = strFontName

        Font_28px_bold.Height = 30
        Font_28px_bold.Width = 11
        Font_28px_bold.Escapement = 0
        Font_28px_bold.Orientation = 0
        Font_28px_bold.Weight = LogFontWeight.Bold
        Font_28px_bold.Italic = 0
        Font_28px_bold.Underline = 0
        Font_28px_bold.StrikeOut = 0
        Font_28px_bold.OutPrecision = LogFontPrecision.Default
        Font_28px_bold.ClipPrecision = LogFontClipPrecision.Default
        Font_28px_bold.Quality = LogFontQuality.ClearType
        Font_28px_bold.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_28px_bold.CharSet = intCharSet
        Font_28px_bold.FaceName = strFontName

        Font_28px_italic.Height = 30
        Font_28px_italic.Width = 9
        Font_28px_italic.Escapement = 0
        Font_28px_italic.Orientation = 0
        Font_28px_italic.Weight = LogFontWeight.DontCare
        Font_28px_italic.Italic = 1
        Font_28px_italic.Underline = 0
        Font_28px_italic.StrikeOut = 0
        Font_28px_italic.OutPrecision = LogFontPrecision.Default
        Font_28px_italic.ClipPrecision = LogFontClipPrecision.Default
        Font_28px_italic.Quality = LogFontQuality.ClearType
        Font_28px_italic.PitchAndFamily = LogFontPitchAndFamily.Default
        Font_28px_italic.CharSet = intCharSet
        Font_28px_italic.FaceName = strFontName

        '################### CHINESE LANGUAGE

        FontCN_14px_normal.Height = 18
        ' The FontCN entries never set CharSet, unlike every entry above, which takes intCharSet,
        ' and all four share one face name of their own instead of strFontName.
        FontCN_14px_normal.Width = 8
        FontCN_14px_normal.Escapement = 0
        FontCN_14px_normal.Orientation = 0
        FontCN_14px_normal.Weight = LogFontWeight.DontCare
        FontCN_14px_normal.Italic = 0
        FontCN_14px_normal.Underline = 0
        FontCN_14px_normal.StrikeOut = 0
        FontCN_14px_normal.OutPrecision = LogFontPrecision.Default
        FontCN_14px_normal.ClipPrecision = LogFontClipPrecision.Default
        FontCN_14px_normal.Quality = LogFontQuality.ClearType
        FontCN_14px_normal.PitchAndFamily = LogFontPitchAndFamily.Default
        FontCN_14px_normal.FaceName = "Courier New"

        FontCN_18px_normal.Height = 22
        FontCN_18px_normal.Width = 10
        FontCN_18px_normal.Escapement = 0
        FontCN_18px_normal.Orientation = 0
        FontCN_18px_normal.Weight = LogFontWeight.DontCare
        FontCN_18px_normal.Italic = 0
        FontCN_18px_normal.Underline = 0
        FontCN_18px_normal.StrikeOut = 0
        FontCN_18px_normal.OutPrecision = LogFontPrecision.Default
        FontCN_18px_normal.ClipPrecision = LogFontClipPrecision.Default
        FontCN_18px_normal.Quality = LogFontQuality.ClearType
        FontCN_18px_normal.PitchAndFamily = LogFontPitchAndFamily.Default
        FontCN_18px_normal.FaceName = "Courier New"

        FontCN_24px_bold.Height = 30
        FontCN_24px_bold.Width = 16
        FontCN_24px_bold.Escapement = 0
        FontCN_24px_bold.Orientation = 0
        FontCN_24px_bold.Weight = LogFontWeight.Bold
        FontCN_24px_bold.Italic = 0
        FontCN_24px_bold.Underline = 0
        FontCN_24px_bold.StrikeOut = 0
        FontCN_24px_bold.OutPrecision = LogFontPrecision.Default
        FontCN_24px_bold.ClipPrecision = LogFontClipPrecision.Default
        FontCN_24px_bold.Quality = LogFontQuality.ClearType
        FontCN_24px_bold.PitchAndFamily = LogFontPitchAndFamily.Default
        FontCN_24px_bold.FaceName = "Courier New"

        FontCN_40px_normal.Height = 40
        FontCN_40px_normal.Width = 18
        FontCN_40px_normal.Escapement = 0
        FontCN_40px_normal.Orientation = 0
        FontCN_40px_normal.Weight = LogFontWeight.DontCare
        FontCN_40px_normal.Italic = 0
        FontCN_40px_normal.Underline = 0
        FontCN_40px_normal.StrikeOut = 0
        FontCN_40px_normal.OutPrecision = LogFontPrecision.Default
        FontCN_40px_normal.ClipPrecision = LogFontClipPrecision.Default
        FontCN_40px_normal.Quality = LogFontQuality.ClearType
        FontCN_40px_normal.PitchAndFamily = LogFontPitchAndFamily.Default
        FontCN_40px_normal.FaceName = "Courier New"

    End Sub

#End Region

End Class
