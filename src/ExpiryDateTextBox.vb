''' <summary>
''' Turns shorthand typed into the box into a date when the control validates, storing it for
''' DateValue and usually rewriting Text in a digit-only pattern. The entry is read by its shape:
''' one to three characters are days from today, "9999" is the maximum date, four digits are month
''' and two-digit year, six or eight digits are split in DateFormat's order, and anything else goes
''' to CDate. Validation never cancels focus; each outcome sets ErrorCode and ErrorMsg, and failures
''' also raise DateConversionError. DateFormat comes from its setter or, when empty, from
''' Determine_DateFormat's reading of the registry.
''' </summary>
Public Class ExpiryDateTextBox

    ''' <summary>
    ''' Stands for no date: each validation resets DateValue to it first, so empty text or a failed
    ''' conversion leaves it there rather than the previous date.
    ''' </summary>
    Private Const NULL_DATE As Date = #1/1/1900#
    Private Const MAX_DATE As Date = #12/31/2999#

    ''' <summary>
    ''' Empty means not yet determined; Validating fills it from Determine_DateFormat on first use,
    ''' while the DateValue setter formats with it as it stands.
    ''' </summary>
    Private mDateFormat As String = ""
    Private mDateValue As Date = NULL_DATE

    ''' <summary>
    ''' 0 means success; -1 marks a rejected DateFormat and -2 to -5 mark the failing branches of
    ''' Validating.
    ''' </summary>
    Private mErrorCode As Integer
    Private mErrorMsg As String
    Public Event DateConversionError As EventHandler
    ''' <summary>
    ''' The events carry empty EventArgs, so ErrorCode and ErrorMsg are set before either event is
    ''' raised and handlers read them from the control.
    ''' </summary>
    Protected Overridable Sub OnDateConversionError(ByVal e As EventArgs)
        RaiseEvent DateConversionError(Me, e)
    End Sub


    Public Event DateConfigError As EventHandler
    Protected Overridable Sub OnDateConfigError(ByVal e As EventArgs)
        RaiseEvent DateConfigError(Me, e)
    End Sub


    Public Property DateValue() As Date
        Get
            Return (mDateValue)
        End Get
        Set(ByVal Value As Date)
            ' Setting a date also clears any earlier error and rewrites Text; Determine_DateFormat
            ' is not called here.
            mDateValue = Value
            Me.Text = Format(Value, mDateFormat)
            mErrorCode = 0
            mErrorMsg = ""
        End Set
    End Property

    Public Property DateFormat() As String
        Get
            Return (mDateFormat)
        End Get
        Set(ByVal Value As String)
            ' An unlisted format leaves mDateFormat unchanged and reports -1 through
            ' DateConfigError instead of throwing.
            Select Case Value
                Case "SYSTEM", ""
                    mDateFormat = ""
                    Determine_DateFormat()
                Case "ddMMyy", "ddMMyyyy", "MMddyy", "MMddyyyy", "yyMMdd", "yyyyMMdd"
                    mDateFormat = Value
                Case Else
                    mErrorCode = -1
                    mErrorMsg = "Invalid date format. Date Formats must be composed of 'dd', 'MM', and 'yyyy' components only."
                    OnDateConfigError(New EventArgs())
            End Select
        End Set

    End Property

    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return (mErrorCode)
        End Get
    End Property

    Public ReadOnly Property ErrorMsg() As String
        Get
            Return (mErrorMsg)
        End Get
    End Property

    Private Sub ExpiryDateTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Validating
        ' No Cancel will occur.
        Dim strDay As String
        Dim strMonth As String
        Dim strYear As String
        Dim intValueLength As Integer
        Dim datValue As Object
        Dim txtValue As String = Trim(Me.Text)

        Me.Text = Trim(txtValue)
        intValueLength = Len(txtValue)


        ' Set the error message & values to defaults.
        mErrorCode = 0
        mErrorMsg = ""
        mDateValue = NULL_DATE

        If intValueLength = 0 Then
            Exit Sub
        End If

        ' Just validate the date value. If valid, simply reformat based on mDateFormat.
        If mDateFormat = "" Then Determine_DateFormat()

        ' Short entries are offsets in days from today, so "30" gives the date thirty days ahead;
        ' IsNumeric also accepts "-5", which gives five days back.
        If intValueLength < 4 And intValueLength > 0 Then
            ' Probably a number of days for expiration date.
            If Not IsNumeric(txtValue) Then
                mErrorCode = -2
                mErrorMsg = txtValue & " is not an integer."
                OnDateConversionError(New EventArgs())
            Else
                datValue = DateAdd(DateInterval.Day, CDbl(txtValue), Now.Date)
                Me.Text = Format(datValue, mDateFormat)
                mErrorMsg = txtValue & " converted to " & Me.Text & " using format '" & mDateFormat & "'."
                mDateValue = datValue
            End If
        Else
            ' This is checked before the four-digit branch, which would read 99 as a month and
            ' fail.
            If txtValue = "9999" Then
                datValue = MAX_DATE
                Me.Text = Format(datValue, mDateFormat)
                mErrorMsg = txtValue & " converted to " & Me.Text & " using format '" & mDateFormat & "'."
                mDateValue = datValue
            Else


                ' Try to convert according to imbedded date values in the sting.
                Dim intBaseYear As Integer = CInt(Int(Now.Year / 100) * 100)
                ' Four digits are read as month then two-digit year whatever DateFormat says;
                ' month 00 or 13 makes the Date constructor throw, which is reported as -3.
                If intValueLength = 4 And IsNumeric(txtValue) Then
                    strMonth = txtValue.Substring(0, 2)
                    strYear = txtValue.Substring(2, 2)
                    Try

                        ' Day 1 of the month, plus one month, minus one day, gives that month's
                        ' last day, so month 02 lands on the 28th or 29th depending on leap years,
                        ' and month 12 rolls into the next year and back.
                        datValue = New Date(intBaseYear + CInt(strYear), CInt(strMonth), 1)
                        datValue = DateAdd(DateInterval.Month, 1.0, datValue)
                        datValue = DateAdd(DateInterval.Day, -1, datValue)
                    Catch ex As Exception
                        mErrorCode = -3
                        mErrorMsg = txtValue & " is not a valid date in the 'mmyy' format."
                        OnDateConversionError(New EventArgs())
                        Exit Sub
                    End Try
                    Me.Text = Format(datValue, mDateFormat)
                    mErrorMsg = txtValue & " converted to " & Me.Text & " using format '" & mDateFormat & "'."
                    mDateValue = datValue
                Else
                    ' The year width comes from the digit count, not from DateFormat, so eight
                    ' digits under ddMMyy still read a four-digit year at the end.
                    If ((intValueLength = 6) Or (intValueLength = 8)) And IsNumeric(txtValue) Then
                        Dim intYearLength As Integer
                        Select Case intValueLength
                            Case 6
                                intYearLength = 2
                            Case 8
                                intYearLength = 4
                        End Select
                        Select Case mDateFormat
                            Case "yyMMdd", "yyyyMMdd"
                                strYear = txtValue.Substring(0, intYearLength)
                                strMonth = txtValue.Substring(intYearLength, 2)
                                strDay = txtValue.Substring(intYearLength + 2, 2)
                            Case "ddMMyy", "ddMMyyyy"
                                strDay = txtValue.Substring(0, 2)
                                strMonth = txtValue.Substring(2, 2)
                                strYear = txtValue.Substring(4, intYearLength)
                            Case Else
                                strMonth = txtValue.Substring(0, 2)
                                strDay = txtValue.Substring(2, 2)
                                strYear = txtValue.Substring(4, intYearLength)
                        End Select
                        Try
                            If intYearLength = 2 Then
                                ' intBaseYear truncates the current year to its century, so for
                                ' any current year from 2000 to 2099 a typed "25" means 2025.
                                datValue = New Date(intBaseYear + CInt(strYear), CInt(strMonth), CInt(strDay))
                            Else
                                datValue = New Date(CInt(strYear), CInt(strMonth), CInt(strDay))
                            End If
                        Catch exIn As Exception
                            mErrorCode = -4
                            mErrorMsg = txtValue & " is not a valid date in the format '" & mDateFormat & "'."
                            OnDateConversionError(New EventArgs())
                            Exit Sub
                        End Try
                        ' Unlike the other successful branches, this one leaves Text as the digits
                        ' were typed.
                        mErrorMsg = txtValue & " is a valid date."
                        mDateValue = datValue
                    Else
                        ' Any text that is not a three-character-or-shorter entry, "9999", or a
                        ' four-, six- or eight-digit number ends up here, and CDate parses it by
                        ' the current culture's rules.
                        Try
                            ' String is a product code, special note or non-date value.
                            datValue = CDate(txtValue)
                        Catch ex As Exception
                            mErrorCode = -5
                            mErrorMsg = txtValue & " cannot be converted to a valid date."
                            OnDateConversionError(New EventArgs())
                            Exit Sub
                        End Try
                        mDateValue = datValue
                        Me.Text = Format(datValue, mDateFormat)
                        mErrorMsg = txtValue & " converted to " & Me.Text & " using format " & mDateFormat & "."
                    End If ' Is it a valid date.
                End If 'mmyy
            End If ' Is it 9999
        End If ' Probably days for expiration.
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Maps the machine's short date pattern to one of the six supported formats by comparing where
    ''' Y, M and D first appear: "dd/MM/yyyy" upper-cases to D at 1, M at 4 and Y at 7, giving
    ''' ddMMyyyy.
    ''' </summary>
    Private Sub Determine_DateFormat()
        Dim intDayPos As Integer
        Dim intMonthPos As Integer
        Dim intFirstYPos As Integer
        Dim intYearPos As Integer
        Dim strDateOrder As String = ""

        ' Determine date format base on the local machine setting
        ' for "Short date format".
        strDateOrder = CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\nls\overrides", "SSDte", ""))
        ' Registry.GetValue returns the empty default when the value is missing and Nothing when
        ' the key is, and CStr turns Nothing into "", so both cases fall back to MMddyy.
        If strDateOrder = "" Then strDateOrder = "MMddyy"
        strDateOrder = UCase(strDateOrder)
        intFirstYPos = InStr(strDateOrder, "Y")
        ' InStr is 1-based and returns 0 when nothing is found, so this equals the first Y
        ' position only when the year starts with four Ys, which selects the four-digit variants
        ' below.
        intYearPos = InStr(strDateOrder, "YYYY")
        intMonthPos = InStr(strDateOrder, "M")
        intDayPos = InStr(strDateOrder, "D")

        If intFirstYPos < intMonthPos And intMonthPos < intDayPos Then
            If intYearPos = intFirstYPos Then
                mDateFormat = "yyyyMMdd"
            Else
                mDateFormat = "yyMMdd"
            End If
        ElseIf intDayPos < intMonthPos And intMonthPos < intFirstYPos Then
            If intYearPos = intFirstYPos Then
                mDateFormat = "ddMMyyyy"
            Else
                mDateFormat = "ddMMyy"
            End If
        Else
            ' Any order other than year-month-day or day-month-year, including a pattern missing
            ' one of the letters, ends up month first.
            If intYearPos = intFirstYPos Then
                mDateFormat = "MMddyyyy"
            Else
                mDateFormat = "MMddyy"
            End If
        End If
    End Sub
End Class
