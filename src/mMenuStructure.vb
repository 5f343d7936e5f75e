''' <summary>
''' Builds and navigates a menu of many levels held in one flat array of mMenuItem. Each level is a
''' run of consecutive items, and an item opens a child level by storing that level's first index,
''' or 65535 when it opens nothing. Indices 0 to 115 hold fifteen fixed levels. From 116 on,
''' fourteen data-driven levels follow in a fixed order, filled from database queries, the sensor
''' list or the language list, with each start found by adding up the lengths before it. LoadMenu
''' must run before any navigation call; RebuiltMenuLevel later splices one data-driven level into a
''' new array and recomputes every start, every static link and the help texts keyed by index.
''' GoToNextLevel, PreviousSubLevel, ChangePosition and ResetMenu move the current level,
''' LoadLevelNames publishes its texts and absolute indices for drawing, and PageUp and PageDown
''' scroll seven items at a time.
''' </summary>
Public Class mMenuStructure
    ' Class uses on main screen menu and also on service options screen menu
    ' Contain code for creating menu structure
    Public Position As Int32 ' Select position in graphically represented list
    ''' <summary>
    ''' Absolute index in Photon_Menu of the first item of the level now shown; together with
    ''' LevelOptions it marks the window that LoadLevelNames copies out.
    ''' </summary>
    Public LevelStart As Int32 ' Start of this level in Photon_Menu
    ''' <summary>
    ''' Used as the index into LastPosition and PreviousLevelStart, which both hold entries 0 to 29,
    ''' so level numbers must stay within that range.
    ''' </summary>
    Public LevelNumber As Int32 ' Number of this level
    ''' <summary>
    ''' Can be smaller than the count stored on the level's items, because ServiceMenuCorrection
    ''' cuts level 9 down to 10 options.
    ''' </summary>
    Public LevelOptions As Int32 ' Number of options in this level
    Public OptionsNames() As String ' Names of the options in this level
    ''' <summary>
    ''' Holds absolute indices, not positions; for example a level starting at 24 with 5 options
    ''' gives 24, 25, 26, 27 and 28.
    ''' </summary>
    Public OptionsNumbers() As Int32 ' List of options in index of Photon_menu
    ''' <summary>
    ''' Set to the old LevelOptions just before every move to another level, so it always describes
    ''' the level that was left.
    ''' </summary>
    Public PrevLevelOptions As Int32 'Number of options in Prev level (before this level)
    ''' <summary>
    ''' GoToNextLevel grows it as a path joined with " / ", while FindLevelName replaces it with the
    ''' parent item's text alone.
    ''' </summary>
    Public LevelName As String 'Name of this level (similar to path)
    ''' <summary>
    ''' For each level number, the start index of the level from which that level was last entered
    ''' by GoToNextLevel; entry 0 is set to 65535 in New to mark the root as having no parent.
    ''' </summary>
    Private PreviousLevelStart(29) As Int32
    ''' <summary>
    ''' Start and length pairs of the data-driven levels. A length counts every item of the level,
    ''' including the closing item where the level has one. Every start is derived by
    ''' FindLevelsStart, so a length change must be followed by FindLevelsStart and
    ''' CorrectStaticMenu.
    ''' </summary>
    Public FuelListStart As Int32
    Public FuelListLength As Int32
    ''' <summary>
    ''' Both fuel levels come from the same active-fuel query, but level 15 adds a closing item and
    ''' level 29 does not; with 3 active fuels FuelDBListLength is 4 and FuelListLength is 3.
    ''' </summary>
    Public FuelDBListLength As Int32
    Public FuelDBListStart As Int32
    Public UsersLevelStart As Int32
    Public UsersLevelLength As Int32
    Public ClientsLevelLength As Int32
    Public ClientsLevelStart As Int32
    Public ObjectsLevelStart As Int32
    Public ObjectsLevelLength As Int32
    Public CompanyLevelStart As Int32
    Public CompanyLevelLength As Int32
    Public SessionsLevelStart As Int32
    Public SessionsLevelLength As Int32
    Public ImageFilesLevelLength As Int32
    Public ImageFilesLevelStart As Int32
    Public PrintoutFilesLevelLength As Int32
    Public PrintoutFilesLevelStart As Int32
    Public TemplateFilesLevelLength As Int32
    Public TemplateFilesLevelStart As Int32
    Public PrintScrFilesLevelLength As Int32
    Public PrintScrFilesLevelStart As Int32
    ''' <summary>
    ''' Taken from GlobalVariables.intSensorsCount rather than from a query.
    ''' </summary>
    Public GasListLevelLength As Int32
    Public GasListLevelStart As Int32
    ''' <summary>
    ''' The number of available languages plus one closing item.
    ''' </summary>
    Public LangsLevelStart As Int32
    Public LangsLevelLength As Int32
    Public ArchiveDBLevelStart As Int32
    Public ArchiveDBLevelLength As Int32
    ''' <summary>
    ''' Where the quick menu opens the menu: the start items of the fixed levels 1 (settings), 5
    ''' (work modes), 2 (zeroing), 3 (analyser settings) and 4 (database editors), and the level
    ''' number of the sessions list, which ReloadMenu takes.
    ''' </summary>
    Public ReadOnly ParametersTmp01 As Int32 = 16
    Public ReadOnly ModesMode As Int32 = 42
    Public ReadOnly ZeroSetLeftTopMenu As Int32 = 24
    Public ReadOnly AnalyzerSettings As Int32 = 29
    Public ReadOnly Database As Int32 = 36
    Public ReadOnly Sessions As Int32 = 20

    ' Results of retrieving data for creating each level (used for minimal redrawing of menu)
    Public ClientsList As Collection() = Nothing
    Public ObjectsList As Collection() = Nothing
    Public UsersList As Collection() = Nothing
    ''' <summary>
    ''' Shared by CreateFuelDBlistLevel and CreateFuelListLevel, so it holds whatever the later of
    ''' the two calls read.
    ''' </summary>
    Public ActiveFuelsTable As Collection() = Nothing
    Public CompanyList As Collection() = Nothing
    Public SessionsList As Collection() = Nothing
    Public ImageFilesList As Collection() = Nothing
    Public PrintoutFilesList As Collection() = Nothing
    Public TemplateFilesList As Collection() = Nothing
    Public PrintScrFilesList As Collection() = Nothing
    Public SensorsFlashList As Collection = Nothing
    Public ArchiveDBFilesList As Collection() = Nothing
    ' Collection of menu level names and descriptions of every item in every level
    Private Photon_Menu() As mMenuItem = Nothing
    ''' <summary>
    ''' The scroll position last used on each level number, restored when that level is entered
    ''' again.
    ''' </summary>
    Private LastPosition(29) As Int32

    ''' <summary>
    ''' LoadMenu must come first because LevelOptions is then read from item 0; the menu opens on
    ''' root level 0, which starts at index 0.
    ''' </summary>
    Sub New()
        LoadMenu()
        ' Set variables
        LevelStart = 0
        Position = 0
        LevelNumber = 0
        PrevLevelOptions = 0
        LevelOptions = Photon_Menu(LevelStart).LevelOptions
        LoadLevelNames()
        LevelName = CStr(arrLang("mMenuStr_001"))
        For i As Int32 = 0 To LastPosition.Length - 1
            LastPosition(i) = 0
            PreviousLevelStart(i) = 0
        Next
        ' Only the root carries the 65535 marker, so PreviousSubLevel stops there and
        ' FindLevelName falls back to the root name.
        PreviousLevelStart(0) = 65535
    End Sub

    ''' <summary>
    ''' Assigns MenuSource(iFromSource to iToSource) into MenuDest from iFromDest onward. When
    ''' iToSource is below iFromSource, as in the head copy for a level starting at 0 (iToSource =
    ''' -1), nothing is copied. Neither array reference is replaced, though both are passed ByRef.
    ''' </summary>
    Public Sub CopyMenuPart(ByRef MenuSource As mMenuItem(), ByRef MenuDest As mMenuItem(), ByVal iFromSource As Int32, ByVal iFromDest As Int32, ByVal iToSource As Int32)
        Dim i As Int32
        Dim iSource As Int32
        Dim iDest As Int32

        For i = 0 To iToSource - iFromSource
            iDest = iFromDest + i
            ' These checks end the copy at the end of whichever array runs out first, instead of
            ' raising an index error.
            If iDest > MenuDest.Length - 1 Then
                Exit For
            End If
            iSource = iFromSource + i
            If iSource > MenuSource.Length - 1 Then
                Exit For
            End If

            MenuDest(iFromDest + i) = MenuSource(iFromSource + i)
        Next
    End Sub

    ''' <summary>
    ''' Refreshes one data-driven level, chosen by the level number its Create function stamps on
    ''' its items. Level 27 and any number outside the cases return at once. Each case first calls
    ''' the Create function without a menu, which queries again and returns the new count. Only when
    ''' that count differs from the stored length, or bolForceRebuilt is set, is a new array built.
    ''' Changes that keep the count the same therefore stay unseen unless forced.
    ''' </summary>
    Public Sub RebuiltMenuLevel(ByVal LevelNumber As Int32, Optional ByVal bolForceRebuilt As Boolean = False, Optional ByVal ShowProgress As Boolean = False, Optional ByVal ProgressTitle As String = "", Optional ByVal ProgressInfo As String = "")
        Dim iLevelOptions As Int32
        Dim NewMenu() As mMenuItem = Nothing

        Select Case LevelNumber
            Case 15 ' Fuels
                ' Level 15, the fuel list with a closing item.
                iLevelOptions = CreateFuelDBlistLevel()
                If iLevelOptions <> FuelDBListLength Or bolForceRebuilt Then
                    ' The new array's size is the old size plus the change in this level's length.
                    ' Items before the level are copied unchanged, the level is rewritten at its
                    ' old start, and the tail is copied shifted by the difference.
                    ReDim NewMenu(Photon_Menu.Length + (iLevelOptions - FuelDBListLength) - 1)
                    CopyMenuPart(Photon_Menu, NewMenu, 0, 0, FuelDBListStart - 1)
                    CreateFuelDBlistLevel(NewMenu, FuelDBListStart)
                    CopyMenuPart(Photon_Menu, NewMenu, FuelDBListStart + FuelDBListLength, FuelDBListStart + iLevelOptions, Photon_Menu.Length - 1)
                    FuelDBListLength = iLevelOptions
                End If
            Case 16 ' Users
                iLevelOptions = CreateUserListLevel()
                If iLevelOptions <> UsersLevelLength Or bolForceRebuilt Then
                    ' Example: Users at 120 with length 3 grows to 4 in an array of 200. NewMenu
                    ' gets 201 slots, 0..119 are copied, the users are written at 120..123, and
                    ' the old 123..199 land at 124..200.
                    ReDim NewMenu(Photon_Menu.Length + (iLevelOptions - UsersLevelLength) - 1)
                    CopyMenuPart(Photon_Menu, NewMenu, 0, 0, UsersLevelStart - 1)
                    CreateUserListLevel(NewMenu, UsersLevelStart)
                    CopyMenuPart(Photon_Menu, NewMenu, UsersLevelStart + UsersLevelLength, UsersLevelStart + iLevelOptions, Photon_Menu.Length - 1)
                    UsersLevelLength = iLevelOptions
                End If
            Case 18 ' Objects
                iLevelOptions = CreateObjectsListLevel()
                If iLevelOptions <> ObjectsLevelLength Or bolForceRebuilt Then
                    ReDim NewMenu(Photon_Menu.Length + (iLevelOptions - ObjectsLevelLength) - 1)
                    CopyMenuPart(Photon_Menu, NewMenu, 0, 0, ObjectsLevelStart - 1)
                    CreateObjectsListLevel(NewMenu, ObjectsLevelStart)
                    CopyMenuPart(Photon_Menu, NewMenu, ObjectsLevelStart + ObjectsLevelLength, ObjectsLevelStart + iLevelOptions, Photon_Menu.Length - 1)
                    ObjectsLevelLength = iLevelOptions
                End If
            Case 17 ' Clients
                iLevelOptions = CreateClientsListLevel()
                If iLevelOptions <> ClientsLevelLength Or bolForceRebuilt Then
                    ReDim NewMenu(Photon_Menu.Length + (iLevelOptions - ClientsLevelLength) - 1)
                    CopyMenuPart(Photon_Menu, NewMenu, 0, 0, ClientsLevelStart - 1)
                    CreateClientsListLevel(NewMenu, ClientsLevelStart)
                    CopyMenuPart(Photon_Menu, NewMenu, ClientsLevelStart + ClientsLevelLength, ClientsLevelStart + iLevelOptions, Photon_Menu.Length - 1)
                    ClientsLevelLength = iLevelOptions
                End If
            Case 19 ' Company
                iLevelOptions = CreateCompanyListLevel()
                If iLevelOptions <> CompanyLevelLength Or bolForceRebuilt Then
                    ReDim NewMenu(Photon_Menu.Length + (iLevelOptions - CompanyLevelLength) - 1)
                    CopyMenuPart(Photon_Menu, NewMenu, 0, 0, CompanyLevelStart - 1)
                    CreateCompanyListLevel(NewMenu, CompanyLevelStart)
                    CopyMenuPart(Photon_Menu, NewMenu, CompanyLevelStart + CompanyLevelLength, CompanyLevelStart + iLevelOptions, Photon_Menu.Length - 1)
                    CompanyLevelLength = iLevelOptions
                End If
            Case 20 ' Sessions
                ' The progress arguments are passed only to the counting call; the call that fills
                ' the level uses the defaults.
                iLevelOptions = CreateSessionsListLevel(, , True, ShowProgress, ProgressTitle, ProgressInfo)
                If iLevelOptions <> SessionsLevelLength Or bolForceRebuilt Then
                    ReDim NewMenu(Photon_Menu.Length + (iLevelOptions - SessionsLevelLength) - 1)
                    CopyMenuPart(Photon_Menu, NewMenu, 0, 0, SessionsLevelStart - 1)
                    CreateSessionsListLevel(NewMenu, SessionsLevelStart)
                    CopyMenuPart(Photon_Menu, NewMenu, SessionsLevelStart + SessionsLevelLength, SessionsLevelStart + iLevelOptions, Photon_Menu.Length - 1)
                    SessionsLevelLength = iLevelOptions
                End If
            Case 21 ' Image lib
                iLevelOptions = CreateImageListLevel()
                If iLevelOptions <> ImageFilesLevelLength Or bolForceRebuilt Then
                    ReDim NewMenu(Photon_Menu.Length + (iLevelOptions - ImageFilesLevelLength) - 1)
                    CopyMenuPart(Photon_Menu, NewMenu, 0, 0, ImageFilesLevelStart - 1)
                    CreateImageListLevel(NewMenu, ImageFilesLevelStart)
                    CopyMenuPart(Photon_Menu, NewMenu, ImageFilesLevelStart + ImageFilesLevelLength, ImageFilesLevelStart + iLevelOptions, Photon_Menu.Length - 1)
                    ImageFilesLevelLength = iLevelOptions
                End If
            Case 22 ' Printouts
                iLevelOptions = CreatePrintoutsFilesLevel()
                If iLevelOptions <> PrintoutFilesLevelLength Or bolForceRebuilt Then
                    ReDim NewMenu(Photon_Menu.Length + (iLevelOptions - PrintoutFilesLevelLength) - 1)
                    CopyMenuPart(Photon_Menu, NewMenu, 0, 0, PrintoutFilesLevelStart - 1)
                    CreatePrintoutsFilesLevel(NewMenu, PrintoutFilesLevelStart)
                    CopyMenuPart(Photon_Menu, NewMenu, PrintoutFilesLevelStart + PrintoutFilesLevelLength, PrintoutFilesLevelStart + iLevelOptions, Photon_Menu.Length - 1)
                    PrintoutFilesLevelLength = iLevelOptions
                End If
            Case 23 ' Templates
                iLevelOptions = CreateTemplateFilesLevel()
                If iLevelOptions <> TemplateFilesLevelLength Or bolForceRebuilt Then
                    ReDim NewMenu(Photon_Menu.Length + (iLevelOptions - TemplateFilesLevelLength) - 1)
                    CopyMenuPart(Photon_Menu, NewMenu, 0, 0, TemplateFilesLevelStart - 1)
                    CreateTemplateFilesLevel(NewMenu, TemplateFilesLevelStart)
                    CopyMenuPart(Photon_Menu, NewMenu, TemplateFilesLevelStart + TemplateFilesLevelLength, TemplateFilesLevelStart + iLevelOptions, Photon_Menu.Length - 1)
                    TemplateFilesLevelLength = iLevelOptions
                End If
            Case 24 ' Print screen items
                iLevelOptions = CreatePrintScreenFilesLevel()
                If iLevelOptions <> PrintScrFilesLevelLength Or bolForceRebuilt Then
                    ReDim NewMenu(Photon_Menu.Length + (iLevelOptions - PrintScrFilesLevelLength) - 1)
                    CopyMenuPart(Photon_Menu, NewMenu, 0, 0, PrintScrFilesLevelStart - 1)
                    CreatePrintScreenFilesLevel(NewMenu, PrintScrFilesLevelStart)
                    CopyMenuPart(Photon_Menu, NewMenu, PrintScrFilesLevelStart + PrintScrFilesLevelLength, PrintScrFilesLevelStart + iLevelOptions, Photon_Menu.Length - 1)
                    PrintScrFilesLevelLength = iLevelOptions
                End If
            Case 25 ' Gases
                iLevelOptions = CreateGasListLevel()
                If iLevelOptions <> GasListLevelLength Or bolForceRebuilt Then
                    ReDim NewMenu(Photon_Menu.Length + (iLevelOptions - GasListLevelLength) - 1)
                    CopyMenuPart(Photon_Menu, NewMenu, 0, 0, GasListLevelStart - 1)
                    CreateGasListLevel(NewMenu, GasListLevelStart)
                    CopyMenuPart(Photon_Menu, NewMenu, GasListLevelStart + GasListLevelLength, GasListLevelStart + iLevelOptions, Photon_Menu.Length - 1)
                    GasListLevelLength = iLevelOptions
                End If
            Case 26
                iLevelOptions = CreateLangsLevel()
                If iLevelOptions <> LangsLevelLength Or bolForceRebuilt Then
                    ReDim NewMenu(Photon_Menu.Length + (iLevelOptions - LangsLevelLength) - 1)
                    CopyMenuPart(Photon_Menu, NewMenu, 0, 0, LangsLevelStart - 1)
                    CreateLangsLevel(NewMenu, LangsLevelStart)
                    CopyMenuPart(Photon_Menu, NewMenu, LangsLevelStart + LangsLevelLength, LangsLevelStart + iLevelOptions, Photon_Menu.Length - 1)
                    LangsLevelLength = iLevelOptions
                End If
            Case 28 ' Archive DB
                iLevelOptions = CreateArchDBLevel()
                If iLevelOptions <> ArchiveDBLevelLength Or bolForceRebuilt Then
                    ReDim NewMenu(Photon_Menu.Length + (iLevelOptions - ArchiveDBLevelLength) - 1)
                    CopyMenuPart(Photon_Menu, NewMenu, 0, 0, ArchiveDBLevelStart - 1)
                    CreateArchDBLevel(NewMenu, ArchiveDBLevelStart)
                    CopyMenuPart(Photon_Menu, NewMenu, ArchiveDBLevelStart + ArchiveDBLevelLength, ArchiveDBLevelStart + iLevelOptions, Photon_Menu.Length - 1)
                    ArchiveDBLevelLength = iLevelOptions
                End If
            ' Level 29 is the list without a closing item, rebuilt separately from level 15 even
            ' though both read the same fuels.
            Case 29 ' Fuels
                iLevelOptions = CreateFuelListLevel()
                If iLevelOptions <> FuelListLength Or bolForceRebuilt Then
                    ReDim NewMenu(Photon_Menu.Length + (iLevelOptions - FuelListLength) - 1)
                    CopyMenuPart(Photon_Menu, NewMenu, 0, 0, FuelListStart - 1)
                    CreateFuelListLevel(NewMenu, FuelListStart)
                    CopyMenuPart(Photon_Menu, NewMenu, FuelListStart + FuelListLength, FuelListStart + iLevelOptions, Photon_Menu.Length - 1)
                    FuelListLength = iLevelOptions
                End If
            Case Else
                Exit Sub
        End Select

        ' NewMenu stays Nothing when the count did not change and no rebuild was forced, so
        ' nothing below runs.
        If Not (NewMenu Is Nothing) Then
            ' The new array must be in place before CorrectStaticMenu writes its links, and the
            ' help loaders key their texts on starts that only FindLevelsStart has updated.
            Photon_Menu = NewMenu
            NewMenu = Nothing
            ' Calculate new starts
            FindLevelsStart()
            ' Correct values of static menu (Mode = 2) values
            CorrectStaticMenu()
            ' Help texts are keyed by absolute index, so they follow the new starts
            LoadImagesInfo()
            ' Printouts and templates are reloaded after any rebuild, because a level earlier in
            ' the array can shift their starts and so their keys.
            LoadPrintoutsInfo()
            LoadTemplatesInfo()
            ' The gas list's length is counted again only when its level is rebuilt.
            If GasListLevelLength <= Sensors.Count Then LoadGasesInfo()
            ' Correct option count
            If Me.LevelNumber = LevelNumber Then
                ' The parameter LevelNumber hides the field, hence the Me.; when the rebuilt level
                ' is the one on screen, only its option count is refreshed here.
                LevelOptions = iLevelOptions
            End If
        End If
    End Sub
    ''' <summary>
    ''' Re-points every static item that opens a level, using the same targets LoadMenu gave it. The
    ''' fixed targets such as 16, 24, 29 and 42 lie inside the static block and never move. The ones
    ''' read from the Start fields follow the shifts made by FindLevelsStart, so this must run after
    ''' it.
    ''' </summary>
    Private Sub CorrectStaticMenu()
        Photon_Menu(1).NextSubLevelStart = 16 ' Time
        Photon_Menu(2).NextSubLevelStart = 24 ' Language
        Photon_Menu(3).NextSubLevelStart = 29 ' Fuel
        Photon_Menu(5).NextSubLevelStart = 42 ' Clear DB
        Photon_Menu(6).NextSubLevelStart = 36 ' System
        Photon_Menu(7).NextSubLevelStart = 99 ' Exports
        ' The sessions level moves whenever any earlier data-driven level changes length, so this
        ' link cannot be fixed.
        Photon_Menu(8).NextSubLevelStart = SessionsLevelStart
        Photon_Menu(15).NextSubLevelStart = 48 ' Images
        Photon_Menu(9).NextSubLevelStart = 107 ' Version
        Photon_Menu(14).NextSubLevelStart = 111 ' Accuracy
        Photon_Menu(16).NextSubLevelStart = FuelListStart  ' Active fuels
        Photon_Menu(23).NextSubLevelStart = GasListLevelStart ' Sensor Calibration
        Photon_Menu(30).NextSubLevelStart = 93 ' Backup DB
        Photon_Menu(33).NextSubLevelStart = LangsLevelStart  ' Language translation
        Photon_Menu(36).NextSubLevelStart = ObjectsLevelStart ' Objects
        Photon_Menu(37).NextSubLevelStart = ClientsLevelStart ' Clients
        Photon_Menu(38).NextSubLevelStart = FuelDBListStart ' Fuels
        Photon_Menu(39).NextSubLevelStart = UsersLevelStart ' Users
        Photon_Menu(40).NextSubLevelStart = 102 ' Equipment
        Photon_Menu(41).NextSubLevelStart = CompanyLevelStart ' Company
        Photon_Menu(50).NextSubLevelStart = 56 ' Object type
        Photon_Menu(51).NextSubLevelStart = 62 ' Object data
        Photon_Menu(55).NextSubLevelStart = 72 ' Subscription
        ' Items 100 and 105 both open the same print screen level.
        Photon_Menu(100).NextSubLevelStart = PrintScrFilesLevelStart ' Screens
        Photon_Menu(102).NextSubLevelStart = ImageFilesLevelStart 'Images 
        Photon_Menu(103).NextSubLevelStart = PrintoutFilesLevelStart ' Printouts 
        Photon_Menu(104).NextSubLevelStart = TemplateFilesLevelStart ' Templates 
        Photon_Menu(105).NextSubLevelStart = PrintScrFilesLevelStart ' All screens
        Photon_Menu(106).NextSubLevelStart = ArchiveDBLevelStart ' Archive DB
    End Sub
    ''' <summary>
    ''' Lays the data-driven levels end to end after the static items, each start being the previous
    ''' start plus the previous length. Example: FuelDB length 4 and Users length 3 put Users at 120
    ''' and Objects at 123. The Start fields are the only record of the layout, so reading them
    ''' before this runs gives old indices.
    ''' </summary>
    Private Sub FindLevelsStart()
        ' 116 is the number of static items, indices 0 to 115, written by LoadMenu.
        FuelDBListStart = 116 ' Static length (only for FuelDBlistLevel)
        UsersLevelStart = FuelDBListStart + FuelDBListLength
        ObjectsLevelStart = UsersLevelStart + UsersLevelLength
        ClientsLevelStart = ObjectsLevelStart + ObjectsLevelLength
        CompanyLevelStart = ClientsLevelStart + ClientsLevelLength
        SessionsLevelStart = CompanyLevelStart + CompanyLevelLength
        ImageFilesLevelStart = SessionsLevelStart + SessionsLevelLength
        PrintoutFilesLevelStart = ImageFilesLevelStart + ImageFilesLevelLength
        TemplateFilesLevelStart = PrintoutFilesLevelStart + PrintoutFilesLevelLength
        PrintScrFilesLevelStart = TemplateFilesLevelStart + TemplateFilesLevelLength
        GasListLevelStart = PrintScrFilesLevelStart + PrintScrFilesLevelLength
        LangsLevelStart = GasListLevelStart + GasListLevelLength
        ArchiveDBLevelStart = LangsLevelStart + LangsLevelLength
        FuelListStart = ArchiveDBLevelStart + ArchiveDBLevelLength
    End Sub
    ''' <summary>
    ''' Builds the whole menu in three passes. First every Create function is called without a menu
    ''' to query its source and return its item count. Then FindLevelsStart turns the counts into
    ''' starts. Finally, after the array is allocated and the static items are written, each Create
    ''' function is called again with the array and its start. The second pass queries again, so the
    ''' layout assumes each source returns the same number of rows both times.
    ''' </summary>
    Public Sub LoadMenu(Optional ByVal ShowProgress As Boolean = False, Optional ByVal ProgressTitle As String = "", Optional ByVal ProgressInfo As String = "")
        Dim i As Int32

        ' Free memory before loading new structure
        If Not Photon_Menu Is Nothing Then
            If Not ActiveFuelsTable Is Nothing Then
                Array.Clear(ActiveFuelsTable, 0, ActiveFuelsTable.Length - 1)
            End If
            If Not UsersList Is Nothing Then
                Array.Clear(UsersList, 0, UsersList.Length)
            End If
            If Not ClientsList Is Nothing Then
                Array.Clear(ClientsList, 0, ClientsList.Length)
            End If
            If Not ObjectsList Is Nothing Then
                Array.Clear(ObjectsList, 0, ObjectsList.Length - 1)
            End If
            If Not Photon_Menu Is Nothing Then
                Array.Clear(Photon_Menu, 0, Photon_Menu.Length)
            End If

            If Not SessionsList Is Nothing Then
                Array.Clear(SessionsList, 0, SessionsList.Length - 1)
            End If

            If Not ImageFilesList Is Nothing Then
                Array.Clear(ImageFilesList, 0, ImageFilesList.Length - 1)
            End If
            If Not PrintoutFilesList Is Nothing Then
                Array.Clear(PrintoutFilesList, 0, PrintoutFilesList.Length - 1)
            End If
            If Not TemplateFilesList Is Nothing Then
                Array.Clear(TemplateFilesList, 0, TemplateFilesList.Length - 1)
            End If
            If Not PrintScrFilesList Is Nothing Then
                Array.Clear(PrintScrFilesList, 0, PrintScrFilesList.Length - 1)
            End If
            If Not ArchiveDBFilesList Is Nothing Then
                Array.Clear(ArchiveDBFilesList, 0, ArchiveDBFilesList.Length - 1)
            End If

            Photon_Menu = Nothing
            ActiveFuelsTable = Nothing
            UsersList = Nothing
            ClientsList = Nothing
            ObjectsList = Nothing
            SessionsList = Nothing
            ImageFilesList = Nothing
            PrintoutFilesList = Nothing
            TemplateFilesList = Nothing
            PrintScrFilesList = Nothing

            ' These lengths are all recomputed by the counting pass below.
            ImageFilesLevelLength = 0
            PrintoutFilesLevelLength = 0
            TemplateFilesLevelLength = 0
            PrintScrFilesLevelLength = 0
            GasListLevelLength = 0

            SensorsFlashList = Nothing


            ArchiveDBFilesList = Nothing
        End If

        ' Fuels
        FuelDBListLength = CreateFuelDBlistLevel()
        ' Users
        UsersLevelLength = CreateUserListLevel()
        ' Objects
        ObjectsLevelLength = CreateObjectsListLevel()
        ' Clients
        ClientsLevelLength = CreateClientsListLevel()
        ' Company
        CompanyLevelLength = CreateCompanyListLevel()
        ' Sessions
        SessionsLevelLength = CreateSessionsListLevel()
        ' Images
        ImageFilesLevelLength = CreateImageListLevel()
        ' Printouts
        PrintoutFilesLevelLength = CreatePrintoutsFilesLevel()
        ' Templates
        TemplateFilesLevelLength = CreateTemplateFilesLevel()
        ' Print screen
        PrintScrFilesLevelLength = CreatePrintScreenFilesLevel()
        ' Sensors
        GasListLevelLength = CreateGasListLevel()
        ' Langs
        LangsLevelLength = CreateLangsLevel()
        ' Archive DB
        ArchiveDBLevelLength = CreateArchDBLevel()
        ' Fuels
        FuelListLength = CreateFuelListLevel()

        ' Calculate starts
        FindLevelsStart()

        ' The upper bound is 116 plus every level length, which makes room for each static index
        ' and each data-driven block. The static items below read the starts just computed; item
        ' 8, for example, opens SessionsLevelStart.
        ReDim Photon_Menu(116 + FuelListLength + FuelDBListLength + ClientsLevelLength + UsersLevelLength + ObjectsLevelLength + CompanyLevelLength + SessionsLevelLength + ImageFilesLevelLength + PrintoutFilesLevelLength + TemplateFilesLevelLength + PrintScrFilesLevelLength + GasListLevelLength + LangsLevelLength + ArchiveDBLevelLength)
        ' Create dynamic array of menu items
        Photon_Menu(0) = New mMenuItem(CStr(arrLang("mMenuStr_002")), 16, 65535, 0) ' SETTINGS
        ' The arguments line up as item text, option count of its level, index of the level it
        ' opens (65535 for none) and level number. The static runs are 0..15 (16 items, level 0),
        ' 16..23 (8, level 1), 24..28 (5, level 2), 29..35 (7), 36..41 (6), 42..47 (6), 48..55
        ' (8), 56..61 (6), 62..71 (10), 72..92 (21), 93..98 (6), 99..101 (3), 102..106 (5),
        ' 107..110 (4) and 111..115 (5, level 14).
        Photon_Menu(1) = New mMenuItem(CStr(arrLang("mMenuStr_003")), 16, 16, 0) ' Time
        Photon_Menu(2) = New mMenuItem(CStr(arrLang("mMenuStr_004")), 16, 24, 0) ' Language
        Photon_Menu(3) = New mMenuItem(CStr(arrLang("mMenuStr_005")), 16, 29, 0) ' Fuel
        Photon_Menu(4) = New mMenuItem(CStr(arrLang("mMenuStr_006")), 16, 65535, 0) ' SYSTEM
        Photon_Menu(5) = New mMenuItem(CStr(arrLang("mMenuStr_007")), 16, 42, 0) ' Clear DB
        Photon_Menu(6) = New mMenuItem(CStr(arrLang("mMenuStr_008")), 16, 36, 0) ' System
        Photon_Menu(7) = New mMenuItem(CStr(arrLang("mMenuStr_009")), 16, 99, 0) ' Exports
        Photon_Menu(8) = New mMenuItem(CStr(arrLang("mMenuStr_010")), 16, SessionsLevelStart, 0) '  LOGS
        ' The array index, not the order of statements, decides an item's place, so items 15, 9
        ' and 14 are simply set out of order here.
        Photon_Menu(15) = New mMenuItem(CStr(arrLang("mMenuStr_030")), 16, 48, 0) ' Images
        Photon_Menu(9) = New mMenuItem(CStr(arrLang("mMenuStr_114")), 16, 107, 0) ' Version
        Photon_Menu(14) = New mMenuItem(CStr(arrLang("mMenuStr_122")), 16, 111, 0) ' Accuracy
        Photon_Menu(10) = New mMenuItem(CStr(arrLang("mMenuStr_131")), 16, 65535, 0) ' DATABASE
        Photon_Menu(11) = New mMenuItem(CStr(arrLang("mMenuStr_132")), 16, 65535, 0) ' LANGUAGE TRANSLATION
        Photon_Menu(12) = New mMenuItem(CStr(arrLang("mMenuStr_150")), 16, 65535, 0) ' Calibration
        Photon_Menu(13) = New mMenuItem(CStr(arrLang("mMenuStr_154")), 16, 65535, 0) ' Menu
        ' Fuels
        Photon_Menu(16) = New mMenuItem(CStr(arrLang("mMenuStr_012")), 8, FuelListStart, 1)
        ' Within level 1, item 16 opens the active fuel list (level 29) and item 23 opens the
        ' sensor list (level 25); both targets come from the Start fields.
        Photon_Menu(17) = New mMenuItem(CStr(arrLang("mMenuStr_013")), 8, 65535, 1)
        Photon_Menu(18) = New mMenuItem(CStr(arrLang("mMenuStr_014")), 8, 65535, 1)
        Photon_Menu(19) = New mMenuItem(CStr(arrLang("mMenuStr_015")), 8, 65535, 1)
        Photon_Menu(20) = New mMenuItem(CStr(arrLang("mMenuStr_016")), 8, 65535, 1)
        Photon_Menu(21) = New mMenuItem(CStr(arrLang("mMenuStr_017")), 8, 65535, 1)
        Photon_Menu(22) = New mMenuItem(CStr(arrLang("mMenuStr_018")), 8, 65535, 1)
        ' Gases
        Photon_Menu(23) = New mMenuItem(CStr(arrLang("mMenuStr_121")), 8, GasListLevelStart, 1)
        ' Work with clients
        Photon_Menu(24) = New mMenuItem(CStr(arrLang("mMenuStr_019")), 5, 65535, 2)
        Photon_Menu(25) = New mMenuItem(CStr(arrLang("mMenuStr_020")), 5, 65535, 2)
        Photon_Menu(26) = New mMenuItem(CStr(arrLang("mMenuStr_021")), 5, 65535, 2)
        Photon_Menu(27) = New mMenuItem(CStr(arrLang("mMenuStr_022")), 5, 65535, 2)
        Photon_Menu(28) = New mMenuItem(CStr(arrLang("mMenuStr_023")), 5, 65535, 2)
        ' Service menu: user part
        Photon_Menu(29) = New mMenuItem(CStr(arrLang("mMenuStr_024")), 7, 65535, 3)
        Photon_Menu(30) = New mMenuItem(CStr(arrLang("mMenuStr_025")), 7, 93, 3)
        Photon_Menu(31) = New mMenuItem(CStr(arrLang("mMenuStr_026")), 7, 65535, 3)
        Photon_Menu(32) = New mMenuItem(CStr(arrLang("mMenuStr_027")), 7, 65535, 3)
        Photon_Menu(33) = New mMenuItem(CStr(arrLang("mMenuStr_028")), 7, LangsLevelStart, 3)
        Photon_Menu(34) = New mMenuItem(CStr(arrLang("mMenuStr_011")), 7, 65535, 3)
        Photon_Menu(35) = New mMenuItem(CStr(arrLang("mMenuStr_147")), 7, 65535, 3)
        ' Service menu: admin part
        Photon_Menu(36) = New mMenuItem(CStr(arrLang("mMenuStr_035")), 6, ObjectsLevelStart, 4)
        ' Items 36 to 39 and 41 open data-driven levels, so their targets come from the Start
        ' fields; item 40 opens static level 12 at 102.
        Photon_Menu(37) = New mMenuItem(CStr(arrLang("mMenuStr_036")), 6, ClientsLevelStart, 4)
        Photon_Menu(38) = New mMenuItem(CStr(arrLang("mMenuStr_037")), 6, FuelDBListStart, 4)
        Photon_Menu(39) = New mMenuItem(CStr(arrLang("mMenuStr_038")), 6, UsersLevelStart, 4)
        Photon_Menu(40) = New mMenuItem(CStr(arrLang("mMenuStr_039")), 6, 102, 4)
        Photon_Menu(41) = New mMenuItem(CStr(arrLang("mMenuStr_095")), 6, CompanyLevelStart, 4)
        ' Service menu: Subscription
        Photon_Menu(42) = New mMenuItem(CStr(arrLang("mMenuStr_040")), 6, 65535, 5)
        Photon_Menu(43) = New mMenuItem(CStr(arrLang("mMenuStr_041")), 6, 65535, 5)
        Photon_Menu(44) = New mMenuItem(CStr(arrLang("mMenuStr_045")), 6, 65535, 5)
        Photon_Menu(45) = New mMenuItem(CStr(arrLang("mMenuStr_042")), 6, 65535, 5)
        Photon_Menu(46) = New mMenuItem(CStr(arrLang("mMenuStr_043")), 6, 65535, 5)
        Photon_Menu(47) = New mMenuItem(CStr(arrLang("mMenuStr_044")), 6, 65535, 5)
        ' Service menu: Calibration
        Photon_Menu(48) = New mMenuItem(CStr(arrLang("mMenuStr_050")), 8, 65535, 6)
        Photon_Menu(49) = New mMenuItem(CStr(arrLang("mMenuStr_051")), 8, 65535, 6)
        Photon_Menu(50) = New mMenuItem(CStr(arrLang("mMenuStr_052")), 8, 56, 6)
        Photon_Menu(51) = New mMenuItem(CStr(arrLang("mMenuStr_053")), 8, 62, 6) ' 62
        Photon_Menu(52) = New mMenuItem(CStr(arrLang("mMenuStr_075")), 8, 65535, 6)
        Photon_Menu(53) = New mMenuItem(CStr(arrLang("mMenuStr_148")), 8, 65535, 6)
        Photon_Menu(54) = New mMenuItem(CStr(arrLang("mMenuStr_076")), 8, 65535, 6)
        Photon_Menu(55) = New mMenuItem(CStr(arrLang("mMenuStr_054")), 8, 72, 6) ' 72
        ' Service menu: menu configuration
        Photon_Menu(56) = New mMenuItem(CStr(arrLang("mMenuStr_057")), 6, 65535, 7)
        Photon_Menu(57) = New mMenuItem(CStr(arrLang("mMenuStr_058")), 6, 65535, 7)
        Photon_Menu(58) = New mMenuItem(CStr(arrLang("mMenuStr_059")), 6, 65535, 7)
        Photon_Menu(59) = New mMenuItem(CStr(arrLang("mMenuStr_060")), 6, 65535, 7)
        Photon_Menu(60) = New mMenuItem(CStr(arrLang("mMenuStr_061")), 6, 65535, 7)
        Photon_Menu(61) = New mMenuItem(CStr(arrLang("mMenuStr_151")), 6, 65535, 7)
        ' Service menu: Object type
        Photon_Menu(62) = New mMenuItem(CStr(arrLang("mMenuStr_062")), 10, 65535, 8)
        ' The "Lo" and "Hi" suffixes are appended to the translated text, so item pairs such as 62
        ' and 63 share their base text.
        Photon_Menu(63) = New mMenuItem(CStr(arrLang("mMenuStr_062") & "Lo"), 10, 65535, 8)
        Photon_Menu(64) = New mMenuItem(CStr(arrLang("mMenuStr_063")), 10, 65535, 8)
        Photon_Menu(65) = New mMenuItem(CStr(arrLang("mMenuStr_063") & "Lo"), 10, 65535, 8)
        Photon_Menu(66) = New mMenuItem(CStr(arrLang("mMenuStr_064")), 10, 65535, 8)
        Photon_Menu(67) = New mMenuItem(CStr(arrLang("mMenuStr_064") & "Hi"), 10, 65535, 8)
        Photon_Menu(68) = New mMenuItem(CStr(arrLang("mMenuStr_065")), 10, 65535, 8)
        Photon_Menu(69) = New mMenuItem(CStr(arrLang("mMenuStr_066")), 10, 65535, 8)
        Photon_Menu(70) = New mMenuItem(CStr(arrLang("mMenuStr_067")), 10, 65535, 8)
        Photon_Menu(71) = New mMenuItem(CStr(arrLang("mMenuStr_068")), 10, 65535, 8)
        ' Service menu: object data
        Photon_Menu(72) = New mMenuItem(CStr(arrLang("mMenuStr_096")), 21, 65535, 9)
        ' Level 9 holds 21 items from 72 to 92, but ServiceMenuCorrection can limit the shown part
        ' to the first 10, 72 to 81.
        Photon_Menu(73) = New mMenuItem(CStr((arrLang("mMenuStr_070"))), 21, 65535, 9)
        Photon_Menu(74) = New mMenuItem(CStr(arrLang("mMenuStr_155")), 21, 65535, 9)
        Photon_Menu(75) = New mMenuItem(CStr(arrLang("mMenuStr_156")), 21, 65535, 9)
        Photon_Menu(76) = New mMenuItem(CStr(arrLang("mMenuStr_157")), 21, 65535, 9)
        Photon_Menu(77) = New mMenuItem(CStr((arrLang("mMenuStr_143"))), 21, 65535, 9)
        Photon_Menu(78) = New mMenuItem(CStr((arrLang("mMenuStr_144"))), 21, 65535, 9)
        Photon_Menu(79) = New mMenuItem(CStr((arrLang("mMenuStr_145"))), 21, 65535, 9)
        Photon_Menu(80) = New mMenuItem(CStr((arrLang("mMenuStr_146"))), 21, 65535, 9)
        Photon_Menu(81) = New mMenuItem(CStr(arrLang("mMenuStr_140")), 21, 65535, 9)
        Photon_Menu(82) = New mMenuItem(CStr(arrLang("mMenuStr_069")), 21, 65535, 9)
        Photon_Menu(83) = New mMenuItem(CStr(arrLang("mMenuStr_101")), 21, 65535, 9)
        Photon_Menu(84) = New mMenuItem(CStr(arrLang("mMenuStr_102")), 21, 65535, 9)
        Photon_Menu(85) = New mMenuItem(CStr(arrLang("mMenuStr_056")), 21, 65535, 9)
        Photon_Menu(86) = New mMenuItem(CStr(arrLang("mMenuStr_073")), 21, 65535, 9)
        Photon_Menu(87) = New mMenuItem(CStr(arrLang("mMenuStr_097")), 21, 65535, 9)
        Photon_Menu(88) = New mMenuItem(CStr(arrLang("mMenuStr_055")), 21, 65535, 9)
        Photon_Menu(89) = New mMenuItem(CStr(arrLang("mMenuStr_136")), 21, 65535, 9)
        Photon_Menu(90) = New mMenuItem(CStr(arrLang("mMenuStr_137")), 21, 65535, 9)
        Photon_Menu(91) = New mMenuItem(CStr(arrLang("mMenuStr_141")), 21, 65535, 9)
        Photon_Menu(92) = New mMenuItem(CStr(arrLang("mMenuStr_149")), 21, 65535, 9)
        ' Service menu: Database
        Photon_Menu(93) = New mMenuItem(CStr(arrLang("mMenuStr_078")), 6, 65535, 10)
        Photon_Menu(94) = New mMenuItem(CStr(arrLang("mMenuStr_079")), 6, 65535, 10)
        Photon_Menu(95) = New mMenuItem(CStr(arrLang("mMenuStr_080")), 6, 65535, 10)
        Photon_Menu(96) = New mMenuItem(CStr(arrLang("mMenuStr_081")), 6, 65535, 10)
        Photon_Menu(97) = New mMenuItem(CStr(arrLang("mMenuStr_093")), 6, 65535, 10)
        Photon_Menu(98) = New mMenuItem(CStr(arrLang("mMenuStr_083")), 6, 65535, 10)
        ' Screen to file export
        Photon_Menu(99) = New mMenuItem(CStr(arrLang("mMenuStr_103")), 3, 65535, 11)
        ' Item 100 opens the print screen file level, which moves with every data-driven level in
        ' front of it.
        Photon_Menu(100) = New mMenuItem(CStr(arrLang("mMenuStr_104")), 3, PrintScrFilesLevelStart, 11)
        Photon_Menu(101) = New mMenuItem(CStr(arrLang("mMenuStr_105")), 3, 65535, 11)
        ' Images
        Photon_Menu(102) = New mMenuItem(CStr(arrLang("mMenuStr_108")), 5, ImageFilesLevelStart, 12)
        ' Items 102 to 106 each open one of the file levels, all of which lie in the data-driven
        ' area.
        Photon_Menu(103) = New mMenuItem(CStr(arrLang("mMenuStr_109")), 5, PrintoutFilesLevelStart, 12)
        Photon_Menu(104) = New mMenuItem(CStr(arrLang("mMenuStr_110")), 5, TemplateFilesLevelStart, 12)
        Photon_Menu(105) = New mMenuItem(CStr(arrLang("mMenuStr_111")), 5, PrintScrFilesLevelStart, 12)
        Photon_Menu(106) = New mMenuItem(CStr(arrLang("mMenuStr_152")), 5, ArchiveDBLevelStart, 12)
        ' Version
        Photon_Menu(107) = New mMenuItem(CStr(arrLang("mMenuStr_029")), 4, 65535, 13)
        Photon_Menu(108) = New mMenuItem(CStr(arrLang("mMenuStr_112")), 4, 65535, 13)
        Photon_Menu(109) = New mMenuItem(CStr(arrLang("mMenuStr_113")), 4, 65535, 13)
        Photon_Menu(110) = New mMenuItem(CStr(arrLang("mMenuStr_115")), 4, 65535, 13)
        ' Accuracy
        Photon_Menu(111) = New mMenuItem(CStr(arrLang("mMenuStr_123")), 5, 65535, 14)
        Photon_Menu(112) = New mMenuItem(CStr(arrLang("mMenuStr_124")), 5, 65535, 14)
        Photon_Menu(113) = New mMenuItem(CStr(arrLang("mMenuStr_125")), 5, 65535, 14)
        Photon_Menu(114) = New mMenuItem(CStr(arrLang("mMenuStr_126")), 5, 65535, 14)
        Photon_Menu(115) = New mMenuItem(CStr(arrLang("mMenuStr_127")), 5, 65535, 14)

        ' Fuels passport
        i = CreateFuelDBlistLevel(Photon_Menu, FuelDBListStart)
        ' Users
        i = CreateUserListLevel(Photon_Menu, UsersLevelStart)
        ' Objects
        i = CreateObjectsListLevel(Photon_Menu, ObjectsLevelStart)
        ' Clients
        i = CreateClientsListLevel(Photon_Menu, ClientsLevelStart)
        ' Company
        i = CreateCompanyListLevel(Photon_Menu, CompanyLevelStart)
        ' Sessions
        i = CreateSessionsListLevel(Photon_Menu, SessionsLevelStart, True, False, "", "")
        ' Images
        i = CreateImageListLevel(Photon_Menu, ImageFilesLevelStart)
        ' Printouts
        i = CreatePrintoutsFilesLevel(Photon_Menu, PrintoutFilesLevelStart)
        ' Templates
        i = CreateTemplateFilesLevel(Photon_Menu, TemplateFilesLevelStart)
        ' Print screen
        i = CreatePrintScreenFilesLevel(Photon_Menu, PrintScrFilesLevelStart)
        ' Sensors
        i = CreateGasListLevel(Photon_Menu, GasListLevelStart)
        ' Langs
        i = CreateLangsLevel(Photon_Menu, LangsLevelStart)
        ' Archive DB
        i = CreateArchDBLevel(Photon_Menu, ArchiveDBLevelStart)
        ' Fuels
        i = CreateFuelListLevel(Photon_Menu, FuelListStart)

        ' Help texts are keyed by absolute menu index, so they must be loaded after the starts and
        ' lengths are final. RebuiltMenuLevel reloads them after a rebuild.
        LoadImagesInfo()
        ' The list arrays these loaders read were last set by the fill pass above, so their rows
        ' match the items just written.
        LoadPrintoutsInfo()
        LoadTemplatesInfo()
        LoadGasesInfo()
    End Sub

    ' Create sublevels (notice about using Menu optional parameter: if Menu = Nothing then function will return the
    ' number of used items but during next call with filled Menu parameter, this parameter has to be used for correct
    ' level start calculation: next level start = previous level start + previous level Items count
    ' Example: 
    ' Call CreateFuelDBlistLevel() - nothing passed - return number of items
    ' Call CreateFuelDBlistLevel(Photon_Menu, FuelDBListStart)
    ' The examples of calling create sublevels functions located in function LoadMenu()

    Public Function CreateFuelDBlistLevel(Optional ByRef Menu As mMenuItem() = Nothing, Optional ByVal Position As Int32 = 0) As Int32

        ' Level 15: one item per active fuel, named through FuelName, then a closing item. The
        ' query runs on every call, including the counting call, and overwrites ActiveFuelsTable.
        ActiveFuelsTable = clsDataBase.mGetRecords(clsDataBase.TableName.Fuel, "F_NAME, F_ID, F_MODE", "F_ACTIVE = 1", "")
        Dim i As Integer
        Dim iCount As Int32
        If Not ActiveFuelsTable Is Nothing Then
            ' The +1 reserves the closing item, so with no rows the level still has exactly one
            ' item.
            iCount = ActiveFuelsTable.Length + 1
        Else
            iCount = 1
        End If

        If Not Menu Is Nothing Then
            Dim iRowCounter As Int32 = 0
            ' The loop stops one short of the count, and VB leaves i at Position + iCount - 1
            ' afterwards, which is where the closing item goes. Example: 3 fuels at 116 fill
            ' 116..118 and the closing item takes 119. With no fuels the loop is skipped, i stays
            ' at 116, and the closing item alone fills the level.
            For i = Position To Position + iCount - 2
                Menu(i) = New mMenuItem(FuelName(CStr(ActiveFuelsTable(iRowCounter)("F_NAME"))), iCount, 65535, 15)
                iRowCounter += 1
            Next
            Menu(i) = New mMenuItem(CStr(arrLang("mMenuStr_031")), iCount, 65535, 15)
        End If

        ' With no menu passed this is the only effect besides refreshing ActiveFuelsTable, which
        ' is how LoadMenu and RebuiltMenuLevel count before they allocate.
        Return iCount
    End Function

    ''' <summary>
    ''' Level 16: active people with P_TYPE 0, shown as first and last name joined by a space, then
    ''' a closing item; counting and placing the closing item work as in CreateFuelDBlistLevel.
    ''' </summary>
    Public Function CreateUserListLevel(Optional ByRef Menu As mMenuItem() = Nothing, Optional ByVal Position As Int32 = 0) As Int32
        UsersList = clsDataBase.mGetRecords(clsDataBase.TableName.Person, "P_FIRST_NAME, P_LAST_NAME, P_ID, P_MODE", "P_TYPE = 0 AND P_ACTIVE = 1", "")
        Dim iCount As Int32
        If Not UsersList Is Nothing Then
            iCount = UsersList.Length + 1
        Else
            iCount = 1
        End If
        If Not Menu Is Nothing Then
            Dim i As Int32
            Dim iRowCounter As Int32 = 0
            For i = Position To Position + iCount - 2
                Menu(i) = New mMenuItem(CStr(UsersList(iRowCounter)("P_FIRST_NAME") & " " & UsersList(iRowCounter)("P_LAST_NAME")), iCount, 65535, 16)
                iRowCounter += 1
            Next
            Menu(i) = New mMenuItem(CStr(arrLang("mMenuStr_046")), iCount, 65535, 16)
        End If
        Return iCount
    End Function

    ''' <summary>
    ''' Level 17: the same as the users level, but for people with P_TYPE 1, with its own closing
    ''' text.
    ''' </summary>
    Public Function CreateClientsListLevel(Optional ByRef Menu As mMenuItem() = Nothing, Optional ByVal Position As Int32 = 0) As Int32
        ClientsList = clsDataBase.mGetRecords(clsDataBase.TableName.Person, "P_FIRST_NAME, P_LAST_NAME, P_ID, P_MODE", "P_TYPE = 1 AND P_ACTIVE = 1", "")
        Dim iCount As Int32
        If Not ClientsList Is Nothing Then
            iCount = ClientsList.Length + 1
        Else
            iCount = 1
        End If

        If Not Menu Is Nothing Then
            Dim i As Int32
            Dim iRowCounter As Int32 = 0
            For i = Position To Position + iCount - 2
                Menu(i) = New mMenuItem(CStr(ClientsList(iRowCounter)("P_FIRST_NAME") & " " & ClientsList(iRowCounter)("P_LAST_NAME")), iCount, 65535, 17)
                iRowCounter += 1
            Next
            Menu(i) = New mMenuItem(CStr(arrLang("mMenuStr_048")), iCount, 65535, 17)
        End If

        Return iCount
    End Function

    ''' <summary>
    ''' Level 18: active objects by O_NAME, then a closing item; with no rows the closing item is
    ''' the only entry.
    ''' </summary>
    Public Function CreateObjectsListLevel(Optional ByRef Menu As mMenuItem() = Nothing, Optional ByVal Position As Int32 = 0) As Int32
        ObjectsList = clsDataBase.mGetRecords(clsDataBase.TableName.Object_tab, "O_NAME, O_ID, O_MODE", "O_ACTIVE = 1", "")
        Dim iCount As Int32
        If Not ObjectsList Is Nothing Then
            iCount = ObjectsList.Length + 1
        Else
            iCount = 1
        End If

        If Not Menu Is Nothing Then
            Dim i As Int32
            Dim iRowCounter As Int32 = 0
            For i = Position To Position + iCount - 2
                Menu(i) = New mMenuItem(CStr(ObjectsList(iRowCounter)("O_NAME")), iCount, 65535, 18)
                iRowCounter += 1
            Next
            Menu(i) = New mMenuItem(CStr(arrLang("mMenuStr_047")), iCount, 65535, 18)
        End If

        Return iCount
    End Function

    ''' <summary>
    ''' Level 19: active companies by C_NAME, then a closing item.
    ''' </summary>
    Public Function CreateCompanyListLevel(Optional ByRef Menu As mMenuItem() = Nothing, Optional ByVal Position As Int32 = 0) As Int32
        CompanyList = clsDataBase.mGetRecords(clsDataBase.TableName.Company, "C_NAME, C_ID, C_MODE", "C_ACTIVE = 1", "")
        Dim iCount As Int32
        If Not CompanyList Is Nothing Then
            iCount = CompanyList.Length + 1
        Else
            iCount = 1
        End If

        If Not Menu Is Nothing Then
            Dim i As Int32
            Dim iRowCounter As Int32 = 0
            For i = Position To Position + iCount - 2
                Menu(i) = New mMenuItem(CStr(CompanyList(iRowCounter)("C_NAME")), iCount, 65535, 19)
                iRowCounter += 1
            Next
            Menu(i) = New mMenuItem(CStr(arrLang("mMenuStr_094")), iCount, 65535, 19)
        End If

        Return iCount
    End Function

    ''' <summary>
    ''' Level 20: every session row, newest S_ID first, with no closing item, so an empty table
    ''' gives a level of 0 items.
    ''' </summary>
    Public Function CreateSessionsListLevel(Optional ByRef Menu As mMenuItem() = Nothing, Optional ByVal Position As Int32 = 0, Optional ByVal bolRecount As Boolean = False, Optional ByVal ShowProgress As Boolean = False, Optional ByVal ProgressTitle As String = "", Optional ByVal ProgressInfo As String = "") As Int32
        Dim iCount As Int32 = 0
        SessionsList = clsDataBase.mGetRecords(clsDataBase.TableName.Session, "S_ID, S_NAME, S_TYPE, S_COUNT, S_DATE_CREATION, S_DATETIME, S_DURATION", "", "S_ID DESC")

        If Not SessionsList Is Nothing Then
            iCount = SessionsList.Length
        End If

        If Not Menu Is Nothing Then
            Dim i As Int32
            Dim iRowCounter As Int32 = 0
            ' This guard keeps an empty result from reaching the loop, which would otherwise index
            ' the rows of a Nothing array.
            If iCount > 0 Then
                For i = Position To Position + iCount - 1
                    ' S_DATE_CREATION is parsed with Date.Parse under the current culture, then
                    ' shown in the field order chosen by DateFormat, day first when the setting
                    ' matches none of the three cases.
                    Dim timecurr As Date = Date.Parse(CStr(SessionsList(iRowCounter)("S_DATE_CREATION")))
                    Dim strFormat As String
                    Select Case DateFormat
                        Case Constans.Date_Format.DDMMYYYY
                            strFormat = "dd.MM.yyyy HH:mm"
                        Case Constans.Date_Format.MMDDYYYY
                            strFormat = "MM.dd.yyyy HH:mm"
                        Case Constans.Date_Format.YYYYMMDD
                            strFormat = "yyyy.MM.dd HH:mm"
                        Case Else
                            strFormat = "dd.MM.yyyy HH:mm"
                    End Select
                    ' Each session is shown only by its creation time, so two sessions created in
                    ' the same minute look the same.
                    Menu(i) = New mMenuItem(timecurr.ToString(strFormat), iCount, 65535, 20)
                    iRowCounter += 1
                Next
            End If
        End If

        Return iCount
    End Function

    ''' <summary>
    ''' Level 21: index file rows with I_TYPE 0, sorted by I_NAME, then a closing item.
    ''' </summary>
    Public Function CreateImageListLevel(Optional ByRef Menu As mMenuItem() = Nothing, Optional ByVal Position As Int32 = 0) As Int32
        ImageFilesList = clsDataBase.mGetRecords(clsDataBase.TableName.IndexFile, "*", "I_TYPE = 0", "I_NAME ASC")
        Dim iCount As Int32
        If Not ImageFilesList Is Nothing Then
            iCount = ImageFilesList.Length + 1
        Else
            iCount = 1
        End If

        If Not Menu Is Nothing Then
            Dim i As Int32
            Dim iRowCounter As Int32 = 0
            For i = Position To Position + iCount - 2
                Menu(i) = New mMenuItem(CStr(ImageFilesList(iRowCounter)("I_NAME")), iCount, 65535, 21)
                iRowCounter += 1
            Next
            Menu(i) = New mMenuItem(CStr(arrLang("mMenuStr_120")), iCount, 65535, 21)
        End If

        Return iCount
    End Function

    ''' <summary>
    ''' Level 22: index rows with I_TYPE 1, newest I_DATETIME first, with no closing item; with no
    ''' rows iCount keeps its default 0 and the loop does not run.
    ''' </summary>
    Public Function CreatePrintoutsFilesLevel(Optional ByRef Menu As mMenuItem() = Nothing, Optional ByVal Position As Int32 = 0) As Int32
        PrintoutFilesList = clsDataBase.mGetRecords(clsDataBase.TableName.IndexFile, "*", "I_TYPE = 1", "I_DATETIME DESC")
        Dim iCount As Int32
        If Not PrintoutFilesList Is Nothing Then
            iCount = PrintoutFilesList.Length
        End If

        If Not Menu Is Nothing Then
            Dim i As Int32
            Dim iRowCounter As Int32 = 0
            For i = Position To Position + iCount - 1
                Menu(i) = New mMenuItem(CStr(PrintoutFilesList(iRowCounter)("I_NAME")), iCount, 65535, 22)
                iRowCounter += 1
            Next
        End If
        Return iCount
    End Function

    ''' <summary>
    ''' Level 23: index rows with I_TYPE 100 or more, sorted by I_NAME, then a closing item.
    ''' </summary>
    Public Function CreateTemplateFilesLevel(Optional ByRef Menu As mMenuItem() = Nothing, Optional ByVal Position As Int32 = 0) As Int32
        TemplateFilesList = clsDataBase.mGetRecords(clsDataBase.TableName.IndexFile, "*", "I_TYPE >= 100", "I_NAME ASC")
        Dim iCount As Int32

        If Not TemplateFilesList Is Nothing Then
            iCount = TemplateFilesList.Length + 1
        Else
            iCount = 1
        End If

        If Not Menu Is Nothing Then
            Dim i As Int32
            Dim iRowCounter As Int32 = 0
            For i = Position To Position + iCount - 2
                Menu(i) = New mMenuItem(CStr(TemplateFilesList(iRowCounter)("I_NAME")), iCount, 65535, 23)
                iRowCounter += 1
            Next
            Menu(i) = New mMenuItem(CStr(arrLang("mMenuStr_119")), iCount, 65535, 23)
        End If

        Return iCount
    End Function

    ''' <summary>
    ''' Level 24: index rows with I_TYPE 2, newest first and with no closing item, like the
    ''' printouts level.
    ''' </summary>
    Public Function CreatePrintScreenFilesLevel(Optional ByRef Menu As mMenuItem() = Nothing, Optional ByVal Position As Int32 = 0) As Int32
        PrintScrFilesList = clsDataBase.mGetRecords(clsDataBase.TableName.IndexFile, "*", "I_TYPE = 2", "I_DATETIME DESC")
        Dim iCount As Int32
        If Not PrintScrFilesList Is Nothing Then
            iCount = PrintScrFilesList.Length
        End If

        If Not Menu Is Nothing Then
            Dim i As Int32
            Dim iRowCounter As Int32 = 0
            For i = Position To Position + iCount - 1
                Menu(i) = New mMenuItem(CStr(PrintScrFilesList(iRowCounter)("I_NAME")), iCount, 65535, 24)
                iRowCounter += 1
            Next
        End If
        Return iCount
    End Function

    ''' <summary>
    ''' Level 25: the count comes from GlobalVariables.intSensorsCount, with no query. Sensors is
    ''' read from entry 0 upward, so it must hold at least that many entries when a menu is passed.
    ''' </summary>
    Public Function CreateGasListLevel(Optional ByRef Menu As mMenuItem() = Nothing, Optional ByVal Position As Int32 = 0) As Int32
        Dim iCount As Int32 = GlobalVariables.intSensorsCount

        Dim i As Int32
        Dim iRowCounter As Int32
        If Not Menu Is Nothing Then
            iRowCounter = 0
            For i = Position To Position + iCount - 1
                ' A sensor on block 1 is named with getBlockName(98); any other block is named by
                ' its own block number.
                If CType(Sensors(iRowCounter), Sensor).BlockNo = 1 Then
                    Menu(i) = New mMenuItem(getBlockName(98), iCount, 65535, 25)
                Else
                    Menu(i) = New mMenuItem(getBlockName(CType(Sensors(iRowCounter), Sensor).BlockNo), iCount, 65535, 25)
                End If
                iRowCounter += 1
            Next
        End If
        Return iCount
    End Function

    ''' <summary>
    ''' Level 29: the same active-fuel query as level 15, but with no closing item, so with no fuels
    ''' the level is empty.
    ''' </summary>
    Public Function CreateFuelListLevel(Optional ByRef Menu As mMenuItem() = Nothing, Optional ByVal Position As Int32 = 0) As Int32
        ActiveFuelsTable = clsDataBase.mGetRecords(clsDataBase.TableName.Fuel, "F_NAME, F_ID, F_MODE", "F_ACTIVE = 1", "")

        Dim iCount As Int32
        If Not ActiveFuelsTable Is Nothing Then
            iCount = ActiveFuelsTable.Length
        Else
            iCount = 0
        End If

        If Not Menu Is Nothing Then
            Dim i As Int32
            Dim iRowCounter As Int32 = 0
            For i = Position To Position + iCount - 1
                Menu(i) = New mMenuItem(FuelName(CStr(ActiveFuelsTable(iRowCounter)("F_NAME"))), iCount, 65535, 29)
                iRowCounter += 1
            Next
        End If

        Return iCount
    End Function

    ''' <summary>
    ''' Level 26: Language_ReadAvailable refreshes arrLangAvailable before counting; one item per
    ''' available language, then a closing item.
    ''' </summary>
    Public Function CreateLangsLevel(Optional ByRef Menu As mMenuItem() = Nothing, Optional ByVal Position As Int32 = 0) As Int32
        clsLang.Language_ReadAvailable()
        Dim iCount As Int32 = clsLang.arrLangAvailable.Length + 1

        If Not Menu Is Nothing Then
            Dim i As Int32
            Dim iRowCounter As Int32 = 0
            For i = Position To Position + iCount - 2
                Menu(i) = New mMenuItem(clsLang.arrLangAvailable(iRowCounter).name, iCount, 65535, 26)
                iRowCounter += 1
            Next
            Menu(i) = New mMenuItem(CStr(arrLang("mMenuStr_133")), iCount, 65535, 26)
        End If

        Return iCount
    End Function

    ''' <summary>
    ''' Level 28: index rows with I_TYPE 3, newest first, with no closing item; 0 items when there
    ''' are none.
    ''' </summary>
    Public Function CreateArchDBLevel(Optional ByRef Menu As mMenuItem() = Nothing, Optional ByVal Position As Int32 = 0) As Int32
        ArchiveDBFilesList = clsDataBase.mGetRecords(clsDataBase.TableName.IndexFile, "*", "I_TYPE = 3", "I_DATETIME DESC")
        Dim iCount As Int32
        If Not ArchiveDBFilesList Is Nothing Then
            iCount = ArchiveDBFilesList.Length
        Else
            iCount = 0
        End If

        If Not Menu Is Nothing Then
            Dim i As Int32
            Dim iRowCounter As Int32 = 0
            For i = Position To Position + iCount - 1
                Menu(i) = New mMenuItem(CStr(ArchiveDBFilesList(iRowCounter)("I_NAME")), iCount, 65535, 28)
                iRowCounter += 1
            Next
        End If
        Return iCount
    End Function

#Region "Additional operations"

    ''' <summary>
    ''' Stores each image's I_INFO as a help text under "mNaviHelp_" plus the item's absolute index.
    ''' For example, start 140 with 3 images (length 4) writes keys mNaviHelp_140 to mNaviHelp_142.
    ''' Any earlier entry under a key is removed first, so the add does not meet a key already
    ''' present.
    ''' </summary>
    Private Sub LoadImagesInfo()
        ' Add/or replace info for every item in mMenuStr level
        If ImageFilesList Is Nothing Then
            Exit Sub
        End If

        For i As Int32 = 0 To (ImageFilesLevelLength - 2) ' ImageFilesLevelLength - 1: not counting last item "Back"
            If arrLang.Contains("mNaviHelp_" & (ImageFilesLevelStart + i).ToString) Then
                arrLang.Remove("mNaviHelp_" & (ImageFilesLevelStart + i).ToString)
            End If
            arrLang.Add("mNaviHelp_" & (ImageFilesLevelStart + i).ToString, ImageFilesList(i)("I_INFO"))
        Next
    End Sub

    ''' <summary>
    ''' The printout level has no closing item, so every item, up to the full length, gets a help
    ''' text.
    ''' </summary>
    Private Sub LoadPrintoutsInfo()
        If PrintoutFilesList Is Nothing Then
            Exit Sub
        End If
        For i As Int32 = 0 To (PrintoutFilesLevelLength - 1)
            If arrLang.Contains("mNaviHelp_" & (PrintoutFilesLevelStart + i).ToString) Then
                arrLang.Remove("mNaviHelp_" & (PrintoutFilesLevelStart + i).ToString)
            End If
            arrLang.Add("mNaviHelp_" & (PrintoutFilesLevelStart + i).ToString, PrintoutFilesList(i)("I_INFO"))
        Next
    End Sub

    ''' <summary>
    ''' As with images, the last item is the closing item and gets no help text, hence the upper
    ''' bound of length minus 2.
    ''' </summary>
    Private Sub LoadTemplatesInfo()
        If TemplateFilesList Is Nothing Then
            Exit Sub
        End If

        For i As Int32 = 0 To TemplateFilesLevelLength - 2
            If arrLang.Contains("mNaviHelp_" & (TemplateFilesLevelStart + i).ToString) Then
                arrLang.Remove("mNaviHelp_" & (TemplateFilesLevelStart + i).ToString)
            End If
            arrLang.Add("mNaviHelp_" & (TemplateFilesLevelStart + i).ToString, TemplateFilesList(i)("I_INFO"))
        Next
    End Sub

    ''' <summary>
    ''' Has no list guard: it reads Sensors(i) for each gas item, so Sensors must hold at least
    ''' GasListLevelLength entries, which RebuiltMenuLevel checks before calling.
    ''' </summary>
    Private Sub LoadGasesInfo()
        For i As Int32 = 0 To GasListLevelLength - 1
            If arrLang.Contains("mNaviHelp_" & (GasListLevelStart + i).ToString) Then
                arrLang.Remove("mNaviHelp_" & (GasListLevelStart + i).ToString)
            End If
            arrLang.Add("mNaviHelp_" & (GasListLevelStart + i).ToString, getBlockInfo(CType(Sensors(i), Sensor).BlockNo))
        Next
    End Sub

#End Region

#Region "scrolling a page UP/DOWN"
    ''' <summary>
    ''' Scrolls by pages of 7 and keeps a full last page. Example with 20 options: from 0, since 0 +
    ''' 14 &lt;= 20, Position becomes 7. From 7, since 21 &gt; 20, it becomes 20 - 7 = 13, so the
    ''' last page shows items 13 to 19. Levels of 7 or fewer options do not scroll.
    ''' </summary>
    Public Sub PageDown(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Change visible part of options

        If LevelOptions > 7 Then
            ' Move selected pointer 7 Items
            If Position + 14 <= LevelOptions Then 'Last page is not less or equal to NavigationBarItemsCount
                Position += 7
            Else
                Position = LevelOptions - 7
            End If
            ' Stored per level, so returning to this level later reopens the same page.
            LastPosition(LevelNumber) = Position
            Dim btn As mGraphicButton = CType(sender, mGraphicButton)
            ' The sender must be an mGraphicButton whose parent is an mNavigationBar inside an
            ' mMenu; CType throws otherwise.
            CType(CType(btn.Parent, mNavigationBar).Parent, mMenu).DeselectLastBar(btn.Number)
            CType(CType(btn.Parent, mNavigationBar).Parent, mMenu).ShowBars()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors PageDown: Position drops by 7 but never below 0; for example 13 becomes 6, and 6
    ''' becomes 0.
    ''' </summary>
    Public Sub PageUp(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Move selected pointer 7 Items Up
        If LevelOptions > 7 Then
            If Position < 7 Then
                Position = 0
            Else
                Position -= 7
            End If
            LastPosition(LevelNumber) = Position
            Dim btn As mGraphicButton = CType(sender, mGraphicButton)
            CType(CType(btn.Parent, mNavigationBar).Parent, mMenu).DeselectLastBar(btn.Number)
            CType(CType(btn.Parent, mNavigationBar).Parent, mMenu).ShowBars()
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Goes back to the level recorded in PreviousLevelStart for the current level number. At the
    ''' root that entry is 65535 and nothing changes.
    ''' </summary>
    Public Sub PreviousSubLevel()
        ' Move to prev sublevel and correct labels
        If PreviousLevelStart(LevelNumber) <> 65535 Then
            PrevLevelOptions = LevelOptions

            LevelStart = PreviousLevelStart(LevelNumber)
            LevelNumber = Photon_Menu(LevelStart).LevelNumber
            LevelOptions = Photon_Menu(LevelStart).LevelOptions
            ' Runs after LevelOptions is read from the level's first item and before
            ' LoadLevelNames, so the names array is sized to the corrected count.
            ServiceMenuCorrection()

            ' Restores the page last used on the parent level, which PageUp, PageDown and
            ' GoToNextLevel keep current.
            Position = LastPosition(LevelNumber)
            LoadLevelNames()
            FindLevelName()
        End If
    End Sub

    ''' <summary>
    ''' Searches the parent level for the item whose target equals the current LevelStart and takes
    ''' its text; if several match, the last one wins, and if none match LevelName is left
    ''' unchanged. The result is that single text, not the " / " path GoToNextLevel builds.
    ''' </summary>
    Public Sub FindLevelName()
        ' Find LevelName in PrevLevelStart
        Dim i As Int32
        If PreviousLevelStart(LevelNumber) <> 65535 Then
            ' The parent's range uses the option count stored on its first item, not the corrected
            ' LevelOptions, so all of its items are searched.
            For i = PreviousLevelStart(LevelNumber) To PreviousLevelStart(LevelNumber) + Photon_Menu(PreviousLevelStart(LevelNumber)).LevelOptions - 1
                If Photon_Menu(i).NextSubLevelStart = LevelStart Then
                    LevelName = Photon_Menu(i).Text
                End If
            Next i
        Else
            LevelName = CStr(arrLang("mMenuStr_001"))
        End If
    End Sub

    ''' <summary>
    ''' Offset is counted from LevelStart, so 0 is the first item of the current level. Items whose
    ''' target is 65535 open nothing, and the call then leaves every field unchanged.
    ''' </summary>
    Public Sub GoToNextLevel(ByVal Offset As Int32)
        ' Changes current position in the LevelStart and level name when entering the sublevel
        If Photon_Menu(LevelStart + Offset).NextSubLevelStart <> 65535 Then
            ' At the root the name is replaced rather than extended, so a path never begins with
            ' the root name.
            If LevelNumber <> 0 Then
                LevelName = LevelName & " / " & Photon_Menu(LevelStart + Offset).Text
            Else
                LevelName = Photon_Menu(LevelStart + Offset).Text
            End If
            PrevLevelOptions = LevelOptions
            ' The old start is saved before LevelStart is overwritten, because it becomes the
            ' child's entry in PreviousLevelStart below.
            Dim iPrevLevelStart As Int32 = LevelStart
            LevelStart = Photon_Menu(LevelStart + Offset).NextSubLevelStart
            LevelOptions = Photon_Menu(LevelStart).LevelOptions
            LevelNumber = Photon_Menu(LevelStart).LevelNumber
            ServiceMenuCorrection()

            Position = LastPosition(LevelNumber)
            ' Stored under the child's level number, which is only known after the read above;
            ' PreviousSubLevel and FindLevelName depend on this entry.
            PreviousLevelStart(LevelNumber) = iPrevLevelStart

            LoadLevelNames()
        End If
    End Sub

    ''' <summary>
    ''' Copies the texts of the current window into OptionsNames and their absolute indices into
    ''' OptionsNumbers. With LevelOptions 0, for example an empty sessions level, both arrays are
    ''' made empty and the loop does not run.
    ''' </summary>
    Public Sub LoadLevelNames()
        ReDim OptionsNames(LevelOptions - 1)
        ReDim OptionsNumbers(LevelOptions - 1)

        For i As Int32 = LevelStart To LevelStart + LevelOptions - 1
            OptionsNames(i - LevelStart) = Photon_Menu(i).Text
            OptionsNumbers(i - LevelStart) = i
        Next
    End Sub

    ''' <summary>
    ''' Returns to the root. LastPosition and PreviousLevelStart are left as they are, so entering a
    ''' level again still restores its old page.
    ''' </summary>
    Public Sub ResetMenu()
        ' Move to beginning of first sublevel (used when graphical moving is finished)
        LevelStart = 0
        Position = 0
        LevelNumber = 0
        PrevLevelOptions = 0
        LevelOptions = Photon_Menu(LevelStart).LevelOptions

        LoadLevelNames()
        LevelName = CStr(arrLang("mMenuStr_001"))
    End Sub

    ''' <summary>
    ''' Jumps straight to the level starting at LevelStart_, always on its first page. The parent is
    ''' not recorded here, so FindLevelName uses whatever start is stored for that level number,
    ''' which is 0 until GoToNextLevel has entered it.
    ''' </summary>
    Public Sub ChangePosition(ByVal LevelStart_ As Int32)
        ' Change current position in LevelStart to defined sublevel (used when graphical moving is finished)
        LevelStart = LevelStart_
        Position = 0
        PrevLevelOptions = LevelOptions
        LevelNumber = Photon_Menu(LevelStart_).LevelNumber
        LevelOptions = Photon_Menu(LevelStart_).LevelOptions
        ServiceMenuCorrection()

        LoadLevelNames()
        FindLevelName()
    End Sub

    Private Sub DummySub()
    End Sub

    ' If first level private password is set, then remove Set Login from the navibar
    Private Sub ServiceMenuCorrection()
        ' Level 9 holds 21 items; with only the first-level password set, LevelOptions becomes 10,
        ' so LoadLevelNames shows 72 to 81 and paging treats the level as 10 items long.
        If Me.LevelNumber = 9 Then
            If Not bolLevel2Pswd And bolLevel1Pswd Then
                LevelOptions = 10
            End If
        End If
    End Sub
End Class
