''' <summary>
''' Adjoining-capture dialog where the user picks an existing mosaic file and one of five positions:
''' re-capture, or right, below, left or above. The Detect button runs Form1.Button4_Click. Start
''' runs one of Form1's capture handlers according to Form1.NearPos. Start begins disabled, and any
''' later change of file or position disables it again. Closing re-enables Form1.SplitContainer3.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Form6
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton4 = New System.Windows.Forms.RadioButton()
        Me.RadioButton5 = New System.Windows.Forms.RadioButton()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1, RichTextBox1, Button2
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Text = "原拼图文件"
        Me.RichTextBox1.Location = New System.Drawing.Point(12, 32)
        Me.RichTextBox1.Multiline = False
        Me.RichTextBox1.Size = New System.Drawing.Size(300, 24)
        Me.RichTextBox1.TabIndex = 0
        Me.RichTextBox1.Text = ""
        Me.Button2.Location = New System.Drawing.Point(318, 30)
        Me.Button2.Size = New System.Drawing.Size(70, 28)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "浏览..."
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RadioButton1)
        Me.GroupBox1.Controls.Add(Me.RadioButton2)
        Me.GroupBox1.Controls.Add(Me.RadioButton3)
        Me.GroupBox1.Controls.Add(Me.RadioButton4)
        Me.GroupBox1.Controls.Add(Me.RadioButton5)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 68)
        Me.GroupBox1.Size = New System.Drawing.Size(376, 80)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.Text = "邻接位置"
        '
        'RadioButton1..5
        '
        Me.RadioButton1.Checked = True
        Me.RadioButton1.Location = New System.Drawing.Point(12, 22)
        Me.RadioButton1.Size = New System.Drawing.Size(120, 20)
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "重新截取原图"
        Me.RadioButton2.Location = New System.Drawing.Point(12, 50)
        Me.RadioButton2.Size = New System.Drawing.Size(88, 20)
        Me.RadioButton2.Text = "右侧邻接"
        Me.RadioButton3.Location = New System.Drawing.Point(100, 50)
        Me.RadioButton3.Size = New System.Drawing.Size(88, 20)
        Me.RadioButton3.Text = "下方邻接"
        Me.RadioButton4.Location = New System.Drawing.Point(188, 50)
        Me.RadioButton4.Size = New System.Drawing.Size(88, 20)
        Me.RadioButton4.Text = "左侧邻接"
        Me.RadioButton5.Location = New System.Drawing.Point(276, 50)
        Me.RadioButton5.Size = New System.Drawing.Size(88, 20)
        Me.RadioButton5.Text = "上方邻接"
        '
        'Button3, Button1
        '
        Me.Button3.Location = New System.Drawing.Point(90, 160)
        Me.Button3.Size = New System.Drawing.Size(100, 28)
        Me.Button3.TabIndex = 3
        Me.Button3.Text = "检测"
        Me.Button1.Enabled = False
        Me.Button1.Location = New System.Drawing.Point(210, 160)
        Me.Button1.Size = New System.Drawing.Size(110, 28)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "开始邻接截图"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "拼图文件(*.jpg;*.bmp)|*.jpg;*.bmp|所有文件(*.*)|*.*"
        '
        'Form6
        '
        Me.ClientSize = New System.Drawing.Size(400, 200)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.RichTextBox1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form6"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "邻接截图"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton5 As System.Windows.Forms.RadioButton
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            RichTextBox1.Text = OpenFileDialog1.FileName
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Detection is handled entirely by Form1; this form only forwards the click.
        Form1.Button4_Click(sender, e)
    End Sub

    Private Sub Choice_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RichTextBox1.TextChanged, RadioButton1.CheckedChanged, RadioButton2.CheckedChanged, RadioButton3.CheckedChanged, RadioButton4.CheckedChanged, RadioButton5.CheckedChanged
        ' Any change of file or position turns Start off, so a capture cannot use choices altered
        ' after Start was enabled.
        Button1.Enabled = False
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Hide()
        Try
            ' NearPos 1 runs Form1.Button2_Click and 2 runs Form1.Button1_Click; any other value
            ' runs no capture, but the form still closes.
            If Form1.NearPos = 1 Then
                Form1.Button2_Click(sender, e)
            ElseIf Form1.NearPos = 2 Then
                Form1.Button1_Click(sender, e)
            End If
        Finally
            ' Closing in Finally means the FormClosed handler re-enables Form1's panel even when
            ' the capture throws.
            Me.Close()
        End Try
    End Sub

    Private Sub Form6_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Runs for every close, including the title-bar close without a capture.
        Form1.SplitContainer3.Enabled = True
    End Sub
End Class
