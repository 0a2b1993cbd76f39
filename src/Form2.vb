''' <summary>
''' Settings dialog that checks the start-position numbers the user typed and, on OK, copies every
''' field into public fields of the default Form1 instance as strings. It then sets
''' Form1.setifchange to flag the change. The JPEG quality slider drives the read-only percentage
''' box, and that box's text is what gets saved, not the slider value. Cancel closes without
''' touching Form1.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Form2
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.TextBox7 = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.TextBox8 = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CheckBox1, CheckBox2
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(12, 12)
        Me.CheckBox1.TabIndex = 0
        Me.CheckBox1.Text = "截图时生成OZI导航图(.map)文件"
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(12, 36)
        Me.CheckBox2.TabIndex = 1
        Me.CheckBox2.Text = "程序启动时转到起始位置"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.TextBox1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.TextBox2)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.TextBox3)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.TextBox4)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.TextBox5)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.TextBox6)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.TextBox7)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 62)
        Me.GroupBox1.Size = New System.Drawing.Size(336, 210)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.Text = "起始位置"
        '
        'Label1..7, TextBox1..7
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 25)
        Me.Label1.Text = "地名"
        Me.TextBox1.Location = New System.Drawing.Point(110, 22)
        Me.TextBox1.Size = New System.Drawing.Size(212, 21)
        Me.TextBox1.TabIndex = 0
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 51)
        Me.Label2.Text = "纬度"
        Me.TextBox2.Location = New System.Drawing.Point(110, 48)
        Me.TextBox2.Size = New System.Drawing.Size(212, 21)
        Me.TextBox2.TabIndex = 1
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 77)
        Me.Label3.Text = "经度"
        Me.TextBox3.Location = New System.Drawing.Point(110, 74)
        Me.TextBox3.Size = New System.Drawing.Size(212, 21)
        Me.TextBox3.TabIndex = 2
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 103)
        Me.Label4.Text = "高度(米)"
        Me.TextBox4.Location = New System.Drawing.Point(110, 100)
        Me.TextBox4.Size = New System.Drawing.Size(212, 21)
        Me.TextBox4.TabIndex = 3
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 129)
        Me.Label5.Text = "视点距离(米)"
        Me.TextBox5.Location = New System.Drawing.Point(110, 126)
        Me.TextBox5.Size = New System.Drawing.Size(212, 21)
        Me.TextBox5.TabIndex = 4
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 155)
        Me.Label6.Text = "倾斜角"
        Me.TextBox6.Location = New System.Drawing.Point(110, 152)
        Me.TextBox6.Size = New System.Drawing.Size(212, 21)
        Me.TextBox6.TabIndex = 5
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 181)
        Me.Label7.Text = "方位角"
        Me.TextBox7.Location = New System.Drawing.Point(110, 178)
        Me.TextBox7.Size = New System.Drawing.Size(212, 21)
        Me.TextBox7.TabIndex = 6
        '
        'Label8, TrackBar1, TextBox8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 292)
        Me.Label8.Text = "JPEG图片质量"
        Me.TrackBar1.Location = New System.Drawing.Point(96, 284)
        Me.TrackBar1.Minimum = 1
        Me.TrackBar1.Maximum = 10
        Me.TrackBar1.Size = New System.Drawing.Size(180, 45)
        Me.TrackBar1.TabIndex = 3
        Me.TrackBar1.Value = 10
        Me.TextBox8.Location = New System.Drawing.Point(288, 289)
        Me.TextBox8.ReadOnly = True
        Me.TextBox8.Size = New System.Drawing.Size(60, 21)
        Me.TextBox8.TabIndex = 4
        Me.TextBox8.Text = "100%"
        '
        'Button1, Button2
        '
        Me.Button1.Location = New System.Drawing.Point(180, 336)
        Me.Button1.Size = New System.Drawing.Size(80, 28)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "确定"
        Me.Button2.Location = New System.Drawing.Point(268, 336)
        Me.Button2.Size = New System.Drawing.Size(80, 28)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "取消"
        '
        'Form2
        '
        Me.ClientSize = New System.Drawing.Size(360, 376)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TrackBar1)
        Me.Controls.Add(Me.TextBox8)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "设置"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button

    Private Sub TrackBar1_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll
        ' The slider runs 1 to 10, so the shown quality is a multiple of ten; value 7 shows "70%",
        ' which OK later saves as "70".
        TextBox8.Text = TrackBar1.Value * 10 & "%"
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Thousands separators are removed before checking and saving, so "1,500" becomes "1500".
        Dim sRange As String = Replace(Trim(TextBox5.Text), ",", "")
        If Not (IsNumeric(TextBox2.Text) And IsNumeric(TextBox3.Text) And IsNumeric(TextBox4.Text) And IsNumeric(sRange) And IsNumeric(TextBox6.Text) And IsNumeric(TextBox7.Text)) Then
            MsgBox("纬度、经度、高度、视点距离、倾斜角或方位角非数字型，请检查", , "提示")
            Exit Sub
        End If
        ' The distance must fit the Integer range after the numeric check; 3000000000 passes
        ' IsNumeric but is rejected here.
        If CDbl(sRange) > Integer.MaxValue Or CDbl(sRange) < Integer.MinValue Then
            MsgBox("视点距离超出范围，请检查", , "提示")
            Exit Sub
        End If
        ' Check boxes are stored as "1" or "0" strings, not Booleans.
        Form1.SetChk1 = If(CheckBox1.Checked, "1", "0")
        Form1.SetChk2 = If(CheckBox2.Checked, "1", "0")
        ' The place name is the only text field saved without trimming.
        Form1.SetTxt1 = TextBox1.Text
        Form1.SetTxt2 = Trim(TextBox2.Text)
        Form1.SetTxt3 = Trim(TextBox3.Text)
        Form1.SetTxt4 = Trim(TextBox4.Text)
        Form1.SetTxt5 = sRange
        Form1.SetTxt6 = Trim(TextBox6.Text)
        Form1.SetTxt7 = Trim(TextBox7.Text)
        Form1.SetQuality = Replace(TextBox8.Text, "%", "")
        ' The change flag is raised only after all values are written, and only on this validated
        ' path.
        Form1.setifchange = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes without writing anything, so Form1 keeps its previous settings.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
