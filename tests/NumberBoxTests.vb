''' <summary>
''' Tests for the three number boxes. ExpectNumberKeys is shared by the NumericTextBox and
''' DecimalTextBox tests: Press calls the box's OnKeyPress and returns Handled, so False means the
''' key goes through. The validation tests go through Enter and count NegativeValueError and
''' InvalidNumericError, with ShowInvalidNumericErrorMessage set to False first. The
''' SignedDecimalTextBox test types into the single inner TextBox and clicks the single Button, both
''' found among the box's Controls.
''' </summary>
Friend Module NumberKeys
    ''' <summary>Digits, backspace, one decimal point and one sign pass; letters, and space unless allowed, do not.</summary>
    Sub ExpectNumberKeys(ByVal box As Object)
        Using Shown(box)
            Assert.False(Press(box, "7"c))
            Assert.False(Press(box, "."c))
            Assert.False(Press(box, "-"c))
            Assert.False(Press(box, ChrW(8)))
            Assert.True(Press(box, "a"c))
            Assert.True(Press(box, " "c))
            ' Codes 1, 3, 22 and 24 are Ctrl+A, Ctrl+C, Ctrl+V and Ctrl+X; none of them may be
            ' swallowed.
            For Each shortcut As Char In {ChrW(1), ChrW(3), ChrW(22), ChrW(24)}
                Assert.False(Press(box, shortcut))
            Next
            ' Once the text holds a point and a sign, a second point or minus is swallowed.
            box.Text = "-1.5"
            Assert.True(Press(box, "."c))
            Assert.True(Press(box, "-"c))
            ' AllowSpace lets a space through.
            box.AllowSpace = True
            Assert.False(Press(box, " "c))
        End Using
    End Sub
End Module

Public Class NumericTextBoxTests
    <Fact>
    Public Sub KeysLetOnlyANumberThrough()
        ExpectNumberKeys(New NumericTextBox())
    End Sub

    <Fact>
    Public Sub NegativeAndUnparseableEntriesAreRejected()
        Dim box As New NumericTextBox() With {.ShowInvalidNumericErrorMessage = False}
        Dim negatives, invalids As Integer
        AddHandler box.NegativeValueError, Sub() negatives += 1
        AddHandler box.InvalidNumericError, Sub() invalids += 1
        Using Shown(box)
            Dim normal As Color = box.ForeColor
            ' A negative entry cancels validation, clears the text, turns ForeColor red and raises
            ' NegativeValueError once.
            Assert.False(Enter(box, "-5"))
            Assert.Equal("", box.Text)
            Assert.Equal(Color.Red, box.ForeColor)
            Assert.Equal(1, negatives)
            Assert.True(Enter(box, "5"))
            ' A valid entry restores the colour read before any entry.
            Assert.Equal(normal, box.ForeColor)
            ' An unparseable entry cancels validation and raises InvalidNumericError rather than
            ' NegativeValueError.
            Assert.False(Enter(box, "5x"))
            Assert.Equal(1, invalids)
            box.AllowNegative = True
            Assert.True(Enter(box, "-5"))
            Assert.Equal(-5D, box.DecimalValue)
        End Using
    End Sub

    <Fact>
    Public Sub ValuesFromText()
        ' No form is shown here; these properties are read straight from Text.
        Dim box As New NumericTextBox() With {.Text = "12.7"}
        ' "12.7" gives 12, so the fraction is dropped rather than rounded up to 13.
        Assert.Equal(12, box.IntValue)
        Assert.False(box.IsInteger)
        box.Text = "12"
        Assert.True(box.IsInteger)
        Assert.True(box.IsValidNumeric)
        box.Text = "1x"
        Assert.False(box.IsValidNumeric)
        ' Unparseable text gives an IntValue of 0.
        Assert.Equal(0, box.IntValue)
    End Sub
End Class

Public Class DecimalTextBoxTests
    <Fact>
    Public Sub KeysLetOnlyANumberThrough()
        ExpectNumberKeys(New DecimalTextBox())
    End Sub

    <Fact>
    Public Sub NegativeAndUnparseableEntriesAreRejected()
        Dim box As New DecimalTextBox() With {.ShowInvalidNumericErrorMessage = False}
        Dim negatives, invalids As Integer
        AddHandler box.NegativeValueError, Sub() negatives += 1
        AddHandler box.InvalidNumericError, Sub() invalids += 1
        Using Shown(box)
            Assert.False(Enter(box, "-5"))
            Assert.Equal("", box.Text)
            Assert.False(Enter(box, "5x"))
            Assert.Equal("", box.Text)
            Assert.Equal((1, 1), (negatives, invalids))
            box.AllowNegative = True
            Assert.True(Enter(box, "-12.5"))
            ' Unlike NumericTextBox, whose "12.7" gives 12, DecimalTextBox's IntValue for "-12.5"
            ' is expected to be 0.
            Assert.Equal(0, box.IntValue)
            Assert.Equal(-12.5D, box.DecimalValue)
        End Using
    End Sub
End Class

Public Class SignedDecimalTextBoxTests
    <Fact>
    Public Sub DigitsShiftInAndSignKeysSetTheSign()
        Dim box As New SignedDecimalTextBox()
        Using Shown(box)
            ' Single fails unless the box holds exactly one control of each type.
            Dim text As TextBox = box.Controls.OfType(Of TextBox)().Single()
            Dim sign As Button = box.Controls.OfType(Of Button)().Single()
            ' Digits shift in from the right with two decimal places, so 1, 2, 3 give "1.23"; the
            ' minus sets the sign without adding a digit.
            For Each key As Char In "1-23"
                Type(text, key)
            Next
            Assert.Equal("1.23", box.DecimalText)
            Assert.Equal(-1.23D, box.DecimalValue)
            ' A space sets the sign to plus, and a letter leaves the digits unchanged.
            Type(text, " "c)
            Assert.Equal("+"c, box.DecimalSign)
            Type(text, "x"c)
            Assert.Equal("1.23", box.DecimalText)
            ' The button flips the sign to minus; the "+" key then sets it back to plus before the
            ' next digit.
            sign.PerformClick()
            Assert.Equal("-"c, box.DecimalSign)
            Type(text, "+"c)
            box.DecimalPlaces = 3
            ' With three places, "4" shifts in to give 1.234.
            Type(text, "4"c)
            Assert.Equal(1.234D, box.DecimalValue)
            box.DecimalPlaces = 2
            box.DecimalText = ""
            ' With two places, "1000" shifts in to give "10.00".
            For Each key As Char In "1000"
                Type(text, key)
            Next
            Assert.Equal("10.00", box.DecimalText)
            ' "10.00" must still read as 10 under a culture that uses a comma as the decimal mark;
            ' en-US is set back before the assertion.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
            Dim underCommaCulture As Decimal = box.DecimalValue
            Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            Assert.Equal(10D, underCommaCulture)
        End Using
    End Sub
End Class
