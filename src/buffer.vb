''' <summary>
''' Keeps two integer histories, raw and averaged, each filled from the front; once full, each is
''' shifted left by one so the oldest entry drops out and the newest goes at the end. ValuesCount
''' and ValuesCount_avr count the leading slots that hold data, and the Last_ properties read the
''' slot just before that count. With onlyAvrBuf True the raw array stays Nothing, AddToValues does
''' nothing and Last_Value reads the averaged history.
''' </summary>
Public Class Buffer
    ''' <summary>
    ''' Значения
    ''' </summary>
    Public Values As Int32()
    ''' <summary>
    ''' Значения усреднённые
    ''' </summary>
    Public Values_avr As Int32()
    ''' <summary>
    ''' Время усреднения
    ''' </summary>
    Public AvrTime As Int32 = 2
    Public Capacity As Int32
    Public FloatingAVR As Boolean
    ''' <summary>
    ''' Количество значений
    ''' </summary>
    Public ValuesCount As Int32
    ''' <summary>
    ''' Количество значений усреднённых
    ''' </summary>
    Public ValuesCount_avr As Int32

    ''' <summary>
    ''' Бк
    ''' </summary>
    Public last_Bk As Int32
    ''' <summary>
    ''' Последнее усреднённое значение
    ''' </summary>
    Public last_Avr As Single
    ''' <summary>
    ''' Порядковый номер обнуления
    ''' </summary>
    Public last_zeroing As Int32

    ''' <summary>
    ''' Последнее усреднённое значение в буфере
    ''' </summary>
    Public ReadOnly Property Last_AvrValue() As Int32
        Get
            If ValuesCount_avr > 0 Then
                Return Values_avr(ValuesCount_avr - 1)
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Последнее изменение буфера
    ''' </summary>
    Public ReadOnly Property Last_Value() As Int32
        Get
            If Values Is Nothing = False Then
                If ValuesCount > 0 Then
                    Return Values(ValuesCount - 1)
                Else
                    ' Nothing converts to 0 for Int32, so an empty buffer reads as 0, the same as
                    ' a stored 0.
                    Return Nothing
                End If
            Else
                If ValuesCount_avr > 0 Then
                    Return Values_avr(ValuesCount_avr - 1)
                Else
                    Return Nothing
                End If
            End If
        End Get
    End Property

    Sub New(ByVal capacity_ As Int32, Optional ByVal onlyAvrBuf As Boolean = False)
        Me.Capacity = capacity_
        ' The raw array gets capacity_ + 90 slots (upper bound capacity_ + 89); the averaged one
        ' gets exactly capacity_.
        If onlyAvrBuf = False Then ReDim Me.Values(capacity_ + 89)

        ReDim Me.Values_avr(capacity_ - 1)
    End Sub

    Public Sub AddToValues(ByVal value As Int32)
        If Me.Values Is Nothing Then Exit Sub
        ' Example with length 3 holding 1,2,3: the shift gives 2,3,0, the count drops to 2 and the
        ' new value lands in slot 2.
        If Me.ValuesCount = Me.Values.Length Then
            Me.ShiftBuffer(Me.Values)
            Me.ValuesCount -= 1
        End If
        Me.Values(Me.ValuesCount) = value
        Me.ValuesCount += 1
    End Sub

    Public Sub AddToValuesAvr(ByVal value As Int32)
        If Me.Values_avr Is Nothing Then Exit Sub
        If Me.ValuesCount_avr = Me.Values_avr.Length Then
            Me.ShiftBuffer(Me.Values_avr)
            Me.ValuesCount_avr -= 1
        End If
        Me.Values_avr(Me.ValuesCount_avr) = value
        Me.ValuesCount_avr += 1
    End Sub

    Public Sub Dispose()
        ' Clears contents and counts but keeps both arrays allocated, so the buffer can be filled
        ' again.
        If Me.Values Is Nothing = False Then Array.Clear(Me.Values, 0, Me.Values.Length)
        Array.Clear(Me.Values_avr, 0, Me.Values_avr.Length)
        Me.ValuesCount = 0
        Me.ValuesCount_avr = 0
    End Sub


    ''' <summary>
    ''' ByRef lets the caller's field be replaced by a new array of the same length holding elements
    ''' 1 onward, with 0 in the last slot.
    ''' </summary>
    Private Sub ShiftBuffer(ByRef buffer As Int32())
        Dim b(buffer.Length - 1) As Int32
        Array.Copy(buffer, 1, b, 0, buffer.Length - 1)
        buffer = b
        b = Nothing
    End Sub

End Class
