''' <summary>
''' Analog input channel: blocks 99..106 hold the raw µV, 107..114 the value scaled by Tilt and
''' Shift (AI_TILT_n, AI_SHIFT_n).
''' </summary>
Public Class AnaInBlock
    Inherits measurementBlock

    Public Tilt As Single = 1
    Public Shift As Single

    ''' <param name="unitName">U_NAME of the value's unit.</param>
    ''' <param name="dp">Decimal places of the value.</param>
    ''' <param name="type">AI_TYPE of the input.</param>
    Public Sub New(ByVal blockNo As Integer, ByVal channel As Integer, ByVal unitName As String, _
                   ByVal dp As Integer, ByVal type As Integer)
        MyBase.New(blockNo, channel, modMain.UNITS.FREE_UNIT, dp, type)
        Me.baseUnit = modMain.getUnit(unitName)
        Me.baseUnit.DP = dp
        Me.displayUnit = Me.baseUnit
    End Sub

    Public Function getValue(ByVal raw As Integer) As Integer
        Return CInt(raw * Tilt + Shift)
    End Function
End Class
