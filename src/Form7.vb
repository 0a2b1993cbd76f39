''' <summary>
''' Empty designer form, 284 by 261 pixels, whose layout adds no controls.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Form7
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'Form7
        '
        Me.ClientSize = New System.Drawing.Size(284, 261)
        Me.Name = "Form7"
        Me.Text = "Form7"
        Me.ResumeLayout(False)
    End Sub
End Class
