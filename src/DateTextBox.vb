''' <summary>
''' Keeps a Date alongside the text typed into a text box. DateFormat accepts only a fixed set of
''' layouts, and from the chosen one it sets the field order (YMD, DMY or MDY) and the delimiter
''' that the Validating handler uses to read input. On validation the trimmed text is read either by
''' position, as a 4-, 6- or 8-digit number, or by splitting it on the delimiter. A successful read
''' is stored in DateValue and the text is rewritten in the configured format. A failed read sets a
''' negative ErrorCode and an ErrorMsg, then raises DateConversionError. If EnforceValidDate is set,
''' a failure also clears the text and cancels validation.
''' </summary>
Public Class DateTextBox
    Inherits WMS_RF3_ControlLibrary.CSTextBox

    ''' <summary>
    ''' Used for display, and also the source of mOrderFormat and mDelimiter, which only the
    ''' DateFormat setter changes, so the three stay consistent only if the format is set through
    ''' that setter.
    ''' </summary>
    Private mDateFormat As String = "yyyy-MM-dd"
    ''' <summary>
    ''' Validation resets this to NULL_DATE before parsing, so any failed parse leaves it there.
    ''' </summary>
    Private mDateValue As Date = NULL_DATE
    Private mOrderFormat As String = "YMD"
    Private mDelimiter As String = "-"
    ''' <summary>
    ''' 0 after a successful assignment or parse; -1 bad format configuration, -3 bad four-digit
    ''' month/year, -4 bad six- or eight-digit date, -6 wrong number of delimited parts, -5
    ''' delimited parts that form no date.
    ''' </summary>
    Private mErrorCode As Integer
    ''' <summary>
    ''' A successful parse also fills this with a "converted to" note, so test ErrorCode, not
    ''' ErrorMsg, to detect failure.
    ''' </summary>
    Private mErrorMsg As String
    ''' <summary>
    ''' When False, a failed parse leaves the trimmed text as typed and DateValue at NULL_DATE.
    ''' </summary>
    Private mEnforceValidDate As Boolean = False

    ''' <summary>
    ''' Stands for "no date": assigning it, or parsing input that yields it, shows empty text.
    ''' </summary>
    Private Const NULL_DATE As Date = #01/01/1900#
    ''' <summary>
    ''' The date produced when the user types the shortcut 9999.
    ''' </summary>
    Private Const MAX_DATE As Date = #12/31/2999#

    ''' <summary>
    ''' Raised after ErrorCode and ErrorMsg are set, so handlers can read them.
    ''' </summary>
    Public Event DateConversionError As EventHandler
    Protected Overridable Sub OnDateConversionError(ByVal e As EventArgs)
        RaiseEvent DateConversionError(Me, e)
    End Sub
    ''' <summary>
    ''' Raised when DateFormat receives an unsupported value, after the error fields are set.
    ''' </summary>
    Public Event DateConfigError As EventHandler
    Protected Overridable Sub OnDateConfigError(ByVal e As EventArgs)
        RaiseEvent DateConfigError(Me, e)
    End Sub

    Property EnforceValidDate() As Boolean
        Get
            Return mEnforceValidDate
        End Get
        Set(ByVal Value As Boolean)
            mEnforceValidDate = Value
        End Set
    End Property
    Property DateValue() As Date
        Get
            Return mDateValue
        End Get
        Set(ByVal Value As Date)
            ' Writes Text immediately in the current format and clears any error, without going
            ' through validation.
            mDateValue = Value
            If mDateValue = NULL_DATE Then
                Me.Text = ""
            Else
                Me.Text = Format(Value, mDateFormat)
            End If
            mErrorCode = 0
            mErrorMsg = ""
        End Set
    End Property
    Property DateFormat() As String
        Get
            Return mDateFormat
        End Get
        Set(ByVal Value As String)
            ' The two- and four-digit-year variants of each layout share one order and delimiter,
            ' because the parser decides the year width from the input itself. The current Text is
            ' not reformatted here, and a successful set leaves ErrorCode unchanged.
            Select Case Value
                Case "yyyy-MM-dd", "yy-MM-dd"
                    mOrderFormat = "YMD"
                    mDelimiter = "-"
                    mDateFormat = Value
                Case "yyyy/MM/dd", "yy/MM/dd"
                    mOrderFormat = "YMD"
                    mDelimiter = "/"
                    mDateFormat = Value
                Case "yyyy.MM.dd", "yy.MM.dd"
                    mOrderFormat = "YMD"
                    mDelimiter = "."
                    mDateFormat = Value
                Case "yyyyMMdd", "yyMMdd"
                    mOrderFormat = "YMD"
                    mDelimiter = ""
                    mDateFormat = Value
                Case "dd-MM-yyyy", "dd-MM-yy"
                    mOrderFormat = "DMY"
                    mDelimiter = "-"
                    mDateFormat = Value
                Case "dd/MM/yyyy", "dd/MM/yy"
                    mOrderFormat = "DMY"
                    mDelimiter = "/"
                    mDateFormat = Value
                Case "dd.MM.yyyy", "dd.MM.yy"
                    mOrderFormat = "DMY"
                    mDelimiter = "."
                    mDateFormat = Value
                Case "ddMMyyyy", "ddMMyy"
                    mOrderFormat = "DMY"
                    mDelimiter = ""
                    mDateFormat = Value
                Case "MM-dd-yyyy", "MM-dd-yy"
                    mOrderFormat = "MDY"
                    mDelimiter = "-"
                    mDateFormat = Value
                Case "MM/dd/yyyy", "MM/dd/yy"
                    mOrderFormat = "MDY"
                    mDelimiter = "/"
                    mDateFormat = Value
                Case "MM.dd.yyyy", "MM.dd.yy"
                    mOrderFormat = "MDY"
                    mDelimiter = "."
                    mDateFormat = Value
                Case "MMddyyyy", "MMddyy"
                    mOrderFormat = "MDY"
                    mDelimiter = ""
                    mDateFormat = Value
                ' An unsupported value blanks the format, the order and the delimiter. With no
                ' delimiter, every delimited entry then fails with -6. With no order, six- and
                ' eight-digit entries match no case and fail with -4.
                Case Else
                    mOrderFormat = ""
                    mDelimiter = ""
                    mDateFormat = ""
                    mErrorCode = -1
                    mErrorMsg = "Invalid date format. Date Formats must be composed of 'dd', 'MM', and 'yyyy' components only, and the '-', '/', '.' as the delimiter or no delimiter."
                    OnDateConfigError(New System.EventArgs)
            End Select
        End Set
    End Property
    ReadOnly Property ErrorCode() As Integer
        Get
            Return mErrorCode
        End Get
    End Property
    ReadOnly Property ErrorMsg() As String
        Get
            Return mErrorMsg
        End Get
    End Property

    Private Sub DateTextBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        ' Selects the whole text on entry, so the first keystroke replaces the previous date.
        Me.Select(0, Me.Text.Length)
    End Sub

    Private Sub DateTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Validating
        Dim strText As String = Trim(Me.Text)
        ' The trimmed text is written back before parsing, so even a rejected entry loses its
        ' surrounding spaces.
        Me.Text = Trim(strText)

        Dim intLen As Integer = Len(strText)
        Dim intBaseYear As Integer
        Dim strDate As String
        Dim strMonth As String
        Dim strYear As String
        Dim strDay As String
        Dim datValue As Date
        Dim aryDate() As String

        ' Resetting here means every exit path leaves either a fresh error or a fresh value.
        mErrorCode = 0
        mErrorMsg = ""
        mDateValue = NULL_DATE
        If intLen = 0 Then
            Me.Text = ""
        Else
            ' Checked before numeric parsing, so 9999 is not read as a four-digit month/year.
            If strText = "9999" Then
                datValue = MAX_DATE
                Me.Text = Format(datValue, mDateFormat)
                mErrorMsg = strText & " converted to " & _
                            Me.Text & " using format '" & _
                            mDateFormat & "'."
                mDateValue = datValue
            Else
                strDay = ""
                strMonth = ""
                strYear = ""
                ' Current century: in 2025, Int(20.25) * 100 = 2000, so two-digit years map to
                ' 2000–2099.
                intBaseYear = Int(Now.Year / 100) * 100
                strDate = ""

                ' Whole numbers without separators are read by position according to their length.
                ' Anything else, such as 24-3-15 or 12.5, goes to the delimiter split below.
                If IsNumeric(strText) And Int(Val(strText)) = Val(strText) Then
                    ' Four digits mean a month and year and resolve to the last day of that month.
                    ' YMD reads them as YYMM; every other order, including an empty one, reads
                    ' MMYY.
                    If intLen = 4 Then
                        Select Case mOrderFormat
                            Case "YMD"
                                strYear = strText.Substring(0, 2)
                                strMonth = strText.Substring(2, 2)
                                strDate = "YYMM"
                            Case Else
                                strMonth = strText.Substring(0, 2)
                                strYear = strText.Substring(2, 2)
                                strDate = "MMYY"
                        End Select
                        Try
                            ' First of the month, plus one month, minus one day. For example, 2402
                            ' under YMD in the 2000s gives 2024-02-01, then 2024-03-01, then
                            ' 2024-02-29. A month of 00 or 13 throws and ends in -3.
                            datValue = New DateTime(intBaseYear + CInt(strYear), CType(strMonth, Integer), 1)
                            datValue = DateAdd(DateInterval.Month, 1, datValue)
                            datValue = DateAdd(DateInterval.Day, -1, datValue)
                        Catch xUnknown As Exception
                            mErrorCode = -3
                            mErrorMsg = strText & " is not a valid date in the " & strDate & " format."
                            OnDateConversionError(New System.EventArgs)
                            If mEnforceValidDate Then
                                Me.Text = ""
                                e.Cancel = True
                            End If
                            Return
                        End Try
                    Else
                        ' Six digits carry a two-digit year and eight digits a four-digit year.
                        ' Any other length sets no parts, so converting the empty strings below
                        ' throws and fails with -4.
                        If intLen = 6 Then
                            Select Case mOrderFormat
                                Case "YMD"
                                    strYear = strText.Substring(0, 2)
                                    strMonth = strText.Substring(2, 2)
                                    strDay = strText.Substring(4, 2)
                                    strDate = "YYMMDD"
                                Case "DMY"
                                    strDay = strText.Substring(0, 2)
                                    strMonth = strText.Substring(2, 2)
                                    strYear = strText.Substring(4, 2)
                                    strDate = "DDMMYY"
                                Case "MDY"
                                    strMonth = strText.Substring(0, 2)
                                    strDay = strText.Substring(2, 2)
                                    strYear = strText.Substring(4, 2)
                                    strDate = "MMDDYY"
                            End Select
                        End If
                        If intLen = 8 Then
                            Select Case mOrderFormat
                                Case "YMD"
                                    strYear = strText.Substring(0, 4)
                                    strMonth = strText.Substring(4, 2)
                                    strDay = strText.Substring(6, 2)
                                    strDate = "YYYYMMDD"
                                Case "DMY"
                                    strDay = strText.Substring(0, 2)
                                    strMonth = strText.Substring(2, 2)
                                    strYear = strText.Substring(4, 4)
                                    strDate = "DDMMYYYY"
                                Case "MDY"
                                    strMonth = strText.Substring(0, 2)
                                    strDay = strText.Substring(2, 2)
                                    strYear = strText.Substring(4, 4)
                                    strDate = "MMDDYYYY"
                            End Select
                        End If

                        Try
                            If intLen = 6 Then
                                ' The two-digit year is added to the current century, so 150324
                                ' under DMY gives 15 March 2024 in the 2000s.
                                datValue = New DateTime(intBaseYear + CInt(strYear), CInt(strMonth), CInt(strDay))
                            Else
                                datValue = New DateTime(CInt(strYear), CInt(strMonth), CInt(strDay))
                            End If
                        Catch xUnknown As Exception
                            mErrorCode = -4
                            mErrorMsg = strText & " is not a valid date in the " & strDate & " format."
                            OnDateConversionError(New System.EventArgs)
                            If mEnforceValidDate Then
                                Me.Text = ""
                                e.Cancel = True
                            End If
                            Return
                        End Try
                    End If

                Else
                    ' The entry must split into exactly three parts on the configured delimiter,
                    ' or it fails with -6. With no delimiter it stays one part and always fails.
                    aryDate = Split(strText, mDelimiter)
                    If aryDate.Length <> 3 Then
                        mErrorCode = -6
                        mErrorMsg = strText & " is not a valid date in the " & mDateFormat & " format."
                        OnDateConversionError(New System.EventArgs)
                        If mEnforceValidDate Then
                            Me.Text = ""
                            e.Cancel = True
                        End If
                        Return
                    End If

                    ' Parts are taken in the configured order. Single-digit days and months such
                    ' as 2024-3-5 are accepted because only the part count was checked.
                    Select Case mOrderFormat
                        Case "YMD"
                            strYear = aryDate(0)
                            strMonth = aryDate(1)
                            strDay = aryDate(2)
                        Case "DMY"
                            strDay = aryDate(0)
                            strMonth = aryDate(1)
                            strYear = aryDate(2)
                        Case "MDY"
                            strMonth = aryDate(0)
                            strDay = aryDate(1)
                            strYear = aryDate(2)
                    End Select

                    Try
                        ' Any year not exactly four characters long, such as 5, 24 or 024, is
                        ' added to the current century, so 24/3/15 under YMD gives 2024-03-15.
                        ' Non-numeric parts or out-of-range values throw and fail with -5.
                        If strYear.Length <> 4 Then
                            datValue = New DateTime(intBaseYear + CInt(strYear), CInt(strMonth), CInt(strDay))
                        Else
                            datValue = New DateTime(CInt(strYear), CInt(strMonth), CInt(strDay))
                        End If
                    Catch xUnknown As Exception
                        mErrorCode = -5
                        mErrorMsg = strText & " is not a valid date in the " & mDateFormat & " format."
                        OnDateConversionError(New System.EventArgs)
                        If mEnforceValidDate Then
                            Me.Text = ""
                            e.Cancel = True
                        End If
                        Return
                    End Try
                End If

                ' Stored only after a successful parse. The text is then rewritten in the display
                ' format, so 24-3-5 under yyyy-MM-dd shows as 2024-03-05.
                mDateValue = datValue

                ' A parse that yields 1900-01-01 cannot be told apart from no date, so it displays
                ' as empty.
                If datValue = NULL_DATE Then
                    Me.Text = ""
                Else
                    Me.Text = Format(datValue, mDateFormat)
                End If
                ' Success also sets ErrorMsg while ErrorCode stays 0.
                mErrorMsg = strText & " converted to " & _
                            Me.Text & " using format " & _
                            mDateFormat & "."
            End If
        End If
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


End Class
