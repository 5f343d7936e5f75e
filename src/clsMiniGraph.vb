''' <summary>
''' Builds a fixed-size mini graph panel: a clsGraphArea showing a 524 by 132 clsGraphData on the
''' left, and four IcoLabel toggles on the right coloured like their variables. Each label's
''' TabIndex doubles as its variable index. Clicking a label flips its Active state, and
''' refreshOnClick copies that state into graph_.Visibility at the same index before refreshing.
''' graph_.makeThreade is given repaintGraph, which runs gArea.Refresh on this control's own thread
''' through Invoke. The BlockNoVar properties lock or unlock single labels, and a resource bitmap is
''' painted as the background.
''' </summary>
Public Class clsMiniGraph

    Inherits Control

    ''' <summary>
    ''' Created at field initialisation, so it exists before the constructor assigns its Graph.
    ''' </summary>
    Friend gArea As New clsGraphArea
    Friend graph_ As clsGraphData

    Friend WithEvents _var1 As IcoLabel
    Friend WithEvents _var2 As IcoLabel
    Friend WithEvents _var3 As IcoLabel
    Friend WithEvents _var4 As IcoLabel

    Private _bmp_bg As Bitmap
    Private bmpGraph_ As Bitmap

    Public WriteOnly Property Variable_1() As String
        Set(ByVal value As String)
            _var1.Text = value
        End Set
    End Property

    Public WriteOnly Property Variable_2() As String
        Set(ByVal value As String)
            _var2.Text = value
        End Set
    End Property

    Public WriteOnly Property Variable_3() As String
        Set(ByVal value As String)
            _var3.Text = value
        End Set
    End Property

    Public WriteOnly Property Variable_4() As String
        Set(ByVal value As String)
            Me._var4.Text = value
        End Set
    End Property

    ''' <summary>
    ''' A value of -1 locks label 1 in the inactive state. Any other value unlocks it and, through
    ''' Turnoff, also makes it active. The value is otherwise ignored, and the same rule holds for
    ''' the other three BlockNoVar properties.
    ''' </summary>
    WriteOnly Property BlockNoVar_1() As Int32
        Set(ByVal value As Int32)
            If value = -1 Then
                _var1.Turnoff = True
            Else
                _var1.Turnoff = False
            End If
            Me.Refresh()
        End Set
    End Property

    WriteOnly Property BlockNoVar_2() As Int32
        Set(ByVal value As Int32)
            If value = -1 Then
                Me._var2.Turnoff = True
            Else
                _var2.Turnoff = False
            End If
            Me.Refresh()
        End Set
    End Property
    WriteOnly Property BlockNoVar_3() As Int32
        Set(ByVal value As Int32)
            If value = -1 Then
                _var3.Turnoff = True
            Else
                _var3.Turnoff = False
            End If
            Me.Refresh()
        End Set
    End Property
    WriteOnly Property BlockNoVar_4() As Int32
        Set(ByVal value As Int32)
            If value = -1 Then
                _var4.Turnoff = True
            Else
                _var4.Turnoff = False
            End If
            Me.Refresh()
        End Set
    End Property


    Public Sub New()

        ' 524 by 132 matches the size given to gArea below.
        Me.graph_ = New clsGraphData(524, 132, &H5A656D, 3, False)

        ' Assigning Graph already sizes gArea from graph_; the explicit Size below repeats the
        ' same 524 by 132.
        gArea.Graph = Me.graph_
        gArea.BackColor = ColorFromRgb(&H5A656D)
        gArea.Location = New Point(5, 5)
        gArea.Size = New Size(524, 132)

        Me._var1 = New IcoLabel
        Me._var2 = New IcoLabel
        Me._var3 = New IcoLabel
        Me._var4 = New IcoLabel

        Me.SuspendLayout()
        '
        'iconLabel1
        '
        Me._var1.Location = New Point(540, 15)
        ' Setting DefaultIcoColor rebuilds the label's default icons in variable 0's colour. The
        ' four labels sit 31 px apart vertically.
        Me._var1.DefaultIcoColor = Me.graph_.getColor(0)
        ' refreshOnClick reads TabIndex back as the variable index, so it must match the getColor
        ' index used on the line above.
        Me._var1.TabIndex = 0
        '
        'iconLabel2
        '
        Me._var2.Location = New Point(540, 46)
        Me._var2.DefaultIcoColor = Me.graph_.getColor(1)
        Me._var2.TabIndex = 1
        '
        'iconLabel3
        '
        Me._var3.Location = New Point(540, 77)
        Me._var3.DefaultIcoColor = Me.graph_.getColor(2)
        Me._var3.TabIndex = 2
        '
        'iconLabel4
        '
        Me._var4.Location = New Point(540, 108)
        Me._var4.DefaultIcoColor = Me.graph_.getColor(3)
        Me._var4.TabIndex = 3

        Me.Controls.Add(gArea)
        Me.Controls.Add(Me._var1)
        Me.Controls.Add(Me._var2)
        Me.Controls.Add(Me._var3)
        Me.Controls.Add(Me._var4)

        Me.BackColor = Color.FromArgb(214, 223, 222)
        Me.Size = New Size(640, 143)
        Me.Location = New Point(0, 298)

        Me.ResumeLayout(False)


        ' IcoLabel's own Click handler is attached when the label is constructed, before this one,
        ' so Active has already been toggled when refreshOnClick reads it.
        AddHandler _var1.Click, AddressOf refreshOnClick
        AddHandler _var2.Click, AddressOf refreshOnClick
        AddHandler _var3.Click, AddressOf refreshOnClick
        AddHandler _var4.Click, AddressOf refreshOnClick

        _bmp_bg = clsResources.getBitmap("frm_Main_miniGraph")

        graph_.makeThreade(New Dlg_NoArgs(AddressOf repaintGraph))
    End Sub

    Private Sub refreshOnClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim ico As IcoLabel = CType(sender, IcoLabel)
        ' Copies the label's new state into the visibility of the variable whose index equals its
        ' TabIndex.
        graph_.Visibility(ico.TabIndex) = ico.Active
        graph_.Refresh()
    End Sub

    Private Sub repaintGraph()
        Dim refreshD As New Dlg_NoArgs(AddressOf gArea.Refresh)
        ' Invoke blocks until gArea.Refresh has run on the thread that owns this control, so the
        ' callback may come from another thread.
        Invoke(refreshD)
    End Sub


    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        e.Graphics.DrawImage(CType(_bmp_bg, Bitmap), 0, 0)
        ' During an archive session a tinted block covers the label column: x from 536, 98 wide, y
        ' from 5 to 137.
        If bolArchiveSession Then
            Using br As New SolidBrush(ColorFromRgb(&H647C65))
                e.Graphics.FillRectangle(br, 536, 5, 98, 132)
            End Using
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        ' dispose unmanaged resources, for bitmaps...
        If _bmp_bg IsNot Nothing Then
            ' The background bitmap from clsResources is released together with the control.
            _bmp_bg.Dispose()
        End If
        If bmpGraph_ IsNot Nothing Then
            bmpGraph_.Dispose()
        End If

    End Sub


#Region "iconLabel Class"

    ''' <summary>
    ''' Owner-drawn legend toggle with a 15 by 15 icon at (2,2) and text starting at _txtLeftMarg.
    ''' When inactive it draws the hollow icon and strikes through the text. A click flips Active
    ''' unless Turnoff is set.
    ''' </summary>
    Friend Class IcoLabel

        Inherits Control

        ''' <summary>
        ''' 22 px leaves room for the icon column plus a 2 px gap before the text.
        ''' </summary>
        Private _txtLeftMarg As Int32

        ''' <summary>
        ''' Optional custom icons. When not Nothing, OnPaint uses them in place of the generated
        ''' defaults.
        ''' </summary>
        Private _IcoOn As Bitmap
        Private _IcoOff As Bitmap
        Private _defIcoOn As Bitmap
        Private _defIcoOff As Bitmap
        Private _defIcoColor As Color

        Private _active As Boolean
        ''' <summary>
        ''' While True, clicks do not change Active.
        ''' </summary>
        Private _turnoff As Boolean

        Public Property Active() As Boolean
            Get
                Return Me._active
            End Get
            Set(ByVal value As Boolean)
                Me._active = value
                Refresh()
            End Set
        End Property

        Public WriteOnly Property TextLeftMargin() As Int32
            Set(ByVal value As Int32)
                Me._txtLeftMarg = value
            End Set
        End Property

        Public WriteOnly Property Turnoff() As Boolean
            Set(ByVal value As Boolean)
                Me._turnoff = value
                ' Locking also forces the label inactive, and unlocking forces it active.
                Active = Not value

            End Set
        End Property

        Public WriteOnly Property DefaultIcoColor() As Color
            Set(ByVal value As Color)
                Me._defIcoColor = value

                ' Icons are regenerated on each colour change, and the new bitmaps are shown
                ' through Refresh.
                makeDefIcons()

                Refresh()
            End Set
        End Property

        Public Sub New()

            Me.SuspendLayout()

            Me.Size = New Size(90, 20)

            TextLeftMargin = (20 + 2)
            Me.Active = False
            Me.Font = FontFromLogFont(Font_18px_bold)
            Me.BackColor = ColorFromRgb(&H5A656D)
            Me.ForeColor = ColorFromRgb(&HEDF1F6)
            makeDefIcons()

            Me.ResumeLayout(False)
        End Sub

        Private Sub makeDefIcons()
            ' The previous icons are disposed first, because New and every DefaultIcoColor
            ' assignment call this again.
            If _defIcoOn IsNot Nothing Then _defIcoOn.Dispose()
            If _defIcoOff IsNot Nothing Then _defIcoOff.Dispose()

            ' bright colours the top and left edges, and brighter colours the bottom and right
            ' edges, drawing a bevelled border around the solid fill.
            Dim bright As Color = clsGraphData.brighter(_defIcoColor, 0.55F)
            Dim brighter As Color = clsGraphData.darker(_defIcoColor, 0.65F)

            _defIcoOn = New Bitmap(15, 15)

            Dim g As Graphics = Graphics.FromImage(_defIcoOn)
            g.Clear(_defIcoColor)
            g.DrawLine(New Pen(bright), 0, 0, 14, 0)
            g.DrawLine(New Pen(bright), 0, 0, 0, 13)
            g.DrawLine(New Pen(brighter), 0, 14, 14, 14)
            g.DrawLine(New Pen(brighter), 14, 1, 14, 14)
            g.Dispose()

            _defIcoOff = New Bitmap(_defIcoOn)
            g = Graphics.FromImage(_defIcoOff)

            ' Filling 11 by 11 from (2,2) with the back colour leaves a 2 px coloured frame on
            ' each side of the 15 px copy.
            g.FillRectangle(New SolidBrush(Me.BackColor), 2, 2, 11, 11)

            g.Dispose()
        End Sub

        Private Sub beep(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseDown
            BeepShort()
        End Sub

        Private Sub ChangeOnClick(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Click
            ' A locked label ignores clicks; otherwise _active is flipped directly and repainted.
            If Not _turnoff Then
                If _active Then
                    _active = False
                Else
                    _active = True
                End If
                Refresh()
            End If

        End Sub


        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            Dim txtSize As SizeF = e.Graphics.MeasureString(Me.Text, Me.Font)
            ' Centres the text vertically. For example, a height of 20 with text 14 high gives a
            ' top margin of 3.
            Dim txtTopMargin As Int32 = CInt((Me.Height - txtSize.Height) / 2)
            Using br As New SolidBrush(Me.ForeColor)
                e.Graphics.DrawString(Me.Text, Me.Font, br, _txtLeftMarg, txtTopMargin)
            End Using
            If _active Then
                If _IcoOn Is Nothing Then
                    e.Graphics.DrawImage(_defIcoOn, 2, 2)
                Else
                    e.Graphics.DrawImage(_IcoOn, 2, 2)
                End If
            Else
                Using pen_ As New Pen(Me.ForeColor, 2)
                    ' Strike-through line across the measured text width at half the control
                    ' height.
                    e.Graphics.DrawLine(pen_, _txtLeftMarg, CInt(Me.Height / 2), CInt(_txtLeftMarg + txtSize.Width), CInt(Me.Height / 2))
                End Using
                If _IcoOff Is Nothing Then
                    e.Graphics.DrawImage(_defIcoOff, 2, 2)
                Else
                    e.Graphics.DrawImage(_IcoOff, 2, 2)
                End If
            End If
        End Sub

        ''' <summary>
        ''' All four icon bitmaps are released before the base control disposes.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If _IcoOn IsNot Nothing Then
                _IcoOn.Dispose()
            End If
            If _IcoOff IsNot Nothing Then
                _IcoOff.Dispose()
            End If
            If _defIcoOn IsNot Nothing Then
                _defIcoOn.Dispose()
            End If
            If _defIcoOff IsNot Nothing Then
                _defIcoOff.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub


    End Class
#End Region


End Class
