''' <summary>
''' A row of the Unit table: a value in this unit is a value in BaseUnit × Tilt + Shift. Raw
''' readings carry DP decimal places (raw = value × 10^DP); Integer.MinValue means no DP is set.
''' A Structure, so copying a unit and changing DP leaves the original as it was.
''' </summary>
Public Structure Unit
    Public Name As String
    Public BaseUnit As String
    Public Tilt As Single
    Public Shift As Single
    Public DP As Integer
    Public PhotonCode As Integer

    ''' <summary>
    ''' Number format for DP decimals, e.g. "######0.0" for DP 1; empty when no DP is set.
    ''' </summary>
    Public ReadOnly Property Format() As String
        Get
            If DP = Integer.MinValue Then Return ""
            If DP <= 0 Then Return "######0"
            Return "######0." & New String("0"c, DP)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Structure
