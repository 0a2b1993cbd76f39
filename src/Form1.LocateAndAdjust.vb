' Handlers on the main form for two-point location through the Earth COM application (khapp) and
' for adjusting the located area afterwards. After location, the size and offset buttons step the
' shared ratios adAreaRatio, adLonRatio and adLaRatio by adRatio and call ReDrawGE. The two reset
' buttons restore those ratios and call CalMandN. Grid capture waits until ifCal is True, which
' Button12 clears on every press.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Threading
Imports EARTHLib
Imports System.Data.OleDb
Imports System.Drawing
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "变量定义"
    '各模块间调用的变量、模块不同仅调用一次的定制变量。

#End Region


#Region "模块1 两点定位"

    ''' <summary>
    ''' Button12 toggles between starting and abandoning a location. Each press first clears the old
    ''' coordinates, disables the dependent controls and resets the adjust state to 100% size, 0%
    ''' offsets and a step of 0.1.
    ''' </summary>
    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TextBox2.Text = ""                                        '若为第二次及以上定位， 将空白起始经纬度和截屏像素大小文本框清空，
        TextBox6.Text = ""
        Button13.Enabled = False                                  '移动地图、点测亮斑两个按钮保持失效 【模块6】，
        Button14.Enabled = False
        GroupBox1.Enabled = False
        lsPX = 0                                                  '点测亮斑两个数据归零 【模块6】，
        lsPY = 0
        iPoint = 0
        ' While ifCal is False, Button5 refuses to open grid capture.
        ifCal = False                                             '进行网格计算尚需确认 【模块3】，

        TextBox21.Text = "100%"                                   '定位中，缩放、移动等变量初始化。
        TextBox22.Text = "0%"
        TextBox23.Text = "0%"
        RadioButton12.Checked = True
        adRatio = 0.1
        adAreaRatio = 1.0
        adLonRatio = 0.0
        adLaRatio = 0.0

        ' The loop stops at the first temporary place with this exact name and sets its Visibility
        ' to 0. If no place has that name, nothing changes.
        Dim myFeatureColl As FeatureCollectionGE               '以下三段代码显示两点定位GE操作面板。
        Dim myFeature As FeatureGE
        myFeatureColl = khapp.GetTemporaryPlaces.GetChildren
        For Each myFeature In myFeatureColl
            If myFeature.Name = "两点定位坐标定义" Then
                myFeature.Visibility = 0
                Exit For
            End If
        Next

        ' The button caption is the toggle state. Changing either literal breaks the switch
        ' between starting and stopping Timer1.
        If Button12.Text = "两点定位" Then                                 '按钮文字和时间触发器控制。
            Button12.Text = "放弃定位"
            Timer1.Enabled = True
        Else
            Button12.Text = "两点定位"
            ToolStripStatusLabel1.Text = "    "
            Timer1.Enabled = False
        End If
    End Sub
#End Region

    '----------------------------------------
    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Form3.Show()
        ' Pict1 is assigned before Form3's Button2_Click handler runs with the same sender and
        ' arguments.
        Form3.Pict1 = PtscFile
        Form3.Button2_Click(sender, e)
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' ShowWindow with 2 minimizes the hMain window before Form7 opens.
        ShowWindow(hMain, 2)
        Thread.Sleep(50)
        Form7.Show()
    End Sub
    Private Sub Button16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call Form1_Resize(sender, e)
    End Sub
#Region "模块2 范围增大缩小"
    ''' <summary>
    ''' Each press enlarges the area by one step, for example 1.0 + 0.1 = 1.1, shown as "110%". The
    ''' button stays disabled through ReDrawGE and the F4Sleep pause so quick clicks cannot queue
    ''' extra redraws.
    ''' </summary>
    Private Sub Button21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Button21.Enabled = False
        adIfAd = True                                               '赋值用作模块8中区分小屏地图放大步骤。
        adAreaRatio = adAreaRatio + adRatio
        TextBox21.Text = Int(adAreaRatio * 100) & "%"
        Call ReDrawGE()                                               '模块3
        Thread.Sleep(F4Sleep)
        Button21.Enabled = True
        Button21.Focus()
    End Sub

    Private Sub Button22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Button22.Enabled = False
        adIfAd = True
        adAreaRatio = adAreaRatio - adRatio
        ' Shrinking is clamped at 0.2 with a warning; otherwise the status text is cleared.
        If adAreaRatio < 0.2 Then
            adAreaRatio = 0.2
            MsgBox("注意：最大的缩小比率不得小于20％", , "提示")
        Else
            ToolStripStatusLabel1.Text = "    "
        End If
        TextBox21.Text = Int(adAreaRatio * 100) & "%"
        Call ReDrawGE()
        Thread.Sleep(F4Sleep)
        Button22.Enabled = True
        Button22.Focus()
    End Sub
