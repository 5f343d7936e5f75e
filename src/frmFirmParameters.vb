' Shows and edits one company record (name, owner person, WWW, NIP, address, picture and comment)
' as seven label rows, and writes it to the Address and Company tables. LoadDataObject fills
' arrData with every key, using defaults first and database values when LoadID is above zero, then
' copies it into arrDataStart. FormReload paints arrData and calls CheckParameterChange, which
' compares the two collections to colour changed rows red and enable the save button. In edit
' mode, clicking a value opens the keyboard editor or a child dialog, replaces that key in arrData
' and repaints. SaveDataObject stores the address before the company row, because the company row
' refers to the address id, then reloads so the snapshot matches the database again; callers set
' LoadID before calling ShowDialog.
Imports mPhoton_S.GlobalVariables
Imports System.Drawing
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.IO

''' <summary>
''' Row indexes are fixed throughout: 0 name, 1 owner person, 2 WWW, 3 NIP, 4 address, 5 picture, 6
''' comment. controlParameters holds the row captions and arrLabelValue the value labels nested
''' inside them.
''' </summary>
Public Class frmFirmParameters
    ''' <summary>
    ''' Set to Nothing before each child dialog (user, address, image) and read once that dialog
    ''' closes; if it is still Nothing afterwards, nothing was chosen and arrData is left alone.
    ''' </summary>
    Public DataCollection As Collection 'Tu nadany kod jest przekazywany
    ''' <summary>
    ''' Company id: 0 means a new record, which LoadDataObject opens in edit mode and SaveDataObject
    ''' inserts. After the first successful insert it holds the new id, so later saves update that
    ''' row.
    ''' </summary>
    Public LoadID As Integer = 0
    ''' <summary>
    ''' Chooses between view mode, where clicking a value only shows help text, and edit mode, where
    ''' it opens an editor; it also picks the value background colour.
    ''' </summary>
    Private bolEdit As Boolean = False
    Private strFormTitle As String 'nazwa formatki wyświetalana na pasku nawigacyjym
    ''' <summary>
    ''' Current values keyed by field name. Every key is created in LoadDataObject, so the
    ''' Remove-then-Add replacements elsewhere never meet a missing key (Collection.Remove throws on
    ''' one) or a duplicate (Collection.Add throws on one).
    ''' </summary>
    Private arrData As New Collection
    ''' <summary>
    ''' Snapshot of arrData taken at the end of each load and never edited, so it is the baseline
    ''' both for change detection and for the address dialog's own comparison.
    ''' </summary>
    Private arrDataStart As New Collection
    ''' <summary>
    ''' Recomputed by every CheckParameterChange call; it enables the save button and makes
    ''' FormClose ask before closing.
    ''' </summary>
    Private bolChange As Boolean 'wykrycie zmian w paramaterach
    Dim btnSave As mGraphicButton
    Dim lblInfo As clsLabel2 'labelka na ktorej informację o przyciskach
    ''' <summary>
    ''' Declared with upper bound 6, so indexes 0 to 6 are valid here and in arrLabelValue.
    ''' </summary>
    Dim controlParameters(6) As clsLabel2 'tabela z parametrami
    ''' <summary>
    ''' Index 5 stays hidden because scrPicture shows the picture row in its place.
    ''' </summary>
    Dim arrLabelValue(6) As clsLabel2 'tu sa wartości parametrów
    Dim scrPicture As PictureBox
    ''' <summary>
    ''' Overwritten at the start of CreateForm before any control uses it.
    ''' </summary>
    Dim Font1 As New Font("Arial", 17, FontStyle.Regular)
    ''' <summary>
    ''' Caption and view-mode value background; the lighter tone below marks value labels in edit
    ''' mode.
    ''' </summary>
    Private clrParametryTlo As Color = Color.FromArgb(176, 181, 181)
    Private clrParametryTloEdit As Color = Color.FromArgb(214, 220, 221)

    ''' <summary>
    ''' KeyPreview is set in the constructor, so Print Screen reaches this handler even when a child
    ''' label has focus.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.PrintScreen
                SnapShot("pendrive", Nothing)
        End Select
    End Sub

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.SuspendLayout()
        ' Fixed 640x430 window placed 50 pixels down; CreateForm positions every control in
        ' absolute pixels against this size, with the button bar at y 380.
        Me.Size = New Size(640, 430)
        Me.Location = New Point(0, 50)
        Me.BackColor = Color.FromArgb(113, 147, 174)
        Me.KeyPreview = True
        CreateForm() 'Spelnienie obiektów na formatce
    End Sub

#Region "OBSLUGA FORMATKI"
    ''' <summary>
    ''' Repaints every row from arrData after a load, after each edit and after a save. It is the
    ''' only caller of CheckParameterChange, so change colours and the save button refresh only
    ''' through it.
    ''' </summary>
    Public Sub FormReload()
        Me.SuspendLayout()
        For i = 0 To 6
            ' The value background follows the mode, so a change of bolEdit only shows after the
            ' next reload.
            arrLabelValue(i).BackColor = IIf(bolEdit = True, clrParametryTloEdit, clrParametryTlo)
            arrLabelValue(i).Text = ""
            controlParameters(i).Text = ""
            controlParameters(i).Visible = True
            scrPicture.Visible = True
        Next

        ' The picture row shows scrPicture instead; its caption text stays empty and only the
        ' frame bitmap shows.
        arrLabelValue(5).Visible = False
        ' A leading asterisk marks the rows RevisionData requires: name, owner and address.
        controlParameters(0).Text = "*" & arrLang("frmObjParam_001") 'Nazwa grupy
        controlParameters(1).Text = "*" & arrLang("frmObjParam_003") 'nazwa wlasciciela
        controlParameters(2).Text = arrLang("frmFirmParam_1") '"WWW"
        controlParameters(3).Text = arrLang("frmFirmParam_2") '"NIP"
        controlParameters(4).Text = "*" & arrLang("frmObjParam_004") 'adres
        controlParameters(6).Text = arrLang("frmObjParam_005") 'komentarz

        arrLabelValue(0).Text = arrData("Name")
        arrLabelValue(1).Text = arrData("PersonName") 'imie i nazwisko wlasciciela
        arrLabelValue(2).Text = arrData("WWW")
        arrLabelValue(3).Text = arrData("NIP")

        ' City and postcode form the first line and street the second, with separators dropped
        ' around empty parts. Example: City "A", Postcode "12", Street "B" gives "A, 12" + CRLF +
        ' "B"; with City empty it gives "12" + CRLF + "B"; with both empty, just "B".
        Dim strAddress = Trim(arrData("City"))
        If Len(strAddress) > 0 Then
            strAddress = strAddress + ", " + Trim(arrData("Postcode"))
        Else
            strAddress = Trim(arrData("Postcode"))
        End If
        If Len(strAddress) > 0 Then
            strAddress = strAddress + vbCrLf + Trim(arrData("Street"))
        Else
            strAddress = (Trim(arrData("Street")))
        End If
        arrLabelValue(4).Text = strAddress

        arrLabelValue(6).Text = arrData("Info") 'komentarz

        ' Each branch centres the fitted size on point (83, 92), the middle of the 167x185 picture
        ' frame. Example: a fitted size of 157x180 gives Top 92 - 90 = 2 and Left 83 - 78.5 =
        ' 78.5, which VB rounds to even on assignment, giving 4.
        If Len(arrData("ImagePath").ToString) > 0 Then
            Dim bitmap1 As Bitmap = BitmapFromFile(arrData("ImagePath").ToString)
            Dim SizeX As Size = ResizePictureBox(bitmap1.Size, scrPicture.Size)
            scrPicture.Top = 92 - SizeX.Height / 2
            scrPicture.Left = 83 - SizeX.Width / 2
            scrPicture.Size = SizeX
            SetPictureImage(bitmap1)
        Else
            ' With no stored path, the no_image bitmap goes through the same fitting and centring.
            Dim bitmap1 As Bitmap = getBitmap("no_image")
            Dim SizeX As Size = ResizePictureBox(bitmap1.Size, scrPicture.Size)
            scrPicture.Top = 92 - SizeX.Height / 2
            scrPicture.Left = 83 - SizeX.Width / 2
            scrPicture.Size = SizeX
            SetPictureImage(bitmap1)
        End If
        'Sprawdzenie czy nastąpiła zmiana parametrów.
        CheckParameterChange()

        'Wyswietla komentarz jeśli jest formatka do dodawania grupy. Ten komentarz jest potrzebny,
        'bo na starcie nie wygląda to najlepiej
        If LoadID = 0 Then
            ' Only for a new record; otherwise lblInfo keeps the message the last action left,
            ' such as a save result or a validation error.
            lblInfo.Text = arrLang("frmFirmParam_3") '"Wpisz dane dotyczące nowego obiektu."
        End If
        ' Saving is possible only while arrData differs from the snapshot, so a fresh load or a
        ' successful save greys the button out.
        btnSave.Enabled = bolChange
        btnSave.Left = 390
        btnSave.Visible = True

        ' Restores the title that ClickValue replaced with a row caption while an editor was open.
        If StatusBar.Text <> strFormTitle Then
            StatusBar.Text = strFormTitle
        End If

        Me.TopMost = True
        Me.BringToFront()
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Puts a new image in scrPicture and disposes the one it replaces: a file's copy and
    ''' getBitmap's bitmaps alike are this form's own.
    ''' </summary>
    Private Sub SetPictureImage(ByVal img As Image)
        ' Assigning before disposing means the box never holds a disposed image; the bitmap set in
        ' CreateForm is disposed by the first reload.
        Dim oldImage As Image = scrPicture.Image
        scrPicture.Image = img
        If oldImage IsNot Nothing Then oldImage.Dispose()
    End Sub

    ''' <summary>
    ''' Beeps on the press; the matching MouseUp on scrPicture runs ClickValue.
    ''' </summary>
    Private Sub ClickBeep(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            BeepShort()
        End If
    End Sub
    ''' <summary>
    ''' The help text key comes from the last two characters of the sender's name, trimmed:
    ''' "controlParameters 3" ends in " 3", giving "frmFirmParam_Info_3". This relies on the
    ''' single-digit index and the space CreateForm puts before it; textPart gets the label font and
    ''' width 335.
    ''' </summary>
    Private Sub ClickLabel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim strNameObj As String
        strNameObj = CType(sender, Control).Name
        Dim strControlName As String
        strControlName = "frmFirmParam_Info_" + Trim(Microsoft.VisualBasic.Right(strNameObj, 2))
        lblInfo.Text = textPart(arrLang(strControlName), lblInfo.Font, 335)
    End Sub

    Private Sub ClickValue(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim strNameObj As String, strValue As String, lNumber As Integer
        strNameObj = CType(sender, Control).Name
        ' Val of the last two characters gives the row: " 4" becomes 4. scrPicture is named
        ' "arrLabelValue 5", so picture clicks reach case 5, while hidden label 5 carries 55 and
        ' matches no case.
        lNumber = Microsoft.VisualBasic.Val(Microsoft.VisualBasic.Right(strNameObj, 2))
        ' In view mode a value click behaves like a caption click and shows that row's help.
        If bolEdit = False Then 'Jesli nie ma edycji to reaguje tylko na przytrzymanie na polu
            ClickLabel(sender, e)
        Else
            Select Case lNumber
                Case 0
                    ' The row caption shows in the status bar while the keyboard editor is open;
                    ' FormReload puts the title back.
                    StatusBar.text = controlParameters(0).Text
                    ' The result replaces the key even when unchanged; CheckParameterChange later
                    ' decides by comparing with the snapshot.
                    strValue = frmKeybord.editString(arrLabelValue(0).Text, False, True, "").ToString
                    arrData.Remove("Name")
                    arrData.Add(strValue, "Name")
                Case 1 'Dane wlasciciela, wybierane przez nowe okno
                    Dim frm1 = New frmUserSelect
                    frm1.Owner = Me
                    frm1.TopMost = True
                    frm1.BringToFront()
                    ' Cleared first, so a dialog closed without a choice leaves it Nothing and the
                    ' owner keys untouched.
                    DataCollection = Nothing
                    frm1.ShowDialog(CInt(arrData("PersonID")), Me.Name, True)
                    frm1.Dispose()

                    If DataCollection Is Nothing = False Then
                        arrData.Remove("PersonID") 'To tak tylko dla pewnosci bo zawsze istnieja te jednostki
                        arrData.Add(DataCollection("P_ID"), "PersonID")

                        arrData.Remove("PersonName") 'Imie i nazwisko
                        ' The display name is rebuilt as first name, space, last name, the same
                        ' form LoadDataObject uses, so picking the original person again compares
                        ' equal to the snapshot.
                        arrData.Add(DataCollection("P_FIRST_NAME") & " " & DataCollection("P_LAST_NAME"), "PersonName")
                    End If
                Case 2
                    StatusBar.text = controlParameters(2).Text
                    strValue = frmKeybord.editString(arrLabelValue(2).Text, False, True, "").ToString
                    arrData.Remove("WWW")
                    arrData.Add(strValue, "WWW")
                Case 3
                    StatusBar.text = controlParameters(3).Text
                    strValue = frmKeybord.editString(arrLabelValue(3).Text, False, True, "").ToString
                    arrData.Remove("NIP")
                    arrData.Add(strValue, "NIP")
                Case 4 'Adres
                    Dim frmAddress1 As New frmAddress
                    ' The dialog gets both the current values and the loaded ones under its own A_
                    ' keys, so it can make its own comparison; Country is not passed.
                    frmAddress1.colDataAddress.Clear()
                    frmAddress1.colDataAddress.Add(arrData("Region"), "A_REGION")
                    frmAddress1.colDataAddress.Add(arrData("City"), "A_CITY")
                    frmAddress1.colDataAddress.Add(arrData("Postcode"), "A_POSTCODE")
                    frmAddress1.colDataAddress.Add(arrData("Street"), "A_STREET")
                    frmAddress1.colDataAddress.Add(arrData("Mail"), "A_EMAIL")
                    frmAddress1.colDataAddress.Add(arrData("Phone"), "A_PHONE")
                    frmAddress1.colDataAddress.Add(arrData("Fax"), "A_FAX")
                    frmAddress1.colDataAddress.Add(arrData("GPS_N"), "A_COORDINATES_N")
                    frmAddress1.colDataAddress.Add(arrData("GPS_E"), "A_COORDINATES_E")

                    frmAddress1.colDataAddressStart.Clear()
                    frmAddress1.colDataAddressStart.Add(arrDataStart("Region"), "A_REGION")
                    frmAddress1.colDataAddressStart.Add(arrDataStart("City"), "A_CITY")
                    frmAddress1.colDataAddressStart.Add(arrDataStart("Postcode"), "A_POSTCODE")
                    frmAddress1.colDataAddressStart.Add(arrDataStart("Street"), "A_STREET")
                    frmAddress1.colDataAddressStart.Add(arrDataStart("Mail"), "A_EMAIL")
                    frmAddress1.colDataAddressStart.Add(arrDataStart("Phone"), "A_PHONE")
                    frmAddress1.colDataAddressStart.Add(arrDataStart("Fax"), "A_FAX")
                    frmAddress1.colDataAddressStart.Add(arrDataStart("GPS_N"), "A_COORDINATES_N")
                    frmAddress1.colDataAddressStart.Add(arrDataStart("GPS_E"), "A_COORDINATES_E")

                    frmAddress1.Owner = Me
                    frmAddress1.TopMost = True
                    frmAddress1.BringToFront()
                    DataCollection = Nothing
                    ' The company name and bolEdit go along with this form's name.
                    frmAddress1.ShowDialog(Me.Name, arrData("Name"), bolEdit)
                    frmAddress1.Dispose()
                    ' All nine address keys are replaced together; Country never changes here and
                    ' keeps its loaded value.
                    If DataCollection Is Nothing = False Then
                        arrData.Remove("Region") 'To tak tylko dla pewnosci bo zawsze istnieja te jednostki
                        arrData.Add(DataCollection("A_REGION"), "Region")
                        arrData.Remove("City") 'To tak tylko dla pewnosci bo zawsze istnieja te jednostki
                        arrData.Add(DataCollection("A_CITY"), "City")
                        arrData.Remove("Postcode") 'To tak tylko dla pewnosci bo zawsze istnieja te jednostki
                        arrData.Add(DataCollection("A_POSTCODE"), "Postcode")
                        arrData.Remove("Street") 'To tak tylko dla pewnosci bo zawsze istnieja te jednostki
                        arrData.Add(DataCollection("A_STREET"), "Street")

                        arrData.Remove("Mail") 'To tak tylko dla pewnosci bo zawsze istnieja te jednostki
                        arrData.Add(DataCollection("A_EMAIL"), "Mail")
                        arrData.Remove("Phone") 'To tak tylko dla pewnosci bo zawsze istnieja te jednostki
                        arrData.Add(DataCollection("A_PHONE"), "Phone")
                        arrData.Remove("Fax") 'To tak tylko dla pewnosci bo zawsze istnieja te jednostki
                        arrData.Add(DataCollection("A_FAX"), "Fax")
                        arrData.Remove("GPS_N") 'To tak tylko dla pewnosci bo zawsze istnieja te jednostki
                        arrData.Add(DataCollection("A_COORDINATES_N"), "GPS_N")
                        arrData.Remove("GPS_E") 'To tak tylko dla pewnosci bo zawsze istnieja te jednostki
                        arrData.Add(DataCollection("A_COORDINATES_E"), "GPS_E")
                    End If
                Case 5
                    ' ImageLoad replaces the image keys itself; FormReload then shows the new
                    ' file.
                    ImageLoad()
                Case 6
                    StatusBar.text = controlParameters(6).Text
                    ' The comment row passes False where the other text rows pass True as the
                    ' third argument.
                    strValue = frmKeybord.editString(arrLabelValue(6).Text, False, False, "").ToString
                    arrData.Remove("Info")
                    arrData.Add(strValue, "Info")
            End Select
            ' Every edit ends with a full repaint, which also recomputes the change marks and the
            ' save button.
            FormReload()
        End If
    End Sub
    ''' <summary>
    ''' Resets all value colours to black, then marks a row red when any of its keys differs from
    ''' the snapshot. Values are compared as strings, so 0 and "0" count as equal. All address keys
    ''' share row 4, and ImagePath has no label to colour, so it only enables saving. Owner_ID, Type
    ''' and the id keys are not compared: an owner change shows through PersonName and a picture
    ''' change through ImagePath.
    ''' </summary>
    Private Sub CheckParameterChange()
        'Procedura sprawdzajaca czy parametry się zmieniły. 
        'Jesli się zmieniły to wpisuje w polu colorChange nowa wartość i kolor
        'jesli nie, to tylko wpisuje kolor domyślny

        bolChange = False 'na starcie nie ma zmiany
        For g = 0 To 6
            arrLabelValue(g).ForeColor = Color.Black
        Next

        If arrData("Name").ToString <> arrDataStart("Name").ToString Then
            arrLabelValue(0).ForeColor = Color.Red
            bolChange = True
        End If
        If arrData("PersonName").ToString <> arrDataStart("PersonName").ToString Then
            arrLabelValue(1).ForeColor = Color.Red
            bolChange = True
        End If
        If arrData("WWW").ToString <> arrDataStart("WWW").ToString Then
            arrLabelValue(2).ForeColor = Color.Red
            bolChange = True
        End If
        If arrData("NIP").ToString <> arrDataStart("NIP").ToString Then
            arrLabelValue(3).ForeColor = Color.Red
            bolChange = True
        End If
        If arrData("Country").ToString <> arrDataStart("Country").ToString Then
            arrLabelValue(4).ForeColor = Color.Red
            bolChange = True
        End If
        If arrData("Region").ToString <> arrDataStart("Region").ToString Then
            arrLabelValue(4).ForeColor = Color.Red
            bolChange = True
        End If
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
        If arrData("Info").ToString <> arrDataStart("Info").ToString Then
            arrLabelValue(6).ForeColor = Color.Red
            bolChange = True
        End If

        If arrData("ImagePath").ToString <> arrDataStart("ImagePath").ToString Then
            bolChange = True
        End If
    End Sub
    Private Sub ImageLoad()
        'Procedura służy do wybrania i wstawienia zdjęcia.
        Me.SuspendLayout()
        arrLabelValue(0).Enabled = False

        'Wybor zdjecia lub utworzenia galerii.
        Dim frmImageSelect1 As New frmImageSelect
        ' Cleared so that closing the selector without a choice leaves the image keys as they
        ' were.
        DataCollection = Nothing
        frmImageSelect1.Owner = Me
        frmImageSelect1.TopMost = True
        frmImageSelect1.BringToFront()
        frmImageSelect1.ShowDialog(Me.Name)
        frmImageSelect1.Dispose()
        ' Focus returns to this form after the modal selector is disposed.
        Me.Focus()
        'jesli DataCollection jest nadane to przypisujemy do tabeli ArrData zmiany 
        If DataCollection Is Nothing = False Then
            ' All four image keys come from one selection; FormReload reads ImagePath to load the
            ' bitmap and SaveDataObject writes ImageID.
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
    ''' Checks required fields in a fixed order and reports only the first failure in lblInfo: empty
    ''' name, then PersonID below 1, then an empty trimmed City, Street or Phone. Postcode, WWW, NIP
    ''' and the picture are optional. Example: a blank name with no owner shows only the name
    ''' message.
    ''' </summary>
    Private Function RevisionData() As Boolean
        'Sprawdzenie czy wszystkie niezbędne daneczy są wpisane. 
        'Jesli tak to RevisionData = true
        RevisionData = False
        If Len(arrData("Name")) < 1 Then
            lblInfo.text = arrLang("frmFirmParam_4") & vbCrLf & arrLang("frmUserPar_013")
        ElseIf arrData("PersonID") < 1 Then
            lblInfo.text = arrLang("frmObjParam_018") & vbCrLf & arrLang("frmUserPar_013")
        ElseIf Len(Trim(arrData("City"))) < 1 Or
        Len(Trim(arrData("Street"))) < 1 Or
        Len(Trim(arrData("Phone"))) < 1 Then
            lblInfo.text = arrLang("frmObjParam_020") & vbCrLf & arrLang("frmUserPar_013")
        Else
            RevisionData = True
        End If
    End Function

    ''' <summary>
    ''' A validation failure has already left its message in lblInfo; the message box appears only
    ''' when validation passes and the database write fails.
    ''' </summary>
    Private Sub SaveData(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Sprawdzenie czy wszystkie niezbędne daneczy są wpisane. 
        If RevisionData() Then
            If SaveDataObject() = False Then
                Dim dw = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, strFormTitle, arrLang("txtSave_err"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                dw.ShowDialog()
                dw.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' For a new record the inserted address id goes into arrData("AddressID") before the company
    ''' row is built; for an existing record the address row with that id is updated. Exit Function
    ''' on an address failure returns the default False.
    ''' </summary>
    Private Function SaveDataObject() As Boolean
        Dim SQLWynik As Boolean
        Dim SQLWynik2 As Boolean = False
        Dim lid As Integer
        Dim lid2 As Integer = 0
        SQLWynik = False
        lid = 0

        Dim sqlValue As String

        ' Each text value is trimmed and quoted as an SQL literal with single quotes doubled, so
        ' a'b becomes 'a''b'. The order of values must match the column list passed with it.
        sqlValue = _
        "'" & Trim(arrData("Region")).Replace("'", "''") & "', " & _
        "'" & Trim(arrData("City")).Replace("'", "''") & "', " & _
        "'" & Trim(arrData("Postcode")).Replace("'", "''") & "', " & _
        "'" & Trim(arrData("Street")).Replace("'", "''") & "', " & _
        "'" & Trim(arrData("GPS_N")).Replace("'", "''") & "', " & _
        "'" & Trim(arrData("GPS_E")).Replace("'", "''") & "', " & _
        "'" & Trim(arrData("Mail")).Replace("'", "''") & "', " & _
        "'" & Trim(arrData("Fax")).Replace("'", "''") & "', " & _
        "'" & Trim(arrData("Phone")).Replace("'", "''") & "'"

        ' LoadID, not AddressID, chooses insert or update, so a new company always gets a new
        ' address row.
        If LoadID = 0 Then
            'Zapis adresu (nowy rekord)
            lid = mAddRecord(TableName.Address, _
            "A_REGION, " & _
            "A_CITY, " & _
            "A_POSTCODE, " & _
            "A_STREET, " & _
            "A_COORDINATES_N, " & _
            "A_COORDINATES_E, " & _
            "A_EMAIL, " & _
            "A_FAX, " & _
            "A_PHONE", sqlValue)
            ' An id below 1 means the insert failed.
            If lid < 1 Then
                lblInfo.text = arrLang("frmObjParam_021")
                Exit Function
            Else
                SQLWynik = True
                arrData.Remove("AddressID")
                arrData.Add(lid, "AddressID")
            End If
        Else
            'Zapis adresu (zmiana w istniejącym rekordzie)
            SQLWynik = mSaveRecord(TableName.Address, _
            "A_REGION, " & _
            "A_CITY, " & _
            "A_POSTCODE, " & _
            "A_STREET, " & _
            "A_COORDINATES_N, " & _
            "A_COORDINATES_E, " & _
            "A_EMAIL, " & _
            "A_FAX, " & _
            "A_PHONE", sqlValue, "A_ID=" + arrData("AddressID").ToString)
            If SQLWynik = False Then
                lblInfo.text = arrLang("frmObjParam_021")
                Exit Function
            End If
        End If

        ' The owner column gets ActiveUserID on both insert and update, and C_MODE is always
        ' written as '1'; numeric ids are quoted in the same way as text.
        sqlValue = _
        "'" & ActiveUserID & "', " & _
        "'" & Trim(arrData("Name")).Replace("'", "''") & "', " & _
        "'" & Trim(arrData("WWW")).Replace("'", "''") & "', " & _
        "'" & Trim(arrData("NIP")).Replace("'", "''") & "', " & _
        "'" & Trim(arrData("Type")).Replace("'", "''") & "', " & _
        "'" & Trim(arrData("Info")).Replace("'", "''") & "', " & _
        "'" & arrData("PersonID") & "', " & _
        "'" & arrData("AddressID") & "', " & _
        "'" & arrData("ImageID") & "', '1'"

        If LoadID = 0 Then
            lid2 = mAddRecord(TableName.Company, "C_OWNER_ID, C_NAME, C_WWW, C_NIP, C_TYPE, C_INFO, C_PERSON, C_ADDRESS, C_IMAGE, C_MODE", sqlValue)
            If lid2 < 1 Then
                lblInfo.text = arrLang("frmFirmParam_6") 'Niestety system nie jest w stanie zaktualizować danych. Dodatkowe informacje znajdziesz w logu.
            Else
                SQLWynik2 = True
            End If
        Else
            SQLWynik2 = mSaveRecord(TableName.Company, "C_OWNER_ID, C_NAME, C_WWW, C_NIP, C_TYPE, C_INFO, C_PERSON, C_ADDRESS, C_IMAGE, C_MODE", sqlValue, "C_ID=" + LoadID.ToString)
        End If

        If SQLWynik2 Then
            ' The new id becomes LoadID, so the reload below reads the saved row and later saves
            ' update it.
            If LoadID = 0 Then LoadID = lid2
            lblInfo.text = arrLang("frmObjParam_024")

            ' Reloading rebuilds arrDataStart from the database, so bolChange turns False and the
            ' save button greys out.
            Call LoadDataObject()
            Call FormReload()
        Else
            lblInfo.text = arrLang("frmFirmParam_5") 'Niestety system nie jest w stanie zaktualizować danych. Dodatkowe informacje znajdziesz w logu.
        End If
        ' True only when the company write succeeded.
        Return SQLWynik2
    End Function

    ''' <summary>
    ''' Handler of the close button. With unsaved changes it asks yes, no or cancel, reading the
    ''' answer from the shared YesNoCancel value after the dialog closes. Yes saves, but the form
    ''' stays open if validation or saving fails; No closes and drops the changes; Cancel keeps the
    ''' form open.
    ''' </summary>
    Public Sub FormClose(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If bolChange Then
            Dim dw As New mDecisionWindow(cDecisionWindow.YES_NO_CANCEL, _
            cDecisionIco.EXCLAMATION, strFormTitle, arrLang("frmUserPar_025"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            dw.ShowDialog()
            dw.Dispose()
            Select Case YesNoCancel
                Case Constans.Answer.YES
                    If RevisionData() Then
                        If SaveDataObject() = False Then
                            dw = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, strFormTitle, arrLang("txtSave_err"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                            dw.ShowDialog()
                            dw.Dispose()
                            Exit Sub
                        End If
                    Else
                        Exit Sub
                    End If
                Case Constans.Answer.NO
                Case Constans.Answer.CANCEL
                    Exit Sub
            End Select
        End If
        ' The status bar is emptied before closing so this form's title does not remain.
        StatusBar.text = ""

        Me.Close()
    End Sub

    ''' <summary>
    ''' Loading must come first, because FormReload reads every key LoadDataObject creates.
    ''' </summary>
    Private Sub FormShow()
        Call LoadDataObject()
        Call FormReload()
    End Sub
    ''' <summary>
    ''' Starts every key from a default, then, when LoadID is above 0, overwrites keys from the
    ''' Company, Address, IndexFile and Person tables. A missing row leaves the defaults and puts an
    ''' error in lblInfo. The snapshot is taken last, so it equals whatever was loaded.
    ''' </summary>
    Private Sub LoadDataObject()
        ' Both collections are rebuilt from empty, so repeated loads never hit duplicate keys.
        arrData.Clear() : arrDataStart.Clear()
        arrData.Add("0", "Owner_ID")
        arrData.Add("", "Name")
        arrData.Add("", "NIP")
        arrData.Add("", "WWW")
        arrData.Add("", "Type")
        arrData.Add("", "Info")
        arrData.Add(0, "PersonID")
        arrData.Add("", "PersonName")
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

        ' A new record always opens in edit mode, whatever the caller passed to ShowDialog.
        If LoadID = 0 Then bolEdit = True

        Dim ColData As Collection
        If LoadID > 0 Then
            ColData = mGetRecord(TableName.Company, "*", "C_ID=" & LoadID, "")
            If ColData Is Nothing = False Then
                arrData.Remove("Owner_ID") : arrData.Add(ColData("C_OWNER_ID"), "Owner_ID")
                arrData.Remove("Name") : arrData.Add(ColData("C_NAME"), "Name")
                arrData.Remove("NIP") : arrData.Add(ColData("C_NIP"), "NIP")
                arrData.Remove("WWW") : arrData.Add(ColData("C_WWW"), "WWW")
                arrData.Remove("Type") : arrData.Add(ColData("C_TYPE"), "Type")
                arrData.Remove("Info") : arrData.Add(ColData("C_INFO"), "Info")
                arrData.Remove("PersonID") : arrData.Add(ColData("C_PERSON"), "PersonID")
                arrData.Remove("AddressID") : arrData.Add(ColData("C_ADDRESS"), "AddressID")
                arrData.Remove("ImageID") : arrData.Add(ColData("C_IMAGE"), "ImageID")
            Else
                ' On failure AddressID, PersonID and ImageID keep 0, and the lookups below search
                ' for id 0.
                lblInfo.Text = arrLang("frmObjParam_026")
            End If
            'adres 
            ColData = mGetRecord(TableName.Address, "*", "A_ID=" & arrData("AddressID"), "")
            If ColData Is Nothing = False Then
                arrData.Remove("Country") : arrData.Add(ColData("A_COUNTRY"), "Country")
                arrData.Remove("Region") : arrData.Add(ColData("A_REGION"), "Region")
                arrData.Remove("City") : arrData.Add(ColData("A_CITY"), "City")
                arrData.Remove("Postcode") : arrData.Add(ColData("A_POSTCODE"), "Postcode")
                arrData.Remove("Street") : arrData.Add(ColData("A_STREET"), "Street")
                arrData.Remove("GPS_N") : arrData.Add(ColData("A_COORDINATES_N"), "GPS_N")
                arrData.Remove("GPS_E") : arrData.Add(ColData("A_COORDINATES_E"), "GPS_E")
                arrData.Remove("Mail") : arrData.Add(ColData("A_EMAIL"), "Mail")
                arrData.Remove("Phone") : arrData.Add(ColData("A_PHONE"), "Phone")
                arrData.Remove("Fax") : arrData.Add(ColData("A_FAX"), "Fax")
            Else
                lblInfo.Text = arrLang("frmObjParam_027") '"Błąd podczas ładowania parametrów obiektu (A)"
            End If
            'obraz index file
            ColData = mGetRecord(TableName.IndexFile, "*", "I_ID=" & arrData("ImageID") & " and I_TYPE=0", "")
            If ColData Is Nothing = False Then
                arrData.Remove("ImageName") : arrData.Add(ColData("I_NAME"), "ImageName")
                arrData.Remove("ImagePath") : arrData.Add(ColData("I_PATCH"), "ImagePath")
                arrData.Remove("ImageType") : arrData.Add(ColData("I_TYPE"), "ImageType")
                ' A stored path whose file is gone resets all image keys to defaults before the
                ' snapshot, so the form shows no_image and flags no change for it.
                If File.Exists(arrData("ImagePath").ToString) = False Then
                    arrData.Remove("ImageID") : arrData.Add(0, "ImageID")
                    arrData.Remove("ImageName") : arrData.Add("", "ImageName")
                    arrData.Remove("ImagePath") : arrData.Add("", "ImagePath")
                    arrData.Remove("ImageType") : arrData.Add(255, "ImageType")
                End If
            End If
            'Osoba
            ColData = mGetRecord(TableName.Person, "*", "P_ID=" & arrData("PersonID"), "")
            If ColData Is Nothing = False Then
                arrData.Remove("PersonName") : arrData.Add(ColData("P_FIRST_NAME") & " " & ColData("P_LAST_NAME"), "PersonName")
            Else
                lblInfo.Text = arrLang("frmObjParam_029") '"Błąd podczas ładowania parametrów obiektu (oo)"
            End If
        End If
        ' The snapshot takes the same keys as arrData and must keep them, since
        ' CheckParameterChange and the address dialog read them by name.
        arrDataStart.Add(arrData("Owner_ID"), "Owner_ID")
        arrDataStart.Add(arrData("Name"), "Name")
        arrDataStart.Add(arrData("NIP"), "NIP")
        arrDataStart.Add(arrData("WWW"), "WWW")
        arrDataStart.Add(arrData("Type"), "Type")
        arrDataStart.Add(arrData("Info"), "Info")
        arrDataStart.Add(arrData("PersonID"), "PersonID")
        arrDataStart.Add(arrData("PersonName"), "PersonName")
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

        Me.ResumeLayout(False)
    End Sub
#End Region

#Region "OBSŁUGA KLAWIATURY"
    ''' <summary>
    ''' Shadows the inherited ShowDialog with an overload that takes the mode. The mode is set
    ''' before FormShow because LoadDataObject may force edit mode for a new record and FormReload
    ''' colours by mode; LoadID must already be set by the caller.
    ''' </summary>
    Public Sub ShowDialog(Optional ByVal bolEditUser As Boolean = False)
        bolEdit = bolEditUser
        strFormTitle = arrLang("frmFirmParam_0")
        StatusBar.text = strFormTitle
        FormShow()
        StatusBar.HideQuickMenuIco()
        Me.TopMost = True
        MyBase.ShowDialog()
    End Sub
#End Region

#Region "TWORZENIE FORMATKI"
    Private Sub SnapShotMe(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SnapShot("device", Nothing)
    End Sub
    ''' <summary>
    ''' Builds every control once, in code: a bar of 50-pixel buttons along y 380, the info label in
    ''' the same strip, and seven caption/value rows. Rows 0 to 4 stack in the right column; rows 5
    ''' and 6 are moved to the left column afterwards. All rows start hidden until FormReload shows
    ''' them.
    ''' </summary>
    Private Sub CreateForm()
        Me.SuspendLayout()
        Font1 = FontFromLogFont(Font_24px_normal)  '17.0F

        'Zamknij formatkę
        Dim btn As New mGraphicButton
        btn.Name = "btnClose" : btn.Text = ""
        btn.Location = New Point(0, 380) : btn.Size = New Size(50, 50)
        btn.PlacementType = PlacementType.ONLY_ICO : btn.IcoFilePath = "btn_46x46_cancel"
        Me.Controls.Add(btn) : AddHandler btn.Click, AddressOf FormClose

        'Zapisz
        btnSave = New mGraphicButton
        btnSave.Name = "btnSave" : btnSave.Text = ""
        btnSave.Location = New Point(50, 380) : btnSave.Size = New Size(50, 50)
        btnSave.PlacementType = PlacementType.ONLY_ICO : btnSave.IcoFilePath = "btn_Save"
        btnSave.GreyedIcoFilePath = "ico_46x46_save_OFF" : btnSave.Enabled = False
        Me.Controls.Add(btnSave) : AddHandler btnSave.Click, AddressOf SaveData

        'Scroll Up
        Dim btnsup As New mGraphicButton
        btnsup.Name = "btnScrollUp" : btnsup.Text = ""
        btnsup.Location = New Point(590, 380) : btnsup.Size = New Size(50, 50)
        btnsup.PlacementType = PlacementType.ONLY_ICO : btnsup.IcoFilePath = "ico_46x46_up"
        btnsup.GreyedIcoFilePath = "ico_46x46_up_OFF" : btnsup.Enabled = False
        Me.Controls.Add(btnsup)

        'Scroll down
        Dim btnsdw As New mGraphicButton
        btnsdw.Name = "btnScrollDown" : btnsdw.Text = ""
        btnsdw.Location = New Point(540, 380) : btnsdw.Size = New Size(50, 50)
        btnsdw.PlacementType = PlacementType.ONLY_ICO : btnsdw.IcoFilePath = "ico_46x46_down"
        btnsdw.GreyedIcoFilePath = "ico_46x46_down_OFF" : btnsdw.Enabled = False
        Me.Controls.Add(btnsdw)

        'SnapShot
        Dim btn3 As New mGraphicButton
        btn3.Name = "btnSnapShot" : btn3.Text = ""
        btn3.Location = New Point(490, 380) : btn3.Size = New Size(50, 50)
        btn3.PlacementType = PlacementType.ONLY_ICO : btn3.IcoFilePath = "ico_46x46_snapshot"
        Me.Controls.Add(btn3) : AddHandler btn3.Click, AddressOf SnapShotMe

        'Help
        Dim btn2 As New mGraphicButton
        btn2.Name = "btnHelpShow" : btn2.Text = ""
        btn2.Location = New Point(440, 380) : btn2.Size = New Size(50, 50)
        btn2.PlacementType = PlacementType.ONLY_ICO : btn2.IcoFilePath = "ico_46x46_help"
        AddHandler btn2.Click, AddressOf ShowScreenHelp : Me.Controls.Add(btn2)

        'labelka z infomacja o przyciskach
        lblInfo = New clsLabel2
        lblInfo.Name = "lblInfo" : lblInfo.Text = ""
        lblInfo.Font = FontFromLogFont(Font_12px_bold)
        lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        lblInfo.TextMarginLeft = 55
        lblInfo.TextMarginTop = 3
        lblInfo.Size = New Size(640, 50) : lblInfo.Location = New Point(0, 380)
        lblInfo.BackgroundImg = getBitmap("bg_naviBar_1_5")
        lblInfo.BringToFront() : Me.Controls.Add(lblInfo)

        'Tworzenie parameterów
        For a = 0 To 6
            controlParameters(a) = New clsLabel2 'nazwa parametru
            ' The name ends in a space and the index, which is the form ClickLabel and ClickValue
            ' parse with Right(name, 2).
            controlParameters(a).Name = "controlParameters " + CType(a, String)
            controlParameters(a).Text = "parametr " + CType(a, String)
            controlParameters(a).TextMarginLeft = 3
            controlParameters(a).TextAlign = clsLabel2.TextAlignType.MiddleLeft
            controlParameters(a).BackColor = clrParametryTlo
            controlParameters(a).Font = Font1
            controlParameters(a).Size = New Size(457, 38)
            ' Rows are 43 pixels apart, so row 4 starts at 5 + 43 * 4 = 177.
            controlParameters(a).Location = New Point(178, 5 + (43 * a))
            controlParameters(a).BackgroundImg = getBitmap("field_457x38")
            controlParameters(a).BeepON = True

            'Wartość parametru
            arrLabelValue(a) = New clsLabel2 'wartość parametru
            arrLabelValue(a).Name = "arrLabelValue " + CType(a, String)
            arrLabelValue(a).Text = "wartosc " + CType(a, String)
            arrLabelValue(a).TextMarginLeft = 3
            arrLabelValue(a).Size = New Size(303, 27)
            ' The value label sits inside its caption at x 148, leaving the caption text to its
            ' left; FormReload replaces its yellow background.
            arrLabelValue(a).Location = New Point(148, 5)
            arrLabelValue(a).BackColor = System.Drawing.Color.Yellow
            arrLabelValue(a).Font = Font1
            arrLabelValue(a).BeepON = True
            controlParameters(a).Controls.Add(arrLabelValue(a))
            Me.Controls.Add(controlParameters(a))

            ' Caption clicks show help; value clicks show help or open an editor, depending on
            ' bolEdit.
            AddHandler controlParameters(a).MouseUp, AddressOf ClickLabel
            AddHandler arrLabelValue(a).MouseUp, AddressOf ClickValue
            controlParameters(a).Visible = False
        Next

        'Konfiguracja parametrów opisowych
        controlParameters(4).Size = New Size(457, 68) : controlParameters(4).TextAlign = clsLabel2.TextAlignType.TopLeft
        controlParameters(4).BackgroundImg = getBitmap("field_457x68")
        arrLabelValue(4).Size = New Size(302, 56) : arrLabelValue(4).Location = New Point(148, 6)
        arrLabelValue(4).TextAlign = clsLabel2.TextAlignType.TopLeft

        'Konfiguracja zdjecia
        controlParameters(5).Size = New Size(167, 185) : controlParameters(5).Location = New Point(5, 5)
        controlParameters(5).BackgroundImg = getBitmap("field_167x185_image")
        ' Label 5 is shrunk, hidden and renamed with 55, so its name cannot map to row 5; the
        ' picture box takes the name ending in 5 instead.
        arrLabelValue(5).Size = New Size(0, 0) : arrLabelValue(5).Location = New Point(0, 0)
        arrLabelValue(5).Name = "arrLabelValue " + CType(55, String) : arrLabelValue(5).Visible = False
        scrPicture = New PictureBox
        scrPicture.Name = "arrLabelValue " + CType(5, String)
        scrPicture.Size = New Size(157, 180) : scrPicture.Location = New Point(5, 2)
        scrPicture.Image = getBitmap("no_image")
        ' StretchImage fills the box, whose size FormReload sets from the bitmap's fitted size.
        scrPicture.SizeMode = PictureBoxSizeMode.StretchImage
        controlParameters(5).Controls.Add(scrPicture)
        ' MouseDown beeps and MouseUp runs ClickValue, which opens the image selector in edit
        ' mode.
        AddHandler scrPicture.MouseDown, AddressOf ClickBeep
        AddHandler scrPicture.MouseUp, AddressOf ClickValue

        'Konfiguracja komentarza
        controlParameters(6).Size = New Size(167, 164) : controlParameters(6).Location = New Point(5, 200)
        controlParameters(6).BackgroundImg = getBitmap("field_167x164_comment")
        controlParameters(6).TextAlign = clsLabel2.TextAlignType.TopCenter
        arrLabelValue(6).Size = New Size(155, 126) : arrLabelValue(6).Location = New Point(5, 33)
        arrLabelValue(6).TextAlign = clsLabel2.TextAlignType.TopLeft
    End Sub
#End Region
End Class
