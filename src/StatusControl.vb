''' <summary>
''' Stacks a fixed number of picture boxes at the same spot inside a 50 by 50 control and shows one
''' at a time, so the control works as a multi-state icon. The constructor creates the boxes and
''' forwards their Click, MouseDown and MouseUp as this control's own events, so callers subscribe
''' to the control and not to the boxes. AddIco then loads each slot. ResetIcos picks the shown
''' slot, and Toggle steps through the slots while EnableToggle is set.
''' </summary>
Class StatusControl
    Inherits System.Windows.Forms.Control


    Public EnableToggle As Boolean = False
    Public IcosNumber As Integer
    Private VisibleIco As Integer = 0
    Private IcosBox() As mStretchPictbox

    Public Shadows Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
            ' ReDim IcosBox(IcosNumber) allocates IcosNumber+1 slots but fills only the first
            ' IcosNumber, so with IcosNumber 0 slot 0 stays Nothing and this check covers it.
            If IcosBox(0) IsNot Nothing Then
                IcosBox(0).MainText = value
            End If
            Me.Invalidate()
        End Set
    End Property

    Public Sub New(ByVal IcosNumber_ As Integer)

        BackColor = Color.Black

        Top = 0
        Width = 50
        Height = 50

        IcosNumber = IcosNumber_

        IcosBox = Nothing
        ReDim IcosBox(IcosNumber)

        For i As Integer = 0 To IcosNumber - 1
            IcosBox(i) = New mStretchPictbox
            IcosBox(i).MainFont = FontFromLogFont(Font_18px_bold)
            IcosBox(i).TextAlign = mStretchPictbox.TextAlignType.MiddleCenter
            Me.Controls.Add(IcosBox(i))

            AddHandler IcosBox(i).Click, AddressOf Ico_Click
            AddHandler IcosBox(i).MouseDown, AddressOf Ico_MouseDown
            AddHandler IcosBox(i).MouseUp, AddressOf Ico_MouseUp

        Next

    End Sub

    Protected Sub Ico_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.OnClick(e)
    End Sub
    Protected Sub Ico_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
    End Sub
    Protected Sub Ico_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)
    End Sub


    Public Sub AddIco(ByVal Number As Integer, ByVal IcoPath As String, Optional ByVal Width As Integer = 50)
        ' Slot numbers at or above IcosNumber are ignored; every box sits at 0,0 and is 50 high,
        ' so the slots overlap and only Visible decides which one is seen.
        If Not Number >= IcosNumber Then

            Dim tmpico As Image
            tmpico = clsResources.getBitmap(IcoPath)
            IcosBox(Number).Image = tmpico
            IcosBox(Number).Width = Width
            IcosBox(Number).Left = 0
            IcosBox(Number).Top = 0
            IcosBox(Number).Height = 50
        End If
    End Sub


    Public Sub ResetIcos(Optional ByVal VisibleIcoNumber_ As Integer = 0)
        VisibleIco = VisibleIcoNumber_
        ' An out-of-range index is still stored in VisibleIco, but every box keeps its current
        ' visibility.
        If Not VisibleIco >= IcosNumber Then
            For i As Integer = 0 To IcosNumber - 1
                If i = VisibleIco Then
                    IcosBox(i).Visible = True
                    IcosBox(i).BringToFront()
                Else
                    IcosBox(i).Visible = False

                End If

            Next
        End If
    End Sub

    Public Sub Toggle()
        If EnableToggle = False Then Return
        VisibleIco = VisibleIco + 1
        ' With IcosNumber 2 and slot 1 shown, the index goes to 2 and wraps to 0.
        If VisibleIco >= IcosNumber Then VisibleIco = 0
        ' A single-icon control has nothing to cycle, so the whole control flips its own Visible
        ' instead.
        If IcosNumber > 1 Then
            For i As Integer = 0 To IcosNumber - 1
                If i = VisibleIco Then
                    IcosBox(i).Visible = True
                Else
                    IcosBox(i).Visible = False

                End If

            Next

        Else : Me.Visible = Not (Me.Visible)

        End If
        Me.BringToFront()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only the array references are cleared here; the boxes stay in Controls, and the base
        ' Dispose disposes child controls.
        If IcosBox IsNot Nothing Then Array.Clear(IcosBox, 0, IcosBox.Length)

        MyBase.Dispose(disposing)
    End Sub


End Class
