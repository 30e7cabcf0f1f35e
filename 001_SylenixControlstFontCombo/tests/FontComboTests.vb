''' <summary>
''' Checks that tFontCombo lists every installed font family offering a regular style, draws each
''' entry in its own typeface, and adopts a chosen family as its font only after a mouse-up or
''' mouse-leave. The nested Combo subclass raises the protected mouse and draw handlers directly, so
''' the tests need no real window or input. Drawing is checked pixel by pixel against text that GDI+
''' renders onto a white bitmap. IndexNotNamed picks entries whose names differ from the current
''' font, so each font change can be seen.
''' </summary>
Public Class FontComboTests

    ''' <summary>
    ''' Reaches the protected members that the runtime calls on mouse and drawing events.
    ''' </summary>
    Private Class Combo
        Inherits tFontCombo

        Public Sub MouseReleased()
            OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        End Sub

        Public Sub MouseLeft()
            OnMouseLeave(EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Passes a black foreground and a white background so the result can match AssertDrawn's
        ''' reference, which clears to white and draws black text at the origin; index -1 asks for
        ''' the no-entry case.
        ''' </summary>
        Public Function Drawn(ByVal index As Integer) As Bitmap
            Dim image As New Bitmap(200, 20)
            Using g As Graphics = Graphics.FromImage(image)
                OnDrawItem(New DrawItemEventArgs(g, Font, New Rectangle(0, 0, 200, 20), index, DrawItemState.None, Color.Black, Color.White))
            End Using
            Return image
        End Function
    End Class

    Private Shared Sub AssertDrawn(ByVal text As String, ByVal font As Font, ByVal actual As Bitmap)
        Dim expected As New Bitmap(200, 20)
        Using g As Graphics = Graphics.FromImage(expected)
            g.Clear(Color.White)
            g.DrawString(text, font, Brushes.Black, 0, 0)
        End Using
        For x As Integer = 0 To expected.Width - 1
            For y As Integer = 0 To expected.Height - 1
                ' Compares ARGB integers because Color equality also compares names, and a single
                ' differing pixel fails the test.
                Assert.Equal(expected.GetPixel(x, y).ToArgb, actual.GetPixel(x, y).ToArgb)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns the first entry whose text is not in names, or -1 when every entry's text is in
    ''' names.
    ''' </summary>
    Private Shared Function IndexNotNamed(ByVal combo As tFontCombo, ByVal ParamArray names As String()) As Integer
        For i As Integer = 0 To combo.Items.Count - 1
            If Not names.Contains(combo.Items(i).ToString) Then Return i
        Next
        Return -1
    End Function

    <Fact>
    Public Sub Lists_each_regular_family_drawn_in_its_own_typeface()
        Dim combo As New Combo
        ' The items must equal this filtered sequence element by element and in the same order,
        ' not just as a set.
        Dim regular = FontFamily.Families.Where(Function(f) f.IsStyleAvailable(FontStyle.Regular)).Select(Function(f) f.Name)

        Assert.Equal(regular, combo.Items.Cast(Of ComboBoxFontItem).Select(Function(item) item.Text))
        For i As Integer = 0 To combo.Items.Count - 1
            Dim item As ComboBoxFontItem = CType(combo.Items(i), ComboBoxFontItem)
            Assert.Equal(item.Text, item.Font.Name)
            AssertDrawn(item.Text, item.Font, combo.Drawn(i))
        Next

        ' No entry: the current text in the combo's own font.
        combo.SelectedIndex = IndexNotNamed(combo, combo.Font.Name)
        AssertDrawn(combo.Text, combo.Font, combo.Drawn(-1))
    End Sub

    <Fact>
    Public Sub Choosing_an_entry_after_mouse_up_sets_the_font()
        Dim combo As New Combo
        Dim chosen As Integer = IndexNotNamed(combo, combo.Font.Name)

        ' The mouse-up comes before the selection; the next test expects a selection made without
        ' it to leave the font unchanged.
        combo.MouseReleased()
        combo.SelectedIndex = chosen

        Assert.Equal(combo.Items(chosen).ToString, combo.Font.Name)
    End Sub

    <Fact>
    Public Sub Font_stays_until_the_mouse_leaves_then_follows_each_choice()
        Dim combo As New Combo
        Dim initial As String = combo.Font.Name
        Dim first As Integer = IndexNotNamed(combo, initial)
        Dim second As Integer = IndexNotNamed(combo, initial, combo.Items(first).ToString)

        combo.SelectedIndex = first
        Assert.Equal(initial, combo.Font.Name)

        ' After the mouse leaves, each later selection, including going back to first, is expected
        ' to change the font at once.
        combo.MouseLeft()
        combo.SelectedIndex = second
        Assert.Equal(combo.Items(second).ToString, combo.Font.Name)
        combo.SelectedIndex = first
        Assert.Equal(combo.Items(first).ToString, combo.Font.Name)
    End Sub

End Class
