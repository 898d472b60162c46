''' <summary>
''' A ComboBox that offers a fixed palette of colors, draws each as a small swatch, and exposes the
''' choice as a Color. The constructor fills the base item list from COLOR_LIST and selects black
''' before setting mInitialized, so SelectedColorChanged is raised only for later selection changes.
''' SelectedColor reads and writes the base SelectedIndex, while the shadowing Items property hands
''' callers a separate collection, so this class reaches the real list only through MyBase.Items.
''' </summary>
Public Class CColorPicker
    Inherits ComboBox
    Public Sub New()
        MyBase.New()
        DropDownStyle = ComboBoxStyle.DropDownList
        DrawMode = DrawMode.OwnerDrawFixed
        MyBase.Items.Clear()
        ' Items here is the shadowing property, which returns a new empty collection, so Count is
        ' 0 and the palette is always added.
        If Items.Count <= 0 Then
            For Each TheColor As Color In COLOR_LIST
                MyBase.Items.Add(TheColor)
            Next
        End If
        ' This runs while mInitialized is still False, so the initial selection raises no
        ' SelectedColorChanged.
        SelectedColor = Color.Black
        mInitialized = True
    End Sub
    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        MyBase.OnDrawItem(e)
        e.DrawBackground()
        e.DrawFocusRectangle()

        ' Index is -1 when there is no item to draw, so only the background and focus rectangle
        ' are painted.
        If e.Index >= 0 Then

            If TypeOf MyBase.Items(e.Index) Is System.Drawing.Color Then
                Using ColorBrush As Brush = New SolidBrush(DirectCast(MyBase.Items(e.Index), Color))
                    ' A color item is shown as a 10x10 swatch inset 2 pixels from the item's
                    ' top-left corner, with no text.
                    e.Graphics.FillRectangle(ColorBrush, New Rectangle(e.Bounds.Left + 2, e.Bounds.Top + 2, 10, 10))
                End Using
            Else

                e.Graphics.DrawString(MyBase.Items(e.Index).ToString(), e.Font, New SolidBrush(e.ForeColor), e.Bounds.Left, e.Bounds.Top)
            End If
        End If
    End Sub

    Public Event SelectedColorChanged(ByVal sender As Object, ByVal e As EventArgs)

    Private Sub CColorPicker_MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles MyBase.MeasureItem
        Dim ColorBrush As Brush = New SolidBrush(DirectCast(MyBase.Items(e.Index), Color))
        e.Graphics.FillRectangle(ColorBrush, New Rectangle(2, 2, 10, 10))
    End Sub
    Private Sub CColorPicker_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SelectedIndexChanged
        ' The flag suppresses the event while the constructor is still setting up the control.
        If mInitialized = True Then
            RaiseEvent SelectedColorChanged(Me, e)
        End If
    End Sub

    Public Property SelectedColor() As Color
        Get
            ' With no selection the getter falls back to black, so callers cannot tell "nothing
            ' selected" from black.
            If SelectedIndex > -1 Then
                Return CType(MyBase.Items(Me.SelectedIndex), Color)
            Else
                Return Color.Black  ' Return a valid value in the event the index is -1, Meaning no selected item.
            End If
        End Get
        Set(ByVal value As Color)
            ' Item indexes follow COLOR_LIST order, so the palette length bounds the scan. For
            ' example, Color.FromArgb(255, 0, 0) has the same ARGB value as Color.Red and selects
            ' index 1.
            For i As Integer = 0 To Me.COLOR_LIST.Length - 1
                ' Compare by ARGB value, so Color.FromArgb(0, 0, 0) matches Color.Black.
                If CType(MyBase.Items(i), Color).ToArgb() = value.ToArgb() Then
                    Me.SelectedIndex = i
                    Return
                End If
            Next
            ' A color outside the palette, such as Color.White, throws and leaves the selection
            ' unchanged.
            Throw New ArgumentException("Invalid selection")
        End Set
    End Property

    Private mInitialized As Boolean = False
    ''' <summary>
    ''' The order here fixes each color's item index, with black at index 0.
    ''' </summary>
    Private COLOR_LIST() As Color = New Color() {Color.Black, Color.Red, _
                                                 Color.Green, Color.Blue, _
                                                 Color.Orange, Color.Purple, _
                                                 Color.Brown, Color.DarkGray, _
                                                 Color.LightYellow, Color.Aquamarine, _
                                                 Color.DarkOrange, Color.Honeydew, _
                                                 Color.LightSalmon, Color.Azure, _
                                                 Color.LightGreen, Color.MediumSpringGreen, _
                                                 Color.PeachPuff, Color.SkyBlue, _
                                                 Color.CornflowerBlue, Color.Fuchsia, _
                                                 Color.SteelBlue}

    ''' Creates an instance of our items collection to hide this property.
    Public Overloads ReadOnly Property Items() As ComboBox.ObjectCollection
        Get
            ' Each read builds a new empty collection owned by a fresh ComboBox, so anything
            ' callers add never reaches this control.
            Return New ComboBox.ObjectCollection(New ComboBox)
        End Get
    End Property
End Class
