Imports System.Globalization

Public Class SignedDecimalTextBox

    Private numberFormatInfo As NumberFormatInfo = CultureInfo.CurrentCulture.NumberFormat
    Private decimalSeparator As String = numberFormatInfo.NumberDecimalSeparator
    Private negativeSign As String = numberFormatInfo.NegativeSign
    ''' <summary>
    ''' Digits, the sign keys, space and backspace only. "." is rejected here, and KeyUp inserts the
    ''' decimal point itself.
    ''' </summary>
    Private ValidKeys As String = "0123456789+- " & Chr(Keys.Back)
    Private m_DecimalPlaces As Integer = 2

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    '*************************************************************************
    '
    '                           Public Interface
    '
    '*************************************************************************

    Public Property DecimalSign() As Char
        Get
            Return CChar(Me.btnSign.Text)
        End Get
        Set(ByVal Value As Char)
            If Value = "+" Or Value = "-" Then
                Me.btnSign.Text = Value
            Else
                Me.btnSign.Text = "-"
            End If
        End Set
    End Property

    Public ReadOnly Property DecimalValue() As Decimal
        Get
            ' The sign is joined to the text, e.g. "-" and "12.34" give -12.34. The text always has
            ' a "." point, whatever the culture. This throws when the text does not convert, e.g.
            ' when it is empty.
            Return Decimal.Parse(Me.btnSign.Text & Me.txtDecimal.Text, CultureInfo.InvariantCulture)
        End Get
    End Property

    Public Property DecimalPlaces() As Integer
        Get
            Return m_DecimalPlaces
        End Get
        Set(ByVal Value As Integer)
            ' There is no range check. The value is read at each KeyUp, so a change applies on the
            ' next keystroke.
            m_DecimalPlaces = Value
        End Set
    End Property

    Public Property DecimalText() As String
        Get
            Return Me.txtDecimal.Text
        End Get
        Set(ByVal Value As String)
            Me.txtDecimal.Text = Value
        End Set
    End Property

    '*************************************************************************
    '
    '                           Events/Overrides
    '
    '*************************************************************************

    Private Sub btnSign_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSign.Click
        If Me.btnSign.Text = "+" Then
            Me.btnSign.Text = "-"
        Else
            Me.btnSign.Text = "+"
        End If
    End Sub

    Private Sub txtDecimal_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDecimal.GotFocus
        ' Without this, if user clicks into text box, character is placed at start of text instead of end.
        Me.txtDecimal.SelectionStart = Me.txtDecimal.Text.Length
    End Sub

    Private Sub txtDecimal_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDecimal.KeyPress
        If ValidKeys.IndexOf(e.KeyChar) < 0 Then
            ' Key is not a valid keypress
            e.Handled = True
            Exit Sub
        End If

        ' Sign keys only set the button and never enter text. Space toggles the sign.
        If e.KeyChar = "+" Or e.KeyChar = "-" Then
            ' A sign key was pressed
            Me.btnSign.Text = e.KeyChar
            e.Handled = True
        ElseIf e.KeyChar = " " Then
            ' Spacebar was pressed
            If Me.btnSign.Text = "+" Then
                Me.btnSign.Text = "-"
            Else
                Me.btnSign.Text = "+"
            End If
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Digits shift in from the right. With 2 places, typing 5 into "0.01" gives "0.015",
    ''' compressed to "015" and shown as "0.15". Typing 3 next gives "1.53".
    ''' </summary>
    Private Sub txtDecimal_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDecimal.KeyUp
        'Format this length so it always has a fixed decimal point and place holders for front zeros.
        Dim parts As String() = Split(Me.txtDecimal.Text, ".")
        Dim goodStr As String
        If parts.Length = 2 Then
            ' If user enters decimal number before entering anything later, compress it
            If Val(parts(0)) = 0 Then parts(0) = ""
            ' A zero fraction is dropped only when there is no whole part, so "1.000" becomes
            ' "1000" and then "10.00". A backspace from "0.15" leaves "0.1", which becomes "1"
            ' and then "0.01".
            If parts(0) = "" And Val(parts(1)) = 0 Then parts(1) = ""
            goodStr = parts(0) & parts(1)
        Else
            goodStr = Me.txtDecimal.Text
        End If

        ' Erase leading zeros for interpretation
        If Val(goodStr) = 0 Then goodStr = ""

        'Index of where we want to insert the decimal (counting from the right).
        Dim index As Integer = goodStr.Length

        ' Content in text box is longer than number of decimal places, 
        ' so insert a decimal point between characters first and last decimal place.
        If index > m_DecimalPlaces Then
            Me.txtDecimal.Text = goodStr.Substring(0, index - m_DecimalPlaces) & "." & goodStr.Substring(index - m_DecimalPlaces, m_DecimalPlaces)
        Else
            ' Content is less than the number of decimal places, fill with zeros.
            Me.txtDecimal.Text = "0." & goodStr.PadLeft(m_DecimalPlaces, "0"c)
        End If

        ' Make sure cursor stays at the end of the change.
        Me.txtDecimal.SelectionStart = Me.txtDecimal.Text.Length
    End Sub

End Class
