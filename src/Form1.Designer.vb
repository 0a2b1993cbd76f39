Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New MenuStrip()
        Me.ToolStripMenuItem1 = New ToolStripMenuItem()
        Me.ToolStripMenuItem16 = New ToolStripMenuItem()
        Me.ToolStripSeparator1 = New ToolStripSeparator()
        Me.ToolStripMenuItem15 = New ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New ToolStripMenuItem()
        Me.ToolStripMenuItem17 = New ToolStripMenuItem()
        Me.ToolStripMenuItem19 = New ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New ToolStripMenuItem()
        Me.ToolStripMenuItem18 = New ToolStripMenuItem()
        Me.StatusStrip1 = New StatusStrip()
        Me.ToolStripStatusLabel1 = New ToolStripStatusLabel()
        Me.ToolStripProgressBar1 = New ToolStripProgressBar()
        Me.ToolStripStatusLabel2 = New ToolStripStatusLabel()
        Me.SplitContainer2 = New SplitContainer()
        Me.SplitContainer3 = New SplitContainer()
        Me.SplitContainer5 = New SplitContainer()
        Me.Panel1 = New Panel()
        Me.GroupBox2 = New GroupBox()
        Me.RadioButton1 = New RadioButton()
        Me.RadioButton2 = New RadioButton()
        Me.Label1 = New Label()
        Me.TextBox2 = New TextBox()
        Me.Label2 = New Label()
        Me.TextBox6 = New TextBox()
        Me.Button12 = New Button()
        Me.Button17 = New Button()
        Me.GroupBox1 = New GroupBox()
        Me.Label4 = New Label()
        Me.RadioButton11 = New RadioButton()
        Me.RadioButton12 = New RadioButton()
        Me.RadioButton13 = New RadioButton()
        Me.RadioButton14 = New RadioButton()
        Me.RadioButton15 = New RadioButton()
        Me.Button21 = New Button()
        Me.Button22 = New Button()
        Me.TextBox21 = New TextBox()
        Me.Button26 = New Button()
        Me.Button24 = New Button()
        Me.TextBox22 = New TextBox()
        Me.Button23 = New Button()
        Me.Button25 = New Button()
        Me.TextBox23 = New TextBox()
        Me.Button27 = New Button()
        Me.Button28 = New Button()
        Me.GroupBox3 = New GroupBox()
        Me.Label5 = New Label()
        Me.TextBox9 = New TextBox()
        Me.Label6 = New Label()
        Me.TextBox10 = New TextBox()
        Me.Label7 = New Label()
        Me.TextBox7 = New TextBox()
        Me.TextBox8 = New TextBox()
        Me.Label8 = New Label()
        Me.TextBox1 = New TextBox()
        Me.Button13 = New Button()
        Me.Button14 = New Button()
        Me.Button15 = New Button()
        Me.GroupBox4 = New GroupBox()
        Me.Button5 = New Button()
        Me.Button8 = New Button()
        Me.Button16 = New Button()
        Me.Button6 = New Button()
        Me.Button1 = New Button()
        Me.Button2 = New Button()
        Me.Button3 = New Button()
        Me.Button4 = New Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.SaveFileDialog1 = New SaveFileDialog()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        Me.SplitContainer5.Panel1.SuspendLayout()
        Me.SplitContainer5.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()

        Me.MenuStrip1.Items.AddRange(New ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem2, Me.ToolStripMenuItem3})
        Me.MenuStrip1.Location = New Point(0, 0)
        Me.MenuStrip1.Size = New Size(1000, 25)
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New ToolStripItem() {Me.ToolStripMenuItem16, Me.ToolStripSeparator1, Me.ToolStripMenuItem15})
        Me.ToolStripMenuItem1.Text = "文件"
        Me.ToolStripMenuItem16.Text = "关闭GE并退出"
        AddHandler Me.ToolStripMenuItem16.Click, AddressOf Me.ToolStripMenuItem16_Click
        Me.ToolStripMenuItem15.Text = "退出"
        AddHandler Me.ToolStripMenuItem15.Click, AddressOf Me.ToolStripMenuItem15_Click
        Me.ToolStripMenuItem2.DropDownItems.AddRange(New ToolStripItem() {Me.ToolStripMenuItem17, Me.ToolStripMenuItem19})
        Me.ToolStripMenuItem2.Text = "工具"
        Me.ToolStripMenuItem17.Text = "设置"
        AddHandler Me.ToolStripMenuItem17.Click, AddressOf Me.ToolStripMenuItem17_Click
        Me.ToolStripMenuItem19.Text = "隐藏/显示控制面板"
        AddHandler Me.ToolStripMenuItem19.Click, AddressOf Me.ToolStripMenuItem19_Click
        Me.ToolStripMenuItem3.DropDownItems.AddRange(New ToolStripItem() {Me.ToolStripMenuItem18})
        Me.ToolStripMenuItem3.Text = "帮助"
        Me.ToolStripMenuItem18.Text = "关于"
        AddHandler Me.ToolStripMenuItem18.Click, AddressOf Me.ToolStripMenuItem18_Click

        Me.StatusStrip1.Items.AddRange(New ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripProgressBar1, Me.ToolStripStatusLabel2})
        Me.StatusStrip1.Location = New Point(0, 678)
        Me.StatusStrip1.AutoSize = False
        Me.StatusStrip1.Size = New Size(1000, 22)
        Me.ToolStripStatusLabel1.Text = "请点击 两点定位 ，选择左上角和右下角两点坐标定位截屏区域"
        Me.ToolStripProgressBar1.Size = New Size(150, 16)
        Me.ToolStripProgressBar1.Visible = False

        Me.SplitContainer2.Dock = DockStyle.Fill
        Me.SplitContainer2.FixedPanel = FixedPanel.Panel1
        Me.SplitContainer2.Location = New Point(0, 25)
        Me.SplitContainer2.Panel1.Controls.Add(Me.SplitContainer3)
        Me.SplitContainer2.Panel2.Controls.Add(Me.SplitContainer5)
        Me.SplitContainer2.Size = New Size(1000, 653)
        Me.SplitContainer2.SplitterDistance = 300

        Me.SplitContainer3.Dock = DockStyle.Fill
        Me.SplitContainer3.FixedPanel = FixedPanel.Panel1
        Me.SplitContainer3.Location = New Point(0, 0)
        Me.SplitContainer3.Orientation = Orientation.Horizontal
        Me.SplitContainer3.Panel1.Controls.Add(Me.GroupBox2)
        Me.SplitContainer3.Panel1.Controls.Add(Me.GroupBox1)
        Me.SplitContainer3.Panel2.Controls.Add(Me.GroupBox3)
        Me.SplitContainer3.Panel2.Controls.Add(Me.Button13)
        Me.SplitContainer3.Panel2.Controls.Add(Me.Button14)
        Me.SplitContainer3.Panel2.Controls.Add(Me.Button15)
        Me.SplitContainer3.Panel2.Controls.Add(Me.GroupBox4)
        Me.SplitContainer3.Panel2.Controls.Add(Me.Button1)
        Me.SplitContainer3.Panel2.Controls.Add(Me.Button2)
        Me.SplitContainer3.Panel2.Controls.Add(Me.Button3)
        Me.SplitContainer3.Panel2.Controls.Add(Me.Button4)
        Me.SplitContainer3.Size = New Size(300, 653)
        Me.SplitContainer3.SplitterDistance = 340

        Me.SplitContainer5.Dock = DockStyle.Fill
        Me.SplitContainer5.Location = New Point(0, 0)
        Me.SplitContainer5.MinimumSize = New Size(8, 8)
        Me.SplitContainer5.Orientation = Orientation.Horizontal
        Me.SplitContainer5.Panel1.Controls.Add(Me.Panel1)
        Me.SplitContainer5.Panel1MinSize = 0
        Me.SplitContainer5.Panel2MinSize = 0
        Me.SplitContainer5.Size = New Size(696, 653)
        Me.SplitContainer5.SplitterDistance = 645
        Me.SplitContainer5.SplitterWidth = 4

        Me.Panel1.Dock = DockStyle.Fill
        Me.Panel1.Location = New Point(0, 0)
        Me.Panel1.Size = New Size(696, 645)

        Me.GroupBox2.Controls.Add(Me.RadioButton1)
        Me.GroupBox2.Controls.Add(Me.RadioButton2)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.TextBox2)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.TextBox6)
        Me.GroupBox2.Controls.Add(Me.Button12)
        Me.GroupBox2.Controls.Add(Me.Button17)
        Me.GroupBox2.Location = New Point(6, 3)
        Me.GroupBox2.Size = New Size(288, 166)
        Me.GroupBox2.Text = "截屏区域"
        Me.RadioButton1.Checked = True
        Me.RadioButton1.Location = New Point(12, 20)
        Me.RadioButton1.Size = New Size(126, 16)
        Me.RadioButton1.Text = "地图上右击定位"
        AddHandler Me.RadioButton1.CheckedChanged, AddressOf Me.RadioButton1_CheckedChanged
        Me.RadioButton2.Location = New Point(150, 20)
        Me.RadioButton2.Size = New Size(126, 16)
        Me.RadioButton2.Text = "输入坐标定位"
        AddHandler Me.RadioButton2.CheckedChanged, AddressOf Me.RadioButton2_CheckedChanged
        Me.Label1.AutoSize = True
        Me.Label1.Location = New Point(10, 44)
        Me.Label1.Text = "左上角（纬度,经度）"
        Me.TextBox2.Location = New Point(12, 60)
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.Size = New Size(264, 21)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New Point(10, 88)
        Me.Label2.Text = "右下角（纬度,经度）"
        Me.TextBox6.Location = New Point(12, 104)
        Me.TextBox6.ReadOnly = True
        Me.TextBox6.Size = New Size(264, 21)
        Me.Button12.Location = New Point(12, 132)
        Me.Button12.Size = New Size(126, 25)
        Me.Button12.Text = "两点定位"
        AddHandler Me.Button12.Click, AddressOf Me.Button12_Click
        Me.Button17.Enabled = False
        Me.Button17.Location = New Point(150, 132)
        Me.Button17.Size = New Size(126, 25)
        Me.Button17.Text = "输入坐标"
        AddHandler Me.Button17.Click, AddressOf Me.Button17_Click

        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.RadioButton11)
        Me.GroupBox1.Controls.Add(Me.RadioButton12)
        Me.GroupBox1.Controls.Add(Me.RadioButton13)
        Me.GroupBox1.Controls.Add(Me.RadioButton14)
        Me.GroupBox1.Controls.Add(Me.RadioButton15)
        Me.GroupBox1.Controls.Add(Me.Button21)
        Me.GroupBox1.Controls.Add(Me.Button22)
        Me.GroupBox1.Controls.Add(Me.TextBox21)
        Me.GroupBox1.Controls.Add(Me.Button26)
        Me.GroupBox1.Controls.Add(Me.Button24)
        Me.GroupBox1.Controls.Add(Me.TextBox22)
        Me.GroupBox1.Controls.Add(Me.Button23)
        Me.GroupBox1.Controls.Add(Me.Button25)
        Me.GroupBox1.Controls.Add(Me.TextBox23)
        Me.GroupBox1.Controls.Add(Me.Button27)
        Me.GroupBox1.Controls.Add(Me.Button28)
        Me.GroupBox1.Enabled = False
        Me.GroupBox1.Location = New Point(6, 173)
        Me.GroupBox1.Size = New Size(288, 162)
        Me.GroupBox1.Text = "区域调整"
        Me.Label4.AutoSize = True
        Me.Label4.Location = New Point(6, 22)
        Me.Label4.Text = "步长"
        Me.RadioButton11.Location = New Point(34, 20)
        Me.RadioButton11.Size = New Size(50, 16)
        Me.RadioButton11.Text = "5%"
        AddHandler Me.RadioButton11.CheckedChanged, AddressOf Me.RadioButton11_CheckedChanged
        Me.RadioButton12.Checked = True
        Me.RadioButton12.Location = New Point(84, 20)
        Me.RadioButton12.Size = New Size(50, 16)
        Me.RadioButton12.Text = "10%"
        AddHandler Me.RadioButton12.CheckedChanged, AddressOf Me.RadioButton12_CheckedChanged
        Me.RadioButton13.Location = New Point(134, 20)
        Me.RadioButton13.Size = New Size(50, 16)
        Me.RadioButton13.Text = "20%"
        AddHandler Me.RadioButton13.CheckedChanged, AddressOf Me.RadioButton13_CheckedChanged
        Me.RadioButton14.Location = New Point(184, 20)
        Me.RadioButton14.Size = New Size(50, 16)
        Me.RadioButton14.Text = "50%"
        AddHandler Me.RadioButton14.CheckedChanged, AddressOf Me.RadioButton14_CheckedChanged
        Me.RadioButton15.Location = New Point(234, 20)
        Me.RadioButton15.Size = New Size(50, 16)
        Me.RadioButton15.Text = "100%"
        AddHandler Me.RadioButton15.CheckedChanged, AddressOf Me.RadioButton15_CheckedChanged
        Me.Button21.Location = New Point(12, 44)
        Me.Button21.Size = New Size(64, 23)
        Me.Button21.Text = "放大"
        AddHandler Me.Button21.Click, AddressOf Me.Button21_Click
        Me.Button22.Location = New Point(82, 44)
        Me.Button22.Size = New Size(64, 23)
        Me.Button22.Text = "缩小"
        AddHandler Me.Button22.Click, AddressOf Me.Button22_Click
        Me.TextBox21.Location = New Point(152, 45)
        Me.TextBox21.ReadOnly = True
        Me.TextBox21.Size = New Size(124, 21)
        Me.TextBox21.Text = "100%"
        Me.Button26.Location = New Point(12, 74)
        Me.Button26.Size = New Size(64, 23)
        Me.Button26.Text = "左移"
        AddHandler Me.Button26.Click, AddressOf Me.Button26_Click
        Me.Button24.Location = New Point(82, 74)
        Me.Button24.Size = New Size(64, 23)
        Me.Button24.Text = "右移"
        AddHandler Me.Button24.Click, AddressOf Me.Button24_Click
        Me.TextBox22.Location = New Point(152, 75)
        Me.TextBox22.ReadOnly = True
        Me.TextBox22.Size = New Size(124, 21)
        Me.TextBox22.Text = "0%"
        Me.Button23.Location = New Point(12, 104)
        Me.Button23.Size = New Size(64, 23)
        Me.Button23.Text = "上移"
        AddHandler Me.Button23.Click, AddressOf Me.Button23_Click
        Me.Button25.Location = New Point(82, 104)
        Me.Button25.Size = New Size(64, 23)
        Me.Button25.Text = "下移"
        AddHandler Me.Button25.Click, AddressOf Me.Button25_Click
        Me.TextBox23.Location = New Point(152, 105)
        Me.TextBox23.ReadOnly = True
        Me.TextBox23.Size = New Size(124, 21)
        Me.TextBox23.Text = "0%"
        Me.Button27.Location = New Point(12, 132)
        Me.Button27.Size = New Size(128, 23)
        Me.Button27.Text = "恢复原状"
        AddHandler Me.Button27.Click, AddressOf Me.Button27_Click
        Me.Button28.Location = New Point(148, 132)
        Me.Button28.Size = New Size(128, 23)
        Me.Button28.Text = "恢复默认"
        AddHandler Me.Button28.Click, AddressOf Me.Button28_Click

        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.TextBox9)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.TextBox10)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Controls.Add(Me.TextBox7)
        Me.GroupBox3.Controls.Add(Me.TextBox8)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.TextBox1)
        Me.GroupBox3.Location = New Point(6, 3)
        Me.GroupBox3.Size = New Size(288, 132)
        Me.GroupBox3.Text = "截屏参数"
        Me.Label5.AutoSize = True
        Me.Label5.Location = New Point(10, 23)
        Me.Label5.Text = "截屏高度（公里）"
        Me.TextBox9.Location = New Point(150, 20)
        Me.TextBox9.Size = New Size(126, 21)
        Me.TextBox9.Text = "1"
        AddHandler Me.TextBox9.Leave, AddressOf Me.TextBox9_Leave
        Me.Label6.AutoSize = True
        Me.Label6.Location = New Point(10, 50)
        Me.Label6.Text = "等待时间（毫秒）"
        Me.TextBox10.Location = New Point(150, 47)
        Me.TextBox10.Size = New Size(126, 21)
        Me.TextBox10.Text = "100"
        AddHandler Me.TextBox10.Leave, AddressOf Me.TextBox10_Leave
        Me.Label7.AutoSize = True
        Me.Label7.Location = New Point(10, 77)
        Me.Label7.Text = "截屏数量（横×纵）"
        Me.TextBox7.Location = New Point(150, 74)
        Me.TextBox7.Size = New Size(57, 21)
        AddHandler Me.TextBox7.Leave, AddressOf Me.TextBox7_Leave
        Me.TextBox8.Location = New Point(219, 74)
        Me.TextBox8.Size = New Size(57, 21)
        AddHandler Me.TextBox8.Leave, AddressOf Me.TextBox8_Leave
        Me.Label8.AutoSize = True
        Me.Label8.Location = New Point(10, 104)
        Me.Label8.Text = "截屏总数"
        Me.TextBox1.Location = New Point(150, 101)
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New Size(126, 21)

        Me.Button13.Enabled = False
        Me.Button13.Location = New Point(6, 141)
        Me.Button13.Size = New Size(92, 28)
        Me.Button13.Text = "图片计算"
        AddHandler Me.Button13.Click, AddressOf Me.Button13_Click
        Me.Button14.Enabled = False
        Me.Button14.Location = New Point(104, 141)
        Me.Button14.Size = New Size(92, 28)
        Me.Button14.Text = "开始截屏"
        AddHandler Me.Button14.Click, AddressOf Me.Button14_Click
        Me.Button15.Enabled = False
        Me.Button15.Location = New Point(202, 141)
        Me.Button15.Size = New Size(92, 28)
        Me.Button15.Text = "拼图信息"
        AddHandler Me.Button15.Click, AddressOf Me.Button15_Click

        Me.GroupBox4.Controls.Add(Me.Button5)
        Me.GroupBox4.Controls.Add(Me.Button8)
        Me.GroupBox4.Controls.Add(Me.Button16)
        Me.GroupBox4.Controls.Add(Me.Button6)
        Me.GroupBox4.Location = New Point(6, 175)
        Me.GroupBox4.Size = New Size(288, 84)
        Me.GroupBox4.Text = "其他"
        Me.Button5.Location = New Point(12, 20)
        Me.Button5.Size = New Size(126, 25)
        Me.Button5.Text = "网格截图"
        AddHandler Me.Button5.Click, AddressOf Me.Button5_Click
        Me.Button8.Location = New Point(150, 20)
        Me.Button8.Size = New Size(126, 25)
        Me.Button8.Text = "邻接截图"
        AddHandler Me.Button8.Click, AddressOf Me.Button8_Click
        Me.Button16.Location = New Point(12, 51)
        Me.Button16.Size = New Size(126, 25)
        Me.Button16.Text = "适应窗口"
        AddHandler Me.Button16.Click, AddressOf Me.Button16_Click
        Me.Button6.Location = New Point(150, 51)
        Me.Button6.Size = New Size(126, 25)
        Me.Button6.Text = "更多功能"
        AddHandler Me.Button6.Click, AddressOf Me.Button6_Click

        Me.Button1.Location = New Point(6, 265)
        Me.Button1.Size = New Size(68, 25)
        Me.Button1.Text = "邻接拼图1"
        AddHandler Me.Button1.Click, AddressOf Me.Button1_Click
        Me.Button2.Location = New Point(78, 265)
        Me.Button2.Size = New Size(68, 25)
        Me.Button2.Text = "邻接拼图2"
        AddHandler Me.Button2.Click, AddressOf Me.Button2_Click
        Me.Button3.Location = New Point(150, 265)
        Me.Button3.Size = New Size(68, 25)
        Me.Button3.Text = "网格拼图"
        AddHandler Me.Button3.Click, AddressOf Me.Button3_Click
        Me.Button4.Location = New Point(222, 265)
        Me.Button4.Size = New Size(68, 25)
        Me.Button4.Text = "邻接检测"
        AddHandler Me.Button4.Click, AddressOf Me.Button4_Click

        Me.Timer1.Interval = 50
        AddHandler Me.Timer1.Tick, AddressOf Me.Timer1_Tick
        AddHandler Me.Timer2.Tick, AddressOf Me.Timer2_Tick
        AddHandler Me.Shown, AddressOf Me.Form1_Resize

        Me.ClientSize = New Size(1000, 700)
        Me.Controls.Add(Me.SplitContainer2)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "GEtScreen"

        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.SplitContainer5.Panel1.ResumeLayout(False)
        Me.SplitContainer5.ResumeLayout(False)
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        Me.SplitContainer3.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
