''' <summary>
''' Tests for the focus-driven MultiLineTextBox, the upper-case boxes and the sortable list. Focus
''' moves between the box and the second TextBox that Shown adds, and the test checks Multiline,
''' ScrollBars and Height after each move. The upper-case tests call Press and check Text and
''' SelectionStart, and the list test calls OnColumnClick through Raise and reads the order of the
''' items' Text.
''' </summary>
Public Class MultiLineTextBoxTests
    <Fact>
    Public Sub GrowsWhileFocusedWhenTheTextIsLong()
        Dim box As New MultiLineTextBox()
        Using form As Form = Shown(box)
            ' The extra TextBox that Shown adds, used to take focus away from the box.
            Dim other As Control = form.Controls(1)
            Dim oneLine As Integer = box.Height
            ' Nineteen characters make the box multiline on focus, but without a scroll bar.
            box.Text = "twenty characters.."
            other.Focus()
            box.Focus()
            Assert.True(box.Multiline)
            Assert.Equal(ScrollBars.None, box.ScrollBars)
            other.Focus()
            Assert.False(box.Multiline)
            ' Losing focus returns the box to a single line at its first height.
            Assert.Equal(oneLine, box.Height)
            ' Forty characters add a vertical scroll bar and grow the box past three line heights.
            box.Text = New String("x"c, 40)
            box.Focus()
            Assert.Equal(ScrollBars.Vertical, box.ScrollBars)
            Assert.True(box.Height > oneLine * 3)
            other.Focus()
            Assert.Equal(ScrollBars.None, box.ScrollBars)
            box.Text = "short"
            box.Focus()
            ' Short text keeps the box on a single line even when it has focus.
            Assert.False(box.Multiline)
        End Using
    End Sub
End Class

Public Class UpperCaseTests
    <Fact>
    Public Sub TextBoxTypesUpperCaseAtTheCaret()
        Dim box As New UpperCaseTextBox() With {.Text = "ABCD"}
        Using Shown(box)
            box.Select(1, 2)
            ' The box inserts the key itself: "X" replaces the selected "BC" and the caret lands
            ' after it, at 2.
            Assert.True(Press(box, "x"c))
            Assert.Equal("AXD", box.Text)
            Assert.Equal(2, box.SelectionStart)
            ' Digits are not swallowed and are left to the default handling.
            Assert.False(Press(box, "1"c))
            box.ReadOnly = True
            ' When ReadOnly is set, the key is not handled and the text stays unchanged.
            Assert.False(Press(box, "y"c))
            Assert.Equal("AXD", box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ComboBoxTypesUpperCaseAtTheCaret()
        Dim box As New UpperCaseComboBox() With {.Text = "AC"}
        Using Shown(box)
            box.SelectionStart = 1
            Assert.True(Press(box, "b"c))
            Assert.Equal("ABC", box.Text)
            Assert.Equal(2, box.SelectionStart)
            box.Select(0, 3)
            ' With all three characters selected, "z" replaces them all.
            Press(box, "z"c)
            Assert.Equal("Z", box.Text)
        End Using
    End Sub
End Class

Public Class SortableListviewTests
    <Fact>
    Public Sub ColumnClicksSortAscendingThenDescending()
        Dim list As New SortableListview()
        list.Columns.Add(New ColHeader("Item", 60, HorizontalAlignment.Left, False))
        list.Columns.Add(New ColHeader("Qty", 40, HorizontalAlignment.Right, False))
        For Each row In {"NUT,1", "BOLT,3", "WIDGET,2"}
            list.Items.Add(New ListViewItem(row.Split(","c)))
        Next
        Using Shown(list)
            Dim order = Function() String.Join(" ", list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
            ' The first click on a column sorts ascending and the second descending; a new column
            ' starts ascending, so Qty 1, 2, 3 gives NUT WIDGET BOLT.
            Raise(list, "OnColumnClick", New ColumnClickEventArgs(0))
            Assert.Equal("BOLT NUT WIDGET", order())
            Raise(list, "OnColumnClick", New ColumnClickEventArgs(0))
            Assert.Equal("WIDGET NUT BOLT", order())
            Raise(list, "OnColumnClick", New ColumnClickEventArgs(1))
            Assert.Equal("NUT WIDGET BOLT", order())
        End Using
    End Sub
End Class
