Imports System.ComponentModel

Partial Public Class UpperCaseComboBox
    Inherits WMS_RF3_ControlLibrary.CSComboBox

    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Char.IsLower(e.KeyChar) Then
            Dim curPos As Integer = Me.SelectionStart
            ' The selection is removed first so the typed character replaces it.
            If Me.SelectionLength > 0 Then Me.SelectedText = ""
            ' Handled stops the lowercase key from also being inserted. Base KeyPress subscribers
            ' do not see these keys.
            Me.Text = Me.Text.Insert(curPos, Char.ToUpper(e.KeyChar).ToString)
            Me.SelectionStart = curPos + 1
            e.Handled = True
        Else
            MyBase.OnKeyPress(e)
        End If
    End Sub
End Class
