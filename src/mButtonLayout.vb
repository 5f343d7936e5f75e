Imports System
Imports System.Data.SqlServerCe
Imports System.runtime.InteropServices
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D


''' <summary>
''' Draws its own border lines and text in OnPaint. Icons are separate mStretchPictbox child
''' controls, laid out again on every paint, resize and text change.
''' </summary>
Public Class mButtonLayout
    Inherits Control

#Region "Variables"


    'Const
    Protected Const SpaceRatio As Double = 0.04


    'PlaceType
    Protected PlaceType_ As PlacementType
    Private ClickType_ As ClickType

    'Numeration
    Protected Number_ As Byte
    Protected Code_ As Integer

    'Display
    Protected TextLeft As Integer
    Protected TextTop As Integer
    Protected TextColor_ As Color
    Protected BorderColor1 As Color
    Protected BorderColor2 As Color
    Protected BorderPen1 As Pen
    Protected BorderPen2 As Pen
    Protected TextBrush As SolidBrush
    Public PressedColor As Color
    Public ReleasedColor As Color = Color.DarkGray
    Public ReleasedColorBkp As Color = Color.DarkGray
    Protected Grph As Graphics
    Protected StringSize As SizeF
    Protected DisabledColor As Color

    'Behaviour
    Private IsPressed_ As Boolean
    Private IsChecked_ As Boolean

    Protected IsIco As Boolean
    Protected IsGreyedIco As Boolean
    Protected IconPictBox As mStretchPictbox
    Protected GreyedIconPictBox As mStretchPictbox
    Private PictHeight As Integer
    Public IcoFilePath_ As String
    Public GreyedIcoFilePath_ As String

    Protected BorderPenWidth_ As Integer = 2
#End Region


#Region "Constructor/finalizer"
    Public Sub New()

        'Properties
        DisabledColor = Color.LightGray
        BackColor = Color.DarkGray
        PressedColor = Color.Aquamarine
        ReleasedColor = Color.DarkGray
        ReleasedColorBkp = Color.DarkGray
        ' IsIco is still False here, so the IsChecked setter does not touch IconPictBox, which
        ' does not exist yet.
        Me.IsChecked = True
        IsIco = False
        IsGreyedIco = False
        ' With empty paths, LoadIcoImage creates no picture boxes, so the button starts with text
        ' only.
        Me.IcoFilePath = ""
        Me.GreyedIcoFilePath = ""
        Me.PlacementType = PlacementType.ONLY_TEXT
        Me.StringSize.Width = 0
        Me.StringSize.Height = 0
        Me.TextLeft = 0
        Me.TextTop = 0
        Me.Code = 0
        Me.Number = 0
        ' OnPaint sets Grph to the Graphics of each paint. (A handle made here, before the button
        ' has a parent, is never shown again under Mono once the button was hidden.)
        Me.TextLocate()

        'Events
        AddHandler MouseDown, New MouseEventHandler(AddressOf Button_MouseDown)
        AddHandler MouseUp, New MouseEventHandler(AddressOf Button_MouseUp)
        AddHandler Resize, New EventHandler(AddressOf Button_Resize)

        'Refer
        MyBase.Invalidate()

    End Sub

#End Region


