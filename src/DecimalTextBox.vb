''' <summary>
''' Filters typing to number-like keys and, when the control validates, parses the text as a Decimal
''' in the current culture, cancelling focus loss on failure. OnKeyPress limits which characters go
''' in and how many decimal separators and negative signs there are, but not where they sit, so the
''' Validating handler's parse is what finally decides validity. AllowNegative is read only there,
''' and the minus key passes the key filter whatever it is set to. IntValue, DecimalValue and
''' IsValidNumeric parse the current text on each read and never throw.
''' </summary>
Public Class DecimalTextBox

    Private m_ShowInvalidNumericErrorMessage As Boolean = True
    Private m_ClearIfInvalid As Boolean = True
    Private m_AllowSpace As Boolean = False
    Private m_AllowNegative As Boolean = False

    Public Property ShowInvalidNumericErrorMessage() As Boolean
        Get
            Return m_ShowInvalidNumericErrorMessage
        End Get
        Set(ByVal value As Boolean)
            m_ShowInvalidNumericErrorMessage = value
        End Set
    End Property

    Public Property ClearIfInvalid() As Boolean
        Get
            Return m_ClearIfInvalid
        End Get
        Set(ByVal value As Boolean)
            m_ClearIfInvalid = value
        End Set
    End Property

    Public Property AllowSpace() As Boolean
        Get
            Return m_AllowSpace
        End Get
        Set(ByVal value As Boolean)
            m_AllowSpace = value
        End Set
    End Property

    Public Property AllowNegative() As Boolean
        Get
            Return m_AllowNegative
        End Get
        Set(ByVal value As Boolean)
            m_AllowNegative = value
        End Set
    End Property

    ''' <summary>
    ''' Digits, the group separator, backspace and the select-all, copy, paste and cut shortcuts
    ''' always pass, and only one decimal separator and one negative sign may be in the text, a
    ''' selected one being replaced. Every other key is swallowed. Separators come from the
    ''' current culture, so they follow regional settings.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' KeyPress subscribers run first, and the filter below only ever sets Handled to True and
        ' never clears it, so a key a subscriber swallowed stays swallowed.
        MyBase.OnKeyPress(e)
        Dim formatInfo As System.Globalization.NumberFormatInfo = System.Globalization.CultureInfo.CurrentCulture.NumberFormat
        Dim decimalSeparator As String = formatInfo.NumberDecimalSeparator
        Dim groupSeparator As String = formatInfo.NumberGroupSeparator
        Dim negativeSign As String = formatInfo.NegativeSign
        Dim index As Integer = -1

        Dim KeyString As String = e.KeyChar.ToString

        If Char.IsDigit(e.KeyChar) Then
            Exit Sub
        ElseIf KeyString.Equals(groupSeparator) Then
            Exit Sub
        ElseIf KeyString.Equals(decimalSeparator) Then
            index = Me.Text.IndexOf(decimalSeparator)
            ' The check covers the whole text, not the caret position, so with "1.5" and nothing
            ' selected a second separator is refused, while selecting the "." lets the keystroke
            ' replace it.
            If index >= 0 AndAlso Me.SelectedText.IndexOf(decimalSeparator) < 0 Then
                e.Handled = True
            End If
        ElseIf KeyString.Equals(negativeSign) Then
            If Me.Text.IndexOf(negativeSign) >= 0 AndAlso Me.SelectedText.IndexOf(negativeSign) < 0 Then
                e.Handled = True
            End If
        Else
            If e.KeyChar = vbBack Then
                Exit Sub
            ElseIf e.KeyChar = ChrW(1) OrElse e.KeyChar = ChrW(3) OrElse e.KeyChar = ChrW(22) OrElse e.KeyChar = ChrW(24) Then
                Exit Sub
            ElseIf m_AllowSpace AndAlso groupSeparator <> " " AndAlso e.KeyChar = " "c Then
                Exit Sub
            Else
                e.Handled = True
            End If
        End If
    End Sub

    Public ReadOnly Property IntValue() As Integer
        Get
            Dim value As Integer
            Try
                ' Int32.Parse with default styles takes no group or decimal separators, so in a
                ' culture with comma grouping and dot decimals, text such as "1,000" or "1.5" that
                ' DecimalValue reads gives 0 here, as does empty text.
                value = Int32.Parse(Me.Text)
            Catch ex As Exception
                value = 0
            End Try
            Return value
        End Get
    End Property

    Public ReadOnly Property DecimalValue() As Decimal
        Get
            Dim value As Decimal
            Try
                ' Any parse failure, empty text included, yields 0, so a 0 alone does not show
                ' whether the text held a number; IsValidNumeric tells those cases apart.
                value = Decimal.Parse(Me.Text)
            Catch ex As Exception
                value = 0
            End Try
            Return value
        End Get
    End Property

    Public ReadOnly Property IsValidNumeric() As Boolean
        get
            Dim ReturnValue As Boolean = True
            ' Empty text counts as valid, matching the Validating handler, which lets an empty box
            ' lose focus.
            If Me.Text = "" Then
                Return ReturnValue
            Else
                Try
                    Dim value As Decimal = Decimal.Parse(Me.Text)
                    ReturnValue = True
                Catch ex As Exception
                    ReturnValue = False
                End Try

                Return ReturnValue
            End If
        end get
    End Property

    Public Event InvalidNumericError As EventHandler
    Public Event NegativeValueError As EventHandler

    Private Sub DecimalTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Validating
        Try
            If Me.Text = "" Then
                Exit Sub
            End If

            Dim value As Decimal = Decimal.Parse(Me.Text)
            ' When ClearIfInvalid is set, the text is emptied before NegativeValueError is raised,
            ' so handlers see an empty Text; Cancel then keeps focus in the box.
            If (Not m_AllowNegative) And value < 0D Then
                If m_ClearIfInvalid = True Then
                    Me.Text = ""
                End If
                RaiseEvent NegativeValueError(Me, e)
                e.Cancel = True
                Exit Sub
            End If
        Catch ex As Exception
            If m_ShowInvalidNumericErrorMessage = True Then
                ' The message is built before the clear below, so it shows the rejected text.
                MsgBox(Me.Text & " is not a valid number!", vbOKCancel + vbCritical + vbSystemModal, "Invalid Value")
            End If
            If m_ClearIfInvalid = True Then
                Me.Text = ""
            End If

            RaiseEvent InvalidNumericError(Me, e)
            e.Cancel = True
        End Try
    End Sub

End Class
