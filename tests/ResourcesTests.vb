Imports System.Drawing
Imports System.IO
Imports System.Text
Imports mPhoton_S
Imports Xunit

''' <summary>
''' The embedded resources as the start uses them: clsResources.Init writes them to the device disk
''' and opens the default skin; clsLang.Language_LoadActive fills arrLang from the language files.
''' </summary>
Public Class ResourcesTests

    ''' <summary>A fresh disk with what the start provides: the language folder.</summary>
    Private Shared Sub NewDiskWithResources()
        TestDevice.NewDisk()
        Directory.CreateDirectory(Constans.strData_Language_Path)
        clsResources.Init()
    End Sub

    <Fact>
    Public Sub Init_WritesTheResourcesAndLoadsTheDefaultSkin()
        NewDiskWithResources()

        Assert.True(clsResources.obKeys.Contains("bg_naviBar_1_4"))
        ' mDecisionWindow draws this background at 0,0 over its 519x296 window.
        Dim bmp As Bitmap = clsResources.getBitmap("frm_Dialog_message_box")
        Assert.Equal(New Size(519, 296), bmp.Size)
        ' The English file names its language within its first 100 characters.
        Assert.Equal("English", clsLang.Language_GetFullName("gb"))
    End Sub

    <Fact>
    Public Sub LoadActive_LaterLineWinsAndMissingKeysComeFromTheDefaultFile()
        NewDiskWithResources()
        GlobalVariables.arrLang = New Hashtable
        File.WriteAllText(Constans.strData_Language_Path & "slang_gb.lng",
                          "txtLanguage||English" & vbCrLf & "txtYes||Yes" & vbCrLf & "txtYes||Sure |'| note" & vbCrLf,
                          New UTF8Encoding(False))

        clsLang.Language_LoadActive()

        Assert.Equal("Sure", GlobalVariables.arrLang("txtYes"))
        Assert.Equal("No", GlobalVariables.arrLang("txtNo"))
        Assert.Null(GlobalVariables.arrLang("noSuchKey"))
    End Sub

End Class
