 ' Modal picker that reads the bitmap records of the index table and shows them six at a time in a
 ' two-row grid of picture slots, so the calling form can receive the chosen record. ShowDialog
 ' stores the caller's name, LoadImageData fills arrImageData, and FormReload lays the current
 ' page into the slots and sets the scroll buttons. ScrollUp and ScrollDown only move intDisplay
 ' and call FormReload again. Clicking a slot beeps on mouse down, and on mouse up SelectImage
 ' maps the slot back to its record with the same page-and-shift formula FormReload used. The
 ' bistable select button chooses between previewing that record and handing it to the owner's
 ' DataCollection.
 #Region " frmImageSelect.vb "
#Region " Opis formy "
'
' Forma SELECTIMAGE pozwala wybierac zdjecie podczas dodawania badz zmiany parametrowo np. usera
'
'
#End Region
#Region " Import "
Imports System.Math
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Drawing.Bitmap
Imports ImageLoader
Imports System.IO
#End Region
Public Class frmImageSelect
    Inherits System.Windows.Forms.Form

#Region " Zmienne "
    ''' <summary>
    ''' Caller name passed to ShowDialog; SelectImage compares it with "frmObjectParameters" and
    ''' "frmFirmParameters" to pick the type Me.Owner is cast to, and treats any other value as
    ''' frmUserParameters.
    ''' </summary>
    Dim strFormLoad As String
    ''' <summary>
    ''' One Collection per bitmap record, read by field name ("I_PATCH", "I_NAME", "I_ID"); Nothing
    ''' when the image folder is missing, which FormReload and the scroll-down test treat as "no
    ''' data".
    ''' </summary>
    Dim arrImageData() As Collection
    ''' <summary>
    ''' Zero-based page number; page p starts at record p * 6 before the shift in intPrzesuniecie is
    ''' applied.
    ''' </summary>
    Dim intDisplay As Integer
    ''' <summary>
    ''' Backward shift applied to record indexes on a short last page so it still shows six records;
    ''' FormReload sets it and SelectImage must subtract the same value to hit the record actually
    ''' displayed.
    ''' </summary>
    Dim intPrzesuniecie As Integer
    ''' <summary>
    ''' Top-left corner of each picture slot as laid out in CreateForm, kept because FormReload
    ''' moves and resizes the picture boxes and needs the original box to centre each bitmap in.
    ''' </summary>
    Dim arrImageStartTop(5) As Integer
    Dim arrImageStartLeft(5) As Integer
    ''' <summary>
    ''' True while btnSelect is pressed: a click then previews the record instead of returning it to
    ''' the owner.
    ''' </summary>
    Dim bolImageView As Boolean
    ''' <summary>
    ''' Per-slot controls, index 0-2 top row and 3-5 bottom row; the frame, the picture and the
    ''' caption of one slot share an index.
    ''' </summary>
    Dim arrImageEnclave(5) As mStretchPictbox
    Dim arrImagePicture(5) As mStretchPictbox
    Dim arrImageName(5) As mStretchPictbox
    Dim btnSelect As mGraphicButton
    Dim lblInfo As mStretchPictbox
    Dim btnScrollUp As mGraphicButton
    Dim btnScrollDown As mGraphicButton
    Dim Font4 As New Font("Arial", 10, FontStyle.Regular)
#End Region

#Region " Obsluga formy - Windows Form Designer "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Me.SuspendLayout()
        Me.Size = New Size(640, 430)
        Me.Location = New Point(0, 50)
        Me.BackColor = Color.FromArgb(113, 147, 174)
        ' KeyPreview lets the form's KeyDown handler see the Print Screen key even when a child
        ' control has focus.
        Me.KeyPreview = True
        CreateForm()
    End Sub
#End Region

#Region " Funkcje "
#Region " Procedura ladujaca zdjecia z bazy danych "
    ''' <summary>
    ''' Reads every index-table row whose I_TYPE is the bitmap type; if the configured image folder
    ''' does not exist the list is dropped, so the form shows the single "no image" slot instead.
    ''' </summary>
    Private Sub LoadImageData()
        arrImageData = Nothing
        ' Pobieramy liste zdjec
        arrImageData = clsDataBase.mGetRecords(clsDataBase.TableName.IndexFile, "*", "I_TYPE=" & clsDataBase.ImageType.BitMap, "")

        ' Sprawdzamy czy istnieje folder dla tych zdjec
        If Directory.Exists(Constans.strData_Image_Path) = False Then

            arrImageData = Nothing

            Exit Sub

        End If
    End Sub


#End Region
#Region " Procedura odswiezajaca dane przyciski w formie "
    ''' <summary>
    ''' Redraws the six slots for page intDisplay. Slots whose record index runs past the end stay
    ''' hidden, and a missing file falls back to the "no_image" resource. It also enables scroll-up
    ''' only past page 0 and scroll-down only while records remain beyond this page, then refreshes
    ''' the status texts.
    ''' </summary>
    Private Sub FormReload()
        'sprawdz dane w arrImageData

        'wyczysc wszystkie dane

        Dim ico As Image = clsResources.getBitmap("no_image")
        Dim intLiczba As Integer
        Dim intRekord As Integer


        'wyczysc pozostale zdjecia
        Dim n As Integer

        ' Every slot is hidden and its previous bitmap released first, so slots without a record
        ' on this page stay blank.
        For n = 0 To 5
            arrImageEnclave(n).Visible = False
            arrImagePicture(n).Visible = False
            arrImageName(n).Visible = False
            arrImagePicture(n).Image.Dispose()
        Next n

        If arrImageData IsNot Nothing Then
            'sprawdz ile mamy rekorow od ktorych beziemy
            intLiczba = arrImageData.Length - (6 * intDisplay)

            ' Example with 14 records on page 2: intLiczba = 14 - 12 = 2, so the shift is 4 and
            ' the slots show records 8 to 13 instead of 12, 13 and four empty slots. With 6 or
            ' fewer records there is no shift, and unused slots stay hidden.
            If arrImageData.Length > 6 And intLiczba < 6 Then
                intPrzesuniecie = (6 - intLiczba)
            Else
                intPrzesuniecie = 0
            End If

            'sprawdz czy na pewno mamy te produkty
            Dim i As Integer
            Dim bmpSize As System.Drawing.Size

            For i = 0 To 5

                'sprawdz czy zdjecie post danym indexem istnieje jesli nie to czarne bo nie warto tego pokazywac
                intRekord = i + (intDisplay * 6) - intPrzesuniecie

                ' A slot whose record index reaches Length is skipped and stays hidden from the
                ' clearing loop above.
                If arrImageData.Length > intRekord Then
                    ' Tworzymy dane

                    If File.Exists(arrImageData(intRekord)("I_PATCH").ToString) Then

                        ico = BitmapFromFile(arrImageData(intRekord)("I_PATCH").ToString)

                    Else

                        ico = clsResources.getBitmap("no_image")
                    End If
                    'zapamietujemy w jakich rozmiarach wyswietlac temat
                    bmpSize = modMain.ResizePictureBox(ico.Size, arrImagePicture(i).Size)

                    ' Ustawiamy dane
                    arrImagePicture(i).Top = arrImageStartTop(i) + 75 - bmpSize.Height / 2
                    arrImagePicture(i).Left = arrImageStartLeft(i) + 99 - (bmpSize.Width / 2) + 1
                    arrImagePicture(i).Size = bmpSize
                    arrImagePicture(i).Image = ico

                    arrImageName(i).MainText = arrImageData(intRekord)("I_NAME").ToString

                    arrImageEnclave(i).Visible = True
                    arrImagePicture(i).Visible = True
                    arrImageName(i).Visible = True
                    ' ico is cleared once a picture box holds it, so the Dispose at the end of the
                    ' method only reaches a bitmap that no slot kept.
                    ico = Nothing


                End If
            Next i


        Else
            ' No data at all: slot 0 alone shows the "no_image" bitmap with the message text
            ' frmIS_001.
            arrImagePicture(0).Image = clsResources.getBitmap("no_image")
            arrImageName(0).MainText = CType(arrLang("frmIS_001"), String)
            arrImageEnclave(0).Visible = True
            arrImagePicture(0).Visible = True
            arrImageName(0).Visible = True
        End If

        If intDisplay > 0 Then
            btnScrollUp.Enabled = True
        Else
            btnScrollUp.Enabled = False
        End If


        If arrImageData Is Nothing Then
            btnScrollDown.Enabled = False
        ElseIf arrImageData.Length - ((intDisplay + 1) * 6) > 0 Then
            btnScrollDown.Enabled = True
        Else
            btnScrollDown.Enabled = False
        End If

        If ico IsNot Nothing Then

            ico.Dispose()
        End If

        StatusReload()
    End Sub
#End Region
#Region " Procedura wyboru strony "
    Private Sub ScrollUp(ByVal sender As Object, ByVal e As System.EventArgs)
        If intDisplay > 0 Then
            intDisplay = intDisplay - 1
            FormReload()
        End If
    End Sub
    ''' <summary>
    ''' Steps to the next page only if it would start before the end of the list; otherwise the
    ''' increment is undone, so intDisplay never points past the data.
    ''' </summary>
    Private Sub ScrollDown(ByVal sender As Object, ByVal e As System.EventArgs)
        intDisplay = intDisplay + 1
        If arrImageData.Length - (intDisplay * 6) > 0 Then
            FormReload()
        Else
            intDisplay = intDisplay - 1
        End If
    End Sub
#End Region
#Region " Procedura wyswietlajaca forme "
    ' Procedura wyswietlajaca forme
    Private Sub FormShow()

        'pobierz dane zdjec
        LoadImageData()

        'wyświetl je w formie
        FormReload()
    End Sub

    ''' <summary>
    ''' Hides Form.ShowDialog so callers must name themselves. The name is stored before the data is
    ''' loaded and the modal loop starts, because SelectImage reads it later to choose the owner's
    ''' type.
    ''' </summary>
    Public Shadows Sub ShowDialog(ByVal FormaWolajaca As String)
        'Procedura wyswietlajaca forme w trybie modalnym

        'zapisz wartosc z ktorej formy zostala wywolana
        strFormLoad = FormaWolajaca
        FormShow()
        StatusReload()
        Me.TopMost = True
        MyBase.ShowDialog()

    End Sub
