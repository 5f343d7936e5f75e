Public Class clsMenu
    ''' <summary>
    ''' Holds the shown menu as clsMenuLevel objects keyed by the strings "L0" and "L1".
    ''' </summary>
    Public CurrentLevel As Integer
    Public MenuLevels As New Collection
    ''' <summary>
    ''' Builds both levels immediately. Create uses fixed keys, so calling it a second time on the
    ''' same instance makes Collection.Add throw for the duplicate key "L0".
    ''' </summary>
    Public Sub New()
        Create()
    End Sub

    ''' <summary>
    ''' Bar captions come from arrLang lookups. The second bar of "L0" carries an OpenMenu delegate
    ''' with the argument "L1", which is the key under which this method stores the second level.
    ''' </summary>
    Public Sub Create()
        Dim menuLevel As clsMenuLevel = New clsMenuLevel("Menu")

        With menuLevel
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_002"), New Dlg_NoArgs(AddressOf frmMenu.CloseMenu), Nothing, "btn_m_glowne_pomiary"))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_003"), New Dlg_StrArg(AddressOf OpenMenu), "L1", "btn_m_glowne_Parametry"))
            ' Takes the three-string overload: "tescik" becomes OptText and "btn_m_glowne_"
            ' becomes the icon name.
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_004"), "tescik", "btn_m_glowne_"))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_005"), "btn_m_glowne_NastawyAnaliz"))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_006"), "btn_m_glowne_NastawySuszarki"))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_007"), "btn_m_glowne_TrybyPracy"))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_008"), "btn_m_glowne_BazaDanych"))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_009"), "btn_m_glowne_Wydruki"))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_010"), "btn_m_glowne_Archiwum"))
            ' "Test" is a String and cannot convert to a Delegate, so this also binds to the
            ' three-string overload, giving OptText "Test" and no icon.
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_114"), "Test", Nothing))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_131"), "Test2", Nothing))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_132")))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_150")))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_122")))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_030")))


        End With
        MenuLevels.Add(menuLevel, "L0")

        menuLevel = New clsMenuLevel("Menu")
        With menuLevel
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_012")))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_013")))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_014")))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_015")))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_016")))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_017")))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_018")))
            .AddBarr(New clsMenuBar(arrLang("mMenuStr_121")))
        End With
        MenuLevels.Add(menuLevel, "L1")

    End Sub

    ''' <summary>
    ''' Passes the level key straight to frmMainMenu.ShowLevel. The call is skipped without error
    ''' while that form is Nothing.
    ''' </summary>
    Public Sub OpenMenu(ByVal Level As String)
        If Not frmMainMenu Is Nothing Then
            frmMainMenu.ShowLevel(Level)
        End If
    End Sub

    ''' <summary>
    ''' Drops every level and the collection itself. After this, Create would fail on the Nothing
    ''' collection.
    ''' </summary>
    Public Sub Dispose()
        MenuLevels.Clear()
        MenuLevels = Nothing
    End Sub


End Class

Friend Class clsMenuLevel

    Public LevelName As String
    Public NextLevel As clsMenuLevel
    Public PreviousLevel As clsMenuLevel
    Public Bars() As clsMenuBar

    Public Sub New(ByVal name As String)
        LevelName = name
    End Sub

    ''' <summary>
    ''' Grows Bars by one element per call and keeps insertion order.
    ''' </summary>
    Public Sub AddBarr(ByVal bar As clsMenuBar)

        ' Bars.Length is the next free index. The first call sees Nothing and uses 0. With 2 bars,
        ' iAdd is 2, ReDim Preserve sets the upper bound to 2, and the length becomes 3.
        Dim iAdd As Object = If(Bars Is Nothing, 0, Bars.Length)

        ReDim Preserve Bars(iAdd)

        Bars(iAdd) = bar

    End Sub


End Class

Public Class clsMenuBar
    ''' <summary>
    ''' Every constructor overwrites this default.
    ''' </summary>
    Public Type As Type_MenuBar = Type_MenuBar.NEXT_LEVEL
    Public IcoName As String

    Public Text As String

    Public OptText As String

    Public OptButtons() As clsButton

    Public OptFunction As [Delegate]
    Public OptFuncArgs As String

    ''' <summary>
    ''' Plain text bar: OPT_TEXT with no icon, option text or function.
    ''' </summary>
    Public Sub New(ByVal txt As String)
        Text = txt
        IcoName = Nothing
        OptText = Nothing
        Type = Type_MenuBar.OPT_TEXT
        OptFunction = Nothing
        OptFuncArgs = Nothing

    End Sub

    ''' <summary>
    ''' OptText is not assigned here, so it keeps its default of Nothing.
    ''' </summary>
    Public Sub New(ByVal txt As String, ByVal ico As String)
        Text = txt
        IcoName = ico
        Type = Type_MenuBar.OPT_TEXT
        OptFunction = Nothing
        OptFuncArgs = Nothing
    End Sub

    Public Sub New(ByVal txt As String, ByVal txtOpt As String, ByVal ico As String)
        Text = txt
        IcoName = ico
        Type = Type_MenuBar.OPT_TEXT
        OptText = txtOpt
        OptFunction = Nothing
        OptFuncArgs = Nothing
    End Sub

    ''' <summary>
    ''' Only this overload yields NEXT_LEVEL. The stored args string, such as "L1", travels with the
    ''' delegate in OptFuncArgs.
    ''' </summary>
    Public Sub New(ByVal txt As String, ByVal OnClick As [Delegate], Optional ByVal args As String = Nothing, Optional ByVal ico As String = Nothing)
        Text = txt
        IcoName = ico
        Type = Type_MenuBar.NEXT_LEVEL

        OptFunction = OnClick
        OptFuncArgs = args
    End Sub


    Public Delegate Sub DlgBarFunction(ByVal params() As Object)

    Public Enum Type_MenuBar
        NEXT_LEVEL = 0
        OPT_TEXT = 1
        OPT_BUTTONS = 2
    End Enum
End Class
