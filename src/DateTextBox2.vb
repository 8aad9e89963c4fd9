''' <summary>
''' Parses whatever the user types with CDate, so the accepted input layouts follow the current
''' culture, and DateFormat only controls how the result is redisplayed. Validation, the 9999
''' shortcut, the 1900-01-01 no-date value, the error fields and the events follow the same pattern
''' as DateTextBox. Unlike DateTextBox, a failed parse under EnforceValidDate cancels validation but
''' keeps the typed text.
''' </summary>
Public Class DateTextBox2
    Inherits WMS_RF3_ControlLibrary.CSTextBox

    ''' <summary>
    ''' A named format for VB's Format; setting DateFormat to SYSTEM or an empty value returns it to
    ''' this.
    ''' </summary>
    Private mDateFormat As String = "Short Date"
    Private mDateValue As Date = NULL_DATE
    Private mErrorCode As Integer
    Private mErrorMsg As String
    Private mEnforceValidDate As Boolean = False

    Private Const NULL_DATE As Date = #01/01/1900#
    Private Const MAX_DATE As Date = #12/31/2999#

    Public Event DateConversionError As EventHandler
    Protected Overridable Sub OnDateConversionError(ByVal e As EventArgs)
        RaiseEvent DateConversionError(Me, e)
    End Sub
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
            Select Case Value
                Case "SYSTEM", ""
                    mDateFormat = "Short Date"
                Case Else
                    Try
                        ' Trial-formats NULL_DATE. The new value is kept only if this does not
                        ' throw; otherwise the previous format stays and -1 is reported.
                        Dim strText As String = Format(NULL_DATE, Value)
                        mDateFormat = Value
                    Catch xUnknown As Exception
                        mErrorCode = -1
                        mErrorMsg = "Invalid date format. Date Formats must be composed of 'dd', 'MM', and 'yyyy' components only."
                        OnDateConfigError(New System.EventArgs)
                    End Try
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

    Private Sub DateTextBox2_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Validating
        Dim strText As String = Trim(Me.Text)
        Me.Text = Trim(strText)

        Dim intLen As Integer = Len(strText)
        Dim datValue As Date
        mErrorCode = 0
        mErrorMsg = ""
        mDateValue = NULL_DATE
        If intLen = 0 Then
            Me.Text = ""
        Else
            ' Checked before CDate so 9999 becomes MAX_DATE rather than being parsed.
            If strText = "9999" Then
                datValue = MAX_DATE
                Me.Text = Format(datValue, mDateFormat)
                mErrorMsg = strText & " converted to " & _
                            Me.Text & " using format '" & _
                            mDateFormat & "'."
                mDateValue = datValue
            Else
                Try
                    ' CDate follows the current culture's date rules, so an entry like 03/04/2024
                    ' may mean March or April depending on system settings.
                    datValue = CDate(strText)
                Catch xUnknown As Exception
                    mErrorCode = -5
                    ' The hint shows 2011-12-31 rendered in the current DateFormat, so the user
                    ' sees the layout the box displays.
                    mErrorMsg = strText & " cannot be converted to a valid date." & vbCrLf & vbCrLf & _
                                "Please specify dates in the form such as """ & _
                                Format(#12/31/2011#, mDateFormat) & _
                                """ for 31 December 2011."
                    OnDateConversionError(New System.EventArgs)
                    If mEnforceValidDate Then
                        ' The rejected text stays in the box so the user can correct it.
                        e.Cancel = True
                    End If
                    Return
                End Try

                mDateValue = datValue

                ' A parse that yields 1900-01-01 displays as empty, the same as no date.
                If datValue = NULL_DATE Then
                    Me.Text = ""
                Else
                    Me.Text = Format(datValue, mDateFormat)
                End If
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

    Sub DateTextBoxConversionErrorHandler()

    End Sub

End Class
