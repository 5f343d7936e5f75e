''' <summary>
''' Keeps the device's data folders, its image index and its help pages in line with an attached USB
''' stick. mStructureDatabaseCheck drops index records whose image file is gone. mStructureDataCheck
''' creates the folder tree on the device and, when strActiveUSB is set, the same tree on the stick
''' by swapping the strHardDisk prefix for the stick root. mSynchronize_Help copies help from the
''' stick when the stick's version number is higher. The module-level fields are scratch state that
''' every call shares and overwrites, and a failed folder check clears the stick globals that later
''' calls read.
''' </summary>
Module modSynchronize
    Private UsbDirInfo As System.IO.DirectoryInfo
    Private UsbDirList() As System.IO.DirectoryInfo
    Private DirInfo As System.IO.DirectoryInfo
    Private FileList() As System.IO.FileInfo
    Private strDirCopy As String
    Private strFileCopy As String
    Private aStreamReader As System.IO.TextReader
    Private intVersion_Usb As Integer
    Private intVersion_Dev As Integer

    Private strTemp_Path As String = ""
    Private strTemp_File As String = ""

    Public Sub mStructureDatabaseCheck()
        ' Set once any record is removed, so the message below appears at most once per run rather
        ' than once per record.
        Dim bolUpdate As Boolean = False
        '----------------------------------------------------------------------------------------------------
        'Istraziti da li postoje nepostojeci slike
        '----------------------------------------------------------------------------------------------------
        Dim arrTempCol() As Collection = clsDataBase.mGetRecords(clsDataBase.TableName.IndexFile, "*", "", "")
        ' When mGetRecords returns Nothing there are no rows, and the loop is skipped.
        If Not arrTempCol Is Nothing Then
            For Index As Integer = 0 To arrTempCol.Length - 1
                ' Each record is a Collection keyed by column name. File.Exists returns False for
                ' an empty or Nothing path as well as for a missing file, so such records are
                ' deleted too.
                If System.IO.File.Exists(arrTempCol(Index).Item("I_PATCH")) = False Then
                    ' Records are removed one at a time by their I_ID while the fetched array is
                    ' walked. The array itself does not change, so the loop index stays valid.
                    clsDataBase.mDeleteRecords(clsDataBase.TableName.IndexFile, _
                    "I_ID = " & arrTempCol(Index).Item("I_ID"))
                    bolUpdate = True
                End If
            Next Index
        End If
        '----------------------------------------------------------------------------------------------------
        'Update setings
        '----------------------------------------------------------------------------------------------------
        If bolUpdate Then
            ' Shown only after at least one deletion. The window blocks until closed and is then
            ' disposed.
            Dim mWin As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, _
                "Database strukture check", "Remove incorrect data.", False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            mWin.ShowDialog() : mWin.Dispose()
        End If
    End Sub

    Public Sub mSynchronize_RegisterFile()

    End Sub

    Public Sub mStructureDataCheck(Optional ByVal strUsb As String = "")
        ' Every missing folder is created on the device first, then the matching folders on the
        ' stick. CreateDirectory also builds any missing parent folders and leaves an existing
        ' folder as it is.
        Dim strTempPath As String = ""
        '--------------------------------------------------------------------------------------------------------------------
        'Greated directory structure update
        '--------------------------------------------------------------------------------------------------------------------
        Try
            If Not System.IO.Directory.Exists(mPhoton_S.Constans.strBackup_Path) Then
                System.IO.Directory.CreateDirectory(mPhoton_S.Constans.strBackup_Path)
            End If
            If Not System.IO.Directory.Exists(mPhoton_S.Constans.strData_Path) Then
                System.IO.Directory.CreateDirectory(mPhoton_S.Constans.strData_Path)
            End If
            If Not System.IO.Directory.Exists(mPhoton_S.Constans.strData_Help_Path) Then
                System.IO.Directory.CreateDirectory(mPhoton_S.Constans.strData_Help_Path)
            End If
            ' The flash folder is made only on the device, because the stick list below has no
            ' counterpart for it.
            If Not System.IO.Directory.Exists(mPhoton_S.Constans.strData_Flash_Path) Then
                System.IO.Directory.CreateDirectory(mPhoton_S.Constans.strData_Flash_Path)
            End If
            If Not System.IO.Directory.Exists(mPhoton_S.Constans.strData_Image_Path) Then
                System.IO.Directory.CreateDirectory(mPhoton_S.Constans.strData_Image_Path)
            End If
            If Not System.IO.Directory.Exists(mPhoton_S.Constans.strData_Language_Path) Then
                System.IO.Directory.CreateDirectory(mPhoton_S.Constans.strData_Language_Path)
            End If
            If Not System.IO.Directory.Exists(mPhoton_S.Constans.strData_Printouts_Path) Then
                System.IO.Directory.CreateDirectory(mPhoton_S.Constans.strData_Printouts_Path)
            End If
            If Not System.IO.Directory.Exists(mPhoton_S.Constans.strData_Printscreen_Path) Then
                System.IO.Directory.CreateDirectory(mPhoton_S.Constans.strData_Printscreen_Path)
            End If
            If Not System.IO.Directory.Exists(mPhoton_S.Constans.strData_Templates_Path) Then
                System.IO.Directory.CreateDirectory(mPhoton_S.Constans.strData_Templates_Path)
            End If
            If Not System.IO.Directory.Exists(mPhoton_S.Constans.strData_Skins_Path) Then
                System.IO.Directory.CreateDirectory(mPhoton_S.Constans.strData_Skins_Path)
            End If
            If Not System.IO.Directory.Exists(mPhoton_S.Constans.strDB_Path) Then
                System.IO.Directory.CreateDirectory(mPhoton_S.Constans.strDB_Path)
            End If
            If Not System.IO.Directory.Exists(mPhoton_S.Constans.strDrivers_Path) Then
                System.IO.Directory.CreateDirectory(mPhoton_S.Constans.strDrivers_Path)
            End If
            If Not System.IO.Directory.Exists(mPhoton_S.Constans.strImport_Path) Then
                System.IO.Directory.CreateDirectory(mPhoton_S.Constans.strImport_Path)
            End If
            If Not System.IO.Directory.Exists(mPhoton_S.Constans.strResults_Path) Then
                System.IO.Directory.CreateDirectory(mPhoton_S.Constans.strResults_Path)
            End If
            If Not System.IO.Directory.Exists(mPhoton_S.Constans.strUpdate_Path) Then
                System.IO.Directory.CreateDirectory(mPhoton_S.Constans.strUpdate_Path)
            End If
            ' Runs only when a stick root is known. Len of Nothing is 0, so an unset value also
            ' skips this block.
            If Len(mPhoton_S.GlobalVariables.strActiveUSB) > 0 Then
                '--------------------------------------------------------------------------------------------------------------------
                'USB directory structure update
                '--------------------------------------------------------------------------------------------------------------------
                strTempPath = Replace(mPhoton_S.Constans.strBackup_Path, mPhoton_S.Constans.strHardDisk, mPhoton_S.GlobalVariables.strActiveUSB, 1, -1, CompareMethod.Binary)
                If Not System.IO.Directory.Exists(strTempPath) Then
                    System.IO.Directory.CreateDirectory(strTempPath)
                End If
                strTempPath = Replace(mPhoton_S.Constans.strData_Path, mPhoton_S.Constans.strHardDisk, mPhoton_S.GlobalVariables.strActiveUSB, 1, -1, CompareMethod.Binary)
                If Not System.IO.Directory.Exists(strTempPath) Then
                    System.IO.Directory.CreateDirectory(strTempPath)
                End If
                strTempPath = Replace(mPhoton_S.Constans.strData_Help_Path, mPhoton_S.Constans.strHardDisk,
                    mPhoton_S.GlobalVariables.strActiveUSB, 1, -1, CompareMethod.Binary)
                If Not System.IO.Directory.Exists(strTempPath) Then
                    System.IO.Directory.CreateDirectory(strTempPath)
                End If
                strTempPath = Replace(mPhoton_S.Constans.strData_Image_Path, mPhoton_S.Constans.strHardDisk, mPhoton_S.GlobalVariables.strActiveUSB, 1, -1, CompareMethod.Binary)
                If Not System.IO.Directory.Exists(strTempPath) Then
                    System.IO.Directory.CreateDirectory(strTempPath)
                End If
                strTempPath = Replace(mPhoton_S.Constans.strData_Language_Path, mPhoton_S.Constans.strHardDisk, mPhoton_S.GlobalVariables.strActiveUSB, 1, -1, CompareMethod.Binary)
                If Not System.IO.Directory.Exists(strTempPath) Then
                    System.IO.Directory.CreateDirectory(strTempPath)
                End If
                strTempPath = Replace(mPhoton_S.Constans.strData_Printouts_Path, mPhoton_S.Constans.strHardDisk, mPhoton_S.GlobalVariables.strActiveUSB, 1, -1, CompareMethod.Binary)
                If Not System.IO.Directory.Exists(strTempPath) Then
                    System.IO.Directory.CreateDirectory(strTempPath)
                End If
                strTempPath = Replace(mPhoton_S.Constans.strData_Printscreen_Path, mPhoton_S.Constans.strHardDisk, mPhoton_S.GlobalVariables.strActiveUSB, 1, -1, CompareMethod.Binary)
                If Not System.IO.Directory.Exists(strTempPath) Then
                    System.IO.Directory.CreateDirectory(strTempPath)
                End If
                strTempPath = Replace(mPhoton_S.Constans.strData_Templates_Path, mPhoton_S.Constans.strHardDisk, mPhoton_S.GlobalVariables.strActiveUSB, 1, -1, CompareMethod.Binary)
                If Not System.IO.Directory.Exists(strTempPath) Then
                    System.IO.Directory.CreateDirectory(strTempPath)
                End If
                strTempPath = Replace(mPhoton_S.Constans.strData_Skins_Path, mPhoton_S.Constans.strHardDisk, mPhoton_S.GlobalVariables.strActiveUSB, 1, -1, CompareMethod.Binary)
                If Not System.IO.Directory.Exists(strTempPath) Then
                    System.IO.Directory.CreateDirectory(strTempPath)
                End If
                strTempPath = Replace(mPhoton_S.Constans.strDB_Path, mPhoton_S.Constans.strHardDisk, mPhoton_S.GlobalVariables.strActiveUSB, 1, -1, CompareMethod.Binary)
                If Not System.IO.Directory.Exists(strTempPath) Then
                    System.IO.Directory.CreateDirectory(strTempPath)
                End If
                strTempPath = Replace(mPhoton_S.Constans.strDrivers_Path, mPhoton_S.Constans.strHardDisk, mPhoton_S.GlobalVariables.strActiveUSB, 1, -1, CompareMethod.Binary)
                If Not System.IO.Directory.Exists(strTempPath) Then
                    System.IO.Directory.CreateDirectory(strTempPath)
                End If
                strTempPath = Replace(mPhoton_S.Constans.strImport_Path, mPhoton_S.Constans.strHardDisk, mPhoton_S.GlobalVariables.strActiveUSB, 1, -1, CompareMethod.Binary)
                If Not System.IO.Directory.Exists(strTempPath) Then
                    System.IO.Directory.CreateDirectory(strTempPath)
                End If
                strTempPath = Replace(mPhoton_S.Constans.strResults_Path, mPhoton_S.Constans.strHardDisk, mPhoton_S.GlobalVariables.strActiveUSB, 1, -1, CompareMethod.Binary)
                If Not System.IO.Directory.Exists(strTempPath) Then
                    System.IO.Directory.CreateDirectory(strTempPath)
                End If
                strTempPath = Replace(mPhoton_S.Constans.strUpdate_Path, mPhoton_S.Constans.strHardDisk, mPhoton_S.GlobalVariables.strActiveUSB, 1, -1, CompareMethod.Binary)
                If Not System.IO.Directory.Exists(strTempPath) Then
                    System.IO.Directory.CreateDirectory(strTempPath)
                End If
            End If
        Catch ex As Exception
            ' strTempPath holds the last stick path computed. A failure on the device side
            ' therefore reports an empty path, while a stick failure names the folder that was
            ' being made.
            Dim mWin As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, _
                "USB strukture check", "Error update: " & strTempPath, False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            mWin.ShowDialog() : mWin.Dispose()

            ' Any failure, on the device or on the stick, marks the stick as absent for the rest
            ' of the program by clearing both globals.
            mPhoton_S.GlobalVariables.bolPenDrive = False
            mPhoton_S.GlobalVariables.strActiveUSB = ""
        End Try
        '--------------------------------------------------------------------------------------------------------------------
    End Sub

    Public Sub mSynchronize_Help()
        Dim intAInc As Integer = 0
        Dim intBInc As Integer = 0

        Try
            ' strActiveUSB is joined directly to the relative folder name, so it has to end with a
            ' path separator.
            strTemp_Path = mPhoton_S.GlobalVariables.strActiveUSB & "mPhoton\data\help\"

            If System.IO.Directory.Exists(strTemp_Path) Then
                '--------------------------------------------------------------------------------------------------------------------
                'Proveriti verziju na USB-u
                '--------------------------------------------------------------------------------------------------------------------
                strTemp_File = strTemp_Path & "version.txt"
                If System.IO.File.Exists(strTemp_File) Then
                    aStreamReader = New System.IO.StreamReader(strTemp_File)
                    Try
                        ' The text from ReadToEnd is converted implicitly to Integer. If the
                        ' content is not numeric, the conversion throws, Finally still closes the
                        ' reader, and the outer Catch reports the error without copying anything.
                        intVersion_Usb = aStreamReader.ReadToEnd
                    Finally
                        aStreamReader.Close()
                    End Try
                Else
                    ' A stick without version.txt counts as version 0. If neither side has the
                    ' file, nothing is copied.
                    intVersion_Usb = 0
                End If
                '--------------------------------------------------------------------------------------------------------------------
                'Provviti verziju na uredjaju
                '--------------------------------------------------------------------------------------------------------------------
                strTemp_File = mPhoton_S.Constans.strData_Help_Path & "version.txt"
                If System.IO.File.Exists(strTemp_File) Then
                    aStreamReader = New System.IO.StreamReader(strTemp_File)
                    Try
                        intVersion_Dev = aStreamReader.ReadToEnd
                    Finally
                        aStreamReader.Close()
                    End Try
                Else
                    intVersion_Dev = 0
                End If

                ' Only a strictly higher stick version triggers a copy: stick 3 over device 2
                ' copies, but equal versions do not.
                If intVersion_Usb > intVersion_Dev Then

                    UsbDirInfo = New System.IO.DirectoryInfo(strTemp_Path)
                    ' Only the direct subfolders of the help folder are walked, so files in deeper
                    ' folders are not copied.
                    UsbDirList = UsbDirInfo.GetDirectories
                    '--------------------------------------------------------------------------------------------------------------------
                    'Kopiranje fajlova na uredjaj
                    '--------------------------------------------------------------------------------------------------------------------
                    If Not System.IO.Directory.Exists(mPhoton_S.Constans.strData_Help_Path) Then
                        System.IO.Directory.CreateDirectory(mPhoton_S.Constans.strData_Help_Path)
                    End If
                    '--------------------------------------------------------------------------------------------------------------------
                    For intAInc = 0 To UsbDirList.Length - 1
                        DirInfo = New System.IO.DirectoryInfo(UsbDirList(intAInc).FullName)
                        FileList = DirInfo.GetFiles()
                        ' A subfolder with no files is skipped, so it is never created on the
                        ' device.
                        If FileList.Length > 0 Then
                            ' DevicePath maps the stick folder to its device twin. The folder is
                            ' created first because File.Copy does not create folders.
                            strDirCopy = DevicePath(UsbDirList(intAInc).FullName)
                            If Not System.IO.Directory.Exists(strDirCopy) Then
                                System.IO.Directory.CreateDirectory(strDirCopy)
                            End If
                            For intBInc = 0 To FileList.Length - 1
                                strFileCopy = DevicePath(FileList(intBInc).FullName)
                                ' Overwrite is True, so device files with the same name are
                                ' replaced. Device files that are not on the stick are kept.
                                System.IO.File.Copy(FileList(intBInc).FullName, strFileCopy, True)
                            Next intBInc
                        End If
                    Next intAInc
                    '--------------------------------------------------------------------------------------------------------------------
                    System.IO.File.Copy(strTemp_Path & "\styles.css", mPhoton_S.Constans.strData_Help_Path & "\styles.css", True)
                    ' version.txt is copied last, so an interrupted copy leaves the device's old
                    ' version in place and the next run copies again.
                    System.IO.File.Copy(strTemp_Path & "\version.txt", mPhoton_S.Constans.strData_Help_Path & "\version.txt", True)
                End If
            End If

        Catch ex As Exception
            ' The full exception text follows the localized message and is shown with top-left
            ' alignment.
            Dim mWin As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, _
                "Help synchronize", mPhoton_S.GlobalVariables.arrLang("mDecision_016") & vbNewLine & vbNewLine & ex.ToString, True, clsLabel2.TextAlignType.TopLeft, Nothing, Nothing)
            mWin.ShowDialog() : mWin.Dispose()
        End Try
    End Sub

    ''' <summary>The device's path of a path on the stick: Mono's FullName has "/" where strActiveUSB has "\".</summary>
    Private Function DevicePath(ByVal strUsbPath As String) As String
        ' Slashes are normalized before the prefix swap because the match is exact and
        ' case-sensitive. A path without strActiveUSB in it is returned unmodified, still pointing
        ' at the stick.
        Return Replace(strUsbPath.Replace("/"c, "\"c), mPhoton_S.GlobalVariables.strActiveUSB, mPhoton_S.Constans.strHardDisk, 1, -1, CompareMethod.Binary)
    End Function

End Module
