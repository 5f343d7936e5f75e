''' <summary>
''' Holds a template's language, item name, details and file type as public fields; the
''' parameterless constructor starts the three strings empty, while the other constructor sets all
''' four at once.
''' </summary>
Public Class clsTemplateInfo
    Public Lang As String
    Public Name As String
    Public Info As String

    Public Type As Constans.FileType

    Public Sub New()
        Lang = ""
        Name = ""
        Info = ""
    End Sub

    '''<param name="lang_">言語名</param>
    '''<param name="name_">項目名</param>
    '''<param name="info_">詳細</param>
    Public Sub New(ByVal lang_ As String, ByVal name_ As String, ByVal info_ As String, ByVal type_ As Constans.FileType)
        Lang = lang_
        Name = name_
        Info = info_
        Type = type_
    End Sub

End Class