#Region "Properties"
    ''' <summary>
    ''' Setting this does not redraw. The new layout takes effect on the next paint, resize or text
    ''' change.
    ''' </summary>
    Public Property PlacementType() As PlacementType
        Get
            Return PlaceType_
        End Get
        Set(ByVal value As PlacementType)
            PlaceType_ = value
        End Set
    End Property

    Public Property ClickType() As ClickType
        Get
            Return ClickType_
        End Get
        Set(ByVal value As ClickType)
            ClickType_ = value
        End Set
    End Property


    Public Property Number() As Byte
        Get
            Return Number_
        End Get
        Set(ByVal value As Byte)
            Number_ = value
        End Set
    End Property

    Public Property Code() As Integer
        Get
            Return Code_
        End Get
        Set(ByVal value As Integer)
            Code_ = value
        End Set
    End Property

    Public Property TextColor() As Color
        Get
            Return TextColor_
        End Get
        Set(ByVal value As Color)
            TextColor_ = value
            ' OnPaint draws the text with this brush, so a new one is made for every colour.
            Me.TextBrush = New SolidBrush(value)

            MyBase.Invalidate()
        End Set
    End Property


    Public Property IsPressed() As Boolean
        Get
            Return IsPressed_
        End Get
        Set(ByVal value As Boolean)
            IsPressed_ = value
            MyBase.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Unchecking hides the icon, and OnPaint then skips its layout. With no icon loaded, only the
    ''' flag changes.
    ''' </summary>
    Public Property IsChecked() As Boolean
        Get
            Return IsChecked_

        End Get
        Set(ByVal value As Boolean)
            IsChecked_ = value
            If IsIco = True Then
                If value = True Then
                    Me.IconPictBox.Visible = True
                Else
                    Me.IconPictBox.Visible = False

                End If

            End If
        End Set

    End Property


    Public Overridable Property IcoFilePath() As String
        Get
            Return Me.IcoFilePath_
        End Get
        Set(ByVal value As String)
            IcoFilePath_ = value
            ' Only the first non-empty path creates the icon box. Later paths just swap its image,
            ' and an empty path never removes it.
            Me.LoadIcoImage()

            Me.TextLocate()

        End Set

    End Property
    Public Overridable Property GreyedIcoFilePath() As String
        Get
            Return Me.GreyedIcoFilePath_
        End Get
        Set(ByVal value As String)
            GreyedIcoFilePath_ = value
            Me.LoadIcoImage()
            Me.TextLocate()
        End Set

    End Property

    ''' <summary>
    ''' Shadows, not Overrides, so icon visibility follows only when Enabled is set through this
    ''' type. The grey icon shows exactly when disabled, the normal icon exactly when enabled.
    ''' </summary>
    Public Shadows Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Enabled = Value
            If Me.IsGreyedIco = True Then
                Me.GreyedIconPictBox.Visible = Not (Value)
            End If

            If Me.IsIco = True Then
                Me.IconPictBox.Visible = Value
            End If
        End Set

    End Property


    Public Property BorderPenWidth() As Integer
        Get
            Return Me.BorderPenWidth_
        End Get
        Set(ByVal Value As Integer)
            Me.BorderPenWidth_ = Value
            ' Both pens are one pixel wider than the stored width. For example, a width of 2 gives
            ' 3-pixel lines.
            Me.BorderPen1.Width = BorderPenWidth_ + 1
            Me.BorderPen2.Width = BorderPenWidth_ + 1
        End Set
    End Property

    Public Property IcoImage() As Image

        ' Being property give ability to:
        '    (1) The ImageButton to expose a property of its
        '        contained Image so this control can be 'pulled out
        '        and set'
        ' 
        ' the code is the starting point for initializing
        ' internal control. 

        Get
            If IconPictBox Is Nothing = False Then
                Return IconPictBox.Image
            Else
                Return Nothing
            End If
        End Get


        Set(ByVal Value As Image)
            ' Only the first image is taken. Once an icon exists, an image passed here is disposed
            ' and the current one is kept.
            LoadIcoImage2(Value)
        End Set

    End Property

    Public Property GreyedIcoImage() As Image

        ' Being property give ability to:
        '    (1) The ImageButton to expose a property of its
        '        contained Image so this control can be 'pulled out
        '        and set'
        ' 
        ' the code is the starting point for initializing
        ' internal control. 

        Get
            If GreyedIconPictBox Is Nothing = False Then
                Return Me.GreyedIconPictBox.Image
            Else
                Return Nothing
            End If
        End Get


        Set(ByVal Value As Image)
            ' Only the first grey image is used. Later ones are ignored and not disposed.
            LoadGrayedIcoImage(Value)
        End Set

    End Property

