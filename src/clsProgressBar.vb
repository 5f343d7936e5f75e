' A custom-drawn progress bar control fills a rectangle inset by Distance pixels, sized by where
' Value lies between Minimum and Maximum. Setting Minimum, Maximum or Value recomputes the cached
' bar length and repaints at once, while a resize recomputes it and invalidates. OnPaint only
' reads that cached length: Positive fills from the left edge, and Negative fills the remaining
' part to the right.
Option Strict On

Imports System
Imports System.Windows.Forms

Public Class clsProgressBar
    Inherits System.Windows.Forms.Control

    Private intMinimum As Integer  'Private Fields
    Private intMaximum As Integer
    Private intValue As Integer
    Private intBarLength As Integer
    Private bsStyle As BarStyle

    Public Distance As Integer  '個人的な設定

    Public Sub New()  'コンストラクタの定義
        intMinimum = 0  '初期値設定
        intMaximum = 100
        intValue = 0
        bsStyle = BarStyle.Positive
        Distance = 1  '初期設定
    End Sub

    Public WriteOnly Property Style() As BarStyle
        Set(ByVal Value As BarStyle)
            bsStyle = Value
        End Set
    End Property

    Public Property Minimum() As Integer
        Get
            Return intMinimum
        End Get
        Set(ByVal Value As Integer)
            intMinimum = Value
            setBarLength()  '長さのアップデート
            Refresh()  '描き直し
        End Set
    End Property

    Public Property Maximum() As Integer
        Get
            Return intMaximum
        End Get
        Set(ByVal Value As Integer)
            intMaximum = Value
            setBarLength()  '長さのアップデート
            Refresh()  '描き直し
        End Set
    End Property

    Public Property Value() As Integer
        Get
            Return intValue
        End Get
        Set(ByVal Value As Integer)
            '値が指定範囲にないとき
            If (Value > Maximum) Or (Value < Minimum) Then
                Exit Property
            End If

            intValue = Value
            setBarLength()  '長さのアップデート
            Refresh()  '描き直し
        End Set
    End Property

    Private Sub setBarLength()  'バーの長さの逐時変更
        ' Equal bounds would divide by zero below, so the bar is drawn empty instead.
        If intMaximum = intMinimum Then
            intBarLength = 0
            Exit Sub
        End If
        ' The "/" yields a Double, so the ratio is not truncated before scaling; for example,
        ' Width 102, Distance 1, range 0 to 100 and value 50 give 100 * 0.5 = 50 pixels.
        intBarLength = CType((Width - 2 * Distance) * ((intValue - intMinimum) / (intMaximum - intMinimum)), Integer)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        setBarLength()  '長さのアップデート
        Invalidate()  '描き直し
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)

        Using br As New SolidBrush(ForeColor)
            Select Case bsStyle
                Case BarStyle.Positive
                    e.Graphics.FillRectangle(br, Distance, Distance, intBarLength, Height - 2 * Distance)
                Case BarStyle.Negative
                    ' Starts where a Positive bar would end and fills the remaining inner width,
                    ' so the two styles show complementary areas.
                    e.Graphics.FillRectangle(br, Distance + intBarLength, Distance, Width - 2 * Distance - intBarLength, Height - 2 * Distance)
            End Select
        End Using
    End Sub

    Enum BarStyle As Byte  '振る舞いを決めるEnum型
        Positive = 0
        Negative = 1
    End Enum

End Class
