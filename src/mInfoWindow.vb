' Shows a help page for a given screen in a browser control, picking the page from a language
' subfolder and falling back to a nohelp page when the file is absent. The constructor settles the
' folder and start file before the form is built. Every navigation raises setTitle, which rereads
' the loaded file from disk, shows its title in the status bar and stores the page named in a NEXT
' comment. ForwardClick then opens that stored page, and setTitle resets the back and forward
' buttons after each load.
Imports System.IO
Imports System.Text.RegularExpressions

Public Class mInfoWindow

#Region " Declarations "

    Private strFileToOpen As String
    ''' <summary>
    ''' The constructor appends the language subfolder, so every later path built from this already
    ''' includes it.
    ''' </summary>
    Private strPath As String = Constans.strData_Help_Path
    ''' <summary>
    ''' Empty means no next page; File.Exists on an empty string is false, so Forward then shows
    ''' nohelp.
    ''' </summary>
    Private strNextSite As String = ""

#End Region

#Region " Constructors "

    Public Sub New(ByVal screenName As String)

        '------------------------------------------------------------------------------------
        'Compression of the filepath
        '------------------------------------------------------------------------------------
        Select Case clsLang.strLangActive
            Case "pl"
                strPath = strPath & "PL\"
            Case "de"
                strPath = strPath & "DE\"
            Case "gb"
                strPath = strPath & "GB\"
            ' Any language other than pl or de uses the GB folder, so "fr" gives the base path
            ' plus "GB\".
            Case Else
                strPath = strPath & "GB\"
        End Select

        '------------------------------------------------------------------------------------
        'Navigate WebBrowser of the current HTML-Address
        '------------------------------------------------------------------------------------
        If File.Exists(strPath & screenName & ".html") Then
            ' For screenName "main" with English active this is the base path plus "GB\main.html".
            strFileToOpen = strPath & screenName & ".html"
        Else
            strFileToOpen = strPath & "nohelp.html"
        End If


        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        StatusBar.Text = arrLang.Item("frmHelp_001")
    End Sub
#End Region

#Region " Events .. "

    Private Sub SnapShotClick(ByVal sender As Object, ByVal e As EventArgs)
        SnapShot("device", Nothing)
    End Sub

    Private Sub BtnExitClick(ByVal sender As Object, ByVal e As EventArgs)
        StatusBar.Text = ""
        Me.Close()
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        StatusBar.Text = ""
        MyBase.OnClosing(e)
    End Sub


    Private Sub ForwardClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnForward.Click
        'Manually navigate WebBrowser of the current HTML-Address
        Try
            ' Errors are swallowed, and Back is still enabled below because a forward navigation
            ' adds history.
            If Not File.Exists(strNextSite) Then
                WebBrowser.Url = FileUri(strPath & "nohelp.html")
            Else
                WebBrowser.Url = FileUri(strNextSite)
            End If
        Catch exp As Exception
        End Try
        btnBack.Disabled = False
    End Sub

    Private Sub IndexClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnIndex.Click
        Try
            If Not File.Exists(strPath & "index.html") Then
                WebBrowser.Url = FileUri(strPath & "nohelp.html")
            Else
                WebBrowser.Url = FileUri(strPath & "index.html")
            End If
        Catch exp As Exception
        End Try
    End Sub

    Private Sub BackClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        ' With no history the button is disabled instead of navigating.
        If WebBrowser.CanGoBack = False Then
            btnBack.Disabled = True
        Else
            WebBrowser.GoBack()
        End If
    End Sub

    'Shows the text of the page's <title> tag in the status bar
    'and takes the next page from a <!--NEXT:file--> comment
    Private Sub setTitle(ByVal sender As Object, ByVal e As WebBrowserNavigatedEventArgs) Handles WebBrowser.Navigated

        Dim strTitle As String = ""
        Dim sr As StreamReader = Nothing

        Try
            Dim strHTMLPage As String

            ' The URL's LocalPath gives the disk path of the page just loaded.
            Dim strFile As String = WebBrowser.Url.LocalPath.Replace("/", "\")
            sr = New StreamReader(strFile, True)

            strHTMLPage = sr.ReadToEnd
            ' Without Singleline the title must sit on one line; Remove(0, 7) strips "<title>" and
            ' the last 8 characters strip "</title>", so "<title>Setup</title>" gives "Setup".
            Dim myMatch As Match = Regex.Match(strHTMLPage, "<title>.*</title>")
            If myMatch.Success Then
                strTitle = myMatch.ToString
                strTitle = strTitle.Remove(0, 7)
                strTitle = strTitle.Remove(strTitle.Length - 8, 8)
            End If

            myMatch = Regex.Match(strHTMLPage, "<!--NEXT:.*-->")
            If myMatch.Success Then
                strNextSite = myMatch.ToString
                ' Nine characters drop "<!--NEXT:" and three drop "-->", so "<!--NEXT:p2.html-->"
                ' becomes strPath plus "p2.html".
                strNextSite = strNextSite.Remove(0, 9)
                strNextSite = strPath & strNextSite.Remove(strNextSite.Length - 3, 3)
            Else
                strNextSite = ""
            End If

            StatusBar.Text = strTitle

            If File.Exists(strNextSite) = False Then
                btnForward.Disabled = True
            Else
                btnForward.Disabled = False
            End If

            If WebBrowser.CanGoBack = False Then
                btnBack.Disabled = True
            Else
                btnBack.Disabled = False
            End If

        Catch exp As System.IO.IOException
            ' An unreadable page loads nohelp, which raises this handler again.
            WebBrowser.Url = FileUri(strPath & "nohelp.html")
        Catch exp As Exception
        Finally
            ' Closes the reader on every path, including failures.
            If sr IsNot Nothing Then
                sr.Close()
            End If
        End Try
    End Sub

#End Region

End Class
