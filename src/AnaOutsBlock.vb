''' <summary>
''' Analog output channel (blocks 40..55): follows block SourceIndex, scaled from RangeMin..RangeMax
''' of the source's raw values to OutputMinSignal..+OutputSignalRange (µA or mV).
''' </summary>
Public Class AnaOutsBlock
    Inherits measurementBlock

    Public SourceIndex As Integer
    Public Source As String
    Public RangeMin As Integer
    Public RangeMax As Integer
    Public Range As Integer
    Public RangeType As Integer
    Public OutputMinSignal As Integer
    Public OutputSignalRange As Integer
    Public LastValue As Integer
    Public WhenError As Constans.ANAOUTS_BEHAVIOUR
    Public WhenVentilation As Constans.ANAOUTS_BEHAVIOUR

    ''' <param name="channel">Output 0..15; it is also the block's address.</param>
    Public Sub New(ByVal blockNo As Integer, ByVal channel As Integer, ByVal sourceIndex As Integer, _
                   ByVal minRange As Integer, ByVal maxRange As Integer, ByVal rangeType As Integer)
        MyBase.New(blockNo, channel, modMain.UNITS.FREE_UNIT, 0, Constans.SENSOR_CODE.NONE)
        Me.SourceIndex = sourceIndex
        Me.Source = modMain.getBlockName(sourceIndex)
        Me.RangeMin = minRange
        Me.RangeMax = maxRange
        Me.Range = maxRange - minRange
        Me.RangeType = rangeType
    End Sub

    ''' <summary>
    ''' Channels 0..7 are current outputs, 8..15 voltage outputs.
    ''' </summary>
    Public ReadOnly Property IsCurrentOutput() As Boolean
        Get
            Return address < 8
        End Get
    End Property
End Class