#End Region
#Region " Procedura sygnalizujaca klikniecie "
    ''' <summary>
    ''' Wired to MouseDown of every slot control; only the left button gives the click sound, while
    ''' the selection itself happens on MouseUp.
    ''' </summary>
    Private Sub ClickBeep(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        'Procedura symulujaca klikniecie

        If e.Button = MouseButtons.Left Then
            BeepShort()
        End If
    End Sub
#End Region
#Region " Procedura aktualizujaca status "
    ''' <summary>
    ''' Sets the info bar text for the current mode (preview or select) and the shared status bar
    ''' text; it is called again after a preview closes to put the texts back.
    ''' </summary>
    Private Sub StatusReload()
        If bolImageView Then
            lblInfo.MainText = CType(arrLang("frmIS_002"), String)
        Else
            lblInfo.MainText = CType(arrLang("frmIS_003"), String)
        End If
        StatusBar.Text = CType(arrLang("frmIS_004"), String)
    End Sub
#End Region
#Region " Procedura wyboru zdjecia "
    ''' <summary>
    ''' Shared MouseUp handler of the frame, picture and caption of all six slots. The owner's
    ''' DataCollection is cleared before anything else, so a preview, an empty list or an early exit
    ''' leaves the owner with Nothing.
    ''' </summary>
    Sub SelectImage(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        'procedura wyboru zdjecia
        Dim intID As Integer
        Dim I_NAME As String
        Dim intPos As Integer

        ' The slot number is the last character of the control name set in CreateForm, which works
        ' only while there are at most ten slots (digits 0 to 9).
        I_NAME = CType(sender, Control).Name

        ' Zerujemy kolekcje
        If strFormLoad = "frmObjectParameters" Then
            CType(Me.Owner, frmObjectParameters).DataCollection = Nothing
        ElseIf strFormLoad = "frmFirmParameters" Then
            CType(Me.Owner, frmFirmParameters).DataCollection = Nothing
        Else
            CType(Me.Owner, frmUserParameters).DataCollection = Nothing
        End If

        If arrImageData Is Nothing Then
            Exit Sub
        Else
            ' Pobieramy numer pliku
            intPos = CType(Val(Microsoft.VisualBasic.Right(I_NAME, 1)), Integer)

            ' Jesli zdjecie mamy podejrzec to wstawiamy jego ID i pokazujemy
            If bolImageView Then
                ' Same index as FormReload: slot + page * 6 - shift. With 14 records on page 2,
                ' slot 0 maps to 0 + 12 - 4 = 8.
                intID = arrImageData(intPos + (intDisplay * 6) - intPrzesuniecie)("I_ID")

                'podgladamy zdjecie
                Dim dlgPreview As New frmPreview
                ' The preview is modal and disposed straight after, and the picker stays open so
                ' the user can look at more images.
                dlgPreview.ShowDialog(intID)
                dlgPreview.Dispose()
                StatusReload()
            Else

                ' Przypisujemy kolekcje danych grupy
                If strFormLoad = "frmObjectParameters" Then
                    ' The selected record's Collection itself is handed to the owner, which reads
                    ' its fields after this form closes.
                    CType(Me.Owner, frmObjectParameters).DataCollection = arrImageData(intPos + (intDisplay * 6) - intPrzesuniecie)
                ElseIf strFormLoad = "frmFirmParameters" Then
                    CType(Me.Owner, frmFirmParameters).DataCollection = arrImageData(intPos + (intDisplay * 6) - intPrzesuniecie)
                Else
                    CType(Me.Owner, frmUserParameters).DataCollection = arrImageData(intPos + (intDisplay * 6) - intPrzesuniecie)
                End If
                ' Zamykamy forme
                Me.Close()
            End If
        End If

    End Sub
#End Region
#Region " Procedura wyboru operacji wyboru "
    ''' <summary>
    ''' Click handler of the bistable btnSelect: its pressed state becomes the mode used by
    ''' SelectImage, and the info text is updated to match.
    ''' </summary>
    Public Sub ImageView(ByVal sender As Object, ByVal e As System.EventArgs)
        'procedura wyboru do oglondania czy do wybierania
        bolImageView = btnSelect.IsPressed
        StatusReload()
    End Sub
#End Region
#Region " Procedura zamykajaca forme "
    Public Sub FormClose(ByVal sender As Object, ByVal e As System.EventArgs)
        'procedura zamykajaca
        Me.Close()
    End Sub
#End Region
#Region " Procedura robiaca zrzut form "
    ''' <summary>
    ''' Button-triggered snapshot with the "device" target; the Print Screen key uses "pendrive" in
    ''' frmMain_KeyDown instead.
    ''' </summary>
    Private Sub SnapShotMe(ByVal sender As Object, ByVal e As System.EventArgs)
        'Procedura robiaca zrzut formy
        SnapShot("device", Nothing)

    End Sub

#End Region
#Region " Procedura tworzaca komponenty obiektu "
    ''' <summary>
    ''' Builds three slots per row with 210 px between columns (x = 10, 220, 430), the top row at y
    ''' 10 and the bottom row at y 195, then the 50 px bottom bar at y 380. In each slot the picture
    ''' is added before the caption and the frame, and because earlier controls sit in front in
    ''' WinForms, the frame is drawn behind the picture and caption.
    ''' </summary>
    Private Sub CreateForm()
        Me.SuspendLayout()

        'Zrob czcionki
        Font4 = FontFromLogFont(Font_14px_bold)

        Const constBmpWidth As Integer = 197
        Const constBmpHeight As Integer = 150

        Dim ImageNoPic As Image = clsResources.getBitmap("frm_ImageSelect_Enclave")
        Dim ImageNoImage As Image = clsResources.getBitmap("no_image")
        Dim ImageNoText As Image = clsResources.getBitmap("frm_ImageSelect_Enclave_text")
        ' ********** CONTROLS ***********
        Dim i As Integer

        ' Top row: caption under the picture at y 166, frame 205 x 180 starting 3 px up and left
        ' of the picture.
        For i = 0 To 2
            ' BOX-y ze zdjeciami
            arrImagePicture(i) = New mStretchPictbox
            ' Pictures, captions and frames get names ending in the slot digit, which SelectImage
            ' reads back.
            arrImagePicture(i).Name = "arrImagePicture_" & i
            arrImagePicture(i).Size = New Size(constBmpWidth, constBmpHeight)
            arrImagePicture(i).Location = New Point(10 + (i * 210), 10)
            arrImagePicture(i).Image = ImageNoImage
            Me.Controls.Add(arrImagePicture(i))
            AddHandler arrImagePicture(i).MouseDown, AddressOf ClickBeep
            AddHandler arrImagePicture(i).MouseUp, AddressOf SelectImage
            ' Original slot corner saved for the centring step in FormReload.
            arrImageStartTop(i) = arrImagePicture(i).Location.Y
            arrImageStartLeft(i) = arrImagePicture(i).Location.X
            ' Napis z nazwa
            arrImageName(i) = New mStretchPictbox
            arrImageName(i).Name = "arrImageName_" & i
            arrImageName(i).MainText = "image " & i
            arrImageName(i).MainFont = Font4
            arrImageName(i).TextAlign = mStretchPictbox.TextAlignType.MiddleCenter
            arrImageName(i).MainForeColor = Color.WhiteSmoke
            arrImageName(i).Size = New Size(constBmpWidth + 8, 20)
            arrImageName(i).Location = New Point(7 + (i * 210), 166)
            arrImageName(i).Image = ImageNoText
            Me.Controls.Add(arrImageName(i))
            AddHandler arrImageName(i).MouseDown, AddressOf ClickBeep
            AddHandler arrImageName(i).MouseUp, AddressOf SelectImage

            ' Ramki dookolna zdjecia
            arrImageEnclave(i) = New mStretchPictbox
            arrImageEnclave(i).Name = "arrImageEnclave_" & i
            arrImageEnclave(i).Size = New Size(constBmpWidth + 8, constBmpHeight + 30)
            arrImageEnclave(i).Location = New Point(7 + (i * 210), 7)
            arrImageEnclave(i).Image = ImageNoPic
            Me.Controls.Add(arrImageEnclave(i))
            AddHandler arrImageEnclave(i).MouseDown, AddressOf ClickBeep
            AddHandler arrImageEnclave(i).MouseUp, AddressOf SelectImage
        Next i
        ' Bottom row: the same layout moved down, with the caption at 195 + 150 + 6 = 351 and the
        ' frame at 2 * 100 - 8 = 192.
        For i = 3 To 5
            ' BOX-y ze zdjeciami
            arrImagePicture(i) = New mStretchPictbox
            arrImagePicture(i).Name = "arrImagePicture_" & i
            arrImagePicture(i).Size = New Size(constBmpWidth, constBmpHeight)
            arrImagePicture(i).Location = New Point(10 + ((i - 3) * 210), 195)
            arrImagePicture(i).Image = ImageNoImage
            Me.Controls.Add(arrImagePicture(i))
            AddHandler arrImagePicture(i).MouseDown, AddressOf ClickBeep
            AddHandler arrImagePicture(i).MouseUp, AddressOf SelectImage
            arrImageStartTop(i) = arrImagePicture(i).Location.Y
            arrImageStartLeft(i) = arrImagePicture(i).Location.X
            ' Napis z nazwa
            arrImageName(i) = New mStretchPictbox
            arrImageName(i).Name = "arrImageName_" & i
            arrImageName(i).MainText = "image " & i
            arrImageName(i).MainFont = Font4
            arrImageName(i).TextAlign = mStretchPictbox.TextAlignType.MiddleCenter
            arrImageName(i).MainForeColor = Color.WhiteSmoke
            arrImageName(i).Size = New Size(constBmpWidth + 8, 20)
            arrImageName(i).Location = New Point(7 + ((i - 3) * 210), 195 + constBmpHeight + 6)
            arrImageName(i).Image = ImageNoText
            Me.Controls.Add(arrImageName(i))
            AddHandler arrImageName(i).MouseDown, AddressOf ClickBeep
            AddHandler arrImageName(i).MouseUp, AddressOf SelectImage


            ' Ramki dookolna zdjecia
            arrImageEnclave(i) = New mStretchPictbox
            arrImageEnclave(i).Name = "arrImageEnclave_" & i
            arrImageEnclave(i).Size = New Size(constBmpWidth + 8, constBmpHeight + 30)
            arrImageEnclave(i).Location = New Point(7 + ((i - 3) * 210), 2 * 100 - 8)
            arrImageEnclave(i).Image = ImageNoPic
            Me.Controls.Add(arrImageEnclave(i))
            AddHandler arrImageEnclave(i).MouseDown, AddressOf ClickBeep
            AddHandler arrImageEnclave(i).MouseUp, AddressOf SelectImage
        Next i

        ' Guziki obslugi
        Dim btnClose As mGraphicButton
        Dim btnHelpShow As mGraphicButton
        Dim btnSnapShot As mGraphicButton
        Dim picDolnaBelka As mStretchPictbox

        'btnClose
        btnClose = New mGraphicButton
        btnClose.Name = "btnClose"
        btnClose.Text = ""
        btnClose.Location = New Point(0, 380)
        btnClose.Size = New Size(50, 50)
        btnClose.PlacementType = PlacementType.ONLY_ICO
        btnClose.IcoFilePath = "btn_46x46_cancel"
        Me.Controls.Add(btnClose)
        AddHandler btnClose.Click, AddressOf Me.FormClose
        'btnSelect
        btnSelect = New mGraphicButton
        btnSelect.Name = "btnSelect"
        btnSelect.Text = ""
        btnSelect.Location = New Point(50, 380)
        btnSelect.Size = New Size(50, 50)
        btnSelect.PlacementType = PlacementType.ONLY_ICO
        ' Bistable, so each click toggles IsPressed, which ImageView copies into bolImageView.
        btnSelect.ClickType = ClickType.BISTABLE
        btnSelect.IcoFilePath = "frm_ImageSelect_view_on"
        btnSelect.GreyedIcoFilePath = "frm_ImageSelect_view_off"
        Me.Controls.Add(btnSelect)
        AddHandler btnSelect.Click, AddressOf Me.ImageView
        'btnScrollup
        btnScrollUp = New mGraphicButton
        btnScrollUp.Name = "btnScrollUp"
        btnScrollUp.Text = ""
        btnScrollUp.Location = New Point(590, 380)
        btnScrollUp.Size = New Size(50, 50)
        btnScrollUp.PlacementType = PlacementType.ONLY_ICO
        btnScrollUp.IcoFilePath = "ico_46x46_up"
        btnScrollUp.GreyedIcoFilePath = "ico_46x46_up_OFF"
        ' Both scroll buttons start disabled; FormReload enables them once it knows how many pages
        ' exist.
        btnScrollUp.Enabled = False
        Me.Controls.Add(btnScrollUp)
        AddHandler btnScrollUp.Click, AddressOf Me.ScrollUp
        ' btnScrollDown
        btnScrollDown = New mGraphicButton
        btnScrollDown.Name = "btnScrollDown"
        btnScrollDown.Text = ""
        btnScrollDown.Location = New Point(540, 380)
        btnScrollDown.Size = New Size(50, 50)
        btnScrollDown.PlacementType = PlacementType.ONLY_ICO
        btnScrollDown.IcoFilePath = "ico_46x46_down"
        btnScrollDown.GreyedIcoFilePath = "ico_46x46_down_OFF"
        btnScrollDown.Enabled = False
        Me.Controls.Add(btnScrollDown)
        AddHandler btnScrollDown.Click, AddressOf Me.ScrollDown

        ' btnSnapShot
        btnSnapShot = New mGraphicButton
        btnSnapShot.Name = "btnSnapShot"
        btnSnapShot.Text = ""
        btnSnapShot.Location = New Point(490, 380)
        btnSnapShot.Size = New Size(50, 50)
        btnSnapShot.PlacementType = PlacementType.ONLY_ICO
        btnSnapShot.IcoFilePath = "ico_46x46_snapshot"
        Me.Controls.Add(btnSnapShot)
        AddHandler btnSnapShot.Click, AddressOf Me.SnapShotMe
        ' btnHelpShow
        btnHelpShow = New mGraphicButton
        btnHelpShow.Name = "btnHelpShow"
        btnHelpShow.Text = ""
        btnHelpShow.Location = New Point(440, 380)
        btnHelpShow.Size = New Size(50, 50)
        btnHelpShow.PlacementType = PlacementType.ONLY_ICO
        btnHelpShow.IcoFilePath = "ico_46x46_help"
        AddHandler btnHelpShow.Click, AddressOf ShowScreenHelp
        Me.Controls.Add(btnHelpShow)

        ' Belka tekstowa
        lblInfo = New mStretchPictbox
        lblInfo.Name = "lblInfo"
        lblInfo.MainText = ""
        lblInfo.MainFont = Font4
        lblInfo.TextAlign = mStretchPictbox.TextAlignType.TopLeft
        lblInfo.Size = New Size(340, 50)
        lblInfo.Location = New Point(100, 380)
        lblInfo.Image = clsResources.getBitmap("bg_menuBar")
        lblInfo.BringToFront()
        Me.Controls.Add(lblInfo)
        'Add items to form
        picDolnaBelka = New mStretchPictbox
        picDolnaBelka.Name = "DolnaBelka"
        picDolnaBelka.Location = New Point(0, 380)
        picDolnaBelka.Size = New Size(640, 50)
        picDolnaBelka.Image = clsResources.getBitmap("bg_menuBar")
        Me.Controls.Add(picDolnaBelka)
    End Sub


#End Region
#Region " Procedura obslugujaca Snapshoty "
    ' Procedura obslugujaca Snapshoty
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Print Screen writes a snapshot to the "pendrive" target; other keys are ignored.
        Select Case e.KeyCode
            Case Keys.Snapshot

                SnapShot("pendrive", Nothing)
        End Select
    End Sub
#End Region
#End Region

End Class
#End Region
