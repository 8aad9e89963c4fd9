''' <summary>
''' Tests for the three date boxes, driven through Host's Shown and Enter: the test sets the text
''' and has the form validate, then reads Text, DateValue, ErrorCode and ErrorMsg, and counts
''' DateConversionError and DateConfigError raises. ExpectErrors is shared by the DateTextBox and
''' ExpiryDateTextBox tests for entries that cannot be read. Year24 and TwoDigitYear place two-digit
''' years in the current century, so the expected dates follow the clock. Shown sets the culture to
''' en-US, and the DateTextBox2 tests rely on that to read "12/31/2024".
''' </summary>
Friend Module DateEntries
    ''' <summary>Each entry must pass validation, leaving its error code, its text and no date.</summary>
    Sub ExpectErrors(ByVal box As Object, ByVal cases As Dictionary(Of String, Integer))
        For Each entry In cases
            ' Enter returns True when validation was not cancelled; without EnforceValidDate an
            ' unreadable entry is left in the box.
            Assert.True(Enter(box, entry.Key))
            Assert.Equal(entry.Value, CInt(box.ErrorCode))
            Assert.Equal(entry.Key, CStr(box.Text))
            ' 1900-01-01 is the DateValue these tests expect when no date was read; the empty
            ' entry in ShortEntriesAndSpecialValues expects it too.
            Assert.Equal(New Date(1900, 1, 1), CDate(box.DateValue))
        Next
    End Sub
End Module

Public Class DateTextBoxTests
    ''' <summary>
    ''' The current century plus 24; for example, 2024 in any year from 2000 to 2099.
    ''' </summary>
    Private ReadOnly Year24 As Integer = TwoDigitYear(24)

    <Fact>
    Public Sub SixDigitsAreReadInTheFormatOrderAndRedisplayed()
        Dim box As New DateTextBox() With {.DateFormat = "dd/MM/yyyy"}
        Using Shown(box)
            ' The six digits are read in the format's day, month, year order (31, 12, 24) and
            ' shown again with a four-digit year.
            Enter(box, "311224")
            Assert.Equal("31/12/" & Year24, box.Text)
            Assert.Equal(New Date(Year24, 12, 31), box.DateValue)
        End Using
    End Sub

    <Fact>
    Public Sub EveryListedFormatReadsBackWhatItShows()
        Dim day As New Date(Year24, 12, 31)
        For Each fmt As String In New String() {"yyyy-MM-dd", "yy-MM-dd", "yyyy/MM/dd", "yy/MM/dd", "yyyy.MM.dd", "yy.MM.dd",
                "yyyyMMdd", "yyMMdd", "dd-MM-yyyy", "dd-MM-yy", "dd/MM/yyyy", "dd/MM/yy", "dd.MM.yyyy", "dd.MM.yy",
                "ddMMyyyy", "ddMMyy", "MM-dd-yyyy", "MM-dd-yy", "MM/dd/yyyy", "MM/dd/yy", "MM.dd.yyyy", "MM.dd.yy",
                "MMddyyyy", "MMddyy"}
            Dim box As New DateTextBox() With {.DateFormat = fmt}
            Using Shown(box)
                ' Format(day, fmt) writes the entry in the format itself, so each format must read
                ' back its own output.
                Enter(box, Format(day, fmt))
                Assert.True(day = box.DateValue, fmt & ": " & box.ErrorMsg)
                Assert.Equal(Format(day, fmt), box.Text)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub ShortEntriesAndSpecialValues()
        Dim box As New DateTextBox() With {.DateFormat = "dd/MM/yyyy"}
        Using Shown(box)
            Enter(box, "5/2/24")
            Assert.Equal(New Date(Year24, 2, 5), box.DateValue)
            ' Four digits are read as month and year in the format's order ("0224" here, "2402"
            ' for yyyy-MM-dd) and give the last day of that month.
            Enter(box, "0224")
            Assert.Equal("29/02/" & Year24, box.Text)
            ' "9999" is expected to give 31 December 2999, not a month and year.
            Enter(box, "9999")
            Assert.Equal(New Date(2999, 12, 31), box.DateValue)
            Enter(box, "")
            Assert.Equal(New Date(1900, 1, 1), box.DateValue)
            box.DateFormat = "yyyy-MM-dd"
            Enter(box, "2402")
            Assert.Equal(Year24 & "-02-29", box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub UnreadableEntriesReportTheirCodeAndStayUnlessEnforced()
        Dim box As New DateTextBox() With {.DateFormat = "dd/MM/yyyy"}
        Dim raised As Integer
        AddHandler box.DateConversionError, Sub() raised += 1
        Using Shown(box)
            ' -3 is month 13 in four digits, -4 month 13 in six digits, -5 an unreadable full
            ' date, -6 a day and month only; each raises DateConversionError once, hence 4.
            ExpectErrors(box, New Dictionary(Of String, Integer) From {{"1324", -3}, {"311324", -4}, {"31/13/2024", -5}, {"31/12", -6}})
            Assert.Equal(4, raised)
            box.EnforceValidDate = True
            ' Once EnforceValidDate is set, validation is cancelled and the text is cleared.
            Assert.False(Enter(box, "31/13/2024"))
            Assert.Equal("", box.Text)
            box.DateFormat = "ddMMyyyy"
            ' In a format without separators, a separated full date gives -6.
            Assert.False(Enter(box, "31/12/2024"))
            Assert.Equal(-6, box.ErrorCode)
        End Using
    End Sub

    <Fact>
    Public Sub FormatSettingsAndDateValue()
        Dim box As New DateTextBox() With {.DateFormat = "dd.MM.yyyy"}
        Dim configErrors As Integer
        AddHandler box.DateConfigError, Sub() configErrors += 1
        Using Shown(box)
            box.DateValue = New Date(2025, 3, 7)
            Assert.Equal("07.03.2025", box.Text)
            ' "d/M/yyyy" is refused with -1 and exactly one DateConfigError.
            box.DateFormat = "d/M/yyyy"
            Assert.Equal(-1, box.ErrorCode)
            Assert.Equal(1, configErrors)
        End Using
    End Sub
End Class

Public Class DateTextBox2Tests
    <Fact>
    Public Sub CultureDatesAreRedisplayedInTheFormat()
        Dim box As New DateTextBox2() With {.DateFormat = "yyyy-MM-dd"}
        Using Shown(box)
            ' Read with the en-US culture set by Shown, then shown again in DateFormat.
            Enter(box, "12/31/2024")
            Assert.Equal("2024-12-31", box.Text)
            ' With "SYSTEM", text is expected in the culture's short date form.
            box.DateFormat = "SYSTEM"
            Enter(box, "2024-12-31")
            Assert.Equal("12/31/2024", box.Text)
            Assert.Equal(New Date(2024, 12, 31), box.DateValue)
        End Using
    End Sub

    <Fact>
    Public Sub UnreadableTextAndRejectedFormats()
        Dim box As New DateTextBox2() With {.DateFormat = "dd/MM/yyyy"}
        Dim raised As Integer
        AddHandler box.DateConversionError, Sub() raised += 1
        Using Shown(box)
            ' When not enforced, unreadable text gives -5 but validation still passes.
            Assert.True(Enter(box, "not a date"))
            Assert.Equal(-5, box.ErrorCode)
            Assert.Equal(1, raised)
            box.EnforceValidDate = True
            Assert.False(Enter(box, "not a date"))
            ' Unlike DateTextBox, a cancelled entry keeps its text.
            Assert.Equal("not a date", box.Text)
            box.DateFormat = "%"
            Assert.Equal(-1, box.ErrorCode)
            ' A refused format leaves the previous DateFormat in place.
            Assert.Equal("dd/MM/yyyy", box.DateFormat)
        End Using
    End Sub
End Class

Public Class ExpiryDateTextBoxTests
    <Fact>
    Public Sub ShorthandEntriesBecomeDates()
        Dim box As New ExpiryDateTextBox() With {.DateFormat = "ddMMyyyy"}
        Using Shown(box)
            ' A short number is read as that many days after today.
            Enter(box, "30")
            Assert.Equal(Date.Today.AddDays(30), box.DateValue)
            Assert.Equal(Format(Date.Today.AddDays(30), "ddMMyyyy"), box.Text)
            Enter(box, "0224")
            Assert.Equal(New Date(TwoDigitYear(24), 2, 29), box.DateValue)
            Enter(box, "311224")
            Assert.Equal(New Date(TwoDigitYear(24), 12, 31), box.DateValue)
            ' The six-digit entry keeps its text as typed, while "9999" and "12/31/2024" are
            ' rewritten in the eight-digit format.
            Assert.Equal("311224", box.Text)
            Enter(box, "9999")
            Assert.Equal("31122999", box.Text)
            Enter(box, "12/31/2024")
            Assert.Equal("31122024", box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SixAndEightDigitsFollowTheFormatOrder()
        Dim box As New ExpiryDateTextBox()
        Using Shown(box)
            box.DateFormat = "yyMMdd"
            Enter(box, "241231")
            Assert.Equal(New Date(TwoDigitYear(24), 12, 31), box.DateValue)
            box.DateFormat = "MMddyyyy"
            Enter(box, "12312024")
            Assert.Equal(New Date(2024, 12, 31), box.DateValue)
        End Using
    End Sub

    <Fact>
    Public Sub UnreadableEntriesReportTheirCode()
        Dim box As New ExpiryDateTextBox() With {.DateFormat = "ddMMyy"}
        Dim raised As Integer
        AddHandler box.DateConversionError, Sub() raised += 1
        Using Shown(box)
            ' "ab" gives -2; the other codes match those of DateTextBox.
            ExpectErrors(box, New Dictionary(Of String, Integer) From {{"ab", -2}, {"1324", -3}, {"311324", -4}, {"no such date", -5}})
            Assert.Equal(4, raised)
        End Using
    End Sub

    <Fact>
    Public Sub SystemFormatFallsBackAndUnlistedFormatsAreRefused()
        Dim box As New ExpiryDateTextBox() With {.DateFormat = "SYSTEM"}
        ' "SYSTEM" is not kept; the box expects MMddyy in its place.
        Assert.Equal("MMddyy", box.DateFormat)
        box.DateFormat = "dd/MM/yyyy"
        Assert.Equal(-1, box.ErrorCode)
        Assert.Equal("MMddyy", box.DateFormat)
    End Sub
End Class