#End Region

#Region "Event control"

    Protected Sub Button_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)


        ' A latched BISTABLE button gives no beep when it is pressed again to release it.
        If Me.IsPressed = False And Me.ClickType_ <> ClickType.NOT_CLIKABLE Then
            modMain.BeepShort()
        End If

        ' BISTABLE toggles on each press and MouseUp leaves it. MONOSTABLE and RESULT_BAR are
        ' pressed on down and released on up.
        If Me.ClickType = ClickType.BISTABLE Then

            If Me.IsPressed = True Then
                Me.BackColor = ReleasedColor
                Me.IsPressed = False
            Else
                MyBase.BackColor = PressedColor
                Me.IsPressed = True
            End If

        ElseIf Me.ClickType = ClickType.MONOSTABLE Or Me.ClickType = ClickType.RESULT_BAR Then
            Me.IsPressed = True

            Me.BackColor = PressedColor

        ElseIf Me.ClickType = ClickType.MENU_BAR Then
            Me.IsPressed = True
            Me.BackColor = PressedColor

        ElseIf Me.ClickType = ClickType.RADIO_BUTTON Then
            Me.IsPressed = True
            Me.BackColor = PressedColor
        End If


    End Sub


    Protected Sub IconPictBox_Click(ByVal sender As Object, ByVal e As EventArgs)


        ' The icon covers part of the button, so a click on it is raised as the button's own
        ' Click.
        MyBase.OnClick(e)
    End Sub
    Protected Sub IconPictBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
    End Sub

    Protected Sub IconPictBox_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
    End Sub
    Protected Sub Button_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)

        ' MouseUp never resets BackColor, so the colour set on MouseDown stays.
        If Me.ClickType = ClickType.MONOSTABLE Or Me.ClickType = ClickType.RESULT_BAR Then

            Me.IsPressed = False


        ElseIf Me.ClickType = ClickType.BISTABLE Then

        ElseIf Me.ClickType = ClickType.MENU_BAR Then
            ' Writing the field skips the Invalidate in the setter, so the pressed border stays
            ' until the next repaint.
            Me.IsPressed_ = False
        ElseIf Me.ClickType = ClickType.RADIO_BUTTON Then
        End If
    End Sub

#End Region

