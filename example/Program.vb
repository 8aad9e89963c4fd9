''' <summary>
''' One form with each control of the library, a label naming it, and a status line that shows a
''' date box's ErrorMsg when that box cannot read its entry.
''' </summary>
Module Program
    ''' <summary>
    ''' Shared by the three conversion-error handlers in Main; each one overwrites it, so it shows
    ''' only the latest ErrorMsg.
    ''' </summary>
    Private ReadOnly Status As New Label() With {.AutoSize = True}
    Private ReadOnly Window As New Form() With {.Text = "WMS RF3 controls", .ClientSize = New Size(440, 480)}
    ''' <summary>
    ''' Running vertical position: Place moves it past each control it adds, and Main reads it last
    ''' to put Status below every row.
    ''' </summary>
    Private Top As Integer = 10

    Sub Main()
        Dim dateBox As New DateTextBox() With {.DateFormat = "dd/MM/yyyy"}
        Dim dateBox2 As New DateTextBox2()
        Dim expiryBox As New ExpiryDateTextBox()
        ' The lambda captures the box and reads ErrorMsg only when the event fires, so it gets
        ' that failure's message.
        AddHandler dateBox.DateConversionError, Sub() Status.Text = dateBox.ErrorMsg
        AddHandler dateBox2.DateConversionError, Sub() Status.Text = dateBox2.ErrorMsg
        AddHandler expiryBox.DateConversionError, Sub() Status.Text = expiryBox.ErrorMsg

        Dim comboBox As New UpperCaseComboBox()
        comboBox.Items.AddRange(New Object() {"PALLET", "CASE", "EACH"})

        Dim listView As New SortableListview() With {.Size = New Size(260, 110)}
        listView.Columns.Add(New ColHeader("Item", 120, HorizontalAlignment.Left, False))
        listView.Columns.Add(New ColHeader("Qty", 60, HorizontalAlignment.Right, False))
        listView.Items.Add(New ListViewItem(New String() {"WIDGET", "12"}))
        listView.Items.Add(New ListViewItem(New String() {"BOLT", "300"}))
        listView.Items.Add(New ListViewItem(New String() {"NUT", "45"}))

        Place("DateTextBox (dd/MM/yyyy)", dateBox)
        Place("DateTextBox2", dateBox2)
        Place("ExpiryDateTextBox", expiryBox)
        Place("NumericTextBox", New NumericTextBox())
        Place("DecimalTextBox", New DecimalTextBox())
        Place("SignedDecimalTextBox", New SignedDecimalTextBox())
        Place("MultiLineTextBox", New MultiLineTextBox())
        Place("UpperCaseTextBox", New UpperCaseTextBox())
        Place("UpperCaseComboBox", comboBox)
        Place("SortableListview", listView)
        ' Set after the last Place call, so Top is already below the last control.
        Status.Location = New Point(10, Top)
        Window.Controls.Add(Status)
        ' Blocks until the window is closed.
        Application.Run(Window)
    End Sub

    Private Sub Place(ByVal name As String, ByVal ctl As Control)
        ' The label sits 3 pixels lower than the control so that its text lines up with the
        ' control's text.
        Window.Controls.Add(New Label() With {.Text = name, .Location = New Point(10, Top + 3), .AutoSize = True})
        ctl.Location = New Point(170, Top)
        Window.Controls.Add(ctl)
        ' For example, a 20-pixel control placed at Top 10 puts the next row at 42.
        Top += ctl.Height + 12
    End Sub
End Module
