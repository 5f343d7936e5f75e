Imports System.Xml

Partial Public Class clsPrintTemplate
    Private Const ROW_HEIGHT As Integer = 30
    Private Const CELL_WIDTH As Integer = 100
    ''' <summary>
    ''' ARGB value used to clear each new page bitmap and also as the marker for "no fill".
    ''' colorFromHex returns it for "transparent", and drawTable skips filling any table or cell
    ''' whose background equals it.
    ''' </summary>
    Private Const PAPER_COLOR As Integer = &HFFFFFFFF
    ''' <summary>
    ''' XSD that getInfo adds to the document's schema set before validating a template. It is
    ''' shared by all instances.
    ''' </summary>
    Public Shared SCHEMA As String = Constans.strData_Templates_Path & "prnTemplate.xsd"
    ''' <summary>
    ''' Shared by every instance. Each constructor replaces it with a new window, Dispose and
    ''' closeProgress dispose it, and setPage and the shared helpers below drive its progress bar,
    ''' so two live instances share one progress window.
    ''' </summary>
    Public Shared frmProgress As mDecisionWindow
#Region "struct"
    ''' <summary>
    ''' Page size in pixels at mm2px's default of 150 dpi, derived from a paper format and an
    ''' orientation. loadPages creates one per page element.
    ''' </summary>
    Public Structure Page
        Public Width As Integer
        Public Height As Integer
        Public Orientation As String
        Public Format As String

        ''' <summary>
        ''' Anything other than the exact, case-sensitive strings "Portrait" or "Landscape" falls
        ''' back to "Portrait". The size is then recomputed from the stored Format, so Width and
        ''' Height always match the orientation. On a fresh Page, Format is Nothing, which lands in
        ''' setFormat's Case Else and yields A4.
        ''' </summary>
        Public Sub setOrientation(ByVal orientation_ As String)
            If Not orientation_.Equals("Portrait") And Not orientation_.Equals("Landscape") Then
                orientation_ = "Portrait"
            End If
            Me.Orientation = orientation_
            setFormat(Me.Format)
        End Sub

        ''' <summary>
        ''' Maps a format name to pixel dimensions, swapping width and height for any orientation
        ''' other than "Portrait". Orientation must be set first, since it is read with Equals and a
        ''' Nothing value would throw. Unknown names become A4: in portrait that is mm2px(210) =
        ''' 1240 by mm2px(297) = 1753 px. Letter in portrait gives 1275 by 1647 px.
        ''' </summary>
        Public Sub setFormat(ByVal format_ As String)
            Select Case format_
                Case "Letter"
                    If Orientation.Equals("Portrait") Then
                        Me.Width = mm2px(216)
                        Me.Height = mm2px(279)
                    Else
                        Me.Width = mm2px(279)
                        Me.Height = mm2px(216)
                    End If
                Case "A4"
                    If Orientation.Equals("Portrait") Then
                        Me.Width = mm2px(210)
                        Me.Height = mm2px(297)
                    Else
                        Me.Width = mm2px(297)
                        Me.Height = mm2px(210)
                    End If
                Case Else
                    ' Unrecognised formats are stored as "A4", so Format always names the size
                    ' actually used.
                    format_ = "A4"
                    If Orientation.Equals("Portrait") Then
                        Me.Width = mm2px(210)
                        Me.Height = mm2px(297)
                    Else
                        Me.Width = mm2px(297)
                        Me.Height = mm2px(210)
                    End If
            End Select
            Me.Format = format_
        End Sub

    End Structure
