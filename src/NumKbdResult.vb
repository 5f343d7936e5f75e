''' <summary>
''' Holds a number string, its unit and a canceled flag.
''' </summary>
Public Structure NumKbdResult
    Public number As String
    Public unit As String
    Public canceled As Boolean

    Public Overrides Function ToString() As String
        ' Joins them with no separator, so "12" and "cm" give "12cm".
        Return Me.number + Me.unit
    End Function
End Structure