#End Region
#Region "模块3 垂直移动"

    ''' <summary>
    ''' The vertical offset has no bound in either direction. For example, two presses of Button25
    ''' from 0 give -0.2, shown as "-20%".
    ''' </summary>
    Private Sub Button23_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Button23.Enabled = False
        adIfAd = True
        adLaRatio = adLaRatio + adRatio
        TextBox23.Text = Int(adLaRatio * 100) & "%"
        Call ReDrawGE()
        Thread.Sleep(F4Sleep)
        Button23.Enabled = True
        Button23.Focus()

    End Sub
    Private Sub Button25_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Button25.Enabled = False
        adIfAd = True
        adLaRatio = adLaRatio - adRatio
        TextBox23.Text = Int(adLaRatio * 100) & "%"
        Call ReDrawGE()
        Thread.Sleep(F4Sleep)
        Button25.Enabled = True
        Button25.Focus()
    End Sub

#End Region
#Region "模块4 水平移动"
    ''' <summary>
    ''' The horizontal offset works the same way on adLonRatio and TextBox22, also without bounds.
    ''' </summary>
    Private Sub Button24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Button24.Enabled = False
        adIfAd = True
        adLonRatio = adLonRatio + adRatio
        TextBox22.Text = Int(adLonRatio * 100) & "%"
        Call ReDrawGE()
        Thread.Sleep(F4Sleep)
        Button24.Enabled = True
        Button24.Focus()
    End Sub

    Private Sub Button26_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Button26.Enabled = False
        adIfAd = True
        adLonRatio = adLonRatio - adRatio
        TextBox22.Text = Int(adLonRatio * 100) & "%"
        Call ReDrawGE()
        Thread.Sleep(F4Sleep)
        Button26.Enabled = True
        Button26.Focus()
    End Sub
#End Region


#Region "模块5"

    '恢复原状
    Private Sub Button27_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' When all three ratios are still at their defaults, only a prompt is shown.
        If adAreaRatio = 1 And adLonRatio = 0 And adLaRatio = 0 Then
            ToolStripStatusLabel1.Text = "默认设置未经改变。请点击 图片计算 ，开始计算拼图需要的横、纵截屏数量"
            Exit Sub
        End If
        Button27.Enabled = False
        ' The coordinates are rebuilt from the saved adLon1, adLon2, adLa1 and adLa2, each
        ' formatted to 13 decimals. They are then written back as "lat,lon" into the two
        ' coordinate boxes before CalMandN runs.
        lon1 = Format(adLon1, "###0.0000000000000")
        lon2 = Format(adLon2, "###0.0000000000000")
        la1 = Format(adLa1, "###0.0000000000000")
        la2 = Format(adLa2, "###0.0000000000000")

        TextBox21.Text = "100%"
        TextBox22.Text = "0%"
        TextBox23.Text = "0%"
        RadioButton12.Checked = True
        adRatio = 0.1
        adAreaRatio = 1.0
        adLonRatio = 0.0
        adLaRatio = 0.0

        TextBox2.Text = la1 & "," & lon1
        TextBox6.Text = la2 & "," & lon2

        Call CalMandN()
        Thread.Sleep(F4Sleep)
        Button27.Enabled = True
        ToolStripStatusLabel1.Text = "坐标位置和大小调整完成，请点击 图片计算 ，开始计算拼图需要的横、纵截屏数量"
    End Sub
    '恢复默认
    Private Sub Button28_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Unlike Button27, this handler resets only the ratios and recomputes through CalMandN. It
        ' leaves lon1, lon2, la1, la2 and the coordinate text boxes as they are.
        If adAreaRatio = 1 And adLonRatio = 0 And adLaRatio = 0 Then
            ToolStripStatusLabel1.Text = "默认设置未经改变，无需恢复。请点击 图片计算 ，开始计算拼图需要的横、纵截屏数量"
            Exit Sub
        End If
        Button28.Enabled = False

        TextBox21.Text = "100%"
        TextBox22.Text = "0%"
        TextBox23.Text = "0%"
        RadioButton12.Checked = True
        adRatio = 0.1
        adAreaRatio = 1.0
        adLonRatio = 0.0
        adLaRatio = 0.0

        Call CalMandN()
        Thread.Sleep(F4Sleep)
        Button28.Enabled = True
    End Sub


#End Region

#Region "模块6 网格截屏"
    '可定制网格截屏
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Grid capture needs the parameters from the image calculation, marked by ifCal.
        If Not ifCal Then
            ToolStripStatusLabel1.Text = "在网格截图前，请先进行 图片计算 ，确定所需各项参数"
            Exit Sub
        End If
        Form5.Show()
        ' adGrid picks the preselected option on Form5. Any value other than 100, 200, 700 or 800
        ' selects RadioButton3.
        If adGrid = 100 Then
            Form5.RadioButton1.Checked = True
        ElseIf adGrid = 200 Then
            Form5.RadioButton2.Checked = True
        ElseIf adGrid = 700 Then
            Form5.RadioButton4.Checked = True
        ElseIf adGrid = 800 Then
            Form5.RadioButton5.Checked = True
        Else
            Form5.RadioButton3.Checked = True
        End If
        ' SplitContainer3 is disabled so the main form's controls cannot be used while Form5 is
        ' open.
        SplitContainer3.Enabled = False
    End Sub
#End Region


    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Form6.Show()
        ' The same lock is applied while Form6 is open.
        SplitContainer3.Enabled = False
    End Sub

End Class
