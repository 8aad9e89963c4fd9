Public Class DateTextBoxTests
    <Fact>
    Public Sub SixDigitsAreReadInTheFormatOrderAndRedisplayed()
        Dim box As New DateTextBox() With {.DateFormat = "dd/MM/yyyy"}
        Using Shown(box)
            Enter(box, "311224")
            Assert.Equal("31/12/" & TwoDigitYear(24), box.Text)
            Assert.Equal(New Date(TwoDigitYear(24), 12, 31), box.DateValue)
        End Using
    End Sub
End Class
