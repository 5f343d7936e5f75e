Imports System.Windows.Forms
Imports mPhoton_S
Imports mPhoton_S.clsDataBase
Imports Xunit

''' <summary>
''' The records of the started program, reached through the menu's levels and extra buttons,
''' changed through the forms' own save code and chosen through the select forms.
''' </summary>
Public Class RecordTests
    Implements IDisposable

    Private ReadOnly program As New RunningProgram(Analyser)

    Public Sub Dispose() Implements IDisposable.Dispose
        program.Dispose()
    End Sub

    ''' <summary>An address with what the editors require of it.</summary>
    Private Shared Function NewAddress() As String
        Return mAddRecord(TableName.Address, "A_CITY, A_STREET, A_PHONE", "'Oslo', 'Main 1', '123'").ToString
    End Function

    ''' <summary>A bar of the level shown, by its text.</summary>
    Private Shared Function BarNamed(ByVal text As String) As mMenuBar
        Return MainMenu.Controls.OfType(Of mMenuBar)().FirstOrDefault(Function(b) b.Text = text)
    End Function

    ''' <summary>In the editor T: the field tapped, text typed on keyboard K, saved and closed.</summary>
    Private Shared Sub EditField(Of T As Form, K As Form)(ByVal field As String, ByVal text As String)
        FillAndSave(Of T)(Sub(f) TypeIn(Of K)(f, field, text))
    End Sub

    ''' <summary>In the select form T: the row that starts with text tapped and confirmed.</summary>
    Private Shared Sub Choose(Of T As Form)(ByVal text As String)
        WhenShown(Of T)(Sub(f)
                            Tap(f.Controls.OfType(Of mFrameLabel)().First(Function(p) p.Text.StartsWith(text)))
                            Tap(f.Controls("btnClose"))
                        End Sub)
    End Sub

    ''' <summary>In the form f: the address field tapped, and city, street and phone typed in the address form.</summary>
    Private Shared Sub TypeAddress(ByVal f As Form, ByVal field As String)
        WhenShown(Of frmAddress)(Sub(a)
                                     TypeIn(Of frmKeybord)(a, "arrLabelParameters 1", "oslo")
                                     TypeIn(Of frmKeybord)(a, "arrLabelParameters 3", "main")
                                     TypeIn(Of frmKeybord)(a, "arrLabelParameters 5", "123")
                                     Tap(a.Controls("btnClose"))
                                 End Sub)
        Tap(f.Controls.Find(field, True)(0))
    End Sub

    ''' <summary>In the select form T opened by the field of form f: the row that starts with text chosen.</summary>
    Private Shared Sub ChooseIn(Of T As Form)(ByVal f As Form, ByVal field As String, ByVal text As String)
        Choose(Of T)(text)
        Tap(f.Controls.Find(field, True)(0))
    End Sub

    ''' <summary>The editor T filled by fill, saved and closed, as the add bar of the level shown opens it.</summary>
    Private Shared Sub AddOnLevel(Of T As Form)(ByVal fill As Action(Of T))
        FillAndSave(fill)
        Tap(MainMenu.Controls.OfType(Of mMenuBar)().OrderBy(Function(b) b.Number).Last())
    End Sub

    ''' <summary>A person added on the level shown: last and first name typed, and an address.</summary>
    Private Shared Sub AddPerson(ByVal strLast As String, ByVal strFirst As String)
        AddOnLevel(Of frmUserParameters)(Sub(f)
                                             TypeIn(Of frmKeybord)(f, "arrLabelValue 0", strLast)
                                             TypeIn(Of frmKeybord)(f, "arrLabelValue 1", strFirst)
                                             TypeAddress(f, "arrLabelValue 2")
                                         End Sub)
    End Sub

    ''' <summary>The bar's extra button Delete tapped and the question answered Yes.</summary>
    Private Shared Sub Delete(ByVal bar As mMenuBar)
        Answer(90)
        Tap(bar)
        Tap(bar.AdditionalControls.First(Function(b) b IsNot Nothing AndAlso b.Code = 1))
    End Sub

    <Fact>
    Public Sub AnOperatorIsAddedAndDeletedOnItsLevel()
        OnScreen(Sub()
                     OpenMenu(PhotonMenu.Database)
                     Tap(Bar(39))
                     AddPerson("lee", "ann")
                     Assert.NotNull(BarNamed("ann lee"))
                     Delete(BarNamed("ann lee"))
                     Assert.Null(BarNamed("ann lee"))
                 End Sub)
        Assert.Equal(CInt(Constans.UserType.User), CInt(mGetField(TableName.Person, "P_TYPE", "P_LAST_NAME = 'lee'")))
        Assert.Equal(0, CInt(mGetField(TableName.Person, "P_ACTIVE", "P_LAST_NAME = 'lee'")))
    End Sub

    <Fact>
    Public Sub ACustomerIsAddedAndEditedOnItsLevel()
        OnScreen(Sub()
                     OpenMenu(PhotonMenu.Database)
                     Tap(Bar(37))
                     AddPerson("roe", "joe")
                     EditField(Of frmUserParameters, frmKeybord)("arrLabelValue 0", "s")
                     TapExtra(BarNamed("joe roe"), 0)
                     Assert.NotNull(BarNamed("joe roes"))
                 End Sub)
        Assert.Equal(CInt(Constans.UserType.Customer), CInt(mGetField(TableName.Person, "P_TYPE", "P_LAST_NAME = 'roes'")))
    End Sub

    <Fact>
    Public Sub AFirmIsAddedWithItsPersonAndAddressOnItsLevel()
        OnScreen(Sub()
                     OpenMenu(PhotonMenu.Database)
                     Tap(Bar(41))
                     AddOnLevel(Of frmFirmParameters)(Sub(f)
                                                          TypeIn(Of frmKeybord)(f, "arrLabelValue 0", "zeta")
                                                          ChooseIn(Of frmUserSelect)(f, "arrLabelValue 1", "Bruce")
                                                          TypeAddress(f, "arrLabelValue 4")
                                                      End Sub)
                     Assert.NotNull(BarNamed("zeta"))
                 End Sub)
        Assert.Equal(3, CInt(mGetField(TableName.Company, "C_PERSON", "C_NAME = 'zeta'")))
    End Sub

    <Fact>
    Public Sub AnObjectIsAddedWithItsFirmPersonAddressAndFuelOnItsLevel()
        Dim strFirm As String = CStr(mGetField(TableName.Company, "C_NAME", "C_ID = 1"))
        OnScreen(Sub()
                     OpenMenu(PhotonMenu.Database)
                     Tap(Bar(36))
                     AddOnLevel(Of frmObjectParameters)(Sub(f)
                                                            TypeIn(Of frmKeybord)(f, "arrLabelValue 0", "kiln")
                                                            ChooseIn(Of frmFirmSelect)(f, "arrLabelValue 1", strFirm)
                                                            ChooseIn(Of frmUserSelect)(f, "arrLabelValue 2", "Bruce")
                                                            TypeAddress(f, "arrLabelValue 3")
                                                            ChooseIn(Of frmFuelSelect)(f, "arrLabelValue 7", FuelName("fuel_name_002"))
                                                            TypeIn(Of frmKeybordNum)(f, "arrLabelValue 9", "300")
                                                            TypeIn(Of frmKeybordNum)(f, "arrLabelValue 10", "200")
                                                        End Sub)
                     Assert.NotNull(BarNamed("kiln"))
                 End Sub)
        Assert.Equal(2, CInt(mGetField(TableName.Object_tab, "O_FUEL_NAME", "O_NAME = 'kiln'")))
    End Sub

    <Fact>
    Public Sub AFuelIsAddedAndDeletedOnItsLevel()
        OnScreen(Sub()
                     OpenMenu(PhotonMenu.Database)
                     Tap(Bar(38))
                     AddOnLevel(Of frmFuelParameters)(Sub(f)
                                                          TypeIn(Of frmKeybord)(f, "lblFuelName", "peat")
                                                          For i As Integer = 0 To 8
                                                              TypeIn(Of frmKeybordNum)(f, "arrLabelParameters_" & i, If(i = 2 OrElse i = 3, "0.5", "5"))
                                                          Next
                                                      End Sub)
                     Dim intFuel As Integer = CInt(mGetField(TableName.Fuel, "F_ID", "F_NAME = 'peat'"))
                     Delete(MainMenu.Controls.OfType(Of mMenuBar)().First(Function(b) b.ValueData = intFuel))
                     Assert.False(MainMenu.Controls.OfType(Of mMenuBar)().Any(Function(b) b.ValueData = intFuel))
                 End Sub)
        Assert.Equal(5.0, CDbl(mGetField(TableName.Fuel, "F_CO2_MAX", "F_NAME = 'peat'")), 3)
        Assert.Equal(0, CInt(mGetField(TableName.Fuel, "F_ACTIVE", "F_NAME = 'peat'")))
    End Sub

    <Fact>
    Public Sub AFirmIsEditedAndChosenAsTheHomeCompany()
        mAddRecord(TableName.Company, "C_NAME, C_PERSON, C_ADDRESS, C_MODE", "'acme', 2, " & NewAddress() & ", 1")
        OnScreen(Sub()
                     PhotonMenu.LoadMenu()
                     OpenMenu(PhotonMenu.Database)
                     Tap(Bar(41))
                     EditField(Of frmFirmParameters, frmKeybord)("arrLabelValue 0", "x")
                     TapExtra(BarNamed("acme"), 0)
                     Assert.NotNull(BarNamed("acmex"))

                     OpenMenu(107)
                     Choose(Of frmFirmSelect)("acmex")
                     Tap(Bar(108))
                 End Sub)
        Assert.Equal(CInt(mGetField(TableName.Company, "C_ID", "C_NAME = 'acmex'")), HomeCompanyID)
        Assert.Equal(HomeCompanyID, Setting("SET_HOME_COMPANY"))

        ' Of two stored images, the caption of the second slot in the image select window gives the firm the second one.
        Dim strImages As String = Constans.strData_Image_Path
        IO.Directory.CreateDirectory(strImages)
        Dim intImage As Integer
        For Each strName As String In {"a.jpg", "b.jpg"}
            Using bmp As New Drawing.Bitmap(120, 90)
                bmp.Save(strImages.Replace("\"c, "/"c) & strName, Drawing.Imaging.ImageFormat.Jpeg)
            End Using
            intImage = mAddRecord(TableName.IndexFile, "I_NAME, I_PATCH, I_TYPE", "'" & strName & "', '" & strImages & strName & "', " & CInt(ImageType.BitMap))
        Next
        OnScreen(Sub()
                     OpenMenu(PhotonMenu.Database)
                     Tap(Bar(41))
                     FillAndSave(Of frmFirmParameters)(Sub(f)
                                                           WhenShown(Of frmImageSelect)(Sub(s) Tap(Field(Of mStretchPictbox())(s, "arrImageName")(1)))
                                                           Tap(f.Controls.Find("arrLabelValue 5", True)(0))
                                                       End Sub)
                     TapExtra(BarNamed("acmex"), 0)
                 End Sub)
        Assert.Equal(intImage, CInt(mGetField(TableName.Company, "C_IMAGE", "C_NAME = 'acmex'")))
    End Sub

    ''' <summary>An object of firm 1 and person 2 burning fuel 3, editable, in the menu.</summary>
    Private Shared Sub AddObject()
        mAddRecord(TableName.Object_tab, "O_NAME, O_FIRM, O_PERSON, O_ADDRESS, O_FUEL_NAME, O_X, O_Y, O_MODE", "'boiler', 1, 2, " & NewAddress() & ", 3, '1', '1', 1")
        OnScreen(Sub() PhotonMenu.LoadMenu())
    End Sub

    <Fact>
    Public Sub ChoosingAnObjectCanBringItsFuelToTheCalculations()
        AddObject()
        ClientCompSrc = 1
        OnScreen(Sub()
                     OpenMenu(107)
                     Choose(Of frmObjectSelect)("boiler")
                     Answer(90)
                     Tap(Bar(110))
                 End Sub)
        Assert.Equal(ActiveObjectID, Setting("SET_ACTIVE_OBJECT"))
        Assert.Equal(3, ActiveFuelID)
        Assert.Equal(13.1F, Fuel_CO2max)
        Assert.Equal(1, ClientCompanyID)
        ' Another firm's site tapped in the list, then Cancel: the active site and its company stay.
        Dim intFirm As Integer = mAddRecord(TableName.Company, "C_NAME, C_PERSON, C_ADDRESS, C_MODE", "'acme', 2, " & NewAddress() & ", 1")
        mAddRecord(TableName.Object_tab, "O_NAME, O_FIRM, O_PERSON, O_ADDRESS, O_FUEL_NAME, O_X, O_Y, O_MODE", "'stove', " & intFirm & ", 2, " & NewAddress() & ", 3, '1', '1', 1")
        Dim intObject As Integer = ActiveObjectID
        Dim intCompany As Integer = ActiveCompanyID
        OnScreen(Sub()
                     OpenMenu(107)
                     WhenShown(Of frmObjectSelect)(Sub(f)
                                                       Tap(f.Controls.OfType(Of mFrameLabel)().First(Function(p) p.Text.StartsWith("stove")))
                                                       Tap(f.Controls("btnCancel"))
                                                   End Sub)
                     Tap(Bar(110))
                 End Sub)
        Assert.Equal(intObject, ActiveObjectID)
        Assert.Equal(intCompany, ActiveCompanyID)
    End Sub

    <Fact>
    Public Sub TheActiveFuelChosenOnLevel29ReachesTheCalculations()
        OnScreen(Sub()
                     OpenMenu(PhotonMenu.ParametersTmp01)
                     Tap(Bar(16))
                     TapExtra(MainMenu.Controls.OfType(Of mMenuBar)().First(Function(b) b.ValueData = 2), 0)
                 End Sub)
        Assert.Equal(2, ActiveFuelID)
        Assert.Equal(2, Setting("SET_ACTIVE_FUEL"))
        Assert.Equal(11.7F, Fuel_CO2max)
        ' Lambda by the measured CO2 (12.40 %) on the result screens: 11.7 / 12.40 = 0.94.
        WaitFor(Function() pBuffers.getLastValue(93) = 94)
    End Sub

    <Fact>
    Public Sub TheActiveFuelEditedInTheFuelEditorChangesItsConstants()
        ActiveFuelID = 23
        OnScreen(Sub()
                     OpenMenu(PhotonMenu.Database)
                     Tap(Bar(38))
                     EditField(Of frmFuelParameters, frmKeybordNum)("arrLabelParameters_0", "18.5")
                     TapExtra(MainMenu.Controls.OfType(Of mMenuBar)().First(Function(b) b.ValueData = 23), 1)
                 End Sub)
        Assert.Equal(18.5, CDbl(mGetField(TableName.Fuel, "F_CO2_MAX", "F_ID = 23")), 3)
        Assert.Equal(18.5F, Fuel_CO2max)
    End Sub

    <Fact>
    Public Sub ASessionsFuelIsChosenAgainInItsHeader()
        Dim intSession As Integer = mAddRecord(TableName.Session, "S_DATE_CREATION, S_FUEL, S_NAME", "getdate(), 1, 'test'")
        OnScreen(Sub()
                     OpenMenu(0)
                     Tap(Bar(8))
                     WhenShown(Of frmSessionHeader)(Sub(f)
                                                        Choose(Of frmFuelSelect)(FuelName("fuel_name_002"))
                                                        Tap(f.Controls("lblFuel"))
                                                        Tap(f.Controls("btnSave"))
                                                        Tap(f.Controls("btnClose"))
                                                    End Sub)
                     TapExtra(MainMenu.Controls.OfType(Of mMenuBar)().First(Function(b) b.ValueData = intSession), 2)
                 End Sub)
        Assert.Equal(2, CInt(mGetField(TableName.Session, "S_FUEL", "S_ID = " & intSession)))
    End Sub

    <Fact>
    Public Sub TheOperatorChosenFromTheQuickMenuIsLoggedIn()
        OnScreen(Sub()
                     Choose(Of frmOperatorSelect)("_GUEST")
                     Tap(QuickMenu.Controls.OfType(Of mGraphicButton)().First(Function(b) b.Number = 6))
                 End Sub)
        Assert.Equal(1, ActiveUserID)
        Assert.Equal(1, Setting("SET_LAST_USER"))
    End Sub

End Class
