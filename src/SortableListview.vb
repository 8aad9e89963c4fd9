''' <summary>
''' Sorts the list view rows by the text of the clicked column and flips the direction on each
''' click. The click handler wraps each item with the column index in a SortWrapper, sorts the
''' wrappers with SortComparer, and re-adds the items in that order. The current direction is stored
''' in the ColHeader of that column.
''' </summary>
Public Class SortableListview

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ' This event handler enables sorting when 
    ' the header is clicked.
    Private Sub SortableListview_ColumnClick(ByVal sender As Object, _
       ByVal e As ColumnClickEventArgs) Handles MyBase.ColumnClick

        Dim oCol As ColHeader = Me.Columns(e.Column)
        ' A column built with asc False sorts ascending on its first click, and one built with
        ' True sorts descending. Every column must be a ColHeader, or the cast above fails.
        oCol.ascending = Not oCol.ascending

        Dim iCount As Integer
        Dim nCount As Integer = Me.Items.Count

        Dim cWait As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        Cursor.Show()

        ' Suspends repainting while all items are cleared and re-added.
        Me.BeginUpdate()

        Dim aList As New ArrayList
        For iCount = 0 To nCount - 1
            aList.Add(New SortWrapper(Me.Items(iCount), e.Column))
        Next
        aList.Sort(0, aList.Count, New SortWrapper.SortComparer(oCol.ascending))
        Me.Items.Clear()
        For iCount = 0 To nCount - 1
            Me.Items.Add(CType(aList(iCount), SortWrapper).sortItem)
        Next
        Me.EndUpdate()
        Cursor.Hide()
        Cursor.Current = cWait
    End Sub
End Class

Public Class ColHeader
    Inherits ColumnHeader
    Public ascending As Boolean

    Sub New(ByVal text As String, ByVal width As Integer, ByVal align As HorizontalAlignment, ByVal asc As Boolean)
        Me.Text = text
        Me.Width = width
        Me.TextAlign = align
        Me.ascending = asc
    End Sub

End Class


Public Class SortWrapper
    Friend sortItem As ListViewItem
    Friend sortColumn As Integer

    Sub New(ByVal Item As ListViewItem, ByVal iColumn As Integer)
        Me.sortItem = Item
        Me.sortColumn = iColumn
    End Sub

    ReadOnly Property Text() As String
        Get
            Return sortItem.SubItems(sortColumn).Text
        End Get
    End Property

    '===========================================
    Public Class SortComparer
        Implements IComparer
        Private ascending As Boolean

        Sub New(ByVal asc As Boolean)
            ascending = asc
        End Sub

        Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
        Implements IComparer.Compare
            Dim item1cols As SortWrapper = CType(x, SortWrapper)
            Dim item2cols As SortWrapper = CType(y, SortWrapper)

            ' Each item needs a subitem at the clicked column; index 0 is the item's own text.
            Dim item1Text As String = item1cols.sortItem.SubItems(item1cols.sortColumn).Text
            Dim item2Text As String = item2cols.sortItem.SubItems(item2cols.sortColumn).Text

            ' This is a culture-aware string comparison, so numbers sort as text: "10" comes
            ' before "9" in ascending order. Multiplying by -1 reverses the order.
            Return item1Text.CompareTo(item2Text) * CInt(IIf(ascending, 1, -1))

        End Function
    End Class
End Class