#End Region
#Region "local"
    ''' <summary>
    ''' Pairs a loaded Font with its text color. loadFont fills the fonts table with these, keyed by
    ''' the font element's id.
    ''' </summary>
    Private Structure FontPrn
        Public font_ As Font
        Public color_ As Color
    End Structure
    ''' <summary>
    ''' One laid-out table cell. drawTable fills the style fields from the cell element and its
    ''' table defaults, then assigns X, Y and the final Width and Height in a second pass before
    ''' drawing.
    ''' </summary>
    Private Class Cell
        Public X As Integer
        Public Y As Integer
        Public Width As Integer
        Public Height As Integer
        Public Border As Integer
        Public CellFont As FontPrn
        Public Align As String
        Public Text As String
        Public Variable As String
        Public Question As String
        Public LangKey As String
        Public Color As Integer
        Public BGcolor As Integer
        Public Padding As Integer
        ''' <summary>
        ''' Spans default to 1. A span of n makes drawTable mark the next n-1 grid positions with
        ''' EMPTY_CELL.
        ''' </summary>
        Public RowSpan As Integer = 1
        Public ColSpan As Integer = 1
    End Class
#End Region
#Region "variables"
    ''' <summary>
    ''' Holds a translated message followed by an error code in brackets. It is cleared at the start
    ''' of Load and after a successful file-mode render.
    ''' </summary>
    Public ErrorMessage As String
    Public FileName As String
    Public Validated As Boolean
    Public Loaded As Boolean
    ''' <summary>
    ''' The rendered current page. genPage disposes and replaces it on every render, and Print saves
    ''' it as PNG.
    ''' </summary>
    Public BmpPage As Bitmap
    ''' <summary>
    ''' One-based. 0 means no page has been rendered yet, which makes Print return False.
    ''' </summary>
    Public PageNo As Integer
    Public MaxPage As Integer
    ''' <summary>
    ''' Fallback filter for db_source elements that have no where attribute or an empty one.
    ''' </summary>
    Public DB_Where As String = ""
    Public Info As String = ""
    ''' <summary>
    ''' Image path used by img elements that have no src, and the source of varFileName.
    ''' </summary>
    Public FileSRC As String = ""
    Private xmlDoc As XmlDocument
    Private nodeRoot As XmlNode
    Private nodeTmp As XmlNode
    ''' <summary>
    ''' Page element nodes, indexed in parallel with pages: index n-1 in both describes page n.
    ''' </summary>
    Private nlPages As XmlNodeList
    ''' <summary>
    ''' Printout number whose stored pages are shown while bolFromFile is set.
    ''' </summary>
    Private intTmpPrintNo As Integer
    ''' <summary>
    ''' Switches genPage and setPage between showing stored PNG pages from the database and
    ''' rendering the XML template.
    ''' </summary>
    Private bolFromFile As Boolean
    Private strLang As String
    ''' <summary>
    ''' Maps a font id to a FontPrn. It must contain "deffont1", which labels, text fields and table
    ''' cells fall back to.
    ''' </summary>
    Private fonts As Hashtable
    Private pages As ArrayList
    ''' <summary>
    ''' Bounds of the last drawn rectangle, circle, label, text field, image or table. An element
    ''' with a negative y0 is placed 10 px below its bottom.
    ''' </summary>
    Private lastArea As Rectangle
    ''' <summary>
    ''' Current data reader, opened anew by each db_source element in genPage. db_data cells in
    ''' drawTable and "dbsource" loops in genLoop read it afterwards, so they see the row the latest
    ''' db_source left it on.
    ''' </summary>
    Private DB_Source As SqlServerCe.SqlCeDataReader = Nothing
    ''' <summary>
    ''' Sentinel, compared by reference because Cell does not override Equals, that marks grid
    ''' positions covered by another cell's row or column span.
    ''' </summary>
    Private EMPTY_CELL As New Cell
    Private dlgShow As GlobalVariables.Dlg_NoArgs 'funkcia na zobrazenie okna
    Private dlgShowTmpl As GlobalVariables.Dlg_NoArgs 'funkcia na zobrazenie okna
    ''' <summary>
    ''' dlgHideMethod and dlgAddProgress are run through frmProgress.Invoke by loadPages and
    ''' genPage.
    ''' </summary>
    Private dlgHideMethod As GlobalVariables.Dlg_NoArgs
    Private dlgProgressMax As GlobalVariables.Dlg_IntArg
    Private dlgCloseMethod As GlobalVariables.Dlg_NoArgs
    Private dlgAddProgress As GlobalVariables.Dlg_NoArgs
#End Region
#Region "konštruktory"
    ''' <summary>
    ''' Both constructors force a full garbage collection and wait for finalizers before creating
    ''' the progress window. This one leaves FileName empty, so Load() fails with E005 until
    ''' FileName and a callback are set.
    ''' </summary>
    Public Sub New()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        frmProgress = New mDecisionWindow(cDecisionWindow.PROGRESS, cDecisionIco.SANDGLASS, GlobalVariables.arrLang("frmPrint_001"), GlobalVariables.arrLang("frmPrint_002"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
        frmProgress.BringToFront()
        frmProgress.TopMost = True
        frmProgress.ProgressMin = 0
        FileName = ""
        bolFromFile = False
        dlgShowTmpl = Nothing
    End Sub
    ''' <summary>
    ''' Stores the template path and the callback but does not load anything; a Load overload must
    ''' follow.
    ''' </summary>
    Public Sub New(ByVal fileTemplate_ As String, ByVal dlgShowTmpl_ As GlobalVariables.Dlg_NoArgs)
        GC.Collect()
        GC.WaitForPendingFinalizers()
        frmProgress = New mDecisionWindow(cDecisionWindow.PROGRESS, cDecisionIco.SANDGLASS, GlobalVariables.arrLang("frmPrint_001"), GlobalVariables.arrLang("frmPrint_002"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
        frmProgress.BringToFront()
        frmProgress.TopMost = True
        frmProgress.ProgressMin = 0
        FileName = fileTemplate_
        dlgShowTmpl = dlgShowTmpl_
        bolFromFile = False
    End Sub
#End Region
#Region "methods"

    ''' <summary>
    ''' Validates the inputs, then starts Load_th on a new thread and returns without waiting. The
    ''' outcome is published later through Loaded, ErrorMessage and the callback. An empty or
    ''' missing path, or a Nothing callback, fails at once with E005; the callback is still invoked
    ''' when present so the caller can show the error.
    ''' </summary>
    Public Function Load(ByVal fileTemplate_ As String, ByVal dlgShowTmpl_ As GlobalVariables.Dlg_NoArgs) As Boolean
        dlgShowTmpl = dlgShowTmpl_
        FileName = fileTemplate_
        ErrorMessage = ""
        bolFromFile = False
        If FileName Is Nothing OrElse FileName.Equals("") Or dlgShowTmpl Is Nothing Or Not IO.File.Exists(FileName) Then
            ErrorMessage = GlobalVariables.arrLang("prnTemplate_020") & ": [E005]"
            Loaded = False
            If Not dlgShowTmpl Is Nothing Then dlgShowTmpl.Invoke()
            Return False
        End If
        Dim bolRezult As Boolean
        Dim t As Threading.Thread = New Threading.Thread(AddressOf Load_th)
        t.Start()
        Return bolRezult
    End Function
    ''' <summary>
    ''' Same as the two-argument overload but keeps the callback set earlier. Without one it always
    ''' fails with E005.
    ''' </summary>
    Public Function Load(ByVal fileTemplate_ As String) As Boolean
        FileName = fileTemplate_
        ErrorMessage = ""
        bolFromFile = False
        If FileName Is Nothing OrElse FileName.Equals("") Or dlgShowTmpl Is Nothing Or Not IO.File.Exists(FileName) Then
            ErrorMessage = GlobalVariables.arrLang("prnTemplate_020") & " [E005]"
            Loaded = False
            If Not dlgShowTmpl Is Nothing Then dlgShowTmpl.Invoke()
            Return False
        End If
        Dim bolRezult As Boolean
        Dim t As Threading.Thread = New Threading.Thread(AddressOf Load_th)
        t.Start()
        Return bolRezult
    End Function
    ''' <summary>
    ''' Uses the FileName and callback set earlier. Unlike the other overloads, it shows the
    ''' progress window before starting the background load.
    ''' </summary>
    Public Function Load() As Boolean
        ErrorMessage = ""
        bolFromFile = False
        If FileName Is Nothing OrElse FileName.Equals("") Or dlgShowTmpl Is Nothing Or Not IO.File.Exists(FileName) Then
            ErrorMessage = GlobalVariables.arrLang("prnTemplate_020") & " [E005]"
            Loaded = False
            If Not dlgShowTmpl Is Nothing Then dlgShowTmpl.Invoke()
            Return False
        End If
        frmProgress.Show()
        Dim bolRezult As Boolean
        Dim t As Threading.Thread = New Threading.Thread(AddressOf Load_th)
        t.Start()
        Return bolRezult
    End Function
    ''' <summary>
    ''' Opens an already printed document. The id selects a printout record, every IndexFile record
    ''' with the same print number counts as one page, and page 1 is shown from its stored image. A
    ''' non-numeric id or an unknown record returns silently without invoking the callback.
    ''' </summary>
    Public Sub LoadFromfile(ByVal FileID As String)
        Dim colFile As Collection
        Dim colPages As Collection()
        Dim lngFileID As Long
        If Not Long.TryParse(FileID, lngFileID) Then Exit Sub
        colFile = clsDataBase.mGetRecord(clsDataBase.TableName.IndexFile, "*", "I_ID=" & lngFileID.ToString & " and I_TYPE=" & Constans.FileType.Printout, "")
        If Not colFile Is Nothing Then
            colPages = clsDataBase.mGetRecords(clsDataBase.TableName.IndexFile, "*", "I_PRINT_NO=" & colFile("I_PRINT_NO"), "")
            If Not colPages Is Nothing Then
                bolFromFile = True
                ' This check runs after bolFromFile is set, so a failure here still leaves the
                ' instance in file mode.
                If dlgShowTmpl Is Nothing Or Not IO.File.Exists(colFile("I_PATCH")) Then
                    ErrorMessage = GlobalVariables.arrLang("prnTemplate_020") & " [E005]"
                    Loaded = False
                    If Not dlgShowTmpl Is Nothing Then dlgShowTmpl.Invoke()
                    Exit Sub
                End If
                PageNo = 1
                ' MaxPage is the number of records sharing the print number; genPage then looks up
                ' each page by I_PRINT_PAGE.
                MaxPage = colPages.Length
                intTmpPrintNo = colFile("I_PRINT_NO")
                genPage(1)
                dlgShowTmpl.Invoke()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Renders page pageNo_ (1-based) and makes it current. Out-of-range numbers and the page
    ''' already shown are ignored, so BmpPage keeps its image. In template mode, pages must exist,
    ''' which means loading has finished.
    ''' </summary>
    Public Sub setPage(ByVal pageNo_ As Integer)
        If bolFromFile = False And pages Is Nothing Then Exit Sub
        If pageNo_ < 1 Or pageNo_ > MaxPage Or pageNo_ = PageNo Then Exit Sub
        If bolFromFile = False Then
            frmProgress.ProgressValue = 0
            ' The progress maximum is the page's descendant element count minus its db_source
            ' elements. For example, 12 descendants including 2 db_source elements give a maximum
            ' of 10.
            Dim max As Integer = nlPages(pageNo_ - 1).SelectNodes(".//*").Count
            max -= nlPages(pageNo_ - 1).SelectNodes(".//db_source").Count
            frmProgress.ProgressMax = max
            frmProgress.Show()
            genPage(pageNo_)
            ' PageNo is updated only after rendering, so the equality check above compares against
            ' the page that was actually drawn last.
            PageNo = pageNo_
            frmProgress.Hide()
        Else
            genPage(pageNo_)
            PageNo = pageNo_
        End If
    End Sub

    ''' <summary>
    ''' Saves every page as print_&lt;number&gt;_&lt;page&gt;.png in the printouts folder and
    ''' records each in IndexFile, all under one new printout number. With int_LastPrintoutNo = 41,
    ''' the pages become print_42_1.png, print_42_2.png and so on. The counter is stored only when
    ''' the loop ends in success, so a failed run reuses the same number next time.
    ''' </summary>
    Public Function Print() As Boolean
        Dim bolRezult As Boolean
        Dim bolPrinted As Boolean = False
        If PageNo = 0 Then Return False
        Dim printNo As New Object
        printNo = GlobalVariables.int_LastPrintoutNo + 1
        If Not IO.Directory.Exists(Constans.strData_Printouts_Path) Then
            IO.Directory.CreateDirectory(Constans.strData_Printouts_Path)
        End If
        For i As Integer = 1 To MaxPage
            ' Walks the pages in order. setPage skips the page that is already current, whose
            ' bitmap is still in BmpPage.
            setPage(i)
            If BmpPage Is Nothing Then
                ErrorMessage = GlobalVariables.arrLang("prnTemplate_020") & " [E004]"
                ' Exit Function returns False here, the default value of the function's result.
                Exit Function
            End If
            Dim strName As String = "print_" & printNo.ToString & "_" & PageNo.ToString
            Dim strPath As String = Constans.strData_Printouts_Path & strName & ".png"
            Dim strTemplateName As String = System.IO.Path.GetFileNameWithoutExtension(FileName)

            Dim f As IO.FileStream = Nothing
            Try
                GC.Collect()
                GC.WaitForPendingFinalizers()
                f = New IO.FileStream(strPath, IO.FileMode.Create)
                BmpPage.Save(f, System.Drawing.Imaging.ImageFormat.Png)
                ' Text values are written as SQL literals with embedded single quotes doubled. The
                ' page name is also stored as the record's info.
                clsDataBase.mAddRecord(clsDataBase.TableName.IndexFile, "I_NAME,I_PATCH,I_TYPE,I_PRINT_NO,I_PRINT_PAGE,I_TMPL_NAME,I_INFO", _
                                                "'" & strName & "','" & strPath.Replace("'", "''") & "'," & Constans.FileType.Printout & "," & _
                                                printNo & "," & PageNo & ",'" & strTemplateName.Replace("'", "''") & "', '" & strName & "'")
                ' The success flag is overwritten per page, so after the loop it reflects the last
                ' page written. Any exception stops the loop with it set to False.
                bolRezult = True
                If Not f Is Nothing Then
                    f.Flush()
                    f.Close()
                End If
                f = Nothing
            Catch exep As IO.IOException
                ErrorMessage = GlobalVariables.arrLang("prnTemplate_020") & ": [E006]"
                bolRezult = False
                Exit For
            Catch exep As OutOfMemoryException
                ' Collecting after an OutOfMemoryException releases unreachable objects before
                ' control returns.
                GC.Collect()
                GC.WaitForPendingFinalizers()
                ErrorMessage = GlobalVariables.arrLang("prnTemplate_020") & ": [E006]"
                bolRezult = False
                Exit For
            Catch exep As Exception
                ErrorMessage = GlobalVariables.arrLang("prnTemplate_020") & ": [E006]"
                bolRezult = False
                Exit For
            Finally
                ' Closes the stream when an exception left it open. On success it was already
                ' closed and set to Nothing.
                If Not f Is Nothing Then
                    f.Close()
                End If
            End Try
        Next
        ' The new printout number is committed to Settings and to memory only here, after the page
        ' loop.
        If bolRezult Then
            clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_PRINTOUT_NO", printNo, "SET_ID=1")
            GlobalVariables.int_LastPrintoutNo = printNo
            bolPrinted = True
        End If
        Return bolPrinted
    End Function
    ''' <summary>
    ''' Releases fonts, the page bitmap, the data reader and the shared progress window. Since fonts
    ''' and pages are emptied, the instance cannot render template pages afterwards.
    ''' </summary>
    Public Sub Dispose()
        If Not fonts Is Nothing Then
            For Each font_ As FontPrn In fonts.Values
                With font_
                    .font_.Dispose()
                End With
            Next
            fonts.Clear()
        End If
        If Not pages Is Nothing Then
            pages.Clear()
        End If
        If Not frmProgress Is Nothing Then
            ' frmProgress is shared, so this also disposes the window that any other live instance
            ' uses.
            frmProgress.Dispose()
        End If
        If Not BmpPage Is Nothing Then
            BmpPage.Dispose()
            BmpPage = Nothing
        End If
        If Not DB_Source Is Nothing Then
            DB_Source.Dispose()
            DB_Source = Nothing
        End If
        xmlDoc = Nothing
        nodeRoot = Nothing
        nodeTmp = Nothing
    End Sub
#End Region
#Region "private methods"
    ''' <summary>
    ''' Shared helpers that act on the shared progress window. They assume frmProgress is not
    ''' Nothing.
    ''' </summary>
    Private Shared Sub addProgress()
        frmProgress.ProgressValue += 1
    End Sub
    ''' <summary>
    ''' Leaves frmProgress as Nothing; genPage checks for that before reporting progress.
    ''' </summary>
    Private Shared Sub closeProgress()
        frmProgress.Close()
        frmProgress.Dispose()
        frmProgress = Nothing
    End Sub
    ''' <summary>
    ''' Resets the bar so a new run starts from zero with the given maximum.
    ''' </summary>
    Private Shared Sub setMax(ByVal value As Integer)
        frmProgress.ProgressMin = 0
        frmProgress.ProgressMax = value
        frmProgress.ProgressValue = 0
    End Sub


    ''' <summary>
    ''' Schema validation callback. An error marks the template invalid with E001. A warning records
    ''' E002 but leaves Validated as it was. Any other severity clears the message.
    ''' </summary>
    Private Sub ValidationEventHandler(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)
        Select Case e.Severity
            Case System.Xml.Schema.XmlSeverityType.Error
                ErrorMessage = GlobalVariables.arrLang("prnTemplate_020") & " [E001]"
                Validated = False
            Case System.Xml.Schema.XmlSeverityType.Warning
                ErrorMessage = GlobalVariables.arrLang("prnTemplate_020") & " [E002]"
            Case Else
                ErrorMessage = ""
        End Select
    End Sub

    ''' <summary>
    ''' Builds one font from a font element. InnerText is the family and size goes through Val.
    ''' Bold, italic and underline are each on only when the attribute is exactly "+". Size, bold,
    ''' italic, underline, color and id must all exist, because a missing attribute yields Nothing
    ''' and .Value throws. A repeated id makes Hashtable.Add throw.
    ''' </summary>
    Private Sub loadFont(ByVal fontNode As XmlNode)
        Dim intColor As Integer
        Dim size As Integer
        Dim style As FontStyle = FontStyle.Regular
        size = Val(fontNode.Attributes.GetNamedItem("size").Value)
        If fontNode.Attributes.GetNamedItem("bold").Value.Equals("+") Then
            style = style Or FontStyle.Bold
        End If
        If fontNode.Attributes.GetNamedItem("italic").Value.Equals("+") Then
            style = style Or FontStyle.Italic
        End If
        If fontNode.Attributes.GetNamedItem("underline").Value.Equals("+") Then
            style = style Or FontStyle.Underline
        End If
        intColor = colorFromHex(fontNode.Attributes.GetNamedItem("color").Value)
        Dim strFont_ As FontPrn
        strFont_.font_ = New Font(fontNode.InnerText, size, style)
        strFont_.color_ = Color.FromArgb(intColor)
        fonts.Add(fontNode.Attributes.GetNamedItem("id").Value, strFont_)
    End Sub

    ''' <summary>
    ''' Expects nodeTmp on the first page element and reads every following sibling as a page. If
    ''' the current node is not a page, the progress window is hidden and nothing is loaded. After
    ''' building the page sizes, it renders page 1.
    ''' </summary>
    Private Sub loadPages()
        If Not nodeTmp.Name.Equals("page") Then
            frmProgress.Invoke(dlgHideMethod)
            Exit Sub
        End If
        pages = New ArrayList
        Do
            Dim page_ As New Page
            ' Orientation is set before format because setFormat reads it. Missing attributes
            ' default to Portrait and A4.
            If Not nodeTmp.Attributes.GetNamedItem("orientation") Is Nothing Then
                page_.setOrientation(nodeTmp.Attributes.GetNamedItem("orientation").Value)
            Else
                page_.setOrientation("Portrait")
            End If
            If Not nodeTmp.Attributes.GetNamedItem("format") Is Nothing Then
                page_.setFormat(nodeTmp.Attributes.GetNamedItem("format").Value)
            Else
                page_.setFormat("A4")
            End If
            pages.Add(page_)
            nodeTmp = nodeTmp.NextSibling
        Loop Until nodeTmp Is Nothing
        genPage(1)
        PageNo = 1
    End Sub

    ''' <summary>
    ''' Draws page pageNo_ into a fresh BmpPage. In file mode it copies the stored PNG. Otherwise it
    ''' expands db_source data into the page XML, removes unresolved $field tokens, then draws each
    ''' top-level element in document order. The page node is changed in place, so later renders of
    ''' the same page see already substituted values and no db_source elements.
    ''' </summary>
    Private Sub genPage(ByVal pageNo_ As Integer)
        If bolFromFile Then
            Try
                Dim colFile As Collection = Nothing
                ' Finds the stored image for this printout number and page. If no record matches,
                ' BmpPage is kept and the render still counts as loaded.
                colFile = clsDataBase.mGetRecord(clsDataBase.TableName.IndexFile, "*", "I_PRINT_NO=" & intTmpPrintNo & " and I_PRINT_PAGE=" & pageNo_ & " and I_TYPE=" & Constans.FileType.Printout, "")
                If Not colFile Is Nothing Then
                    If Not BmpPage Is Nothing Then BmpPage.Dispose()
                    Dim img As ImageLoader.ImgLoader = ImageLoader.ImgLoader.CreateFromFile(colFile("I_PATCH").ToString)
                    ' Draws through a device context handle into a new bitmap of the image's size,
                    ' then releases the handle and disposes the graphics and loader.
                    BmpPage = New Bitmap(img.Width, img.Height)
                    Dim g = Graphics.FromImage(BmpPage)
                    Dim hdc As IntPtr = g.GetHdc()
                    img.Image.Draw(hdc, New Rectangle(0, 0, BmpPage.Width, BmpPage.Height), IntPtr.Zero)
                    g.ReleaseHdc(hdc)
                    g.Dispose()
                    img.Dispose()
                End If

                Loaded = True
                ErrorMessage = ""
            Catch ex As Exception
                Loaded = False
                ErrorMessage = GlobalVariables.arrLang("prnTemplate_020") & " [E006]"
                GC.Collect()
                GC.WaitForPendingFinalizers()
            Finally

            End Try
            Exit Sub
        End If
        Dim curPage As Page
        Dim pageNode As XmlNode
        Dim cellNode As XmlNode
        Dim dbSource As String
        Dim templateNode As XmlNode
        Dim selectParam As String
        Dim txtResult As String = ""
        Dim bolLoop As Boolean
        ' pages and nlPages share indexes, so both are read at pageNo_ - 1.
        curPage = DirectCast(pages(pageNo_ - 1), Page)
        pageNode = nlPages.Item(pageNo_ - 1)
        If Not BmpPage Is Nothing Then BmpPage.Dispose()
        BmpPage = New Bitmap(curPage.Width, curPage.Height)
        Dim gx As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(BmpPage)
        ''*********************************************
        ''                db_source
        ''*********************************************
        Dim txt As String = ""
        ' Each pass handles the first remaining db_source and removes it, so re-selecting the
        ' first match walks through all of them, nested ones included.
        cellNode = pageNode.SelectSingleNode(".//db_source")
        While Not cellNode Is Nothing
            txt = ""
            If Not cellNode.Attributes.GetNamedItem("table") Is Nothing Then
                dbSource = cellNode.Attributes.GetNamedItem("table").Value
            Else
                dbSource = ""
            End If
            If Not cellNode.Attributes.GetNamedItem("where") Is Nothing Then
                selectParam = cellNode.Attributes.GetNamedItem("where").Value
            Else
                ' Without a where attribute the instance filter DB_Where applies; an empty where
                ' also falls back to it below.
                selectParam = DB_Where
            End If
            Dim sortparam As String
            If Not cellNode.Attributes.GetNamedItem("sort") Is Nothing Then
                sortparam = cellNode.Attributes.GetNamedItem("sort").Value
            Else
                sortparam = ""
            End If

            ' A db_source without a table is simply removed, together with its children.
            If dbSource.Equals("") Then
            Else
                If selectParam.Equals("") Then selectParam = DB_Where
                Dim tableType As clsDataBase.TableName
                ' "object" is mapped by hand. Other names are parsed case-insensitively against
                ' the table enum, and an unknown name throws.
                If dbSource.ToLower = "object" Then
                    tableType = clsDataBase.TableName.Object_tab
                Else
                    tableType = [Enum].Parse(GetType(clsDataBase.TableName), dbSource, True)
                End If

                ' Only one reader is kept open; each db_source replaces the previous one.
                If Not DB_Source Is Nothing Then
                    DB_Source.Dispose()
                    DB_Source = Nothing
                End If
                DB_Source = clsDataBase.mGetDataRecord(tableType, "*", selectParam, sortparam)
                If Not DB_Source Is Nothing Then
                    ' Only the first row is used for $field substitution. The reader stays on that
                    ' row for later db_data and dbsource uses.
                    DB_Source.Read()
                    txt = cellNode.InnerXml
                    ' index points just past the eight characters of the $field=' prefix. IndexOf
                    ' returning -1 gives 7, which ends the loop. In "a$field='NAME'b" the token
                    ' starts at 1, so index is 9, the closing quote is at 13 and field is "NAME".
                    Dim index As Integer = txt.IndexOf("$field='") + 8
                    Dim field As String
                    Dim endIndex As Integer
                    Do While index < txt.Length And index > 7
                        endIndex = txt.IndexOf("'", index)
                        field = txt.Substring(index, endIndex - index)
                        Try
                            Dim record As Object
                            Dim intOrdinal As Integer = DB_Source.GetOrdinal(field)
                            record = DB_Source.Item(intOrdinal)
                            ' A Nothing or DBNull value leaves the token unreplaced; the clean-up
                            ' pass below strips it.
                            If record Is Nothing OrElse IsDBNull(record) Then
                            Else
                                txtResult = DB_Source.Item(field)
                                txt = txt.Replace("$field='" & field & "'", txtResult)
                            End If
                        Catch exc As System.IndexOutOfRangeException

                        Catch exc2 As System.NullReferenceException

                        End Try
                        ' Searching again from index - 7, one character after where the token
                        ' began, skips a token left unreplaced and finds the next one.
                        index = txt.IndexOf("$field='", index - 7) + 8
                    Loop
                    ' Writing the text back reparses it, so the substituted values become part of
                    ' the XML.
                    cellNode.InnerXml = txt
                    Dim cntr As Integer = cellNode.ChildNodes.Count
                    Dim p As XmlNode
                    Dim ch As XmlNode
                    ' Moves each child of the db_source in front of it, keeping their order. Its
                    ' content becomes ordinary page content before the element itself is removed.
                    While cntr > 0
                        p = cellNode
                        ch = p.ChildNodes(0)
                        p.ParentNode.InsertBefore(p.RemoveChild(ch), p)
                        cntr = cellNode.ChildNodes.Count
                    End While
                End If
            End If
            cellNode.ParentNode.RemoveChild(cellNode)
            cellNode = pageNode.SelectSingleNode(".//db_source")
        End While
        ' Removes every remaining $field='...' token, including its closing quote, so unresolved
        ' fields print as nothing. Removal shifts later text left, so the search resumes at the
        ' same start index.
        txt = pageNode.InnerXml
        Dim startIndex As Integer = txt.IndexOf("$field='")
        Dim endIndex_ As Integer
        Do While startIndex < txt.Length And startIndex > 0
            endIndex_ = txt.IndexOf("'", startIndex + 8)
            txt = txt.Remove(startIndex, endIndex_ - startIndex + 1)
            startIndex = txt.IndexOf("$field='", startIndex)
        Loop
        pageNode.InnerXml = txt
        ' Only direct children of the page are drawn here; nested content is handled by its parent
        ' element, as tables do.
        templateNode = pageNode.FirstChild

        gx.Clear(Color.FromArgb(PAPER_COLOR))
        If templateNode Is Nothing Then
        Else
            ' Every element starts from middle_left and may override it with align.
            Dim strAling As String = "middle_left" 'default
            Do
                strAling = "middle_left"
                ' Coordinates are in millimetres and converted with mm2px. Every drawn element
                ' needs both x0 and y0.
                Dim x0 As Integer = mm2px(CSng(templateNode.Attributes.GetNamedItem("x0").Value))
                Dim y0 As Integer = mm2px(CSng(templateNode.Attributes.GetNamedItem("y0").Value))
                ' A negative y0 places the element 10 px below the last drawn area instead of at
                ' an absolute position.
                If y0 < 0 Then
                    y0 = Me.lastArea.Bottom + 10
                End If
                Select Case templateNode.Name
                    Case "line"
                        Dim x1 As Integer = mm2px(CSng(templateNode.Attributes.GetNamedItem("x1").Value))
                        Dim y1 As Integer = mm2px(CSng(templateNode.Attributes.GetNamedItem("y1").Value))
                        ' A missing thickness means 1 px; a given one is in millimetres.
                        Dim thickness As Integer
                        If Not templateNode.Attributes.GetNamedItem("thickness") Is Nothing Then
                            thickness = mm2px(CSng(templateNode.Attributes.GetNamedItem("thickness").Value))
                        Else
                            thickness = 1 'default
                        End If
                        Dim intColor As Integer
                        If Not templateNode.Attributes.GetNamedItem("color") Is Nothing Then
                            intColor = colorFromHex(templateNode.Attributes.GetNamedItem("color").Value)
                        Else
                            intColor = &HFF000000 'default
                        End If
                        ' The line is drawn straight between the converted points. Lines do not
                        ' update lastArea.
                        Using pn As New Pen(Color.FromArgb(intColor), thickness)
                            gx.DrawLine(pn, x0, y0, x1, y1)
                        End Using
                    ' Fill is drawn only when bgcolor is given, and the outline only when
                    ' thickness is positive. Thickness defaults to 0, so a bare rectangle draws
                    ' nothing but still sets lastArea.
                    Case "rectangle"
                        Dim width As Integer = mm2px(CSng(templateNode.Attributes.GetNamedItem("width").Value))
                        Dim height As Integer = mm2px(CSng(templateNode.Attributes.GetNamedItem("height").Value))
                        Dim area As Rectangle
                        area = New Rectangle(x0, y0, width, height)
                        Dim thickness As Integer
                        If Not templateNode.Attributes.GetNamedItem("thickness") Is Nothing Then
                            thickness = mm2px(CSng(templateNode.Attributes.GetNamedItem("thickness").Value))
                        Else
                            thickness = 0 'default
                        End If
                        Dim intColor As Integer
                        If Not templateNode.Attributes.GetNamedItem("color") Is Nothing Then
                            intColor = colorFromHex(templateNode.Attributes.GetNamedItem("color").Value)
                        Else
                            intColor = &HFF000000 'default
                        End If
                        Dim bgcolor As Integer
                        If Not templateNode.Attributes.GetNamedItem("bgcolor") Is Nothing Then
                            bgcolor = colorFromHex(templateNode.Attributes.GetNamedItem("bgcolor").Value)
                            Using br As New System.Drawing.SolidBrush(Color.FromArgb(bgcolor))
                                gx.FillRectangle(br, area)
                            End Using
                        Else
                            bgcolor = PAPER_COLOR 'default          
                        End If
                        If thickness > 0 Then
                            Using pn As New Pen(Color.FromArgb(intColor), thickness)
                                gx.DrawRectangle(pn, area)
                            End Using
                        End If
                        lastArea = area
                    ' x0 and y0 give the centre; subtracting half the size moves them to the
                    ' bounding-box corner. For example, a 60 px width at x0 = 200 gives a box
                    ' starting at 170.
                    Case "circle"
                        Dim width As Integer = mm2px(CSng(templateNode.Attributes.GetNamedItem("width").Value))
                        Dim height As Integer = mm2px(CSng(templateNode.Attributes.GetNamedItem("height").Value))
                        x0 = x0 - (width / 2)
                        y0 = y0 - (height / 2)
                        Dim area As Rectangle
                        area = New Rectangle(x0, y0, width, height)
                        Dim thickness As Integer
                        If Not templateNode.Attributes.GetNamedItem("thickness") Is Nothing Then
                            thickness = mm2px(CSng(templateNode.Attributes.GetNamedItem("thickness").Value))
                        Else
                            thickness = 1 'default
                        End If
                        Dim intColor As Integer
                        If Not templateNode.Attributes.GetNamedItem("color") Is Nothing Then
                            intColor = colorFromHex(templateNode.Attributes.GetNamedItem("color").Value)
                        Else
                            intColor = &HFF000000 'default
                        End If
                        Dim bgcolor As Integer
                        If Not templateNode.Attributes.GetNamedItem("bgcolor") Is Nothing Then
                            bgcolor = colorFromHex(templateNode.Attributes.GetNamedItem("bgcolor").Value)
                            Using br As New System.Drawing.SolidBrush(Color.FromArgb(bgcolor))
                                gx.FillEllipse(br, area)
                            End Using
                        Else
                            bgcolor = PAPER_COLOR  'default        
                        End If
                        ' Unlike a rectangle's, the circle outline is always drawn, 1 px by
                        ' default.
                        Using pn As New Pen(Color.FromArgb(intColor), thickness)
                            gx.DrawEllipse(pn, area)
                        End Using
                        lastArea = area
                    ' Label text comes from the node text, optionally replaced by a variable and a
                    ' translation. A missing width runs to the right edge of the page, and a
                    ' missing height comes from the measured text. Padding here is taken in
                    ' pixels, without mm2px.
                    Case "label"
                        Dim width As Integer
                        Dim height As Integer
                        Dim padding As Integer = 0
                        Dim area As Rectangle
                        Dim strTxt As String = templateNode.InnerText
                        If Not templateNode.Attributes.GetNamedItem("width") Is Nothing Then
                            width = mm2px(CSng(templateNode.Attributes.GetNamedItem("width").Value))
                        Else
                            width = BmpPage.Width - x0
                        End If
                        If Not templateNode.Attributes.GetNamedItem("height") Is Nothing Then
                            height = mm2px(CSng(templateNode.Attributes.GetNamedItem("height").Value))
                        Else
                            height = 0
                        End If
                        Dim strFont As FontPrn
                        ' Falls back to "deffont1" when the font id is missing or not loaded.
                        If (Not templateNode.Attributes.GetNamedItem("font") Is Nothing) AndAlso fonts.ContainsKey(templateNode.Attributes.GetNamedItem("font").Value) Then
                            strFont = fonts.Item(templateNode.Attributes.GetNamedItem("font").Value)
                        Else
                            strFont = fonts.Item("deffont1")
                        End If
                        If Not templateNode.Attributes.GetNamedItem("padding") Is Nothing Then
                            padding = CInt(templateNode.Attributes.GetNamedItem("padding").Value)
                        End If
                        If Not templateNode.Attributes.GetNamedItem("align") Is Nothing Then
                            strAling = templateNode.Attributes.GetNamedItem("align").Value
                        End If
                        ' A question attribute suppresses the variable lookup and keeps the node
                        ' text.
                        If Not templateNode.Attributes.GetNamedItem("question") Is Nothing Then
                        ElseIf Not templateNode.Attributes.GetNamedItem("variable") Is Nothing Then
                            Dim strVar As String = templateNode.Attributes.GetNamedItem("variable").Value
                            strTxt = getVariable(strVar, strTxt)
                        End If
                        If Not templateNode.Attributes.GetNamedItem("langKey") Is Nothing Then
                            Dim key As String = templateNode.Attributes.GetNamedItem("langKey").Value
                            ' Occurrences of the key inside the text are replaced by its
                            ' translation.
                            strTxt = strTxt.Replace(key, GlobalVariables.arrLang(key))
                        End If
                        Dim strLen As SizeF
                        strLen = gx.MeasureString(strTxt, strFont.font_)
                        ' A zero or negative size is replaced by the measured text size, converted
                        ' to whole pixels.
                        If width <= 0 Then
                            width = strLen.Width
                        End If
                        If height <= 0 Then
                            height = strLen.Height
                        End If
                        area = New Rectangle(x0, y0, width, height)
                        ' NoClip lets the text extend past the area.
                        drawString(gx, area, strFont, strTxt, strAling, StringFormatFlags.NoClip, padding)
                        lastArea = area
                    ' Works like a label, with an optional background and border. When a width is
                    ' given, the text passes through textPart with that width before drawing,
                    ' while the height is still measured from the full text.
                    Case "textField"
                        Dim width As Integer
                        Dim height As Integer
                        Dim padding As Integer = 0
                        Dim area As Rectangle
                        Dim bgcolor As Integer
                        Dim strText As String = templateNode.InnerText
                        Dim strFont As FontPrn
                        If (Not templateNode.Attributes.GetNamedItem("font") Is Nothing) AndAlso fonts.ContainsKey(templateNode.Attributes.GetNamedItem("font").Value) Then
                            strFont = fonts.Item(templateNode.Attributes.GetNamedItem("font").Value)
                        Else
                            strFont = fonts.Item("deffont1")
                        End If
                        If Not templateNode.Attributes.GetNamedItem("width") Is Nothing Then
                            width = mm2px(CSng(templateNode.Attributes.GetNamedItem("width").Value))
                        Else
                            width = BmpPage.Width - x0
                        End If
                        If Not templateNode.Attributes.GetNamedItem("height") Is Nothing Then
                            height = mm2px(CSng(templateNode.Attributes.GetNamedItem("height").Value))
                        Else
                            height = 0
                        End If
                        Dim thickness As Integer
                        If Not templateNode.Attributes.GetNamedItem("thickness") Is Nothing Then
                            thickness = mm2px(CSng(templateNode.Attributes.GetNamedItem("thickness").Value))
                        Else
                            thickness = 0 'default
                        End If
                        Dim intColor As Integer
                        If Not templateNode.Attributes.GetNamedItem("color") Is Nothing Then
                            intColor = colorFromHex(templateNode.Attributes.GetNamedItem("color").Value)
                        Else
                            intColor = &HFF000000 'default
                        End If

                        If Not templateNode.Attributes.GetNamedItem("padding") Is Nothing Then
                            padding = CInt(templateNode.Attributes.GetNamedItem("padding").Value)
                        End If
                        If Not templateNode.Attributes.GetNamedItem("align") Is Nothing Then
                            strAling = templateNode.Attributes.GetNamedItem("align").Value
                        End If
                        If Not templateNode.Attributes.GetNamedItem("question") Is Nothing Then
                        ElseIf Not templateNode.Attributes.GetNamedItem("variable") Is Nothing Then
                            Dim strVar As String = templateNode.Attributes.GetNamedItem("variable").Value
                            strText = getVariable(strVar, strText)
                        End If
                        If Not templateNode.Attributes.GetNamedItem("langKey") Is Nothing Then
                            Dim key As String = templateNode.Attributes.GetNamedItem("langKey").Value
                            ' Unlike a label, a key missing from the language table leaves the
                            ' text unchanged.
                            If GlobalVariables.arrLang.ContainsKey(key) Then
                                strText = strText.Replace(key, GlobalVariables.arrLang(key))
                            End If
                        End If
                        Dim strLen As SizeF
                        strLen = gx.MeasureString(strText, strFont.font_)
                        If width <= 0 Then
                            width = strLen.Width
                        Else
                            strText = textPart(strText, strFont.font_, width)
                        End If
                        If height <= 0 Then
                            height = strLen.Height
                        End If
                        area = New Rectangle(x0, y0, width, height)
                        ' Fill comes first, then outline, then text, so the border and text stay
                        ' visible over the background.
                        If Not templateNode.Attributes.GetNamedItem("bgcolor") Is Nothing Then
                            bgcolor = colorFromHex(templateNode.Attributes.GetNamedItem("bgcolor").Value)
                            Using br As New System.Drawing.SolidBrush(Color.FromArgb(bgcolor))
                                gx.FillRectangle(br, area)
                            End Using
                        End If
                        If thickness > 0 Then
                            Using pn As New Pen(Color.FromArgb(intColor), thickness)
                                gx.DrawRectangle(pn, area)
                            End Using
                        End If
                        drawString(gx, area, strFont, strText, strAling, StringFormatFlags.NoClip, padding)
                        lastArea = area
                    Case "table"
                        drawTable(gx, templateNode, x0, y0)
                    ' A top-level loop element draws nothing here; drawTable expands loops inside
                    ' tables.
                    Case "loop"
                        bolLoop = True
                    ' Draws an image from src, else from FileSRC, else the "no_image" resource
                    ' bitmap. A zero or missing width or height takes the bitmap's own size.
                    Case "img"
                        Dim strSrc As String
                        Dim strAlign As String
                        Dim width As Integer
                        Dim height As Integer
                        Dim area As Rectangle
                        Dim bmp As Bitmap
                        If Not templateNode.Attributes.GetNamedItem("src") Is Nothing AndAlso Not templateNode.Attributes.GetNamedItem("src").Value.Equals("") Then
                            strSrc = templateNode.Attributes.GetNamedItem("src").Value
                        Else
                            strSrc = FileSRC
                        End If
                        If Not templateNode.Attributes.GetNamedItem("width") Is Nothing Then
                            width = mm2px(CSng(templateNode.Attributes.GetNamedItem("width").Value))
                        Else
                            width = 0
                        End If
                        If Not templateNode.Attributes.GetNamedItem("height") Is Nothing Then
                            height = mm2px(CSng(templateNode.Attributes.GetNamedItem("height").Value))
                        Else
                            height = 0
                        End If
                        If Not strSrc.Equals("") Then
                            If IO.File.Exists(strSrc) Then
                                bmp = BitmapFromFile(strSrc)
                            Else
                                bmp = New Bitmap(clsResources.getBitmap("no_image"))
                            End If
                        Else
                            bmp = New Bitmap(clsResources.getBitmap("no_image"))
                        End If
                        If Not templateNode.Attributes.GetNamedItem("align") Is Nothing Then
                            strAlign = templateNode.Attributes.GetNamedItem("align").Value
                        Else
                            strAlign = "middle_center"
                        End If
                        If width = 0 Then
                            width = bmp.Width
                        End If
                        If height = 0 Then
                            height = bmp.Height
                        End If
                        ' Alignment applies only when the box is larger than the bitmap in both
                        ' directions. With a 200 by 100 box and a 100 by 50 bitmap, middle_center
                        ' moves the origin by 50 and 25.
                        If width > bmp.Width And height > bmp.Height Then
                            Select Case strAlign
                                Case "top_left"
                                Case "top_center"
                                    x0 = x0 + (width - bmp.Width) / 2
                                Case "top_right"
                                    x0 = x0 + (width - bmp.Width)
                                Case "middle_left"
                                    y0 = y0 + (height - bmp.Height) / 2
                                Case "middle_center"
                                    x0 = x0 + (width - bmp.Width) / 2
                                    y0 = y0 + (height - bmp.Height) / 2
                                Case "middle_right"
                                    x0 = x0 + (width - bmp.Width)
                                    y0 = y0 + (height - bmp.Height) / 2
                                Case "bottom_left"
                                    y0 = y0 + (height - bmp.Height)
                                Case "bottom_center"
                                    x0 = x0 + (width - bmp.Width) / 2
                                    y0 = y0 + (height - bmp.Height)
                                Case "bottom_right"
                                    x0 = x0 + (width - bmp.Width)
                                    y0 = y0 + (height - bmp.Height)
                                Case Else
                                    x0 = x0 + (width - bmp.Width) / 2
                                    y0 = y0 + (height - bmp.Height) / 2
                            End Select
                        End If
                        area = New Rectangle(x0, y0, width, height)
                        ' A bitmap larger than the box in either direction is stretched into the
                        ' whole box. Otherwise it is drawn at natural size at the aligned origin.
                        If bmp.Width > width Or bmp.Height > height Then
                            gx.DrawImage(bmp, area, New Rectangle(0, 0, bmp.Width, bmp.Height), GraphicsUnit.Pixel)
                        Else
                            gx.DrawImage(bmp, x0, y0)
                        End If
                        bmp.Dispose()
                        lastArea = area
                End Select
                ' One progress step per top-level element; the window may already have been
                ' closed.
                If Not frmProgress Is Nothing Then
                    frmProgress.Invoke(dlgAddProgress)
                End If
                templateNode = templateNode.NextSibling
            Loop Until templateNode Is Nothing
        End If
        gx.Dispose()

    End Sub

    ''' <summary>
    ''' Lays out and draws a table element at x0, y0. The grid has one row per child node and as
    ''' many columns as the first row has children. Each row must supply one child per grid column,
    ''' including positions covered by a span, because covered positions are skipped by index. Cells
    ''' are built in a first pass, then positioned and drawn in a second.
    ''' </summary>
    Private Sub drawTable(ByRef gx As System.Drawing.Graphics, ByVal tabNode As XmlNode, ByVal x0 As Integer, ByVal y0 As Integer)
        Dim backColor As Integer
        Dim border As Integer
        If Not tabNode.Attributes.GetNamedItem("border") Is Nothing Then
            border = mm2px(CSng(tabNode.Attributes.GetNamedItem("border").Value))
        Else
            ' Border and cellspacing default to 1 px; given values are in millimetres.
            border = 1 'default
        End If
        Dim borderColor As Integer
        If Not tabNode.Attributes.GetNamedItem("color") Is Nothing Then
            borderColor = colorFromHex(tabNode.Attributes.GetNamedItem("color").Value)
        Else
            borderColor = &HFF000000 'default
        End If
        If Not tabNode.Attributes.GetNamedItem("bgcolor") Is Nothing Then
            backColor = colorFromHex(tabNode.Attributes.GetNamedItem("bgcolor").Value)
        Else
            backColor = PAPER_COLOR
        End If
        Dim table_width As Integer
        Dim table_height As Integer
        If Not tabNode.Attributes.GetNamedItem("width") Is Nothing Then
            table_width = mm2px(CSng(tabNode.Attributes.GetNamedItem("width").Value))
        End If
        If Not tabNode.Attributes.GetNamedItem("height") Is Nothing Then
            table_height = mm2px(CSng(tabNode.Attributes.GetNamedItem("height").Value))
        End If
        Dim cellspacing As Integer
        If Not tabNode.Attributes.GetNamedItem("cellspacing") Is Nothing Then
            cellspacing = mm2px(CSng(tabNode.Attributes.GetNamedItem("cellspacing").Value))
        Else
            cellspacing = 1 'default
        End If

        ' Loops are expanded before ChildNodes is read, so the rows below already include the
        ' generated nodes instead of the loop elements.
        Dim loops As XmlNodeList = tabNode.SelectNodes("descendant::loop")
        For i As Integer = 0 To loops.Count - 1
            genLoop(loops(i))
        Next
        Dim rowsNode As XmlNodeList = tabNode.ChildNodes
        Dim row_height(rowsNode.Count - 1) As Integer
        Dim col_width(rowsNode(0).ChildNodes.Count - 1) As Integer
        Dim table_cell(row_height.Length - 1, col_width.Length - 1) As Cell

        ' Without a width, every column is 100 px. With one, the width is split evenly and
        ' rounded: 120 mm is 708 px, so three columns get 236 px each.
        If table_width = 0 Then
            table_width = CELL_WIDTH * col_width.Length
            For i As Integer = 0 To col_width.Length - 1
                col_width(i) = CELL_WIDTH
            Next
        Else
            Dim w As Integer = table_width / col_width.Length
            table_width = w * col_width.Length
            For i As Integer = 0 To col_width.Length - 1
                col_width(i) = w
            Next
        End If
        ' Row heights follow the same rule, with 30 px per row.
        If table_height = 0 Then
            table_height = clsPrintTemplate.ROW_HEIGHT * row_height.Length
            For i As Integer = 0 To row_height.Length - 1
                row_height(i) = clsPrintTemplate.ROW_HEIGHT
            Next
        Else
            Dim w As Integer = table_height / row_height.Length
            table_height = w * row_height.Length
            For i As Integer = 0 To row_height.Length - 1
                row_height(i) = w
            Next
        End If

        Dim firstRow As Boolean = True
        Dim firstCol As Boolean = True
        For row As Integer = 0 To rowsNode.Count - 1
            firstRow = True
            Dim colsNode = rowsNode(row).ChildNodes
            For col As Integer = 0 To colsNode.Count - 1
                ' Positions already claimed by a span are left as EMPTY_CELL.
                If (Not table_cell(row, col) Is Nothing) AndAlso table_cell(row, col).Equals(EMPTY_CELL) Then
                Else
                    Dim newCell As New Cell
                    Dim txtNode As XmlNode
                    ' A db_data child is replaced by the named field of the current DB_Source row,
                    ' or dropped when no reader is open.
                    txtNode = colsNode(col).SelectSingleNode("child::db_data")
                    If Not txtNode Is Nothing Then
                        If Not DB_Source Is Nothing Then
                            If Not DB_Source.Item(txtNode.Attributes.GetNamedItem("field").Value) Is Nothing Then
                                colsNode(col).InnerXml = colsNode(col).InnerXml.Replace(txtNode.OuterXml, DB_Source.Item(txtNode.Attributes.GetNamedItem("field").Value))
                            End If
                        Else
                            colsNode(col).RemoveChild(txtNode)
                        End If
                    End If
                    If Not colsNode(col).Attributes.GetNamedItem("rowspan") Is Nothing Then
                        newCell.RowSpan = CInt(colsNode(col).Attributes.GetNamedItem("rowspan").Value)
                    End If
                    If Not colsNode(col).Attributes.GetNamedItem("colspan") Is Nothing Then
                        newCell.ColSpan = CInt(colsNode(col).Attributes.GetNamedItem("colspan").Value)
                    End If
                    If Not colsNode(col).Attributes.GetNamedItem("width") Is Nothing Then
                        newCell.Width = mm2px(CSng(colsNode(col).Attributes.GetNamedItem("width").Value))
                        ' firstCol stays True, so any width attribute sets its column's width
                        ' outright, and a later row's value replaces an earlier one.
                        If col_width(col) < newCell.Width Or firstCol = True Then col_width(col) = newCell.Width
                    Else
                        newCell.Width = col_width(col)
                    End If
                    ' Marks the positions covered by the span. A span reaching past the grid edge
                    ' throws IndexOutOfRangeException.
                    For i As Integer = 1 To newCell.ColSpan - 1
                        table_cell(row, col + i) = EMPTY_CELL
                    Next
                    If Not colsNode(col).Attributes.GetNamedItem("height") Is Nothing Then
                        newCell.Height = mm2px(CSng(colsNode(col).Attributes.GetNamedItem("height").Value))
                    Else
                        newCell.Height = row_height(row)
                    End If
                    For i As Integer = 1 To newCell.RowSpan - 1
                        table_cell(row + i, col) = EMPTY_CELL
                    Next
                    If Not colsNode(col).Attributes.GetNamedItem("border") Is Nothing Then
                        newCell.Border = mm2px(CSng(colsNode(col).Attributes.GetNamedItem("border").Value))
                    Else
                        newCell.Border = border
                    End If
                    If Not colsNode(col).Attributes.GetNamedItem("color") Is Nothing Then
                        newCell.Color = colorFromHex(colsNode(col).Attributes.GetNamedItem("color").Value)
                    Else
                        newCell.Color = borderColor
                    End If
                    If Not colsNode(col).Attributes.GetNamedItem("bgcolor") Is Nothing Then
                        newCell.BGcolor = colorFromHex(colsNode(col).Attributes.GetNamedItem("bgcolor").Value)
                    Else
                        newCell.BGcolor = backColor
                    End If
                    If Not colsNode(col).Attributes.GetNamedItem("align") Is Nothing Then
                        newCell.Align = colsNode(col).Attributes.GetNamedItem("align").Value
                    Else
                        newCell.Align = "middle_left"
                    End If
                    If Not colsNode(col).Attributes.GetNamedItem("padding") Is Nothing Then
                        newCell.Padding = mm2px(CSng(colsNode(col).Attributes.GetNamedItem("padding").Value))
                    Else
                        newCell.Padding = 3 'default
                    End If
                    If Not colsNode(col).Attributes.GetNamedItem("font") Is Nothing Then
                        newCell.CellFont = DirectCast(fonts(colsNode(col).Attributes.GetNamedItem("font").Value), FontPrn)
                    Else
                        newCell.CellFont = DirectCast(fonts("deffont1"), FontPrn)
                    End If
                    newCell.Text = colsNode(col).InnerText
                    If Not colsNode(col).Attributes.GetNamedItem("variable") Is Nothing Then
                        newCell.Text = getVariable(colsNode(col).Attributes.GetNamedItem("variable").Value, newCell.Text)
                    End If
                    ' A question attribute overrides both the node text and any variable value.
                    If Not colsNode(col).Attributes.GetNamedItem("question") Is Nothing Then
                        newCell.Text = colsNode(col).Attributes.GetNamedItem("question").Value
                    End If
                    If Not colsNode(col).Attributes.GetNamedItem("langKey") Is Nothing Then
                        newCell.LangKey = colsNode(col).Attributes.GetNamedItem("langKey").Value
                        If GlobalVariables.arrLang.ContainsKey(newCell.LangKey) Then
                            Dim key As String = newCell.LangKey
                            newCell.Text = newCell.Text.Replace(key, GlobalVariables.arrLang(key))
                        End If
                    Else
                        newCell.LangKey = ""
                    End If
                    Dim txtLen As SizeF = gx.MeasureString(newCell.Text, newCell.CellFont.font_)
                    ' Cells grow to fit their measured text height.
                    If newCell.Height < txtLen.Height Then
                        newCell.Height = txtLen.Height
                    End If
                    ' The first built cell of each row sets the row height; later cells in that
                    ' row can only raise it.
                    If row_height(row) < newCell.Height Or firstRow = True Then row_height(row) = newCell.Height
                    firstRow = False
                    table_cell(row, col) = newCell
                End If
            Next
        Next


        ' Reset so the second pass can sum the final column widths and row heights.
        table_width = 0
        table_height = 0

        Dim tmp_x As Integer = x0 + (cellspacing)
        Dim tmp_y As Integer = y0 + (cellspacing)
        For r As Integer = 0 To row_height.Length - 1
            For c As Integer = 0 To col_width.Length - 1
                If r = 0 Then table_width += col_width(c)
                ' Empty and covered positions still advance the x cursor by their column width
                ' plus spacing.
                If table_cell(r, c) Is Nothing OrElse table_cell(r, c).Equals(EMPTY_CELL) Then
                    tmp_x += col_width(c) + cellspacing
                    'skok
                Else
                    table_cell(r, c).X = tmp_x
                    table_cell(r, c).Y = tmp_y
                    table_cell(r, c).Width = col_width(c)
                    ' A spanning cell absorbs the following columns and the spacing between them.
                    ' Two 100 px columns with 1 px spacing give a width of 201.
                    If table_cell(r, c).ColSpan > 1 Then
                        For i As Integer = 1 To table_cell(r, c).ColSpan - 1
                            table_cell(r, c).Width += col_width(c + i) + cellspacing
                        Next
                    End If
                    table_cell(r, c).Height = row_height(r)
                    If table_cell(r, c).RowSpan > 1 Then
                        For i As Integer = 1 To table_cell(r, c).RowSpan - 1
                            table_cell(r, c).Height += row_height(r + i) + cellspacing
                        Next
                    End If
                    tmp_x += table_cell(r, c).Width + cellspacing
                End If
            Next
            table_height += row_height(r)
            tmp_x = x0 + cellspacing
            tmp_y += row_height(r) + cellspacing
        Next

        ' Adds the outer spacing plus one gap per column or row. Three 100 px columns with 1 px
        ' spacing give 300 + 1 + 3 = 304.
        table_width += (cellspacing + (cellspacing * col_width.Length))
        table_height += (cellspacing + (cellspacing * row_height.Length))

        Dim area As New Rectangle(x0, y0, table_width, table_height)
        ' The table background is filled only when it differs from PAPER_COLOR; the outer border
        ' is always drawn.
        If backColor <> PAPER_COLOR Then
            Using br As New System.Drawing.SolidBrush(Color.FromArgb(backColor))
                gx.FillRectangle(br, area)
            End Using
        End If
        Using pn As New Pen(Color.FromArgb(borderColor), border)
            gx.DrawRectangle(pn, area)
        End Using

        Dim cellArea As Rectangle
        For r As Integer = 0 To row_height.Length - 1
            For c As Integer = 0 To col_width.Length - 1
                If Not table_cell(r, c) Is Nothing Then
                    If table_cell(r, c).Equals(EMPTY_CELL) Then Continue For
                    cellArea = New Rectangle(table_cell(r, c).X, table_cell(r, c).Y, table_cell(r, c).Width, table_cell(r, c).Height)

                    If table_cell(r, c).BGcolor <> PAPER_COLOR Then
                        Using br As New System.Drawing.SolidBrush(Color.FromArgb(table_cell(r, c).BGcolor))
                            gx.FillRectangle(br, cellArea)
                        End Using
                    End If
                    Using pn As New Pen(Color.FromArgb(table_cell(r, c).Color), table_cell(r, c).Border)
                        gx.DrawRectangle(pn, cellArea)
                    End Using
                    ' Cell text gets flags 0 instead of NoClip, so it is clipped to the cell.
                    drawString(gx, cellArea, table_cell(r, c).CellFont, table_cell(r, c).Text, table_cell(r, c).Align, 0, table_cell(r, c).Padding)
                End If
            Next
        Next

        ' A following element with a negative y0 is placed below the whole table.
        lastArea = area

    End Sub

    ''' <summary>
    ''' Draws text inside bounds shrunk by padding on every side, so width and height each lose
    ''' twice the padding. Horizontal alignment comes from the StringFormat. Vertical placement
    ''' moves a rectangle of the measured text height. Unknown alignment names behave as
    ''' middle_left.
    ''' </summary>
    Private Sub drawString(ByRef gx As System.Drawing.Graphics, ByVal bounds As Rectangle, ByVal fnt As FontPrn, ByVal text As String, ByVal strFormat As String, Optional ByVal formatFlags As StringFormatFlags = StringFormatFlags.NoClip, Optional ByVal padding As Integer = 1)
        Dim strFrm As New StringFormat
        Dim cellTxtLen As New SizeF
        Dim txtArea As New Rectangle
        cellTxtLen = gx.MeasureString(text, fnt.font_)
        bounds.Inflate(0 - padding, 0 - padding)
        Select Case strFormat
            Case "top_left"
                strFrm.Alignment = StringAlignment.Near
                txtArea = bounds
            Case "top_center"
                strFrm.Alignment = StringAlignment.Center
                txtArea = bounds
            Case "top_right"
                strFrm.Alignment = StringAlignment.Far
                txtArea = bounds
            Case "middle_left"
                strFrm.Alignment = StringAlignment.Near
                ' Centres vertically: with 40 px available and 20 px of text, the text rectangle
                ' starts 10 px below the top.
                txtArea = New Rectangle(bounds.X, bounds.Y + (bounds.Height - cellTxtLen.Height) / 2, bounds.Width, cellTxtLen.Height)
            Case "middle_center"
                strFrm.Alignment = StringAlignment.Center
                txtArea = New Rectangle(bounds.X, bounds.Y + (bounds.Height - cellTxtLen.Height) / 2, bounds.Width, cellTxtLen.Height)
            Case "middle_right"
                strFrm.Alignment = StringAlignment.Far
                txtArea = New Rectangle(bounds.X, bounds.Y + (bounds.Height - cellTxtLen.Height) / 2, bounds.Width, cellTxtLen.Height)
            Case "bottom_left"
                strFrm.Alignment = StringAlignment.Near
                txtArea = New Rectangle(bounds.X, bounds.Y + (bounds.Height - cellTxtLen.Height), bounds.Width, cellTxtLen.Height)
            Case "bottom_center"
                strFrm.Alignment = StringAlignment.Center
                txtArea = New Rectangle(bounds.X, bounds.Y + (bounds.Height - cellTxtLen.Height), bounds.Width, cellTxtLen.Height)
            Case "bottom_right"
                strFrm.Alignment = StringAlignment.Far
                txtArea = New Rectangle(bounds.X, bounds.Y + (bounds.Height - cellTxtLen.Height), bounds.Width, cellTxtLen.Height)
            Case Else
                strFrm.Alignment = StringAlignment.Near
                txtArea = New Rectangle(bounds.X, bounds.Y + (bounds.Height - cellTxtLen.Height) / 2, bounds.Width, cellTxtLen.Height)
        End Select
        strFrm.FormatFlags = formatFlags
        Using br As New SolidBrush(fnt.color_)
            gx.DrawString(text, fnt.font_, br, txtArea, strFrm)
        End Using
        strFrm.Dispose()
    End Sub

    ''' <summary>
    ''' Replaces a loop element with copies of its first child, one per item, inserted in order
    ''' where the loop stood. The variables attribute selects the data source, and unknown values
    ''' just remove the loop. Placeholders are plain text replacements in each copy's inner XML.
    ''' </summary>
    Private Sub genLoop(ByVal loopNode As XmlNode)
        Dim strVariables As String = loopNode.Attributes.GetNamedItem("variables").Value
        Dim nodeTemplate As XmlNode = loopNode.FirstChild
        Dim parent As XmlNode = loopNode.ParentNode
        Dim next_ As XmlNode = loopNode.NextSibling
        ' The loop is detached before copies are inserted. They go before its former next sibling,
        ' or at the end of the parent when there was none.
        loopNode.ParentNode.RemoveChild(loopNode)
        Select Case strVariables
            Case "lpAvrValues" 'k_zobrazeniu
                ' One copy per defined measure block, in block-number order. Session averages come
                ' from the archive buffers when an archive session is shown, and from the live
                ' ones otherwise.
                For n = 0 To GlobalVariables.pMeasureBlocks_tmp.Length - 1
                    If GlobalVariables.pMeasureBlocks_tmp(n) Is Nothing Then Continue For
                    Dim node_ As XmlNode = nodeTemplate.Clone
                    Dim txt As String
                    Dim varLabel As String
                    txt = node_.InnerXml
                    varLabel = GlobalVariables.arrLang("prnTemplate_001")
                    If n = Constans.BLOCK_NUMBER.Pdif Or n = Constans.BLOCK_NUMBER.Pabs Then varLabel = GlobalVariables.arrLang("prnTemplate_007")
                    txt = txt.Replace("varLabel", varLabel)
                    txt = txt.Replace("varVariableName", getBlockName(n))
                    txt = txt.Replace("varVariableUnit", GlobalVariables.pMeasureBlocks_tmp(n).baseUnit.ToString)
                    If GlobalVariables.bolArchiveSession Then
                        txt = txt.Replace("varVariableValue", GlobalVariables.pBuffers_tmp.getSessionAVR(n))
                    Else
                        txt = txt.Replace("varVariableValue", GlobalVariables.pBuffers.getSessionAVR(n))
                    End If

                    node_.InnerXml = txt
                    If next_ Is Nothing Then
                        parent.AppendChild(node_)
                    Else
                        parent.InsertBefore(node_, next_)
                    End If
                Next
            Case "lpAvrValuesAuto"
                ' Fixed block order for this layout; undefined blocks are skipped.
                Dim dBlocks() As Byte = {0, 98, 2, 5, 58, 6, 61, 10, 64, 57, 85, 7, 67, 8, 70, 9, 73, 11, 76, 16, 17, 15, 14}
                Dim value As Integer
                For Each n As Byte In dBlocks
                    Dim varLabel As String
                    varLabel = GlobalVariables.arrLang("prnTemplate_001")
                    If GlobalVariables.pMeasureBlocks_tmp(n) Is Nothing Then
                        Continue For
                    Else
                        Dim blockUnit As Unit = GlobalVariables.pMeasureBlocks_tmp(n).baseUnit
                        ' Pressure and temperature blocks get their own label and are converted to
                        ' the unit chosen in settings. Other blocks keep their base unit.
                        If n = Constans.BLOCK_NUMBER.Pdif Then
                            varLabel = GlobalVariables.arrLang("prnTemplate_007")
                            blockUnit = getUnit(GlobalVariables.UnitPressDiff, blockUnit)
                        ElseIf n = Constans.BLOCK_NUMBER.Pabs Then
                            varLabel = GlobalVariables.arrLang("prnTemplate_007")
                            blockUnit = getUnit(GlobalVariables.UnitPressAtm, blockUnit)
                        ElseIf n = Constans.BLOCK_NUMBER.Tgas Or n = Constans.BLOCK_NUMBER.Tamb Then
                            varLabel = GlobalVariables.arrLang("prnTemplate_008")
                            blockUnit = getUnit(GlobalVariables.UnitTemp, blockUnit)
                        End If

                        Dim node_ As XmlNode = nodeTemplate.Clone
                        Dim txt As String
                        txt = node_.InnerXml
                        txt = txt.Replace("varLabel", varLabel)
                        txt = txt.Replace("varVariableName", getBlockName(n))
                        txt = txt.Replace("varVariableUnit", blockUnit.ToString)
                        If GlobalVariables.bolArchiveSession Then
                            value = GlobalVariables.pBuffers_tmp.getLastAvrValue(n)
                            ' -32768 is printed as "---" instead of being converted.
                            If value = -32768 Then
                                txt = txt.Replace("varVariableValue", "---")
                            Else
                                txt = txt.Replace("varVariableValue", ChangeUnit(value, GlobalVariables.pMeasureBlocks_tmp(n).baseUnit, blockUnit))
                            End If
                            txt = txt.Replace("varVariableSesionValue", ChangeUnit(GlobalVariables.pBuffers_tmp.getSessionAVR(n), GlobalVariables.pMeasureBlocks_tmp(n).baseUnit, blockUnit))
                        Else
                            value = GlobalVariables.pBuffers.getLastAvrValue(n)
                            If value = -32768 Then
                                txt = txt.Replace("varVariableValue", "---")
                            Else
                                txt = txt.Replace("varVariableValue", ChangeUnit(value, GlobalVariables.pMeasureBlocks_tmp(n).baseUnit, blockUnit))
                            End If
                            txt = txt.Replace("varVariableSesionValue", ChangeUnit(GlobalVariables.pBuffers.getSessionAVR(n), GlobalVariables.pMeasureBlocks_tmp(n).baseUnit, blockUnit))
                        End If
                        node_.InnerXml = txt
                        If next_ Is Nothing Then
                            parent.AppendChild(node_)
                        Else
                            parent.InsertBefore(node_, next_)
                        End If
                    End If
                Next

            ' Archive sessions only: one copy per defined block among numbers 0 to 23, with
            ' varName replaced by the block name.
            Case "lpRealVarNames"
                If GlobalVariables.bolArchiveSession Then
                    For n = 0 To 23
                        If GlobalVariables.pMeasureBlocks_tmp(n) Is Nothing Then Continue For
                        Dim node_ As XmlNode = nodeTemplate.Clone
                        Dim txt As String
                        txt = node_.InnerXml
                        txt = txt.Replace("varName", getBlockName(n))
                        node_.InnerXml = txt
                        If next_ Is Nothing Then
                            parent.AppendChild(node_)
                        Else
                            parent.InsertBefore(node_, next_)
                        End If
                    Next
                End If
            ' Archive sessions only: one table row per Result record of the session. Each row is a
            ' copy of the template row with its first cell removed, followed by one copy of that
            ' first cell per defined block. Block 0, when defined, is preceded by a time cell from
            ' column 1 formatted HH:mm:ss.
            Case "lpRealVarValues"
                If GlobalVariables.bolArchiveSession Then
                    Dim drTmp As SqlServerCe.SqlCeDataReader = Nothing
                    drTmp = clsDataBase.mGetDataRecord(clsDataBase.TableName.Result, "*", "R_SESSION_1=" & clsGraph.intSessionID.ToString, "")
                    If Not drTmp Is Nothing Then
                        Try
                            Do While drTmp.Read
                                Dim row_ As XmlNode
                                Dim node_ As XmlNode

                                row_ = nodeTemplate.Clone
                                row_.RemoveChild(row_.FirstChild)
                                For n = 0 To 23
                                    If GlobalVariables.pMeasureBlocks_tmp(n) Is Nothing Then Continue For
                                    If n = 0 Then
                                        node_ = nodeTemplate.FirstChild.Clone
                                        node_.InnerXml = drTmp.GetDateTime(1).ToString("HH:mm:ss")
                                        row_.AppendChild(node_)
                                    End If
                                    node_ = nodeTemplate.FirstChild.Clone
                                    Dim value As Integer
                                    value = drTmp.Item("R_" & GlobalVariables.pMeasureBlocks_tmp(n).name & "_VALUE")
                                    If value = -32768 Then
                                        node_.InnerXml = "---"
                                    Else
                                        Dim sngValue As Single
                                        ' Stored integers are scaled by the unit's decimal places:
                                        ' 1234 with DP 2 becomes 12.34, then it is formatted and
                                        ' followed by the unit name.
                                        sngValue = value / 10 ^ (GlobalVariables.pMeasureBlocks_tmp(n).baseUnit.DP)
                                        node_.InnerXml = sngValue.ToString(GlobalVariables.pMeasureBlocks_tmp(n).baseUnit.Format) & GlobalVariables.pMeasureBlocks_tmp(n).baseUnit.Name
                                    End If
                                    row_.AppendChild(node_)
                                Next
                                If next_ Is Nothing Then
                                    parent.AppendChild(row_)
                                Else
                                    parent.InsertBefore(row_, next_)
                                End If
                            Loop
                        Catch exep As OutOfMemoryException
                        Finally
                            If Not drTmp Is Nothing Then
                                drTmp.Dispose()
                            End If
                        End Try
                    End If
                End If
            ' Repeats the template for the reader's current row and each further row. The first
            ' db_data descendant of each copy is replaced with that row's field, and the loop runs
            ' until Read returns False.
            Case "dbsource"

                If DB_Source Is Nothing Then
                Else
                    Dim txt As String
                    Dim txtNode As XmlNode
                    Dim node_ As XmlNode
                    Do
                        node_ = nodeTemplate.Clone
                        txt = node_.InnerXml
                        txtNode = node_.SelectSingleNode("descendant::db_data")

                        If Not txtNode Is Nothing Then
                            If Not DB_Source Is Nothing Then
                                If Not DB_Source.Item(txtNode.Attributes.GetNamedItem("field").Value) Is Nothing Then
                                    txt = txt.Replace(txtNode.OuterXml, DB_Source.Item(txtNode.Attributes.GetNamedItem("field").Value))
                                End If
                            Else
                                node_.RemoveChild(txtNode)
                            End If
                        End If
                        node_.InnerXml = txt
                        If next_ Is Nothing Then
                            parent.AppendChild(node_)
                        Else
                            parent.InsertBefore(node_, next_)
                        End If
                    Loop While DB_Source.Read
                End If
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Resolves a variable name to text and substitutes it into nodeText; with empty node text the
    ''' value itself is returned. Names starting with varValueAVR_ or varValue_ carry a block name
    ''' after the prefix, resolved with getBlockNo, where 255 yields "---". An unknown name gives an
    ''' empty value, which erases the name from the text.
    ''' </summary>
    Private Function getVariable(ByVal variable As String, ByVal nodeText As String) As String
        Dim ret As String = ""
        Dim num As Integer
        Dim var As String = variable
        If variable.StartsWith("varValueAVR_") Then
            ' 12 and 9 are the lengths of the prefixes "varValueAVR_" and "varValue_", so only the
            ' text after the underscore reaches getBlockNo.
            num = getBlockNo(variable.Remove(0, 12))
            var = "varValueAVR"
        ElseIf variable.StartsWith("varValue_") Then
            num = getBlockNo(variable.Remove(0, 9))
            var = "varValue"
        End If
        Select Case var
            Case "varOperator"
                Dim col As Collection
                col = clsDataBase.mGetRecord(clsDataBase.TableName.Person, "*", "P_ID=" & GlobalVariables.ActiveUserID.ToString, "")
                If Not col Is Nothing Then
                    ret = col.Item("P_FIRST_NAME") & " " & col.Item("P_LAST_NAME")
                End If
            Case "varSignature"
                Dim col As Collection
                col = clsDataBase.mGetRecord(clsDataBase.TableName.Person, "*", "P_ID=" & GlobalVariables.ActiveUserID.ToString, "")
                If Not col Is Nothing Then
                    ' Produces a heading line, then the name, then a dotted line with two dots per
                    ' character of the name: a 7-character name gives 14 dots.
                    ret = GlobalVariables.arrLang("prnTemplate_024")
                    Dim name As String = col.Item("P_FIRST_NAME") & " " & col.Item("P_LAST_NAME")
                    Dim signature As String = ""
                    For i As Integer = 0 To (name.Length - 1)
                        signature &= ".."
                    Next
                    ret &= vbNewLine & name & vbNewLine & signature
                End If
            Case "varOwnerCompany"
                Dim col As Collection
                ' The owner company is the C_TYPE=1 record, followed by its address lines. Each
                ' optional part is added only when non-empty, and the fax is joined to the phone
                ' line after "; ".
                col = clsDataBase.mGetRecord(clsDataBase.TableName.Company, "*", "C_TYPE=1", "")
                If Not col Is Nothing Then
                    ret = col("C_NAME")
                    col = clsDataBase.mGetRecord(clsDataBase.TableName.Address, "*", "A_ID=" & col("C_ADDRESS"), "")
                    ret &= vbNewLine & col("A_STREET")
                    If col("A_POSTCODE") <> "" Then ret &= vbNewLine & col("A_POSTCODE") & ", " & col("A_CITY")
                    If col("A_PHONE") <> "" Then ret &= vbNewLine & col("A_PHONE")
                    If col("A_FAX") <> "" Then ret &= "; " & col("A_FAX")
                    If col("A_EMAIL") <> "" Then ret &= vbNewLine & col("A_EMAIL")
                End If
            Case "varValueAVR"
                If num = 255 OrElse GlobalVariables.pMeasureBlocks_tmp(num) Is Nothing Then
                    ret = "---"
                Else
                    If GlobalVariables.bolArchiveSession Then
                        ret = GlobalVariables.pBuffers_tmp.getSessionAVR(num) & GlobalVariables.pMeasureBlocks_tmp(num).baseUnit.ToString
                    Else
                        ret = GlobalVariables.pBuffers.getSessionAVR(num) & GlobalVariables.pMeasureBlocks_tmp(num).baseUnit.ToString
                    End If
                End If
            Case "varValue"
                If num = 255 OrElse GlobalVariables.pMeasureBlocks_tmp(num) Is Nothing Then
                    ret = "---"
                Else
                    If GlobalVariables.bolArchiveSession Then
                        ret = GlobalVariables.pBuffers_tmp.getLastAvrValue(num) & GlobalVariables.pMeasureBlocks_tmp(num).baseUnit.ToString
                    Else
                        ret = GlobalVariables.pBuffers.getLastAvrValue(num) & GlobalVariables.pMeasureBlocks_tmp(num).baseUnit.ToString
                    End If
                End If
            Case "varSesionStart"
                If GlobalVariables.bolArchiveSession Then
                    ret = clsGraph.sessionStart.ToString(GlobalVariables.strLongTimeFormat)
                Else
                    If GlobalVariables.session_1ID > 0 Then
                        ret = GlobalVariables.Session1Start.ToString(GlobalVariables.strLongTimeFormat)
                    Else
                        ret = Date.Now.ToString(GlobalVariables.strLongTimeFormat)
                    End If
                End If
            Case "varSesionEnd"
                If GlobalVariables.bolArchiveSession Then
                    ret = clsGraph.sessionStart.Add(clsGraph.sessionDuration).ToString(GlobalVariables.strLongTimeFormat)
                Else
                    If GlobalVariables.session_1ID > 0 Then
                        ret = GlobalVariables.Session1Start.Add(GlobalVariables.Session1Duration).ToString(GlobalVariables.strLongTimeFormat)
                    Else
                        ret = Date.Now.ToString(GlobalVariables.strLongTimeFormat)
                    End If
                End If
            Case "varSesionDuration"
                Dim dat As Date
                ' Adding the duration to a default Date, which is midnight, lets the time format
                ' show it like a clock time.
                If GlobalVariables.bolArchiveSession Then
                    ret = dat.Add(clsGraph.sessionDuration).ToString(GlobalVariables.strLongTimeFormat)
                Else
                    If GlobalVariables.session_1ID > 0 Then
                        ret = dat.Add(GlobalVariables.Session1Duration).ToString(GlobalVariables.strLongTimeFormat)
                    Else
                        ret = "---"
                    End If
                End If
            Case "varCompany"
                ret = clsDataBase.mGetField(clsDataBase.TableName.Company, "C_NAME", "C_ID=" & GlobalVariables.ActiveCompanyID.ToString, "")
            Case "varObject"
                ret = clsDataBase.mGetField(clsDataBase.TableName.Object_tab, "O_NAME", "O_ID=" & GlobalVariables.ActiveObjectID.ToString, "")
            Case "varFileName"
                ' Takes the text after the last backslash. With no backslash, index is -1 and the
                ' whole path is returned.
                Dim index As Integer = FileSRC.LastIndexOf("\")
                ret = FileSRC.Substring(index + 1)
            Case "varTimestamp"
                ret = Date.Now.ToString("dd.MM.yyyy HH:mm:ss")
        End Select


        If nodeText.Equals("") Then Return ret
        Return nodeText.Replace(variable, ret)
    End Function

    ''' <summary>
    ''' Duplicates the current page: its XML is cloned and inserted after it, the Page entry is
    ''' copied to the next index, and MaxPage is raised.
    ''' </summary>
    Private Sub addPage()
        Dim pageNode_ As XmlNode = nlPages(PageNo - 1).Clone
        xmlDoc.InsertAfter(pageNode_, nlPages(PageNo - 1))
        pages.Insert(PageNo, pages(PageNo - 1))
        MaxPage += 1
    End Sub

    ''' <summary>
    ''' Converts millimetres to pixels at dpi (150 by default), rounding down: 210 mm gives
    ''' floor(1240.16) = 1240.
    ''' </summary>
    Public Shared Function mm2px(ByVal value As Single, Optional ByVal dpi As Integer = 150) As Integer
        Return Math.Floor((dpi / 25.4) * value)
    End Function
    ''' <summary>
    ''' Parses a hex RGB string and adds full alpha, so "FF0000" gives opaque red. "transparent"
    ''' returns PAPER_COLOR, so it suppresses fills the same way an unset color does. Any other
    ''' non-hex text throws FormatException.
    ''' </summary>
    Public Shared Function colorFromHex(ByVal hex As String) As Integer
        If hex.Equals("transparent") Then Return PAPER_COLOR
        Return &HFF000000 + Integer.Parse(hex, Globalization.NumberStyles.AllowHexSpecifier)
    End Function
    ''' <summary>
    ''' Shared flag that getInfo sets and shValidationEventHandler clears. All getInfo calls share
    ''' it.
    ''' </summary>
    Private Shared bolValidated As Boolean

    ''' <summary>
    ''' Reads a template's header without loading it for rendering. It validates against SCHEMA and
    ''' returns Nothing if any schema error occurred. Otherwise name, lang and type come from the
    ''' document's last child, and the info text from that element's last child.
    ''' </summary>
    Public Shared Function getInfo(ByVal TemplateFile As String) As clsTemplateInfo
        Dim xmlTemplate As XmlDocument = New XmlDocument
        bolValidated = True
        xmlTemplate = New XmlDocument()
        xmlTemplate.Schemas.Add(Nothing, clsPrintTemplate.SCHEMA)
        xmlTemplate.Load(TemplateFile)
        Dim schemaInfo_ As Schema.IXmlSchemaInfo
        schemaInfo_ = xmlTemplate.SchemaInfo
        Dim eh As System.Xml.Schema.ValidationEventHandler = AddressOf shValidationEventHandler
        xmlTemplate.Validate(eh)
        If Not bolValidated Then Return Nothing
        Dim root As XmlNode
        Dim fileInfo_ As clsTemplateInfo
        root = xmlTemplate.LastChild
        fileInfo_ = New clsTemplateInfo
        fileInfo_.Name = root.Attributes.GetNamedItem("name").Value
        fileInfo_.Lang = root.Attributes.GetNamedItem("lang").Value
        fileInfo_.Info = root.LastChild.InnerText
        fileInfo_.Type = CByte(root.Attributes.GetNamedItem("type").Value)
        ' The object is rebuilt through the constructor with the same values, so the result does
        ' not depend on the property assignments above.
        fileInfo_ = New clsTemplateInfo(root.Attributes.GetNamedItem("lang").Value, root.Attributes.GetNamedItem("name").Value, root.LastChild.InnerText, CByte(root.Attributes.GetNamedItem("type").Value))
        Return fileInfo_
    End Function
    ''' <summary>
    ''' Only errors invalidate the template; warnings are ignored.
    ''' </summary>
    Private Shared Sub shValidationEventHandler(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)
        If e.Severity = System.Xml.Schema.XmlSeverityType.Error Then
            bolValidated = False
        End If
    End Sub

#End Region

End Class
