''' <summary>
''' Base of the library's text boxes: the Windows Forms TextBox itself.
''' </summary>
Public Class CSTextBox
    Inherits System.Windows.Forms.TextBox
End Class
