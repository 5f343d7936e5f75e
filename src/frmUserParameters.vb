' Edits one person record, with its address and photo, on a fixed-size touch form. ShowDialog
' stores the edit mode and user type, then FormShow loads the record into the keyed Collection
' arrData and paints it. Clicks on labels and the photo go back into ClickLabel and ClickValue.
' LoadDataUser fills arrData from the Person, Address and IndexFile tables and copies it into
' arrDataStart. Every edit rewrites arrData and calls FormReload, which compares the two through
' CheckFuelParameterChange to colour changed values and enable Save. Saving validates with
' RevisionData, writes the address before the person (insert or update, chosen by LoadID), and
' reloads from the database on success.
Option Explicit On

Imports System.Windows.Forms
Imports System.Drawing

Imports System.Data.SqlServerCe
Imports System.IO
Imports ImageLoader
Imports System.Drawing.Imaging

''' <summary>
''' The shared state is arrData and arrDataStart, read and written by string keys. Every key that
''' any method reads or removes must first be added by LoadDataUser, or the Collection lookup fails.
''' </summary>
Public Class frmUserParameters
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Width passed to textPart, together with lblInfo's font, each time a message is written into
    ''' lblInfo.
    ''' </summary>
    Public Const INFO_TEXT_WIDTH As Integer = 330

    ''' <summary>
    ''' Filled from outside while a child dialog is open and read after it closes. ImageLoad sets it
    ''' to Nothing before showing frmImageSelect, so a non-Nothing value afterwards means the dialog
    ''' set it.
    ''' </summary>
    Public DataCollection As Collection

    ''' <summary>
    ''' Zero means a new person: NewUserAdd inserts and edit mode is forced on. A positive value is
    ''' the P_ID that is loaded and updated. NewUserAdd replaces 0 with the new ID after a
    ''' successful insert.
    ''' </summary>
    Public LoadID As Integer = 0


    ''' <summary>
    ''' When True, value labels get the lighter edit background and ClickValue opens editors. When
    ''' False, a value click only shows help text.
    ''' </summary>
    Private bolEdit As Boolean = False
    ''' <summary>
    ''' Title shown in the status bar and in the save-error box; ShowDialog sets it.
    ''' </summary>
    Private strFormTitle As String

    ''' <summary>
    ''' Current field values keyed by names such as "LastName", "City" and "ImagePath". Edits
    ''' replace entries in place by Remove followed by Add.
    ''' </summary>
    Private arrData As New Collection
    ''' <summary>
    ''' Snapshot of arrData taken at the end of LoadDataUser; CheckFuelParameterChange compares
    ''' against it.
    ''' </summary>
    Private arrDataStart As New Collection
    ''' <summary>
    ''' Recomputed by CheckFuelParameterChange; it drives btnSave.Enabled and the save prompt in
    ''' FormClose.
    ''' </summary>
    Private bolChange As Boolean 'Czy dane w arr są różne od tych w pliku 

    ''' <summary>
    ''' Kept as a field, unlike the other buttons, because FormReload enables it from bolChange.
    ''' </summary>
    Private btnSave As mGraphicButton

    Private lblInfo As clsLabel2

    ''' <summary>
    ''' Ten row labels. Rows 0 to 8 carry field captions and row 9 hosts the photo. Their names end
    ''' in digits that ClickLabel turns into text keys.
    ''' </summary>
    Private controlParameters(9) As clsLabel2
    ''' <summary>
    ''' Value labels nested inside the matching rows. Index 9 is hidden, and scrPicture takes over
    ''' its number for ClickValue.
    ''' </summary>
    Private arrLabelValue(9) As clsLabel2

    Private scrPicture As PictureBox
    ''' <summary>
    ''' Photo loaded from disk, held so FormReload can dispose it before loading the next one. The
    ''' "no_image" resource is never stored here, so it is never disposed.
    ''' </summary>
    Private bmpPhoto As Image

    ''' <summary>
    ''' Replaced in CreateForm by the 24px font before any label uses it.
    ''' </summary>
    Dim Font1 As New Font("Arial", 17, FontStyle.Regular)

    ''' <summary>
    ''' Normal and edit-mode backgrounds of the value labels, switched in FormReload by bolEdit.
    ''' </summary>
    Private clrParametryTlo As Color = Color.FromArgb(176, 181, 181)
    Private clrParametryTloEdit As Color = Color.FromArgb(214, 220, 221)

    ''' <summary>
    ''' Written into P_TYPE as a byte on every insert and update; set by ShowDialog.
    ''' </summary>
    Private btPersonType As Constans.UserType

    ''' <summary>
    ''' Builds all controls once. No data is loaded until ShowDialog calls FormShow.
    ''' </summary>
    Sub New()

        InitializeComponent()

        Me.SuspendLayout()

        Me.Size = New Size(640, 430)
        Me.Location = New Point(0, 50)


        Me.BackColor = Color.FromArgb(113, 147, 174)


        ' Lets frmMain_KeyDown see the Snapshot key even when a child label has focus.
        Me.KeyPreview = True


        ' Must run before FormReload or ClickValue, since both index controlParameters and
        ' arrLabelValue, which only exist after this call.
        Call CreateForm()

    End Sub

    ''' <summary>
    ''' LoadDataUser must come first, because FormReload reads keys in arrData that LoadDataUser
    ''' adds.
    ''' </summary>
    Public Sub FormShow()

        Call LoadDataUser()

        Call FormReload()

    End Sub

    ''' <summary>
    ''' Repaints every field from arrData, reloads the photo, recolours changed values and enables
    ''' Save. Every edit path ends here.
    ''' </summary>
    Public Sub FormReload()

        Me.SuspendLayout()

        ' Loops stop at 8 because arrLabelValue(9) is hidden and the photo row has no value label
        ' to colour.
        If bolEdit Then
            For i1 As Integer = 0 To 8
                arrLabelValue(i1).BackColor = clrParametryTloEdit
            Next
        Else
            For i1 As Integer = 0 To 8
                arrLabelValue(i1).BackColor = clrParametryTlo
            Next
        End If

        ' The "*" prefix marks rows 0, 1, 2, 4 and 6, matching the LastName, FirstName, City,
        ' Street and Phone checks in RevisionData.
        controlParameters(0).Text = "*" & GlobalVariables.arrLang("frmUserPar_002")
        controlParameters(1).Text = "*" & GlobalVariables.arrLang("frmUserPar_003")
        controlParameters(2).Text = "*" & GlobalVariables.arrLang("frmUserPar_004")
        controlParameters(3).Text = GlobalVariables.arrLang("frmUserPar_005")
        controlParameters(4).Text = "*" & GlobalVariables.arrLang("frmUserPar_006")
        controlParameters(5).Text = GlobalVariables.arrLang("frmUserPar_007")
        controlParameters(6).Text = "*" & GlobalVariables.arrLang("frmUserPar_008")
        controlParameters(7).Text = GlobalVariables.arrLang("frmUserPar_009")
        controlParameters(8).Text = GlobalVariables.arrLang("frmUserPar_010")

        ' A DBNull value skips the assignment, so the label keeps whatever text it showed before.
        If Not arrData("LastName") Is System.DBNull.Value Then arrLabelValue(0).Text = CType(arrData("LastName"), String)
        If Not arrData("FirstName") Is System.DBNull.Value Then arrLabelValue(1).Text = CType(arrData("FirstName"), String)
        If Not arrData("City") Is System.DBNull.Value Then arrLabelValue(2).Text = CType(arrData("City"), String)
        If Not arrData("Postcode") Is System.DBNull.Value Then arrLabelValue(3).Text = CType(arrData("Postcode"), String)
        If Not arrData("Street") Is System.DBNull.Value Then arrLabelValue(4).Text = CType(arrData("Street"), String)
        If Not arrData("Mail") Is System.DBNull.Value Then arrLabelValue(5).Text = CType(arrData("Mail"), String)
        If Not arrData("Phone") Is System.DBNull.Value Then arrLabelValue(6).Text = CType(arrData("Phone"), String)

        ' GPS parts are joined only when present. Example: GPS_N "52.1" and GPS_E "21.0" give
        ' "N:52.1, E:21.0"; GPS_N empty and GPS_E "21.0" give "E:21.0"; both empty give "".
        Dim strGPS As String = CType(IIf(Len(arrData("GPS_N")) > 0, "N:" & arrData("GPS_N"), ""), String)
        strGPS = strGPS & CType(IIf(strGPS.Length > 0, ", ", ""), String) & CType(IIf(Len(arrData("GPS_E")) > 0, "E:" & arrData("GPS_E"), ""), String)

        arrLabelValue(7).Text = strGPS


        If Not arrData("Info") Is System.DBNull.Value Then arrLabelValue(8).Text = CType(arrData("Info"), String)

        '--------------------------------------------------------
        'Obraz obiektu

        Dim ScrI As Image

        ' The PictureBox is cleared before the old bitmap is disposed, so it never paints a
        ' disposed image.
        If Not bmpPhoto Is Nothing Then
            Me.scrPicture.Image = Nothing
            bmpPhoto.Dispose()
            bmpPhoto = Nothing
        End If

        ' A non-empty ImagePath comes only from LoadDataUser after File.Exists succeeded, or from
        ' ImageLoad.
        If Len(Me.arrData("ImagePath").ToString) > 0 Then
            'Zdjecie
            ScrI = BitmapFromFile(Me.arrData("ImagePath").ToString)
            bmpPhoto = ScrI
            ' The box is centred on (83, 92) inside row 9. Example: a fitted size of 100x80 gives
            ' Top 92-40=52 and Left 83-50=33.
            Dim PicView As Size = ResizePictureBox(ScrI.Size, Me.scrPicture.Size)
            Me.scrPicture.Top = CType(92 - PicView.Height / 2, Integer)
            Me.scrPicture.Left = CType(83 - PicView.Width / 2, Integer)
            Me.scrPicture.Size = PicView

            Me.scrPicture.Image = ScrI
        Else
            'Brak obrazka
            ScrI = clsResources.getBitmap("no_image")
            ' Same centring as above, applied to the built-in placeholder; bmpPhoto stays Nothing
            ' on this path.
            Dim PicView As Size = ResizePictureBox(ScrI.Size, Me.scrPicture.Size)
            Me.scrPicture.Top = CType(92 - PicView.Height / 2, Integer)
            Me.scrPicture.Left = CType(83 - PicView.Width / 2, Integer)
            Me.scrPicture.Size = PicView

            Me.scrPicture.Image = CType(clsResources.getBitmap("no_image"), Image)
        End If

        ' Must run before btnSave.Enabled below, which reads the bolChange it computes.
        Call CheckFuelParameterChange()

        'Informacja
        If LoadID = 0 Then
            'Sprawdz czy jest nowy czy modyfikacja
            'Modyfikacja nie wyswietla informacji
            lblInfo.Text = textPart(GlobalVariables.arrLang("frmUserPar_011") & vbCrLf & GlobalVariables.arrLang("frmUserPar_013"), lblInfo.Font, INFO_TEXT_WIDTH)
        End If


        ' Save is enabled only while arrData differs from arrDataStart.
        btnSave.Enabled = bolChange 'Czy dane sie zmieniy
        btnSave.Left = 390
        btnSave.Visible = True
        ' Written only on a difference, so repeated reloads do not rewrite the status bar.
        If GlobalVariables.StatusBar.Text <> strFormTitle Then GlobalVariables.StatusBar.Text = strFormTitle
        ' Raised again after each reload because child dialogs were set TopMost while open.
        Me.TopMost = True

        Me.BringToFront()

        Me.ResumeLayout(False)
    End Sub


    ''' <summary>
    ''' Wybiera ikonke
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ImageLoad()
        ' Opens frmImageSelect modally and, if it returned a selection, copies its four I_ keys
        ' into arrData. ClickValue then repaints.
        Me.SuspendLayout()
        arrLabelValue(0).Enabled = False
        Dim frmImageSelect As New frmImageSelect
        ' Cleared first, so the check after the dialog sees only a value set while it was open.
        Me.DataCollection = Nothing
        frmImageSelect.Owner = Me
        frmImageSelect.TopMost = True
        frmImageSelect.BringToFront()
        frmImageSelect.ShowDialog(Me.Name)
        frmImageSelect.Dispose()

        Me.Focus()

        ' A keyed Collection rejects a duplicate key, so each entry is removed before being
        ' re-added under the same key.
        If Not Me.DataCollection Is Nothing Then
            arrData.Remove("ImageID")
            arrData.Add(DataCollection("I_ID"), "ImageID")
            arrData.Remove("ImageName")
            arrData.Add(DataCollection("I_NAME"), "ImageName")
            arrData.Remove("ImagePath")
            arrData.Add(DataCollection("I_PATCH"), "ImagePath")
            arrData.Remove("ImageType")
            arrData.Add(DataCollection("I_TYPE"), "ImageType")
        End If

        arrLabelValue(0).Enabled = True
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Returns True only when the data may be saved. Otherwise it writes one message for the first
    ''' failed check into lblInfo.
    ''' </summary>
    Private Function RevisionData() As Boolean

        Dim bolErr As Boolean = False

        ' Checks run in order: LastName, then FirstName, then City, Street and Phone together.
        ' Only the last three are trimmed, so a City of "  " fails, while a LastName of "  "
        ' passes.
        If Len(arrData("LastName")) < 1 Then
            lblInfo.Text = textPart(GlobalVariables.arrLang("frmFirmParam_4") & vbCrLf & GlobalVariables.arrLang("frmUserPar_013"), lblInfo.Font, INFO_TEXT_WIDTH)
        ElseIf Len(arrData("FirstName")) < 1 Then
            lblInfo.Text = textPart(GlobalVariables.arrLang("frmObjParam_018") & vbCrLf & GlobalVariables.arrLang("frmUserPar_013"), lblInfo.Font, INFO_TEXT_WIDTH)
        ElseIf Len(Trim(CType(arrData("City"), String))) < 1 Or Len(Trim(CType(arrData("Street"), String))) < 1 Or Len(Trim(CType(arrData("Phone"), String))) < 1 Then
            lblInfo.Text = textPart(GlobalVariables.arrLang("frmObjParam_020") & vbCrLf & GlobalVariables.arrLang("frmUserPar_013"), lblInfo.Font, INFO_TEXT_WIDTH)

        Else
            ' Despite its name, bolErr set to True means every check passed.
            bolErr = True
        End If

        Return bolErr

    End Function

    ''' <summary>
    ''' Click handler of btnSave. Validation failures leave their text in lblInfo; only a failed
    ''' database write opens the message box.
    ''' </summary>
    Private Sub SaveData(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If RevisionData() Then
            Dim bolIsSave As Boolean = SaveDataUser()

            If Not bolIsSave Then
                Dim MesBoxDecision As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, strFormTitle, GlobalVariables.arrLang("txtSave_err"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                MesBoxDecision.ShowDialog()
                MesBoxDecision.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Chooses insert or update by LoadID and passes on the result. Both paths reload the form
    ''' themselves on success.
    ''' </summary>
    Private Function SaveDataUser() As Boolean

        Dim bolSave As Boolean = False

        If LoadID = 0 Then
            System.Diagnostics.Debug.WriteLine("NewUserAdd")
            bolSave = NewUserAdd()
        Else

            System.Diagnostics.Debug.WriteLine("UpdateUser")
            bolSave = UpdateUser()
        End If

        Return bolSave

    End Function

    ''' <summary>
    ''' Podwaja apostrofy w tekscie wstawianym do zapytania
    ''' </summary>
    ''' <param name="strText"></param>
    ''' <remarks></remarks>
    Private Function SqlQuote(ByVal strText As String) As String
        ' Doubles every apostrophe so the text can sit inside a quoted SQL literal. Example: "a'b"
        ' becomes "a''b".
        Return Replace(strText, "'", "''")
    End Function

    ''' <summary>
    ''' Updates the existing Address row first and then the Person row P_ID=LoadID. The person
    ''' update is attempted only when the address update reported success.
    ''' </summary>
    Private Function UpdateUser() As Boolean
        Dim bolSaveAddress, bolSavePerson As Boolean  'Dodawanie adresu

        Dim bolIsSave As Boolean = False
        bolSaveAddress = False
        bolSavePerson = False

        Dim strFindText As String = ""  'Szukany tekst
        Dim strReplaceText As String = ""  'Tekst wpisywany w miejsce szukanego

        Dim value() As String
        Dim strValue As String

        '-------------------------------------------------------
        'Dane adresowe
        strValue = "'" & SqlQuote(Trim(arrData("City").ToString)) _
              & "', '" & SqlQuote(Trim(arrData("Postcode").ToString)) _
              & "', '" & SqlQuote(Trim(arrData("Street").ToString)) _
              & "', '" & SqlQuote(Trim(arrData("GPS_N").ToString)) _
              & "', '" & SqlQuote(Trim(arrData("GPS_E").ToString)) _
              & "', '" & SqlQuote(Trim(arrData("Mail").ToString)) _
              & "', '" & SqlQuote(Trim(arrData("Phone").ToString)) _
              & "', '" & SqlQuote(Trim(arrData("Region").ToString)) _
              & "', '" & SqlQuote(Trim(arrData("Fax").ToString)) _
              & "'"


        ' Values in strValue follow the column list order. The filter uses the AddressID loaded by
        ' LoadDataUser, so it relies on a prior load of this person.
        bolSaveAddress = clsDataBase.mSaveRecord(clsDataBase.TableName.Address, "A_CITY, A_POSTCODE, A_STREET, A_COORDINATES_N, A_COORDINATES_E, A_EMAIL, A_PHONE, A_REGION, A_FAX", strValue, "A_ID=" & arrData("AddressID").ToString)

        If Not bolSaveAddress Then
            'Blad zapisania danych adresowych
            lblInfo.Text = textPart(GlobalVariables.arrLang("frmUserPar_016"), lblInfo.Font, INFO_TEXT_WIDTH)
        End If


        ' Runs only after the address write succeeded, so a failed address never leaves the person
        ' row pointing at stale data from this save.
        If bolSaveAddress Then
            'Dane usera
            ReDim value(16)

            ' Odd slots hold values and even slots hold the quote-comma separators. Joined, they
            ' read: GETDATE(), 'first', 'last', 'addressId', 'imageId', 'phone', 'mail', 'type',
            ' 1, 'info'. That is ten values for the ten columns below.
            value(0) = "GETDATE(), '"   'Ostatnia modyfikacja obiektu
            value(1) = SqlQuote(Trim(CType(arrData("FirstName"), String)))
            value(2) = "', '"
            value(3) = SqlQuote(Trim(CType(arrData("LastName"), String)))
            value(4) = "', '"
            value(5) = arrData("AddressID").ToString
            value(6) = "', '"
            value(7) = arrData("ImageID").ToString
            value(8) = "', '"
            value(9) = SqlQuote(Trim(CType(arrData("Phone"), String)))
            value(10) = "', '"
            value(11) = SqlQuote(Trim(CType(arrData("Mail"), String))) 'Email
            value(12) = "', '"
            ' Enum converted to Byte and stored as text in the String array, giving for example
            ' '1' in the SQL.
            value(13) = CType(btPersonType, Byte) 'TYP UŻYTKOWNIKA
            ' The literal 1 written to P_MODE stays unquoted, unlike the other values.
            value(14) = "', 1, '" '1-Aktywny
            value(15) = SqlQuote(Trim(CType(arrData("Info"), String)))
            value(16) = "'"

            strValue = ""

            ' Concatenates the 17 slots into one value string.
            For ii As Integer = 0 To 16
                strValue = strValue & value(ii)
            Next


            ' Same column order as the joined values. The filter targets the loaded person by
            ' LoadID.
            bolSavePerson = clsDataBase.mSaveRecord(clsDataBase.TableName.Person, "P_LAST_LOG, P_FIRST_NAME, P_LAST_NAME, P_ADDRESS, P_IMAGE, P_PHONE, P_EMAIL, P_TYPE, P_MODE, P_INFO", strValue, "P_ID=" & LoadID.ToString)
            If Not bolSavePerson Then
                'Blad zapisania danych użytkownika
                lblInfo.Text = textPart(GlobalVariables.arrLang("frmUserPar_017"), lblInfo.Font, INFO_TEXT_WIDTH)
            End If
        End If


        ' Success needs both writes. Any failure overwrites earlier lblInfo text with the generic
        ' save error.
        If bolSaveAddress And bolSavePerson Then

            lblInfo.Text = textPart(GlobalVariables.arrLang("frmUserPar_018"), lblInfo.Font, INFO_TEXT_WIDTH)
            bolIsSave = True
        Else
            'Cos poszło żle!!!!!!!!!!!
            'Komunikat informacyjny

            lblInfo.Text = textPart(GlobalVariables.arrLang("frmUserPar_017"), lblInfo.Font, INFO_TEXT_WIDTH)

        End If


        ' Runs only when the save succeeded. arrData is replaced by the database contents,
        ' and change tracking restarts from them.
        If bolIsSave Then
            Call LoadDataUser()
            Call FormReload()
        End If

        Return bolIsSave
    End Function

    ''' <summary>
    ''' Inserts a new Address row, then a Person row that points at it through the returned address
    ''' ID. The person insert is skipped when no address ID came back.
    ''' </summary>
    Private Function NewUserAdd() As Boolean


        Dim bolIsSave As Boolean = False

        Dim intAddressID As Integer = 0
        Dim intPersonID As Integer = 0

        Dim strFindText As String = ""  'Szukany tekst
        Dim strReplaceText As String = ""  'Tekst wpisywany w miejsce szukanego

        Dim value() As String
        Dim strValue As String

        '-------------------------------------------------------
        'Dane adresowe


        strValue = "'" & SqlQuote(Trim(CType(arrData("City"), String))) _
              & "', '" & SqlQuote(Trim(CType(arrData("Postcode"), String))) _
              & "', '" & SqlQuote(Trim(CType(arrData("Street"), String))) _
              & "', '" & SqlQuote(Trim(CType(arrData("GPS_N"), String))) _
              & "', '" & SqlQuote(Trim(CType(arrData("GPS_E"), String))) _
              & "', '" & SqlQuote(Trim(CType(arrData("Mail"), String))) _
              & "', '" & SqlQuote(Trim(CType(arrData("Phone"), String))) _
              & "', '" & SqlQuote(Trim(CType(arrData("Region"), String))) _
              & "', '" & SqlQuote(Trim(CType(arrData("Fax"), String))) _
              & "'"

        ' A returned ID below 1 is treated as failure.
        intAddressID = clsDataBase.mAddRecord(clsDataBase.TableName.Address, "A_CITY, A_POSTCODE, A_STREET, A_COORDINATES_N, A_COORDINATES_E, A_EMAIL, A_PHONE, A_REGION, A_FAX", strValue)

        If intAddressID < 1 Then
            'Blad zapisania danych adresowych
            lblInfo.Text = textPart(GlobalVariables.arrLang("frmUserPar_016"), lblInfo.Font, INFO_TEXT_WIDTH)
        End If

        ' The person insert runs only with a valid new address ID.
        If intAddressID > 0 Then
            'Dane usera
            ReDim value(18)

            value(0) = "GETDATE(), '"   'Ostatnia modyfikacja obiektu
            ' The creating user's ID becomes P_OWNER_ID; only inserts set this column.
            value(1) = GlobalVariables.ActiveUserID
            value(2) = "', '"
            value(3) = SqlQuote(Trim(CType(arrData("FirstName"), String)))
            value(4) = "', '"
            value(5) = SqlQuote(Trim(CType(arrData("LastName"), String)))
            value(6) = "', '"
            ' Integer assigned into the String array; it converts to its decimal text.
            value(7) = intAddressID
            value(8) = "', '"
            value(9) = arrData("ImageID").ToString
            value(10) = "', '"
            value(11) = SqlQuote(Trim(CType(arrData("Phone"), String)))
            value(12) = "', '"
            value(13) = SqlQuote(Trim(CType(arrData("Mail"), String))) 'Email
            value(14) = "', '"
            value(15) = CType(btPersonType, Byte) 'TYP UŻYTKOWNIKA
            value(16) = "', 1, '" '1-Aktywny
            value(17) = SqlQuote(Trim(CType(arrData("Info"), String)))
            value(18) = "'"

            strValue = ""

            For i As Integer = 0 To 18
                strValue = strValue & value(i)
            Next

            ' Eleven columns, one more than UpdateUser, because of P_OWNER_ID. The value layout
            ' matches the 19 slots joined above.
            intPersonID = clsDataBase.mAddRecord(clsDataBase.TableName.Person, "P_LAST_LOG, P_OWNER_ID, P_FIRST_NAME, P_LAST_NAME, P_ADDRESS, P_IMAGE, P_PHONE, P_EMAIL, P_TYPE, P_MODE, P_INFO", strValue)

            If intPersonID < 1 Then
                'Blad zapisania danych użytkownika
                lblInfo.Text = textPart(GlobalVariables.arrLang("frmUserPar_017"), lblInfo.Font, INFO_TEXT_WIDTH)
            End If

        End If


        ' Setting LoadID to the new ID makes the reload below read the saved row, and makes later
        ' saves go through UpdateUser.
        If intAddressID > 0 And intPersonID > 0 Then
            LoadID = intPersonID
            lblInfo.Text = textPart(GlobalVariables.arrLang("frmUserPar_019"), lblInfo.Font, INFO_TEXT_WIDTH)
            bolIsSave = True
        Else
            'Cos poszło żle!!!!!!!!!!!
            'Komunikat informacyjny

            lblInfo.Text = textPart(GlobalVariables.arrLang("frmUserPar_020"), lblInfo.Font, INFO_TEXT_WIDTH)

        End If

        ' After a failure the reload is skipped, so the edits stay on screen.
        If bolIsSave Then
            Call LoadDataUser()
            Call FormReload()
        End If

        Return bolIsSave

    End Function

    ''' <summary>
    ''' Klikniecie w pole musi wydawc dzwiek
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ClickBeep(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Beeps only for the left button; handles MouseDown on scrPicture.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            BeepShort()
        End If
    End Sub

    ''' <summary>
    ''' Klikniecie w etykiete pola
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ClickLabel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Row names carry the text key suffix. Example: row 0 is "controlParameters 02", Right
        ' gives "02", and the key becomes "frmUserPar_002". Row 8 ("...010") gives
        ' "frmUserPar_010"; row 9 ("...011") gives "frmUserPar_011".
        Dim lblName As String = CType(sender, Control).Name
        Dim mesName As String = "frmUserPar_0" & Strings.Right(lblName, 2)
        lblInfo.Text = textPart(GlobalVariables.arrLang(mesName), lblInfo.Font, INFO_TEXT_WIDTH)
    End Sub

    ''' <summary>
    ''' Klikniecie w pole z wartoscia
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ClickValue(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The last two characters give the field number. Example: "arrLabelValue 3" yields " 3",
        ' and Val gives 3. scrPicture is named "arrLabelValue 9", so a photo click yields 9.
        Dim lblName As String = CType(sender, Control).Name
        Dim PozName As Integer = CType(Val(Strings.Right(lblName, 2)), Integer)

        ' Outside edit mode the click is passed on with the matching row as sender, so ClickLabel
        ' shows that row's help text.
        If bolEdit = False Then
            'Jak nie ma edycji to dzialanie jak w labelu
            ClickLabel(controlParameters(PozName), e)
            Exit Sub
        End If

        Dim strData As String

        Select Case PozName
            Case 0
                'Nazwisko
                GlobalVariables.StatusBar.Text = Me.controlParameters(0).Text
                ' Each text edit stores the editor's result under the same key. FormReload at the
                ' end then repaints it and flags the change.
                strData = frmKeybord.editString(arrLabelValue(0).Text, False, True, "").ToString
                arrData.Remove("LastName")
                arrData.Add(strData, "LastName")
            Case 1
                'Imie
                GlobalVariables.StatusBar.Text = Me.controlParameters(1).Text
                strData = frmKeybord.editString(arrLabelValue(1).Text, False, True, "").ToString
                arrData.Remove("FirstName")
                arrData.Add(strData, "FirstName")

            ' Every address-related row opens the same address dialog, because the address fields
            ' are edited together.
            Case 2, 3, 4, 5, 6, 7
                'Adres
                Dim frmAddress As New frmAddress
                ' Both collections are cleared and refilled, so the dialog gets current values and
                ' the values from the last load under the same A_ keys.
                frmAddress.colDataAddress.Clear()

                frmAddress.colDataAddress.Add(arrData("Region"), "A_REGION")
                frmAddress.colDataAddress.Add(arrData("City"), "A_CITY")
                frmAddress.colDataAddress.Add(arrData("Postcode"), "A_POSTCODE")
                frmAddress.colDataAddress.Add(arrData("Street"), "A_STREET")
                frmAddress.colDataAddress.Add(arrData("Mail"), "A_EMAIL")
                frmAddress.colDataAddress.Add(arrData("Phone"), "A_PHONE")
                frmAddress.colDataAddress.Add(arrData("Fax"), "A_FAX")
                frmAddress.colDataAddress.Add(arrData("GPS_N"), "A_COORDINATES_N")
                frmAddress.colDataAddress.Add(arrData("GPS_E"), "A_COORDINATES_E")

                frmAddress.colDataAddressStart.Clear()
                frmAddress.colDataAddressStart.Add(arrDataStart("Region"), "A_REGION")
                frmAddress.colDataAddressStart.Add(arrDataStart("City"), "A_CITY")
                frmAddress.colDataAddressStart.Add(arrDataStart("Postcode"), "A_POSTCODE")
                frmAddress.colDataAddressStart.Add(arrDataStart("Street"), "A_STREET")
                frmAddress.colDataAddressStart.Add(arrDataStart("Mail"), "A_EMAIL")
                frmAddress.colDataAddressStart.Add(arrDataStart("Phone"), "A_PHONE")
                frmAddress.colDataAddressStart.Add(arrDataStart("Fax"), "A_FAX")
                frmAddress.colDataAddressStart.Add(arrDataStart("GPS_N"), "A_COORDINATES_N")
                frmAddress.colDataAddressStart.Add(arrDataStart("GPS_E"), "A_COORDINATES_E")

                frmAddress.Owner = Me
                frmAddress.TopMost = True
                frmAddress.BringToFront()

                ' Modal. The title argument joins LastName and FirstName with a space, and bolEdit
                ' is passed through.
                frmAddress.ShowDialog(Me.Name, CType(arrData("LastName") & " " & arrData("FirstName"), String), bolEdit)
                frmAddress.Dispose()

                ' If DataCollection holds a value after the dialog, all nine address keys are
                ' copied back from the A_ keys into arrData.
                If Not Me.DataCollection Is Nothing Then
                    arrData.Remove("Region")
                    arrData.Add(DataCollection("A_REGION"), "Region")
                    arrData.Remove("City")
                    arrData.Add(DataCollection("A_CITY"), "City")
                    arrData.Remove("Postcode")
                    arrData.Add(DataCollection("A_POSTCODE"), "Postcode")
                    arrData.Remove("Street")
                    arrData.Add(DataCollection("A_STREET"), "Street")
                    arrData.Remove("Mail")
                    arrData.Add(DataCollection("A_EMAIL"), "Mail")
                    arrData.Remove("Phone")
                    arrData.Add(DataCollection("A_PHONE"), "Phone")
                    arrData.Remove("Fax")
                    arrData.Add(DataCollection("A_FAX"), "Fax")
                    arrData.Remove("GPS_N")
                    arrData.Add(DataCollection("A_COORDINATES_N"), "GPS_N")
                    arrData.Remove("GPS_E")
                    arrData.Add(DataCollection("A_COORDINATES_E"), "GPS_E")
                End If

            Case 8
                'Info
                GlobalVariables.StatusBar.Text = Me.controlParameters(8).Text
                strData = frmKeybord.editString(arrLabelValue(8).Text, False, False, "").ToString
                arrData.Remove("Info")
                arrData.Add(strData, "Info")
            ' Row 9 is the photo, reached only through scrPicture's MouseUp.
            Case 9
                Call ImageLoad()
        End Select

        ' Runs for every case, so each edit is repainted, compared against arrDataStart and
        ' reflected in btnSave.
        Call FormReload()

    End Sub

    ''' <summary>
    ''' Analizuje zmiany
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckFuelParameterChange()

        'Wszystkie daje na czarno  czy są czy nie
        bolChange = False
        ' All colours and bolChange are reset first, so each call reflects only the current
        ' difference.
        For i As Integer = 0 To 8
            arrLabelValue(i).ForeColor = Color.Black
        Next

        ' Values are compared as strings. DBNull.ToString returns an empty string, so a DBNull
        ' from the database equals an edited "".
        If arrData("LastName").ToString <> arrDataStart("LastName").ToString Then
            arrLabelValue(0).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelValue(0).ForeColor = Color.Black
        End If
        If arrData("FirstName").ToString <> arrDataStart("FirstName").ToString Then
            arrLabelValue(1).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelValue(1).ForeColor = Color.Black
        End If

        'Wszystko o adresie idzie pod jedną kontrolką więc trzeba pojedyncze pola analizować
        ' Street, A_STREET, A_COORDINATES_N, A_COORDINATES_E, A_EMAIL, A_PHONE, A_REGION, A_FAX
        If arrData("Country").ToString <> arrDataStart("Country").ToString Then
            arrLabelValue(4).ForeColor = Color.Red
            bolChange = True
        End If

        If arrData("Region").ToString <> arrDataStart("Region").ToString Then
            arrLabelValue(4).ForeColor = Color.Red
            bolChange = True
        End If

        ' Every address field, including Mail, Phone and GPS, colours row 4 red, not the row where
        ' that field is displayed.
        If arrData("City").ToString <> arrDataStart("City").ToString Then
            arrLabelValue(4).ForeColor = Color.Red
            bolChange = True
        End If

        If arrData("Postcode").ToString <> arrDataStart("Postcode").ToString Then
            arrLabelValue(4).ForeColor = Color.Red
            bolChange = True
        End If

        If arrData("Street").ToString <> arrDataStart("Street").ToString Then
            arrLabelValue(4).ForeColor = Color.Red
            bolChange = True
        End If

        If arrData("Mail").ToString <> arrDataStart("Mail").ToString Then
            arrLabelValue(4).ForeColor = Color.Red
            bolChange = True
        End If

        If arrData("Phone").ToString <> arrDataStart("Phone").ToString Then
            arrLabelValue(4).ForeColor = Color.Red
            bolChange = True
        End If

        If arrData("Fax").ToString <> arrDataStart("Fax").ToString Then
            arrLabelValue(4).ForeColor = Color.Red
            bolChange = True
        End If

        If arrData("GPS_N").ToString <> arrDataStart("GPS_N").ToString Then
            arrLabelValue(4).ForeColor = Color.Red
            bolChange = True
        End If
        If arrData("GPS_E").ToString <> arrDataStart("GPS_E").ToString Then
            arrLabelValue(4).ForeColor = Color.Red
            bolChange = True
        End If

        ' Info has its own row 8 and is coloured there.
        If arrData("Info").ToString <> arrDataStart("Info").ToString Then
            arrLabelValue(8).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelValue(8).ForeColor = Color.Black
        End If

        '"ImageID", "ImageName", "ImagePath", "ImageType"  
        If arrData("ImagePath").ToString <> arrDataStart("ImagePath").ToString Then
            bolChange = True
        End If

    End Sub

    ''' <summary>
    ''' Wczytuje dane uzytkownika
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadDataUser()
        ' Rebuilds arrData from defaults and, when LoadID is positive, from the database. It ends
        ' by copying every key into arrDataStart.
        Me.SuspendLayout()

        arrData.Clear()
        ' arrDataStart is emptied together with arrData and refilled at the end from the loaded or
        ' default values. CheckFuelParameterChange therefore flags only edits made since the last
        ' load, and the reload after a successful save resets it.
        arrDataStart.Clear()

        'Domyślne dane
        arrData.Add("0", "Owner_ID")
        ' Every key is added here first, so later Remove calls always find their key and
        ' FormReload's lookups never miss.
        arrData.Add("", "FirstName")
        arrData.Add("", "LastName")
        arrData.Add("", "Info")
        arrData.Add("", "Type")
        arrData.Add("", "Password")
        ' AddressID and ImageID default to 0 and ImageType to 255. These are the values used when
        ' no row is found.
        arrData.Add(0, "AddressID")
        arrData.Add("", "Country")
        arrData.Add("", "Region")
        arrData.Add("", "City")
        arrData.Add("", "Postcode")
        arrData.Add("", "Street")
        arrData.Add("", "Mail")
        arrData.Add("", "Phone")
        arrData.Add("", "Fax")
        arrData.Add("", "GPS_N")
        arrData.Add("", "GPS_E")
        arrData.Add(0, "ImageID")
        arrData.Add("", "ImageName")
        arrData.Add("", "ImagePath")
        arrData.Add(255, "ImageType")

        'Jesli nowy to wlacz edycje
        If LoadID = 0 Then bolEdit = True

        ' Three lookups in order: Person, then Address by the person's P_ADDRESS, then IndexFile
        ' by P_IMAGE. Each depends on the key filled by the previous step.
        If LoadID > 0 Then

            Dim colDataK As Collection

            'Tabela uzytkownikow
            colDataK = clsDataBase.mGetRecord(clsDataBase.TableName.Person, "*", "P_ID=" & LoadID, "")
            ' Only the keys listed here are overwritten; the rest keep their defaults.
            If Not colDataK Is Nothing Then
                arrData.Remove("Owner_ID")
                arrData.Add(colDataK("P_OWNER_ID"), "Owner_ID")
                arrData.Remove("FirstName")
                arrData.Add(colDataK("P_FIRST_NAME"), "FirstName")
                arrData.Remove("LastName")
                arrData.Add(colDataK("P_LAST_NAME"), "LastName")
                arrData.Remove("AddressID")
                arrData.Add(colDataK("P_ADDRESS"), "AddressID")
                arrData.Remove("ImageID")
                arrData.Add(colDataK("P_IMAGE"), "ImageID")
                arrData.Remove("Password")
                arrData.Add(colDataK("P_PASSWORD"), "Password")
                arrData.Remove("Type")
                arrData.Add(colDataK("P_TYPE"), "Type")
                arrData.Remove("Info")
                arrData.Add(colDataK("P_INFO"), "Info")
            Else
                ' With no person row, AddressID and ImageID stay 0, so the address and image
                ' lookups below query ID 0.
                lblInfo.Text = textPart(GlobalVariables.arrLang("frmUserPar_021"), lblInfo.Font, INFO_TEXT_WIDTH)
            End If

            'Tabela adresow
            colDataK = clsDataBase.mGetRecord(clsDataBase.TableName.Address, "*", "A_ID=" & arrData("AddressID"), "")
            ' The address row overwrites all ten address keys, Country included.
            If Not colDataK Is Nothing Then
                arrData.Remove("Country")
                arrData.Add(colDataK("A_COUNTRY"), "Country")
                arrData.Remove("Region")
                arrData.Add(colDataK("A_REGION"), "Region")
                arrData.Remove("City")
                arrData.Add(colDataK("A_CITY"), "City")
                arrData.Remove("Postcode")
                arrData.Add(colDataK("A_POSTCODE"), "Postcode")
                arrData.Remove("Street")
                arrData.Add(colDataK("A_STREET"), "Street")
                arrData.Remove("GPS_N")
                arrData.Add(colDataK("A_COORDINATES_N"), "GPS_N")
                arrData.Remove("GPS_E")
                arrData.Add(colDataK("A_COORDINATES_E"), "GPS_E")
                arrData.Remove("Mail")
                arrData.Add(colDataK("A_EMAIL"), "Mail")
                arrData.Remove("Phone")
                arrData.Add(colDataK("A_PHONE"), "Phone")
                arrData.Remove("Fax")
                arrData.Add(colDataK("A_FAX"), "Fax")
            Else
                lblInfo.Text = textPart(GlobalVariables.arrLang("frmObjParam_027"), lblInfo.Font, INFO_TEXT_WIDTH)
            End If

            'Tabela obrazów
            colDataK = clsDataBase.mGetRecord(clsDataBase.TableName.IndexFile, "*", "I_ID=" & arrData("ImageID") & " and I_TYPE=0", "")
            ' The image query also requires I_TYPE=0, so a match with another type is treated as
            ' not found.
            If Not colDataK Is Nothing Then
                arrData.Remove("ImageName")
                arrData.Add(colDataK("I_NAME"), "ImageName")
                arrData.Remove("ImagePath")
                arrData.Add(colDataK("I_PATCH"), "ImagePath")
                arrData.Remove("ImageType")
                arrData.Add(colDataK("I_TYPE"), "ImageType")

                ' A database row whose file is missing falls back to the defaults, and FormReload
                ' then shows the placeholder.
                If Not File.Exists(arrData("ImagePath").ToString) Then


                    lblInfo.Text = textPart(GlobalVariables.arrLang("frmUserPar_023"), lblInfo.Font, INFO_TEXT_WIDTH)

                    'Domyślny obraz
                    arrData.Remove("ImageID")
                    arrData.Add(0, "ImageID")

                    arrData.Remove("ImageName")
                    arrData.Add("", "ImageName")
                    arrData.Remove("ImagePath")
                    arrData.Add("", "ImagePath")

                    arrData.Remove("ImageType")
                    arrData.Add(255, "ImageType")
                End If
            Else
                lblInfo.Text = textPart(GlobalVariables.arrLang("frmUserPar_024"), lblInfo.Font, INFO_TEXT_WIDTH)
            End If

        End If


        '---------------------------------
        'Zapisz do arrDataStart
        arrDataStart.Add(arrData("Owner_ID"), "Owner_ID")
        ' Each entry is copied under the same key, giving CheckFuelParameterChange a baseline for
        ' every key it compares.
        arrDataStart.Add(arrData("FirstName"), "FirstName")
        arrDataStart.Add(arrData("LastName"), "LastName")
        arrDataStart.Add(arrData("Info"), "Info")
        arrDataStart.Add(arrData("Type"), "Type")
        arrDataStart.Add(arrData("Password"), "Password")
        arrDataStart.Add(arrData("AddressID"), "AddressID")

        arrDataStart.Add(arrData("Country"), "Country")
        arrDataStart.Add(arrData("Region"), "Region")
        arrDataStart.Add(arrData("City"), "City")
        arrDataStart.Add(arrData("Postcode"), "Postcode")
        arrDataStart.Add(arrData("Street"), "Street")
        arrDataStart.Add(arrData("Mail"), "Mail")
        arrDataStart.Add(arrData("Phone"), "Phone")
        arrDataStart.Add(arrData("Fax"), "Fax")
        arrDataStart.Add(arrData("GPS_N"), "GPS_N")
        arrDataStart.Add(arrData("GPS_E"), "GPS_E")

        arrDataStart.Add(arrData("ImageID"), "ImageID")
        arrDataStart.Add(arrData("ImageName"), "ImageName")
        arrDataStart.Add(arrData("ImagePath"), "ImagePath")
        arrDataStart.Add(arrData("ImageType"), "ImageType")

    End Sub


    ''' <summary>
    ''' Click handler of the close button. With unsaved changes it asks Yes/No/Cancel; only Cancel,
    ''' a failed validation or a failed save keeps the form open.
    ''' </summary>
    Public Sub FormClose(ByVal sender As System.Object, ByVal e As System.EventArgs)


        ' Without changes the form closes immediately, skipping the question.
        If bolChange = True Then
            'Wyswietl pytanie o zapis
            'Pytanie
            Dim DescisionBoxChange As New mDecisionWindow(cDecisionWindow.YES_NO_CANCEL, cDecisionIco.EXCLAMATION, GlobalVariables.arrLang("frmUserPar_001"), GlobalVariables.arrLang("frmUserPar_025"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            DescisionBoxChange.ShowDialog()
            DescisionBoxChange.Dispose()

            ' The answer is read from GlobalVariables.YesNoCancel after the decision window has
            ' been disposed.
            Select Case GlobalVariables.YesNoCancel
                Case Constans.Answer.YES
                    'Zapisz
                    If RevisionData() Then
                        ' SaveDataUser reloads the form on success, clearing bolChange, before the
                        ' close below.
                        Dim bolIsSave As Boolean = SaveDataUser()

                        If Not bolIsSave Then
                            Dim MesBoxDecision As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, strFormTitle, GlobalVariables.arrLang("txtSave_err"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                            MesBoxDecision.ShowDialog()
                            MesBoxDecision.Dispose()
                            Exit Sub
                        End If
                    Else
                        ' The reason is shown in lblInfo and the form stays open.
                        Exit Sub
                    End If

                ' An empty branch falls through to the close, discarding the edits.
                Case Constans.Answer.NO
                    'Jestem wyjście bez zapisu
                Case Constans.Answer.CANCEL
                    'Pozostań
                    Exit Sub
            End Select
        End If
        ' Clears the status bar text set by ShowDialog and FormReload.
        GlobalVariables.StatusBar.Text = ""
        Me.Close()
    End Sub

    ''' <summary>
    ''' Pokazuje okno dialogowe i po zamknieu powraca
    ''' </summary>
    ''' <param name="bolEditUser"></param>
    ''' <param name="strFormName"></param>
    ''' <param name="btPType"></param>
    ''' <remarks></remarks>
    Public Overloads Sub ShowDialog(Optional ByVal bolEditUser As Boolean = False, Optional ByVal strFormName As String = "", Optional ByVal btPType As Constans.UserType = Constans.UserType.User)
        ' State is stored before FormShow, so LoadDataUser and FormReload see the chosen edit mode
        ' and user type.
        bolEdit = bolEditUser
        btPersonType = btPType

        ' An empty name falls back to "Error Name".
        If Len(strFormName) <= 0 Then strFormName = "Error Name"

        strFormTitle = strFormName
        GlobalVariables.StatusBar.Text = strFormTitle
        ' Data is loaded and painted before the form becomes visible.
        Call FormShow()
        GlobalVariables.StatusBar.HideQuickMenuIco()

        Me.TopMost = True
        ' Blocks until Me.Close is called from FormClose.
        MyBase.ShowDialog()
    End Sub

    ''' <summary>
    ''' Click handler of btnSnapShot; passes "device" where the Snapshot key passes "pendrive".
    ''' </summary>
    Private Sub SnapShotMe(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SnapShot("device", Nothing)
    End Sub

    ''' <summary>
    ''' Creates the bottom button bar, the info strip, ten field rows with nested value labels, and
    ''' the photo box, then hooks their events. Called once, from the constructor.
    ''' </summary>
    Private Sub CreateForm()

        Me.SuspendLayout()

        Dim iP As Integer = 0

        '---------------------------------------------
        Font1 = FontFromLogFont(GlobalVariables.Font_24px_normal)

        ' Bottom-bar buttons are 50x50 at y=380, inside the 430-pixel form height.
        Dim btnClose As New mGraphicButton

        btnClose.Name = "btnClose"
        btnClose.Text = ""

        btnClose.Location = New Point(0, 380) '
        btnClose.Size = New Size(50, 50) '               
        btnClose.PlacementType = PlacementType.ONLY_ICO
        btnClose.IcoFilePath = "btn_46x46_cancel"
        Me.Controls.Add(btnClose)
        ' The close button saves nothing itself; FormClose decides whether to prompt.
        AddHandler btnClose.Click, AddressOf FormClose

        '---------------------------------------------
        'Wyjscie z zapisaniem

        btnSave = New mGraphicButton

        btnSave.Name = "btnSave"
        btnSave.Text = ""
        btnSave.Location = New Point(50, 380) '
        btnSave.Size = New Size(50, 50) '               
        btnSave.PlacementType = PlacementType.ONLY_ICO
        btnSave.IcoFilePath = "btn_Save"

        btnSave.GreyedIcoFilePath = "ico_46x46_save_OFF"

        ' Starts disabled; FormReload sets it from bolChange.
        btnSave.Enabled = False
        Me.Controls.Add(btnSave)
        AddHandler btnSave.Click, AddressOf SaveData

        '---------------------------------------------
        'scroll up
        Dim btnScrolUP As New mGraphicButton

        btnScrolUP.Name = "btnScrollUp"
        btnScrolUP.Text = ""
        btnScrolUP.Location = New Point(590, 380) '
        btnScrolUP.Size = New Size(50, 50) '               
        btnScrolUP.PlacementType = PlacementType.ONLY_ICO
        btnScrolUP.IcoFilePath = "ico_46x46_up"
        btnScrolUP.GreyedIcoFilePath = "ico_46x46_up_OFF"
        ' Scroll buttons are created disabled and get no Click handler in this form.
        btnScrolUP.Enabled = False
        Me.Controls.Add(btnScrolUP)

        '---------------------------------------------
        'scroll down
        Dim btnScrolDOWN As New mGraphicButton

        btnScrolDOWN.Name = "btnScrollDown"
        btnScrolDOWN.Text = ""
        btnScrolDOWN.Location = New Point(540, 380) '
        btnScrolDOWN.Size = New Size(50, 50) '               
        btnScrolDOWN.PlacementType = PlacementType.ONLY_ICO
        btnScrolDOWN.IcoFilePath = "ico_46x46_down"
        btnScrolDOWN.GreyedIcoFilePath = "ico_46x46_down_OFF"
        btnScrolDOWN.Enabled = False
        Me.Controls.Add(btnScrolDOWN)

        '---------------------------------------------
        'Zrób zdjecie
        Dim btnSnapShot As New mGraphicButton

        btnSnapShot.Name = "btnSnapShot"
        btnSnapShot.Text = ""
        btnSnapShot.Location = New Point(490, 380) '
        btnSnapShot.Size = New Size(50, 50) '               
        btnSnapShot.PlacementType = PlacementType.ONLY_ICO
        btnSnapShot.IcoFilePath = "ico_46x46_snapshot"
        Me.Controls.Add(btnSnapShot)

        ' Screen capture from the button goes to "device".
        AddHandler btnSnapShot.Click, AddressOf SnapShotMe

        '---------------------------------------------
        'Help
        Dim btnHelpShow As New mGraphicButton

        btnHelpShow.Name = "btnHelpShow"
        btnHelpShow.Text = ""
        btnHelpShow.Location = New Point(440, 380) '
        btnHelpShow.Size = New Size(50, 50) '               
        btnHelpShow.PlacementType = PlacementType.ONLY_ICO
        btnHelpShow.IcoFilePath = "ico_46x46_help"

        AddHandler btnHelpShow.Click, AddressOf ShowScreenHelp

        Me.Controls.Add(btnHelpShow)


        '------------------------------------------------------
        'Pole info
        lblInfo = New clsLabel2
        ' Occupies the same strip as the buttons. Added after them, it sits lower in the z-order,
        ' so the buttons stay on top.
        lblInfo.Name = "lblInfo"
        lblInfo.Text = ""
        lblInfo.Font = FontFromLogFont(GlobalVariables.Font_12px_bold)
        lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        lblInfo.TextMarginLeft = 55
        lblInfo.TextMarginTop = 3
        lblInfo.Size = New Size(640, 50)
        lblInfo.Location = New Point(0, 380)

        lblInfo.BackgroundImg = clsResources.getBitmap("bg_naviBar_1_5")
        Me.Controls.Add(lblInfo)

        '------------------------------------------------------
        'Pozycje 10 sztuk

        For i1 As Integer = 0 To 9
            controlParameters(i1) = New clsLabel2
            ' The suffix is i1+2 with a leading "0". Example: i1=0 gives "controlParameters 02";
            ' i1=8 gives "controlParameters 010", whose last two characters are "10".
            controlParameters(i1).Name = "controlParameters 0" & CType(i1 + 2, String)
            controlParameters(i1).Text = "parametr " & CType(i1, String)
            controlParameters(i1).TextMarginLeft = 3
            controlParameters(i1).TextAlign = clsLabel2.TextAlignType.MiddleLeft
            controlParameters(i1).BackColor = Me.clrParametryTlo
            controlParameters(i1).Font = Font1

            controlParameters(i1).Size = New Size(457, 38)
            ' Rows are spaced 43 pixels apart from y=5; row 3 lands at 5+43*3=134.
            controlParameters(i1).Location = New Point(178, 5 + (43 * i1))
            controlParameters(i1).BackgroundImg = clsResources.getBitmap("field_457x38")
            controlParameters(i1).BeepON = True


            ' This name ends in the plain index, which ClickValue parses back with Val.
            arrLabelValue(i1) = New clsLabel2
            arrLabelValue(i1).Name = "arrLabelValue " & CType(i1, String)
            arrLabelValue(i1).Text = "wartosc " & CType(i1, String)
            arrLabelValue(i1).TextMarginLeft = 3
            arrLabelValue(i1).Size = New Size(303, 27)
            ' The location is relative to the parent row, since the label is added to the row's
            ' Controls below.
            arrLabelValue(i1).Location = New Point(148, 5)
            arrLabelValue(i1).BackColor = Color.Yellow
            arrLabelValue(i1).Font = Font1
            arrLabelValue(i1).BeepON = True


            controlParameters(i1).Controls.Add(arrLabelValue(i1))

            Me.Controls.Add(controlParameters(i1))

            ' Rows show help text on click; values open editors through ClickValue.
            AddHandler controlParameters(i1).MouseUp, AddressOf ClickLabel
            AddHandler arrLabelValue(i1).MouseUp, AddressOf ClickValue

        Next



        '-----------------------------
        'Popraw wlasciwosci pozycji
        '-----------------------------
        controlParameters(4).Size = New Size(457, 68)
        ' Row 4 is 68 pixels tall for the multi-line street text, so rows 5 to 7 must move down.
        controlParameters(4).TextAlign = clsLabel2.TextAlignType.TopLeft
        controlParameters(4).BackgroundImg = clsResources.getBitmap("field_457x68")
        arrLabelValue(4).Size = New Size(302, 56)
        arrLabelValue(4).Location = New Point(148, 6)
        arrLabelValue(4).TextAlign = clsLabel2.TextAlignType.TopLeft

        ' Row 4 starts at 177 and ends at 245, so row 5 goes to 250, row 6 to 293 and row 7 to
        ' 336. Row 7 then ends at 374, above the 380 bar.
        controlParameters(5).Location = New Point(178, 250)
        controlParameters(6).Location = New Point(178, 293)
        controlParameters(7).Location = New Point(178, 336)

        '-----------------------------
        ' Info 
        controlParameters(8).Size = New Size(167, 164)
        ' Rows 8 and 9 move to the left column at x=5, width 167, clear of the right column at
        ' x=178.
        controlParameters(8).Location = New Point(5, 200)
        controlParameters(8).BackgroundImg = clsResources.getBitmap("field_167x164_comment")
        controlParameters(8).TextAlign = clsLabel2.TextAlignType.TopCenter
        arrLabelValue(8).Size = New Size(155, 126)
        arrLabelValue(8).Location = New Point(5, 33)
        arrLabelValue(8).TextAlign = clsLabel2.TextAlignType.TopLeft

        '---------------------------------------
        ' Dodanie obrazu 

        controlParameters(9).Text = ""
        ' The photo row sits above the Info row, which starts at y=200.
        controlParameters(9).Size = New Size(167, 185)
        controlParameters(9).Location = New Point(5, 5)
        controlParameters(9).BackgroundImg = clsResources.getBitmap("field_167x185_image")

        ' The hidden label is renamed so its number cannot collide with scrPicture, which now
        ' carries index 9.
        arrLabelValue(9).Size = New Size(0, 0)
        arrLabelValue(9).Location = New Point(0, 0)

        arrLabelValue(9).Name = "arrLabelValue " & CType(55, String)
        arrLabelValue(9).Visible = False

        scrPicture = New PictureBox
        ' ClickValue parses this name to 9 and reaches ImageLoad.
        scrPicture.Name = "arrLabelValue " & CType(9, String)
        scrPicture.Size = New Size(157, 180)
        scrPicture.Location = New Point(5, 2)

        scrPicture.Image = CType(clsResources.getBitmap("no_image"), Image)
        ' StretchImage fills the box, and FormReload resizes the box to keep the fitted
        ' proportions.
        scrPicture.SizeMode = PictureBoxSizeMode.StretchImage

        controlParameters(9).Controls.Add(scrPicture)
        ' A PictureBox gets no BeepON, so the beep comes from ClickBeep on MouseDown.
        AddHandler scrPicture.MouseDown, AddressOf ClickBeep
        AddHandler scrPicture.MouseUp, AddressOf ClickValue

    End Sub


    ''' <summary>
    ''' Obsługa przycików funkcyjnych
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmMain_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' Only the Snapshot key is handled; it works anywhere on the form because KeyPreview is
        ' on.
        Select Case e.KeyCode


            Case System.Windows.Forms.Keys.Snapshot
                SnapShot("pendrive", Nothing)

                Exit Select

        End Select

    End Sub

End Class
