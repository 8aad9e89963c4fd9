<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SignedDecimalTextBox
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnSign = New System.Windows.Forms.Button()
        Me.txtDecimal = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'btnSign
        '
        Me.btnSign.Location = New System.Drawing.Point(0, 0)
        Me.btnSign.Name = "btnSign"
        Me.btnSign.Size = New System.Drawing.Size(30, 20)
        Me.btnSign.TabIndex = 0
        Me.btnSign.Text = "+"
        '
        'txtDecimal
        '
        Me.txtDecimal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtDecimal.Location = New System.Drawing.Point(30, 0)
        Me.txtDecimal.Name = "txtDecimal"
        Me.txtDecimal.Size = New System.Drawing.Size(110, 21)
        Me.txtDecimal.TabIndex = 1
        '
        'SignedDecimalTextBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.txtDecimal)
        Me.Controls.Add(Me.btnSign)
        Me.Name = "SignedDecimalTextBox"
        Me.Size = New System.Drawing.Size(140, 21)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnSign As System.Windows.Forms.Button
    Friend WithEvents txtDecimal As System.Windows.Forms.TextBox


End Class
