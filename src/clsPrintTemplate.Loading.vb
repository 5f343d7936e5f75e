Imports System.Xml

Partial Public Class clsPrintTemplate

    ''' <summary>
    ''' Reads the template FileName on its own thread (Load starts it) while the progress window
    ''' counts the elements of page 1: it is validated against prnTemplate.xsd, its fonts are
    ''' loaded and page 1 is drawn; then the owner's dlgShowTmpl runs on the window's thread.
    ''' A template is
    ''' &lt;template name lang type&gt;&lt;fonts&gt;&lt;font id size bold italic underline color&gt;face&lt;/font&gt;...&lt;/fonts&gt;
    ''' &lt;pages&gt;&lt;page orientation format&gt;elements of genPage&lt;/page&gt;...&lt;/pages&gt;&lt;info&gt;text&lt;/info&gt;&lt;/template&gt;
    ''' (getInfo reads the root's attributes and its last child).
    ''' </summary>
    Private Sub Load_th()
        dlgAddProgress = AddressOf addProgress
        dlgProgressMax = AddressOf setMax
        dlgHideMethod = AddressOf frmProgress.Hide
        Loaded = False
        Try
            xmlDoc = New XmlDocument
            xmlDoc.Schemas.Add(Nothing, SCHEMA)
            xmlDoc.Load(FileName)
            Validated = True
            xmlDoc.Validate(AddressOf ValidationEventHandler)
            If Validated Then
                nodeRoot = xmlDoc.DocumentElement
                strLang = nodeRoot.Attributes.GetNamedItem("lang").Value
                Info = nodeRoot.LastChild.InnerText
                fonts = New Hashtable
                For Each fontNode As XmlNode In nodeRoot.SelectNodes("fonts/font")
                    loadFont(fontNode)
                Next
                nlPages = nodeRoot.SelectNodes("pages/page")
                MaxPage = nlPages.Count
                frmProgress.Invoke(dlgProgressMax, nlPages(0).SelectNodes(".//*").Count - nlPages(0).SelectNodes(".//db_source").Count)
                nodeTmp = nlPages(0)
                loadPages()
                Loaded = True
            End If
        Catch ex As Exception
            Debug.WriteLine("clsPrintTemplate.Load_th ex: " & ex.Message)
            ErrorMessage = GlobalVariables.arrLang("prnTemplate_020") & " [E003]"
        End Try
        frmProgress.Invoke(dlgHideMethod)
        frmProgress.Invoke(dlgShowTmpl)
    End Sub

End Class
