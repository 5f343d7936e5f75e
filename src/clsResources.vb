' Sets up the application's folders on the device, seeds them with bundled files and registry
' settings, and serves images from a packed skin (.skn) file. InitFolders reads the storage and
' desktop locations from the registry and fills the shared path fields in Constans and clsLang.
' Init relies on those paths: it writes the default files, lists the skins and loads "Default".
' LoadStyle keeps one skin file open in a shared stream and reader, and loadKeys indexes it into
' obKeys. getBitmap and getBitmapStream then seek that same stream for each key, and Dispose
' closes it and empties both collections.
Imports System.IO
Imports Microsoft.Win32
Imports System.Collections.ObjectModel

Public Class clsResources
    ''' <summary>
    ''' Locates one resource inside the open skin file: position is the byte offset its data starts
    ''' at, and length is the number of bytes to read from there.
    ''' </summary>
    Private Structure ResoursePointers
        Dim position As Integer
        Dim length As Integer
    End Structure


    Public Shared StyleName As String
    ''' <summary>
    ''' Names of the skins found by Init: the file names from the skins folder, without the ".skn"
    ''' extension.
    ''' </summary>
    Public Shared Styles As Collection
    Private Shared strStylePath As String
    ''' <summary>
    ''' Maps each resource key to its ResoursePointers. It is rebuilt by loadKeys on every
    ''' successful LoadStyle, so it holds the keys of the current skin only.
    ''' </summary>
    Public Shared obKeys As Collection
    ''' <summary>
    ''' Stays open between calls so that getBitmap and getBitmapStream can seek it. Each read moves
    ''' the shared position, so no other code should move it between a seek and its read.
    ''' </summary>
    Private Shared fsResourcesStream As FileStream = Nothing
    Private Shared frResourcesReader As BinaryReader = Nothing


    Public Shared Sub InitFolders()
        Dim stmp As String
        Dim rkey As RegistryKey
        ' get profiles on HARD DISK device 
        rkey = Registry.LocalMachine.OpenSubKey("System\StorageManager\Profiles\HDProfile\", True)
        ' if the profile exists, get its data 
        If Not rkey Is Nothing Then
            ' If the registry has no "Folder" value, the name falls back to "Hard Disk", which
            ' gives strHardDisk "\Hard Disk\". If the key itself is missing, strHardDisk keeps
            ' whatever value it had before this call.
            GlobalVariables.strHardDiskName = CStr(rkey.GetValue("Folder", "Hard Disk"))
            Constans.strHardDisk = "\" & GlobalVariables.strHardDiskName & "\"
            rkey.Flush()
            rkey.Close()
        End If


        ' get desktop folder
        rkey = Registry.LocalMachine.OpenSubKey("System\Explorer\Shell Folders\", True)
        ' if the profile exists, get its data 
        If Not rkey Is Nothing Then
            ' When the key is absent, strDesktop_Path is left untouched rather than set to the
            ' default.
            Constans.strDesktop_Path = CStr(rkey.GetValue("Desktop", "\Windows\Desktop"))
            rkey.Flush()
            rkey.Close()
        End If


        '--------------------------------------------------


        ' directories for whole system
        '   １　EZｼｽﾃﾑのｿﾌﾄｳｪｱ関連
        Constans.strPhoton_Path = Constans.strHardDisk & "mPhoton\"
        ' Every path below is built by plain concatenation from strHardDisk. All folder paths
        ' therefore end with "\", and a different storage name moves the whole tree.
        Constans.strPhoton_ExePath = Constans.strPhoton_Path & "mPhoton_S.exe"

        '   ２　ﾃﾞｰﾀベース用ﾌｫﾙﾀﾞｰ
        Constans.strDB_Path = Constans.strPhoton_Path & "database\"
        Constans.strDB_FilePath = Constans.strDB_Path & "mPhotonBase2.sdf"
        ' strDBmirror_File, like the other file-name constants joined here, comes from Constans
        ' and is only combined with the folder here.
        Constans.strDBmirror_FilePath = Constans.strDB_Path & Constans.strDBmirror_File

        '   ２　ｱｯﾌﾟﾃﾞｰﾄ用ﾌｫﾙﾀﾞｰ
        Constans.strUpdate_Path = Constans.strPhoton_Path & "update\"
        Constans.strUpdate_ExePath = Constans.strUpdate_Path & "mUpdate_S.exe"

        Constans.strResults_Path = Constans.strPhoton_Path & "results\"

        '   5  バックアップ用フォルダー
        '   ｾｯｼｮﾝごとのを加えて２種類
        Constans.strBackup_Path = Constans.strPhoton_Path & "backup\"
        Constans.strDBAutoBackup_FilePath = Constans.strBackup_Path & Constans.strDBAutoBackup_File
        '      ｲﾝﾎﾟｰﾄ用フォルダー
        Constans.strImport_Path = Constans.strPhoton_Path & "import\"

        '      movies, photos, docs etc..
        Constans.strData_Path = Constans.strPhoton_Path & "data\"
        Constans.strData_Printscreen_Path = Constans.strData_Path & "printscreen\"
        Constans.strData_Printouts_Path = Constans.strData_Path & "printouts\"
        Constans.strData_Templates_Path = Constans.strData_Path & "templates\"
        Constans.strData_Flash_Path = Constans.strData_Path & "flash\"
        Constans.strData_Help_Path = Constans.strData_Path & "help\"
        Constans.strData_Image_Path = Constans.strData_Path & "image\"
        Constans.strData_Skins_Path = Constans.strData_Path & "skins\"
        Constans.strData_Language_Path = Constans.strData_Path & "language\"

        Constans.strDrivers_Path = Constans.strPhoton_Path & "drivers\"
        ' This is the same folder as strDrivers_Path; checkDrivers_FTDI creates that folder before
        ' writing this DLL into it.
        Constans.strDrivers_FtdiDll = Constans.strPhoton_Path & "drivers\FTDI_SER.DLL"

        Constans.langIndexPath = Constans.strPhoton_Path & "langIndex.lng"
        Constans.strFailurelogPath = Constans.strPhoton_Path & Constans.strFailureLog

        ' directories for factoty purposes (folder with programs used during manufacturing process)
        Constans.strFactory_Path = Constans.strHardDisk & "Tools\factory\"
        ' This path is built from the storage root rather than from strPhoton_Path, so it points
        ' into the Tools tree.
        Constans.strFactoryFirmware_Path = Constans.strHardDisk & "Tools\Firmware\mPhoton_S.exe"

        Constans.strIxralorTemplates_Path = Constans.strData_Path & "ixralor\"


        ' language location
        clsLang.strLangFile_Default = Constans.strData_Language_Path & "slang_default.lng"
        clsLang.strLangFile_User = Constans.strData_Language_Path & "slang_user.lng"


    End Sub

    ''' <summary>
    ''' Must run after InitFolders. The order here matters: the default files, including
    ''' Default.skn, are written first, so the skin listing and LoadStyle("Default") can find them.
    ''' </summary>
    Public Shared Sub Init()
        checkDefaultFiles()

        Styles = New Collection
        For Each f As String In Directory.GetFiles(Constans.strData_Skins_Path)
            ' String.Equals is case-sensitive, so a file such as "Blue.SKN" is not listed. Style
            ' names keep the case of the file name.
            If IO.Path.GetExtension(f).Equals(".skn") Then
                Styles.Add(Path.GetFileNameWithoutExtension(f))
            End If
        Next
        ' If Default.skn could not be written, LoadStyle leaves obKeys unset and later getBitmap
        ' calls fail into their catch block.
        LoadStyle("Default")
    End Sub

    Public Shared Sub LoadStyle(ByVal strStyleName As String)
        ' An empty name selects "Default"; for example "" gives the path strData_Skins_Path &
        ' "Default.skn".
        If strStyleName = "" Then
            strStyleName = "Default"
        End If
        StyleName = strStyleName
        strStylePath = Constans.strData_Skins_Path & StyleName & ".skn"

        ' StyleName is already updated at this point. On a missing file, the previously opened
        ' skin and its keys stay in use even though StyleName names the new one.
        If Not File.Exists(strStylePath) Then
            Exit Sub
        End If


        ' The reader is closed before the stream it wraps. Both fields are cleared so a failure in
        ' the FileStream constructor does not leave stale handles behind.
        If Not frResourcesReader Is Nothing Then
            frResourcesReader.Close()
            frResourcesReader = Nothing
        End If
        If Not fsResourcesStream Is Nothing Then
            fsResourcesStream.Close()
            fsResourcesStream = Nothing
        End If
        fsResourcesStream = New FileStream(strStylePath, FileMode.Open, FileAccess.Read)
        frResourcesReader = New BinaryReader(fsResourcesStream)
        ' loadKeys walks the whole file once and leaves the stream at position 0, ready for
        ' getBitmap to seek.
        loadKeys()
    End Sub

    ''' <summary>
    ''' Returns Nothing when the key is unknown or reading fails. The message box for an unknown key
    ''' appears only under a debugger, but any exception always shows one.
    ''' </summary>
    Public Shared Function getBitmap(ByVal key As String) As Bitmap
        Dim bitsPrt As ResoursePointers
        Dim image As Bitmap = Nothing
        Try
            If obKeys.Contains(key) Then
                bitsPrt = obKeys(key)
                fsResourcesStream.Position = bitsPrt.position
                ' If fewer than length bytes remain in the file, ReadBytes returns a shorter
                ' array. The MemoryStream constructor then throws, and the catch block reports the
                ' key.
                Dim bufbitStream As New IO.MemoryStream(frResourcesReader.ReadBytes(bitsPrt.length), 0, bitsPrt.length, False, True)
                Dim bufImage As Bitmap = New Bitmap(bufbitStream)
                ' The decoded bitmap is redrawn into a fresh Bitmap. A GDI+ bitmap built from a
                ' stream needs that stream to stay open, while this copy stands alone and lets the
                ' buffer stream be closed below.
                image = New Bitmap(bufImage.Width, bufImage.Height)
                Dim gr As Graphics = Graphics.FromImage(image)
                gr.DrawImage(bufImage, New Rectangle(0, 0, bufImage.Width, bufImage.Height), 0, 0, bufImage.Width, bufImage.Height, GraphicsUnit.Pixel, New System.Drawing.Imaging.ImageAttributes)
                gr.Dispose()
                bufImage.Dispose()
                bufbitStream.Close()
            ElseIf Debugger.IsAttached Then
                MessageBox.Show("No resources for key: " & key)
            End If
        Catch ex As Exception
            MessageBox.Show("No resources for key: " & key)
        End Try
        Return image
    End Function


    ''' <summary>
    ''' Returns the raw stored bytes of a resource without decoding them. The caller owns the
    ''' returned stream, and gets Nothing when the key is missing or the read fails.
    ''' </summary>
    Public Shared Function getBitmapStream(ByVal key As String) As MemoryStream
        Dim bitsPrt As ResoursePointers
        Dim memStream As MemoryStream = Nothing
        Try
            If obKeys.Contains(key) Then
                bitsPrt = obKeys(key)
                fsResourcesStream.Position = bitsPrt.position
                ' The stream is read-only but publicly visible, so the caller can use GetBuffer on
                ' it.
                memStream = New MemoryStream(frResourcesReader.ReadBytes(bitsPrt.length), 0, bitsPrt.length, False, True)
            ElseIf Debugger.IsAttached Then
                MessageBox.Show("No resources for key: " & key)
            End If
        Catch ex As Exception
            MessageBox.Show("No resources for key: " & key)
        End Try
        Return memStream
    End Function

    ''' <summary>
    ''' Expects the file as a sequence of records until end of stream. Each record is a
    ''' length-prefixed string key, then an Int32 length, then an Int32 position, then the resource
    ''' bytes.
    ''' </summary>
    Private Shared Sub loadKeys()
        obKeys = New Collection
        Dim resKey As String
        Dim bitsPrt As ResoursePointers
        Try
            ' A truncated last record makes a Read call throw. The error is shown, and the keys
            ' read so far stay in obKeys.
            While fsResourcesStream.Position < fsResourcesStream.Length
                resKey = frResourcesReader.ReadString
                bitsPrt.length = frResourcesReader.ReadInt32
                bitsPrt.position = frResourcesReader.ReadInt32
                ' Collection.Add throws on a duplicate key. That ends the loop through the catch
                ' block, and the reset to position 0 below is skipped.
                obKeys.Add(bitsPrt, resKey)
                ' Skips over the resource data, assuming it immediately follows its header. Reads
                ' later seek by the stored position, not by this running offset.
                fsResourcesStream.Position += bitsPrt.length
            End While
            fsResourcesStream.Position = 0
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error...", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the driver setup first, then places the bundled files. Each folder is created before
    ''' its files, because writeFile silently swallows the error a missing folder would cause.
    ''' </summary>
    Private Shared Sub checkDefaultFiles()
        checkDrivers_FTDI()

        ' These two DLLs are written only when absent. They go into strPhoton_Path, which this
        ' method does not create.
        writeFile(Constans.strPhoton_Path & "ImageLoader.dll", My.Resources.ImageLoader, False)
        writeFile(Constans.strPhoton_Path & "ICSharpCode.SharpZipLib.dll", My.Resources.ICSharpCode_SharpZipLib, False)

        If Not Directory.Exists(Constans.strData_Path) Then Directory.CreateDirectory(Constans.strData_Path)
        If Not Directory.Exists(Constans.strData_Templates_Path) Then Directory.CreateDirectory(Constans.strData_Templates_Path)
        ' This overload looks up the resource named after the file without its extension, so
        ' "prnTemplate.xsd" is filled from the resource "prnTemplate".
        writeFile(Constans.strData_Templates_Path & "prnTemplate.xsd", True)
        writeFile(Constans.strData_Templates_Path & "tmplFirm.xml", True)
        writeFile(Constans.strData_Templates_Path & "tmplFuel.xml", True)
        writeFile(Constans.strData_Templates_Path & "tmplImage.xml", True)
        writeFile(Constans.strData_Templates_Path & "tmplObject.xml", True)
        writeFile(Constans.strData_Templates_Path & "tmplPerson.xml", True)
        writeFile(Constans.strData_Templates_Path & "tmplPrintout.xml", True)
        writeFile(Constans.strData_Templates_Path & "tmplPrintScr.xml", True)
        writeFile(Constans.strData_Templates_Path & "tmplResults.xml", True)
        If Not Directory.Exists(Constans.strData_Language_Path) Then Directory.CreateDirectory(Constans.strData_Language_Path)
        ' The same English resource is written under two names, so slang_default.lng matches
        ' slang_gb.lng after every start.
        writeFile(Constans.strData_Language_Path & "slang_default.lng", My.Resources.slang_gb, True)
        writeFile(Constans.strData_Language_Path & "slang_gb.lng", My.Resources.slang_gb, True)
        writeFile(Constans.strData_Language_Path & "slang_pl.lng", My.Resources.slang_pl, True)
        writeFile(Constans.strData_Language_Path & "slang_de.lng", My.Resources.slang_de, True)
        If Not Directory.Exists(Constans.strIxralorTemplates_Path) Then Directory.CreateDirectory(Constans.strIxralorTemplates_Path)
        writeFile(Constans.strIxralorTemplates_Path & "ixralorFonts.mf", My.Resources.ixralorFonts, True)
        If Not Directory.Exists(Constans.strData_Skins_Path) Then Directory.CreateDirectory(Constans.strData_Skins_Path)
        writeFile(Constans.strData_Skins_Path & "Default.skn", My.Resources.Default_Skin, True)

        ' Resource lookup uses the name "autoexec", and the file is placed in the storage root
        ' rather than the application folder.
        writeFile(Constans.strHardDisk & "autoexec.bat", True) ' we override autoexec.bat file if exists. 

        If Not Directory.Exists(Constans.strData_Flash_Path) Then Directory.CreateDirectory(Constans.strData_Flash_Path)
        ' One shared resource fills all seven 25-series files, and another fills the seven
        ' 32-series files below. Only SensMulti_24 has its own resource.
        writeFile(Constans.strData_Flash_Path & "SensIR CH4_25.EEP", My.Resources.SensIR_25, True)
        writeFile(Constans.strData_Flash_Path & "SensIR CO_25.EEP", My.Resources.SensIR_25, True)
        writeFile(Constans.strData_Flash_Path & "SensIR CO2_25.EEP", My.Resources.SensIR_25, True)
        writeFile(Constans.strData_Flash_Path & "SensIR NO_25.EEP", My.Resources.SensIR_25, True)
        writeFile(Constans.strData_Flash_Path & "SensIR NO2_25.EEP", My.Resources.SensIR_25, True)
        writeFile(Constans.strData_Flash_Path & "SensIR N2O_25.EEP", My.Resources.SensIR_25, True)
        writeFile(Constans.strData_Flash_Path & "SensIR SO2_25.EEP", My.Resources.SensIR_25, True)
        writeFile(Constans.strData_Flash_Path & "SensMulti_24.EEP", My.Resources.SensMulti_24, True)
        writeFile(Constans.strData_Flash_Path & "SensIR CH4_32.EEP", My.Resources.SensIR_32, True)
        writeFile(Constans.strData_Flash_Path & "SensIR CO_32.EEP", My.Resources.SensIR_32, True)
        writeFile(Constans.strData_Flash_Path & "SensIR CO2_32.EEP", My.Resources.SensIR_32, True)
        writeFile(Constans.strData_Flash_Path & "SensIR NO_32.EEP", My.Resources.SensIR_32, True)
        writeFile(Constans.strData_Flash_Path & "SensIR NO2_32.EEP", My.Resources.SensIR_32, True)
        writeFile(Constans.strData_Flash_Path & "SensIR N2O_32.EEP", My.Resources.SensIR_32, True)
        writeFile(Constans.strData_Flash_Path & "SensIR SO2_32.EEP", My.Resources.SensIR_32, True)


        ' OK now some registry keys for colors, etc...
        Dim rkey As Microsoft.Win32.RegistryKey
        '' fonts directory
        rkey = Registry.LocalMachine.OpenSubKey("System\Explorer\Shell Folders\", True)
        ' Sets the shell's Fonts folder to Tools\Fonts on the same storage, only when the Shell
        ' Folders key already exists.
        If Not rkey Is Nothing Then
            rkey.SetValue("Fonts", Constans.strHardDisk & "Tools\Fonts", RegistryValueKind.String)
            rkey.Flush()
            rkey.Close()
        End If


        ' we override old registry values for programs to be started
        Dim bKeyData() As Byte = {&H14, &H0, &H1E, &H0}
        rkey = Registry.LocalMachine.OpenSubKey("init\", True)
        If Not rkey Is Nothing Then
            ' The same byte array is stored as the dependency value for both launch entries. Its
            ' contents are written as given and not interpreted here.
            rkey.SetValue("Depend40", bKeyData, RegistryValueKind.Binary)
            rkey.SetValue("Launch40", Constans.strPhoton_ExePath, RegistryValueKind.String)
            rkey.Flush()
            rkey.Close()
        End If

        ' The init key is reopened because the previous block closed it. The same absence check
        ' applies.
        rkey = Registry.LocalMachine.OpenSubKey("init\", True)
        If Not rkey Is Nothing Then
            Dim sBuff As String = Constans.strHardDisk & "Tools\winvnc.exe"
            rkey.SetValue("Depend35", bKeyData, RegistryValueKind.Binary)
            rkey.SetValue("Launch35", sBuff, RegistryValueKind.String)
            rkey.Flush()
            rkey.Close()
        End If

        ' dispose all ImageStream objects wchich are not needed in application
        My.Resources.ResourceManager.ReleaseAllResources()

        ' set tools hidden. unneed to explore. 
        Dim di As New DirectoryInfo(Constans.strHardDisk & "Tools\")
        ' Assigning Attributes replaces all attributes of the Tools folder with Hidden alone
        ' rather than adding Hidden to them. This throws if the folder does not exist.
        di.Attributes = FileAttributes.Hidden
    End Sub

    ''' <summary>
    ''' Installs the USB serial driver DLL and registers it. It writes the client driver settings, a
    ''' child key for index 0 and the load-client entry that points to the DLL.
    ''' </summary>
    Private Shared Sub checkDrivers_FTDI()
        ''  set REGISTRY to ftdi driver
        ' 1. create driver folder
        If Not Directory.Exists(Constans.strDrivers_Path) Then
            Directory.CreateDirectory(Constans.strDrivers_Path)
        End If
        ' 2. write FTDI_SER.DLL file to folder
        writeFile(Constans.strDrivers_FtdiDll, My.Resources.ftdi_ser, False)

        Dim rkey As RegistryKey
        rkey = Registry.LocalMachine.OpenSubKey("Drivers\USB\ClientDrivers\FTDI_DEVICE\", True) 'for 2407 (Polish device)
        ' CreateSubKey is used only when the key is missing, so existing values under it are
        ' overwritten by the SetValue calls rather than removed.
        If rkey Is Nothing Then
            rkey = Registry.LocalMachine.CreateSubKey("Drivers\USB\ClientDrivers\FTDI_DEVICE") ' for 2403 (Chinese device)
        End If


        If Not rkey Is Nothing Then
            rkey.SetValue("Index", 3, RegistryValueKind.DWord)
            rkey.SetValue("InitialIndex", 3, RegistryValueKind.DWord)
            rkey.SetValue("DeviceArrayIndex", 0, RegistryValueKind.DWord)
            rkey.SetValue("Version", "1.1.0.6", RegistryValueKind.String)
            rkey.SetValue("Prefix", "COM", RegistryValueKind.String)
            rkey.SetValue("Dll", Constans.strDrivers_FtdiDll, RegistryValueKind.String)
            ' The configuration bytes are stored verbatim, both here and in the mPrn0000 child
            ' key.
            Dim bKeyData() As Byte = _
                    {&H1, &H4, &H0, &H0, _
                     &H10, &H27, &H88, &H13, _
                     &HC4, &H9, &HE2, &H4, _
                     &H71, &H2, &H38, &H41, _
                     &H9C, &H80, &H4E, &HC0, _
                     &H34, &H0, &H1A, &H0, _
                     &HD, &H0, &H6, &H40, _
                     &H3, &H80, &H0, &H0, _
                     &HD2, &H80}
            rkey.SetValue("ConfigData", bKeyData, RegistryValueKind.Binary)
            'create sub key for index 0
            Dim parentKey As RegistryKey = rkey
            ' The parent handle is kept in parentKey so it can be closed after the child, which
            ' reuses the rkey variable.
            rkey = rkey.CreateSubKey("mPrn0000")
            rkey.SetValue("InitialIndex", 9, RegistryValueKind.DWord)
            rkey.SetValue("ConfigData", bKeyData, RegistryValueKind.Binary)
            rkey.Flush()
            rkey.Close()
            parentKey.Close()
        End If

        ' CreateSubKey opens the key if it already exists, so this runs on every start and
        ' rewrites only the Dll value.
        rkey = Registry.LocalMachine.CreateSubKey("Drivers\USB\LoadClients\Default\Default\255\FTDI_DEVICE")
        If Not rkey Is Nothing Then
            rkey.SetValue("Dll", Constans.strDrivers_FtdiDll, RegistryValueKind.String)
            rkey.Flush()
            rkey.Close()
        End If
    End Sub


    ''' <summary>
    ''' Writes raw bytes to path. With overwrite False, an existing file is kept as is. Every
    ''' exception is swallowed, so a failed write leaves no file or a partial one without any
    ''' report.
    ''' </summary>
    Private Shared Sub writeFile(ByVal path As String, ByVal buffer() As Byte, Optional ByVal overwrite As Boolean = True)
        Dim fsSource As FileStream = Nothing
        Dim binWriter As BinaryWriter = Nothing
        Try
            ' Or evaluates both sides, and the file is written when it is missing or when
            ' overwriting is requested.
            If Not File.Exists(path) Or overwrite Then
                ' FileMode.Create truncates an existing file, so shorter new content does not
                ' leave old bytes at the end.
                fsSource = New FileStream(path, FileMode.Create)
                binWriter = New BinaryWriter(fsSource)
                binWriter.Write(buffer)
            End If

        Catch ex As Exception

        Finally
            ' Closing the writer also closes the stream. The second Close on fsSource is harmless
            ' and also covers the case where the writer was never created.
            If Not binWriter Is Nothing Then
                binWriter.Close()
            End If
            If Not fsSource Is Nothing Then
                fsSource.Close()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Text counterpart of the byte overload. The content comes from the application resources,
    ''' keyed by the file name without its extension.
    ''' </summary>
    Private Shared Sub writeFile(ByVal strPath As String, Optional ByVal overwrite As Boolean = False)
        Dim fsSource As FileStream = Nothing
        Dim binWriter As StreamWriter = Nothing
        Dim buffer As String
        overwrite = True
        Try
            If Not File.Exists(strPath) Or overwrite Then
                ' When no resource has that name, GetObject returns Nothing, StreamWriter writes
                ' nothing and the file ends up empty.
                buffer = My.Resources.ResourceManager.GetObject(Path.GetFileNameWithoutExtension(strPath), My.Resources.Culture)
                fsSource = New FileStream(strPath, FileMode.Create)
                binWriter = New StreamWriter(fsSource)
                binWriter.Write(buffer)
            End If

        Catch ex As Exception

        Finally
            If Not binWriter Is Nothing Then
                binWriter.Close()
            End If
            If Not fsSource Is Nothing Then
                fsSource.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Closes the current skin's reader and stream and empties obKeys and Styles. The fields keep
    ''' their closed objects, so getBitmap after this fails into its catch block until LoadStyle
    ''' opens a skin again.
    ''' </summary>
    Public Shared Sub Dispose()
        If Not frResourcesReader Is Nothing Then
            frResourcesReader.Close()
        End If
        If Not fsResourcesStream Is Nothing Then
            fsResourcesStream.Close()
        End If
        obKeys.Clear()
        Styles.Clear()
    End Sub

End Class
