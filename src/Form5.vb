''' <summary>
''' Grid-capture dialog. Choosing a shots-per-mosaic option stores its Tag in Form1.adGrid and sizes
''' a square grid from the numbers in Form1.TextBox7 and TextBox8. It shows that size and has Form1
''' draw the grid. Start hides the dialog, runs Form1's capture handler, then closes. Closing by any
''' route re-enables Form1.SplitContainer3.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Form5
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton4 = New System.Windows.Forms.RadioButton()
        Me.RadioButton5 = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RadioButton1)
        Me.GroupBox1.Controls.Add(Me.RadioButton2)
        Me.GroupBox1.Controls.Add(Me.RadioButton3)
        Me.GroupBox1.Controls.Add(Me.RadioButton4)
        Me.GroupBox1.Controls.Add(Me.RadioButton5)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Size = New System.Drawing.Size(296, 54)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.Text = "每幅拼图的截屏数量"
        '
        'RadioButton1..5
        '
        Me.RadioButton1.Location = New System.Drawing.Point(10, 22)
        Me.RadioButton1.Size = New System.Drawing.Size(56, 20)
        Me.RadioButton1.Tag = 100
        Me.RadioButton1.Text = "100张"
        Me.RadioButton2.Location = New System.Drawing.Point(66, 22)
        Me.RadioButton2.Size = New System.Drawing.Size(56, 20)
        Me.RadioButton2.Tag = 200
        Me.RadioButton2.Text = "200张"
        Me.RadioButton3.Location = New System.Drawing.Point(122, 22)
        Me.RadioButton3.Size = New System.Drawing.Size(56, 20)
        Me.RadioButton3.Tag = 500
        Me.RadioButton3.Text = "500张"
        Me.RadioButton4.Location = New System.Drawing.Point(178, 22)
        Me.RadioButton4.Size = New System.Drawing.Size(56, 20)
        Me.RadioButton4.Tag = 700
        Me.RadioButton4.Text = "700张"
        Me.RadioButton5.Location = New System.Drawing.Point(234, 22)
        Me.RadioButton5.Size = New System.Drawing.Size(56, 20)
        Me.RadioButton5.Tag = 800
        Me.RadioButton5.Text = "800张"
        '
        'Label1, TextBox1, Label2, TextBox2
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 81)
        Me.Label1.Text = "横向拼图数"
        Me.TextBox1.Location = New System.Drawing.Point(86, 78)
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(60, 21)
        Me.TextBox1.TabIndex = 2
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(166, 81)
        Me.Label2.Text = "纵向拼图数"
        Me.TextBox2.Location = New System.Drawing.Point(240, 78)
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.Size = New System.Drawing.Size(60, 21)
        Me.TextBox2.TabIndex = 3
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(105, 114)
        Me.Button1.Size = New System.Drawing.Size(110, 28)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "开始网格截图"
        '
        'Form5
        '
        Me.ClientSize = New System.Drawing.Size(320, 154)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form5"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "网格截图"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton5 As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button

    Private Sub RadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged, RadioButton2.CheckedChanged, RadioButton3.CheckedChanged, RadioButton4.CheckedChanged, RadioButton5.CheckedChanged
        ' CheckedChanged fires for both the button being unchecked and the one being checked, so
        ' only the newly checked one continues.
        If Not sender.Checked Then Exit Sub
        Form1.adGrid = sender.Tag
        If IsNumeric(Form1.TextBox7.Text) = False Or IsNumeric(Form1.TextBox8.Text) = False Then Exit Sub
        ' Example: 30 × 40 / 200 + 1 = 7, √7 ≈ 2.65, and CInt rounds this to 3 mosaics per side.
        Dim iPhotoM As Integer = CInt(Math.Sqrt(Int(Form1.TextBox7.Text) * Int(Form1.TextBox8.Text) / Form1.adGrid + 1))
        TextBox1.Text = iPhotoM
        TextBox2.Text = iPhotoM
        Form1.DrawGrid(iPhotoM)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Hide()
        Try
            ' Finally closes the form even if capture throws, so the FormClosed handler still
            ' re-enables the panel.
            Form1.Button3_Click(sender, e)
        Finally
            Me.Close()
        End Try
    End Sub

    Private Sub Form5_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Form1.SplitContainer3.Enabled = True
    End Sub
End Class
