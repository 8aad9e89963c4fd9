' The controls share one message loop under Mono, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Places a control on a shown form as a host program does, and raises its input as Windows
''' Forms does: validation through the form, keys through the control's own handlers.
''' </summary>
Friend Module Host
    Function Shown(ByVal ctl As Control) As Form
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
        Dim f As New Form()
        f.Controls.Add(ctl)
        f.Controls.Add(New TextBox() With {.Top = 200})
        f.Show()
        Return f
    End Function

    ''' <summary>Puts text in the box and has its form validate; returns False when cancelled.</summary>
    Function Enter(ByVal ctl As Control, ByVal text As String) As Boolean
        ctl.Text = text
        Return ctl.FindForm().ValidateChildren()
    End Function

    Sub Raise(ByVal ctl As Control, ByVal handler As String, ByVal e As EventArgs)
        ctl.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctl, New Object() {e})
    End Sub

    ''' <summary>Presses a key; returns True when the control swallowed it.</summary>
    Function Press(ByVal ctl As Control, ByVal key As Char) As Boolean
        Dim e As New KeyPressEventArgs(key)
        Raise(ctl, "OnKeyPress", e)
        Return e.Handled
    End Function

    ''' <summary>Types a key into a text box: the character lands at the caret unless swallowed.</summary>
    Sub Type(ByVal box As TextBox, ByVal key As Char)
        If Not Press(box, key) Then box.SelectedText = key
        Raise(box, "OnKeyUp", New KeyEventArgs(Keys.None))
    End Sub

    Function TwoDigitYear(ByVal yy As Integer) As Integer
        Return (Date.Today.Year \ 100) * 100 + yy
    End Function
End Module
