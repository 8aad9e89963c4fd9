' Turns typed lowercase letters into uppercase by inserting them at the caret, replacing any
' selection, and marking the key handled; other keys go to the base handler.
Imports System.ComponentModel


Partial Public Class UpperCaseTextBox
    Inherits WMS_RF3_ControlLibrary.CSTextBox

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub


    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Read-only boxes skip the conversion, which would otherwise change their text.
        If Me.ReadOnly Then
            MyBase.OnKeyPress(e)
            Exit Sub
        End If

        If Char.IsLower(e.KeyChar) Then
            Dim curPos As Integer = Me.SelectionStart
            If Me.SelectionLength > 0 Then Me.SelectedText = ""

            Me.Text = Me.Text.Insert(curPos, Char.ToUpper(e.KeyChar).ToString)
            Me.SelectionStart = curPos + 1
            e.Handled = True
        Else
            MyBase.OnKeyPress(e)
        End If
    End Sub
End Class
