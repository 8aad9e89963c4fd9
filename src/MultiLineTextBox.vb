Public Class MultiLineTextBox

    ''' <summary>
    ''' Single-line height, taken again as focus arrives, after the font and size are set, and used
    ''' both as the height of one line and as the height restored on focus loss.
    ''' </summary>
    Private OriginalHeight As Integer = Me.Size.Height()
    Private Expanded As Boolean = False

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        If Not Expanded Then
            OriginalHeight = Me.Size.Height()
            ' Rough line count. For example, 40 characters at 9 points in a width of 100 gives
            ' 3.6, which is capped at 3 with a scroll bar, so the box becomes 4 lines high.
            Dim LineCount As Single = Me.TextLength * Me.Font.Size() / Me.Width()
            If LineCount > 1 Then
                Me.Multiline = True
                Me.WordWrap = True
                If LineCount > 3 Then
                    LineCount = 3
                    Me.ScrollBars = ScrollBars.Vertical
                End If
                Me.Size = New System.Drawing.Size(Me.Width(), OriginalHeight * Int(LineCount + 1))
                Expanded = True
            End If
        End If
        MyBase.OnGotFocus(e)
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        If Expanded Then
            Me.Multiline = False
            Me.WordWrap = False
            Me.ScrollBars = ScrollBars.None
            Me.Size = New System.Drawing.Size(Me.Width(), OriginalHeight)
            Expanded = False
        End If
        MyBase.OnLostFocus(e)
    End Sub

End Class
