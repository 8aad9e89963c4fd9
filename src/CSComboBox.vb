''' <summary>
''' Base of the library's combo boxes: the Windows Forms ComboBox itself.
''' </summary>
Public Class CSComboBox
    Inherits System.Windows.Forms.ComboBox
End Class
