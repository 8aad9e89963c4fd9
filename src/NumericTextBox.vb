' Restricts a text box to numeric input, using the separators and sign of the current culture, and
' checks the whole value when focus leaves. OnKeyPress filters each keystroke. Validating parses
' the text as a Decimal. Based on the option fields set through the public properties, it turns
' the text red, clears it, raises InvalidNumericError or NegativeValueError, and cancels the focus
' change. The read-only value properties parse the text again on each read and return 0 or False
' instead of throwing.
Imports System.ComponentModel
Imports System.Drawing

Partial Public Class NumericTextBox
    Inherits WMS_RF3_ControlLibrary.CSTextBox

    ''' <summary>
    ''' Captured when the instance is constructed; Validating restores it at the start of each check
    ''' so red from an earlier failure does not persist.
    ''' </summary>
    Private m_OriginalForeColor As Color = Me.ForeColor
    Private m_ShowNegativeNumbersInRed As Boolean = True
    Private m_ShowInvalidNumbersInRed As Boolean = True
    Private m_ShowInvalidNumericErrorMessage As Boolean = True
    Private m_ClearIfInvalid As Boolean = True
    Private m_AllowSpace As Boolean = False
    Private m_AllowNegative As Boolean = False

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    '*************************************************************************
    '
    '                           Public Interface
    '
    '*************************************************************************

    Public Property ShowNegativeNumbersInRead() As Boolean
        Get
            Return Me.m_ShowNegativeNumbersInRed
        End Get
        Set(ByVal Value As Boolean)
            Me.m_ShowNegativeNumbersInRed = Value
        End Set
    End Property

    Public Property ShowInvalidNumbersInRed() As Boolean
        Get
            Return Me.m_ShowInvalidNumbersInRed
        End Get
        Set(ByVal Value As Boolean)
            Me.m_ShowInvalidNumbersInRed = Value
        End Set
    End Property

    Public Property ShowInvalidNumericErrorMessage() As Boolean
        Get
            Return Me.m_ShowInvalidNumericErrorMessage
        End Get
        Set(ByVal Value As Boolean)
            Me.m_ShowInvalidNumericErrorMessage = Value
        End Set
    End Property

    Public Property ClearIfInvalid() As Boolean
        Get
            Return Me.m_ClearIfInvalid
        End Get
        Set(ByVal Value As Boolean)
            Me.m_ClearIfInvalid = Value
        End Set
    End Property

    Public Property AllowSpace() As Boolean
        Get
            Return Me.m_AllowSpace
        End Get
        Set(ByVal Value As Boolean)
            Me.m_AllowSpace = Value
        End Set
    End Property

    Public Property AllowNegative() As Boolean
        Get
            Return Me.m_AllowNegative
        End Get
        Set(ByVal Value As Boolean)
            Me.m_AllowNegative = Value
        End Set
    End Property


    '*************************************************************************
    '
    '                           Events/Overrides
    '
    '*************************************************************************

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

        ' The base handlers run before the filter below, so this method can only add a rejection;
        ' it never sets Handled back to False.
        MyBase.OnKeyPress(e)

        Dim DecimalPos As Integer
        Dim DecimalSeparator As String
        Dim GroupSeparator As String
        Dim KeyText As String
        Dim NegativeSign As String

        ' The separators and sign are read at each keypress, so they follow the culture that is
        ' current at that moment.
        Dim ni As System.Globalization.NumberFormatInfo = _
            System.Globalization.CultureInfo.CurrentCulture.NumberFormat

        DecimalSeparator = ni.NumberDecimalSeparator
        GroupSeparator = ni.NumberGroupSeparator
        NegativeSign = ni.NegativeSign

        DecimalPos = -1

        KeyText = e.KeyChar.ToString

        ' Digits are always allowed
        If Char.IsDigit(e.KeyChar) Then Exit Sub

        ' do nothing right now, handled by causing subclasses
        If KeyText.Equals(GroupSeparator) Then Exit Sub

        ' Only one decimal separator is accepted. A second one is rejected while the text already
        ' contains one outside the selection that the key replaces.
        If KeyText.Equals(DecimalSeparator) Then
            DecimalPos = Me.Text.IndexOf(DecimalSeparator)
            ' Example: with text "12.5" and nothing selected, a second "." is rejected; with "2.5"
            ' selected, the typed separator replaces the old one and is accepted.
            If DecimalPos >= 0 AndAlso Me.SelectedText.IndexOf(DecimalSeparator) < 0 Then e.Handled = True
        ElseIf KeyText.Equals(NegativeSign) Then
            ' The sign is accepted once, in any position, and replaces a selected one. Whether
            ' negatives are allowed at all is decided only in Validating.
            If Me.Text.IndexOf(NegativeSign) >= 0 AndAlso Me.SelectedText.IndexOf(NegativeSign) < 0 Then e.Handled = True
        Else
            ' Backspace passes so that characters can be deleted.
            If e.KeyChar = vbBack Then Exit Sub
            ' Ctrl+A, Ctrl+C, Ctrl+V and Ctrl+X select all, copy, paste and cut.
            If e.KeyChar = ChrW(1) OrElse e.KeyChar = ChrW(3) OrElse e.KeyChar = ChrW(22) OrElse e.KeyChar = ChrW(24) Then Exit Sub
            ' Allow the space key if requested
            If m_AllowSpace AndAlso GroupSeparator <> " " AndAlso e.KeyChar = " "c Then Exit Sub
            ' Every other key, letters included, is swallowed.
            e.Handled = True
        End If

    End Sub

    '*************************************************************************
    '
    '                           Properties
    '
    '*************************************************************************

    Public ReadOnly Property IntValue() As Integer
        Get
            Try
                ' Integer.Parse rejects fractions, so "12.7" falls through to the Decimal path and
                ' floors to 12, and "-1.5" floors to -2. Empty, non-numeric or out-of-range text
                ' returns 0.
                Return Integer.Parse(Me.Text)
            Catch e As Exception
                Try
                    Return Convert.ToInt32(Decimal.Floor(CDec(Me.Text)))
                Catch e2 As Exception
                    Return 0
                End Try
            End Try
        End Get
    End Property

    Public ReadOnly Property DecimalValue() As Decimal
        Get
            Try
                ' Empty or unparsable text reads as 0, so a caller cannot tell it from a typed
                ' zero without IsValidNumeric.
                Return Decimal.Parse(Me.Text)
            Catch e As Exception
                Return 0
            End Try
        End Get
    End Property

    Public ReadOnly Property IsInteger() As Boolean
        Get
            Try
                ' True only for whole numbers within Integer range; "3.0" and empty text both give
                ' False.
                Dim i As Integer = Integer.Parse(Me.Text)
            Catch e As Exception
                Return False
            End Try
            Return True
        End Get
    End Property

    Public ReadOnly Property IsValidNumeric() As Boolean
        Get
            Dim OK As Boolean = True
            ' Empty text counts as valid, which matches Validating, where an empty box may lose
            ' focus.
            If Me.Text = "" Then Return OK


            Try
                Dim value As Decimal = Decimal.Parse(Me.Text)
                OK = True
            Catch e As Exception
                OK = False
            End Try

            Return OK
        End Get
    End Property

    '*************************************************************************
    '
    '                           Events
    '
    '*************************************************************************

    Public Event InvalidNumericError As EventHandler
    Public Event NegativeValueError As EventHandler

    Private Sub NumericTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Validating

        Try

            Me.ForeColor = m_OriginalForeColor

            ' See if it's empty... If so, don't bitch at them

            If Me.Text = "" Then Exit Sub

            ' Throws for text that is not a number, which sends control to the Catch block; this
            ' is how invalid text is detected.
            Dim value As Decimal = Decimal.Parse(Me.Text)

            ' See if it's negative and we disallow the neg sign in this textbox

            If value < 0 Then

                ' The red is applied even when negatives are allowed, so an accepted negative
                ' keeps the red colour after focus moves.
                If Me.m_ShowNegativeNumbersInRed Then Me.ForeColor = Color.Red

                If m_AllowNegative = False Then

                    If Me.m_ClearIfInvalid Then Me.Text = ""

                    ' Handlers receive the CancelEventArgs itself as their EventArgs, before
                    ' Cancel is set.
                    RaiseEvent NegativeValueError(Me, e)
                    ' Cancelling keeps focus in the box until the value changes.
                    e.Cancel = True


                    Exit Sub

                End If

            End If

            ' Probably fine cause we'll never get here if not valid

        Catch ex As Exception

            If Me.m_ShowInvalidNumbersInRed Then Me.ForeColor = Color.Red
            ' The message is built before any clearing below, so it still shows the rejected text;
            ' the OK/Cancel choice is not read.
            If m_ShowInvalidNumericErrorMessage Then MsgBox(Me.Text & " is not a valid number!", MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "Invalid Value")
            If m_ClearIfInvalid Then Me.Text = ""

            ' Raise the event

            RaiseEvent InvalidNumericError(Me, e)

            ' Focus stays here until the text is corrected or emptied.
            e.Cancel = True

        End Try

    End Sub


End Class