#Region "PaintControl"

    ''' <summary>
    ''' Uses StringSize from the last paint. Before the first paint it is 0 x 0, so the text anchors
    ''' at the computed centre point.
    ''' </summary>
    Protected Sub TextLocate()

        ' Double to Integer rounds to nearest. For example, width 210 gives 8.4, which becomes a
        ' border of 8.
        Dim Border As Integer = Me.Width * SpaceRatio
        Dim SpaceX As Integer

        Select Case Me.PlacementType

            Case PlacementType.ICO_ABOVE_TEXT
                Me.TextTop = Me.Height - StringSize.Height - Border
                Me.TextLeft = Me.Width / 2 - StringSize.Width / 2

            Case PlacementType.ICO_BELOW_TEXT

                Me.TextTop = Border
                Me.TextLeft = Me.Width / 2 - StringSize.Width / 2

            Case PlacementType.ICO_NEXT_TO_TEXT

                Me.TextTop = Me.Height / 2 - Me.StringSize.Height / 2

                ' The icon is a square of side Height - 2*Border at the left. If the text fits
                ' beside it, the text is centred in the rest, otherwise it starts just right of
                ' the icon.
                If Me.StringSize.Width <= Me.Width - Me.Height - 2 * Border Then


                    ' Example: width 200 and height 50 give Border 8, icon side 34, SpaceX
                    ' (200-34-24)/2 = 71, and a text centre at 121.
                    SpaceX = (Me.Width - (Me.Height - 2 * Border) - 3 * Border) / 2
                    Me.TextLeft = Border + SpaceX + (Me.Height - 2 * Border) + Border - StringSize.Width / 2
                Else
                    Me.TextLeft = Border + (Me.Height - 2 * Border) + Border
                End If


            Case PlacementType.TEXT_NEXT_TO_ICO

                Me.TextTop = Me.Height / 2 - Me.StringSize.Height / 2

                If Me.StringSize.Width <= Me.Width - Me.Height - 2 * Border Then


                    ' This is the mirror of ICO_NEXT_TO_TEXT. With the same sizes the text centre
                    ' is Border + SpaceX = 79, with the icon on the right.
                    SpaceX = (Me.Width - (Me.Height - 2 * Border) - 3 * Border) / 2
                    Me.TextLeft = Border + SpaceX - StringSize.Width / 2
                Else
                    Me.TextLeft = Border
                End If

            ' Positions are left as they were, and OnPaint still draws any non-empty text there.
            Case PlacementType.ONLY_ICO

            Case PlacementType.ONLY_TEXT
                Me.TextLeft = Me.Width / 2 - StringSize.Width / 2
                Me.TextTop = Me.Height / 2 - Me.StringSize.Height / 2
            Case PlacementType.MENU_BAR
                Me.TextTop = Me.Height / 2 - Me.StringSize.Height / 2
                ' The text starts a fixed 5 pixels past a square the height of the button.
                Me.TextLeft = Me.Height + 5

        End Select


    End Sub
   
    ''' <summary>
    ''' The released look draws BorderPen1 on top and left and BorderPen2 on right and bottom.
    ''' Pressed swaps them. RESULT_BAR and NOT_CLIKABLE get no border.
    ''' </summary>
    Protected Overloads Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Grph = e.Graphics

        If Me.IsPressed = False And Me.ClickType_ <> ClickType.RESULT_BAR And Me.ClickType_ <> ClickType.NOT_CLIKABLE Then
            Grph.DrawLine(BorderPen1, 0, 1, Me.Width - 1, 1)
            Grph.DrawLine(BorderPen2, Me.Width - 1, 0, Me.Width - 1, Me.Height - 1)
            Grph.DrawLine(BorderPen2, 1, Me.Height - 1, Me.Width - 1, Me.Height - 1)
            Grph.DrawLine(BorderPen1, 1, 0, 1, Me.Height)

        ElseIf (Me.IsPressed = True And Me.ClickType_ <> ClickType.RESULT_BAR) And Me.ClickType_ <> ClickType.NOT_CLIKABLE Then

            Grph.DrawLine(BorderPen2, 0, 1, Me.Width - 1, 1)
            Grph.DrawLine(BorderPen1, Me.Width - 1, 0, Me.Width - 1, Me.Height)
            Grph.DrawLine(BorderPen1, 0, Me.Height - 1, Me.Width - 1, Me.Height - 1)
            Grph.DrawLine(BorderPen2, 1, 0, 1, Me.Height - 1)

        End If

        ' Measured on every paint so TextLocate sees the current text and font.
        Me.StringSize = Grph.MeasureString(Me.Text, Me.Font)

        If Me.Text <> "" Then
            Me.TextLocate()
            Grph.DrawString(Me.Text, Me.Font, TextBrush, Me.TextLeft, Me.TextTop)
        End If



        If IsIco And IsChecked Then
            PictBoxResize()
        End If

        Grph.Dispose()

    End Sub


    ''' <summary>
    ''' The normal and grey icon boxes are created once. A new normal path disposes the old image
    ''' before loading. A new grey path after the first is ignored.
    ''' </summary>
    Protected Sub LoadIcoImage()
        If Me.IsIco = False Then
            If IcoFilePath <> "" Then


                Dim BitMap As Image = clsResources.getBitmap(IcoFilePath)

                Me.IconPictBox = New mStretchPictbox

                Me.IconPictBox.Image = BitMap
                ' Visibility follows Enabled, and the grey box is set the opposite way.
                Me.IconPictBox.Visible = MyBase.Enabled
                ' The icon forwards its presses to the button handlers so that pressing it changes
                ' the pressed state.
                AddHandler Me.IconPictBox.MouseDown, New MouseEventHandler(AddressOf Button_MouseDown)
                AddHandler Me.IconPictBox.MouseUp, New MouseEventHandler(AddressOf Button_MouseUp)
                AddHandler Me.IconPictBox.Click, New EventHandler(AddressOf IconPictBox_Click)
                AddHandler Me.IconPictBox.MouseDown, New MouseEventHandler(AddressOf IconPictBox_MouseDown)
                AddHandler Me.IconPictBox.MouseUp, New MouseEventHandler(AddressOf IconPictBox_MouseUp)



                MyBase.Controls.Add(Me.IconPictBox)

                Me.IsIco = True
            End If
        Else
            If (IcoFilePath <> "") Then
                Me.IconPictBox.Image.Dispose()
                Me.IconPictBox.Image = CType(clsResources.getBitmap(IcoFilePath), System.Drawing.Image)
            End If
        End If

        If Me.IsGreyedIco = False Then
            If GreyedIcoFilePath <> "" Then


                Dim BitMap As Image = clsResources.getBitmap(GreyedIcoFilePath)

                Me.GreyedIconPictBox = New mStretchPictbox

                Me.GreyedIconPictBox.Image = BitMap
                Me.GreyedIconPictBox.Visible = Not MyBase.Enabled


                MyBase.Controls.Add(Me.GreyedIconPictBox)

                Me.IsGreyedIco = True
            End If
        End If
    End Sub

    Private Sub LoadGrayedIcoImage(ByVal Obrazek As Image)
        If Me.IsGreyedIco = False Then


            Me.GreyedIconPictBox = New mStretchPictbox

            Me.GreyedIconPictBox.Image = Obrazek
            Me.GreyedIconPictBox.Visible = Not MyBase.Enabled

            MyBase.Controls.Add(Me.GreyedIconPictBox)

            Me.IsGreyedIco = True

        End If
    End Sub

    Private Sub LoadIcoImage2(ByVal Obrazek As Image)
        If Me.IsIco = False Then


            Me.IconPictBox = New mStretchPictbox

            Me.IconPictBox.Image = Obrazek
            Me.IconPictBox.Visible = MyBase.Enabled
            AddHandler Me.IconPictBox.MouseDown, New MouseEventHandler(AddressOf Button_MouseDown)
            AddHandler Me.IconPictBox.MouseUp, New MouseEventHandler(AddressOf Button_MouseUp)
            AddHandler Me.IconPictBox.Click, New EventHandler(AddressOf IconPictBox_Click)
            AddHandler Me.IconPictBox.MouseUp, New MouseEventHandler(AddressOf IconPictBox_MouseUp)



            MyBase.Controls.Add(Me.IconPictBox)

            Me.IsIco = True

        Else
            If Obrazek Is Nothing = False Then
                Obrazek.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Space is a fixed 2-pixel margin. The grey box is laid out only in ONLY_ICO and MENU_BAR, so
    ''' in other layouts it keeps its old bounds.
    ''' </summary>
    Protected Sub PictBoxResize()
        Dim Space As Integer = 2

        If Me.IsIco = True Then

            Select Case Me.PlacementType

                Case PlacementType.ICO_ABOVE_TEXT

                    Me.PictHeight = Me.Height - StringSize.Height - 3 * Space

                    Me.IconPictBox.Width = Me.Width - 2 * Me.BorderPenWidth_
                    ' The icon fills the width inside the border and 70% of the inner height. For
                    ' example, height 100 with width 2 gives (96)*0.7, which becomes 67.
                    Me.IconPictBox.Height = (Me.Height - 2 * Me.BorderPenWidth_) * 0.7

                    Me.IconPictBox.Top = Me.BorderPenWidth_
                    Me.IconPictBox.Left = Me.BorderPenWidth_

                Case PlacementType.ICO_BELOW_TEXT

                    Me.PictHeight = Me.Height - StringSize.Height - 3 * Space

                    ' A square whose side is the height left after the text and three 2-pixel
                    ' spaces, placed below the text.
                    Me.IconPictBox.Width = Me.PictHeight
                    Me.IconPictBox.Height = Me.PictHeight

                    Me.IconPictBox.Top = Space + StringSize.Height + Space
                    Me.IconPictBox.Left = Me.Width / 2 - Me.IconPictBox.Width / 2

                Case PlacementType.ICO_NEXT_TO_TEXT

                    ' Laid out only when the button is wider than tall. Otherwise the icon keeps
                    ' its previous bounds.
                    If Me.Height < Me.Width Then

                        Me.PictHeight = Me.Height - 2 * Space

                        Me.IconPictBox.Width = Me.PictHeight
                        Me.IconPictBox.Height = Me.PictHeight

                        Me.IconPictBox.Top = Space
                        Me.IconPictBox.Left = Space

                    End If

                Case PlacementType.TEXT_NEXT_TO_ICO

                    If Me.Height < Me.Width Then

                        Me.PictHeight = Me.Height - 2 * Space

                        Me.IconPictBox.Width = Me.PictHeight
                        Me.IconPictBox.Height = Me.PictHeight

                        Me.IconPictBox.Top = Space
                        Me.IconPictBox.Left = Me.Width - Me.IconPictBox.Width - Space

                    End If

                Case PlacementType.ONLY_TEXT

                Case PlacementType.ONLY_ICO
                    Me.PictHeight = Me.Height - 2 * Space

                    Me.IconPictBox.Width = Me.Width - 2 * Space
                    Me.IconPictBox.Height = Me.PictHeight

                    Me.IconPictBox.Top = Space
                    Me.IconPictBox.Left = Me.Width / 2 - Me.IconPictBox.Width / 2
                    If Me.IsGreyedIco = True Then
                        Me.GreyedIconPictBox.Height = Me.IconPictBox.Height
                        Me.GreyedIconPictBox.Width = Me.IconPictBox.Width
                        Me.GreyedIconPictBox.Top = Me.IconPictBox.Top
                        Me.GreyedIconPictBox.Left = Me.IconPictBox.Left
                    End If

                Case PlacementType.MENU_BAR

                    If Me.Height < Me.Width Then

                        Me.PictHeight = Me.Height - 2 * Space

                        Me.IconPictBox.Width = Me.PictHeight
                        Me.IconPictBox.Height = Me.PictHeight

                        Me.IconPictBox.Top = Space
                        Me.IconPictBox.Left = Me.Width - Me.IconPictBox.Width - Space

                    End If

                    If Me.IsGreyedIco = True Then
                        Me.GreyedIconPictBox.Height = Me.IconPictBox.Height
                        Me.GreyedIconPictBox.Width = Me.IconPictBox.Width
                        Me.GreyedIconPictBox.Top = Me.IconPictBox.Top
                        Me.GreyedIconPictBox.Left = Me.IconPictBox.Left
                    End If

            End Select


        End If

    End Sub
#End Region

    Protected Sub Button_Resize(ByVal sender As Object, ByVal e As EventArgs)

        If Me.Text <> "" Then
            Me.TextLocate()
        End If

        If Me.IsIco = True Then
            Me.PictBoxResize()

            Me.IconPictBox.Invalidate()
        End If
        MyBase.Invalidate()
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)

        ' StringSize is still from the last paint here, and the invalidate below lets OnPaint
        ' remeasure and place the text again.
        Me.TextLocate()
        If IsIco = True Then
            Me.PictBoxResize()
            Me.IconPictBox.Invalidate()

        End If
        MyBase.Invalidate()

        MyBase.OnTextChanged(e)
    End Sub


End Class
