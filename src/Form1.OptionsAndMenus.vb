' Handles the main form's screen-capture setup, its option boxes and its menu commands around an
' EARTHLib application object, khapp. The first radio pair picks how the capture area is set:
' right-clicking two points on the map, or typing the two corners. The resolution radios and the
' option boxes write shared fields (adRatio, iSleep, range0, setifchange) that the capture and
' shutdown code read. Timer1 drives the two-click capture: it counts points in iPoint, writes the
' corner coordinates and enables the next step once both are valid.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Threading
Imports EARTHLib
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' VB structures use sequential layout by default, so these four Integer edges are laid out in
    ''' declaration order: left, top, right, bottom.
    ''' </summary>
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

#Region "截取屏幕（定位->测屏幕尺寸(不考虑在调用函数中进行）->定位获得图片分辨率->创建背景->截屏->创建小地图->保存->合并"

#Region "RadioButtonX2_CheckedChanged"

    '选择定位方式
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Switches to click-to-locate mode: the coordinate boxes become read-only and only
        ' Button12 can start capture. The area and offset boxes reset to 100%, 0% and 0%, and
        ' resolution resets to RadioButton12.
        ToolStripStatusLabel1.Text = "请点击 两点定位 ，选择左上角和右下角两点坐标定位截屏区域"
        TextBox2.ReadOnly = True
        TextBox6.ReadOnly = True
        Button12.Enabled = True
        Button13.Enabled = False
        Button14.Enabled = False
        GroupBox1.Enabled = False
        Button17.Enabled = False '定位器不可用
        TextBox21.Text = "100%"
        TextBox22.Text = "0%"
        TextBox23.Text = "0%"
        RadioButton12.Checked = True
        ' 0.1 matches RadioButton12, which was just checked, so the field and the radio agree
        ' whichever handler runs last.
        adRatio = 0.1
        ' These values mirror the texts put into TextBox21 to TextBox23: full area (1) and no
        ' longitude or latitude offset (0).
        adAreaRatio = 1
        adLonRatio = 0
        adLaRatio = 0
    End Sub

    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Typed-coordinate mode: the corner boxes become editable and Button17 is enabled, while
        ' the click-capture buttons stay off.
        ToolStripStatusLabel1.Text = "请输入合适的左上角和右下角两点坐标--纬度,经度（度格式），然后点击 输入坐标"
        TextBox2.ReadOnly = False
        TextBox6.ReadOnly = False
        Button12.Enabled = False
        Button13.Enabled = False
        Button14.Enabled = False
        GroupBox1.Enabled = False
        Button17.Enabled = True '定位器可用
        TextBox21.Text = "100%"
        TextBox22.Text = "0%"
        TextBox23.Text = "0%"
        RadioButton12.Checked = True
        adRatio = 0.1
        adAreaRatio = 1
        adLonRatio = 0
        adLaRatio = 0
    End Sub

    '选择分辨率
    Private Sub RadioButton11_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' RadioButton11 to RadioButton15 set adRatio to 0.05, 0.1, 0.2, 0.5 and 1. Each writes
        ' only when it becomes checked, so the button being cleared cannot overwrite the new
        ' value.
        If RadioButton11.Checked = True Then
            adRatio = 0.05
        End If
    End Sub

    Private Sub RadioButton12_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If RadioButton12.Checked = True Then
            adRatio = 0.1
        End If
    End Sub

    Private Sub RadioButton13_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If RadioButton13.Checked = True Then
            adRatio = 0.2
        End If
    End Sub

    Private Sub RadioButton14_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If RadioButton14.Checked = True Then
            adRatio = 0.5
        End If
    End Sub

    Private Sub RadioButton15_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If RadioButton15.Checked = True Then
            adRatio = 1
        End If
    End Sub

#End Region

    Private Sub setExaggeration()

        ' Exaggeration is forced to 3 only when it is already nonzero; a value of zero is left as
        ' it is.
        If khapp.ElevationExaggeration <> 0 Then
            khapp.ElevationExaggeration = 3
        End If

    End Sub

#Region "设置GE参数"

    '输入精度
    Private Sub TextBox10_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' iSleep is later passed to Thread.Sleep, so it is in milliseconds. Numbers below 18 are
        ' raised to 18 and non-numeric text gives 100, so "5" gives 18 and "40" gives 40.
        If IsNumeric(TextBox10.Text) Then
            If TextBox10.Text < 18 Then
                iSleep = 18
            Else
                iSleep = TextBox10.Text
            End If
        Else
            iSleep = 100
        End If
        ' Marks the settings as changed so the quit command calls saveconfig.
        setifchange = True
    End Sub

    Private Sub TextBox7_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Int truncates each box before multiplying, so "3.7" and "4" give 12. If either box is
        ' not numeric, "***" is shown.
        If IsNumeric(TextBox7.Text) And IsNumeric(TextBox8.Text) Then
            TextBox1.Text = Int(TextBox7.Text) * Int(TextBox8.Text)
        Else
            TextBox1.Text = "***"
        End If

    End Sub

    Private Sub TextBox8_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If IsNumeric(TextBox7.Text) And IsNumeric(TextBox8.Text) Then
            TextBox1.Text = Int(TextBox7.Text) * Int(TextBox8.Text)
        Else
            TextBox1.Text = "***"
        End If

    End Sub

    Private Sub TextBox9_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If IsNumeric(TextBox9.Text) Then
            ' The entered value is scaled by 1000, so "2.5" gives 2500. Zero, negative or
            ' non-numeric input falls back to 1000.
            range0 = TextBox9.Text * 1000
            If range0 <= 0 Then range0 = 1000
        Else
            range0 = 1000
        End If
        setifchange = True
    End Sub

#End Region

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The timer polls rather than reacting to clicks. iPoint counts the points taken so far
        ' (0, 1, or more) and picks the prompt.
        If iPoint = 0 Then
            ToolStripStatusLabel1.Text = "请调整至合适位置，然后在屏幕上 右击 鼠标，定位第一点坐标"
        ElseIf iPoint = 1 Then
            ToolStripStatusLabel1.Text = "请调整至合适位置，然后在屏幕上 右击 鼠标，定位第二点坐标"
        Else
            ToolStripStatusLabel1.Text = "    "
        End If

        Dim apoint As System.Drawing.Point
        ' The screen mouse position is turned into Panel1 coordinates, and only positions inside
        ' the panel are handled.
        apoint = Panel1.PointToClient(MousePosition)
        If apoint.X >= 0 And apoint.Y >= 0 And apoint.X < Panel1.Width And apoint.Y < Panel1.Height Then
            Cursor = Cursors.SizeAll '十字形光标
            ' This reads the button state at each tick, so a held right button is seen on several
            ' ticks in a row.
            If MouseButtons = MouseButtons.Right Then
                Dim x0, y0 As Decimal
                ' Maps the pixel to a range of -1 to 1 with the centre at 0 and y pointing up.
                ' Example: width 800 and X 600 give (600-400)/800*2 = 0.5; height 600 and Y 150
                ' give (300-150)/600*2 = 0.5.
                x0 = (apoint.X - Panel1.Width / 2) / Panel1.Width * 2
                y0 = (Panel1.Height / 2 - apoint.Y) / Panel1.Height * 2
                Dim startpoint As PointOnTerrainGE
                startpoint = khapp.GetPointOnTerrainFromScreenCoords(x0, y0)
                iPoint = iPoint + 1
                If iPoint = 1 Then
                    ' Coordinates are kept as strings with 13 decimals and shown as
                    ' "latitude,longitude".
                    lon1 = Format(startpoint.Longitude, "###0.0000000000000")
                    la1 = Format(startpoint.Latitude, "###0.0000000000000")
                    TextBox2.Text = la1 & "," & lon1

                    Dim xmlstring0, xmlstring1 As String
                    ''==================================================Placemark
                    xmlstring0 = Space(3) & "<LookAt>" & vbCr
                    xmlstring1 = Space(6) & "<longitude>" & khapp.GetCamera(1).FocusPointLongitude & "</longitude>" & vbCr
                    xmlstring0 = xmlstring0 & xmlstring1
                    xmlstring1 = Space(6) & "<latitude>" & khapp.GetCamera(1).FocusPointLatitude & "</latitude>" & vbCr
                    xmlstring0 = xmlstring0 & xmlstring1
                    xmlstring1 = Space(6) & "<altitude>" & khapp.GetCamera(1).FocusPointAltitude & "</altitude>" & vbCr
                    xmlstring0 = xmlstring0 & xmlstring1
                    xmlstring1 = Space(6) & "<range>" & khapp.GetCamera(1).Range & "</range>" & vbCr
                    xmlstring0 = xmlstring0 & xmlstring1
                    xmlstring1 = Space(6) & "<tilt>" & khapp.GetCamera(1).Tilt & "</tilt>" & vbCr
                    xmlstring0 = xmlstring0 & xmlstring1
                    xmlstring1 = Space(6) & "<heading>" & khapp.GetCamera(1).Azimuth & "</heading>" & vbCr
                    xmlstring0 = xmlstring0 & xmlstring1
                    xmlstring1 = Space(3) & "</LookAt>" & vbCr
                    xmlstring0 = xmlstring0 & xmlstring1
                    ' KML coordinates list longitude first, then latitude, then altitude 0.
                    Dim xmlstring As String = _
                        "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCr & _
                        "<Placemark>" & vbCr & _
                        Space(3) & "<name>" & "两点定位坐标定义" & "</name>" & vbCr & _
                        "<visibility>1</visibility>" & vbCr & _
                        xmlstring0 & _
                        Space(3) & "<Point>" & vbCr & _
                        Space(6) & "<coordinates>" & vbCr & _
                        Space(9) & lon1 & "," & la1 & ",0" & vbCr & _
                         Space(6) & "</coordinates>" & vbCr & _
                         Space(3) & "</Point>" & vbCr & _
                         "</Placemark>" & vbCr
                    ' GETemp.kml is overwritten on each first point and then opened; the quit
                    ' command deletes the same file.
                    Dim fs As New StreamWriter(startpath & "\GETemp.kml")
                    fs.Write(xmlstring)
                    fs.Close()
                    khapp.OpenKmlFile(startpath & "\GETemp.kml", 1)

                    '定位点
                    lsPX = apoint.X
                    lsPY = apoint.Y

                ElseIf iPoint = 2 Then
                    ' A second hit less than 5 pixels from the first on both axes counts as the
                    ' same held press. For example, first (100,100) and then (103,98) puts iPoint
                    ' back to 1 and waits for a new point.
                    If Math.Abs(apoint.X - lsPX) < 5 And Math.Abs(apoint.Y - lsPY) < 5 Then
                        iPoint = 1
                        Exit Sub
                    End If

                    Button12.Text = "两点定位"
                    lon2 = Format(startpoint.Longitude, "###0.0000000000000")
                    la2 = Format(startpoint.Latitude, "###0.0000000000000")
                    Cursor = Cursors.Default

                    ' If LeftRight returns a negative value, the boxes are cleared and polling
                    ' stops. iPoint stays at 2.
                    If LeftRight() < 0 Then
                        MsgBox("由于截图方式复杂，不支持在南北极附近或横跨180经度截图", vbOKOnly, "提示")
                        TextBox2.Text = ""
                        TextBox6.Text = ""
                        Timer1.Enabled = False
                        Exit Sub
                    End If

                    ' Runs only once both corners are set and the span check has passed. It then
                    ' enables Button13 and GroupBox1 for the image calculation step.
                    CalMandN()
                    TextBox2.Text = la1 & "," & lon1
                    TextBox6.Text = la2 & "," & lon2
                    ToolStripStatusLabel1.Text = "两点定位完成，请点击 图片计算 ，开始计算拼图需要的横、纵截屏数量"
                    Button13.Enabled = True
                    GroupBox1.Enabled = True
                    Timer1.Enabled = False

                Else
                    ' Right-clicks after the second point only restore the cursor.
                    Cursor = Cursors.Default
                End If
            End If
        Else
            ' Outside the panel the normal cursor comes back.
            Cursor = Cursors.Default
        End If
    End Sub


#End Region

    Private Sub ToolStripMenuItem15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Close()
    End Sub

    Private Sub ToolStripMenuItem16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The shutdown order matters: layer visibility is set, hRender is reparented to hp, and
        ' the thread pauses for iSleep. Changed settings are saved and temp files are removed,
        ' with delete errors ignored. If QuitApplication throws, the form stays open.
        ifQuitGE = True
        Dim fc As FeatureCollectionGE
        fc = khapp.GetLayersDatabases.Item(1).GetChildren
        fc.Item(1).Visibility = If(ifTerrain = True, -1, 1)
        SetParent(hRender, hp)
        Threading.Thread.Sleep(iSleep)
        If setifchange = True Then
            saveconfig()
        End If
        Dim str0 As String
        str0 = startpath & "\GETemp.kml"
        Try
            If My.Computer.FileSystem.FileExists(str0) = True Then
                My.Computer.FileSystem.DeleteFile(str0)
            End If
            If My.Computer.FileSystem.FileExists(startpath & "GETemp.jpg") Then
                My.Computer.FileSystem.DeleteFile(startpath & "GETemp.jpg")
            End If
        Catch
        End Try
        SendToBack()
        Try
            kh.QuitApplication()
        Catch
            Exit Sub
        End Try
        Close()
    End Sub

    Private Sub ToolStripMenuItem17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Form2 is shown and then filled from the stored settings. SetTxt5 gets thousands
        ' separators (1234567 becomes "1,234,567"), and the track bar gets SetQuality divided by
        ' 10 and truncated (85 gives 8).
        Form2.Show()
        Form2.CheckBox1.Checked = SetChk1
        Form2.CheckBox2.Checked = SetChk2
        Form2.TextBox1.Text = SetTxt1
        Form2.TextBox2.Text = SetTxt2
        Form2.TextBox3.Text = SetTxt3
        Form2.TextBox4.Text = SetTxt4
        Form2.TextBox5.Text = Format(CInt(SetTxt5), "###,###,###,##0")
        Form2.TextBox6.Text = SetTxt6
        Form2.TextBox7.Text = SetTxt7
        Form2.TextBox8.Text = SetQuality & "%"
        Form2.TrackBar1.Value = Int(SetQuality / 10)
    End Sub

    Private Sub ToolStripMenuItem18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AboutBox1.Show()
    End Sub


    Private Sub ToolStripMenuItem19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The status strip is shown when Panel1 is collapsed and hidden otherwise, and both split
        ' panels then flip together. Sizing and Button16_Click run after the flip so they use the
        ' new layout.
        If SplitContainer2.Panel1Collapsed = True Then
            StatusStrip1.Show()
        Else
            StatusStrip1.Hide()
        End If
        SplitContainer2.Panel1Collapsed = Not SplitContainer2.Panel1Collapsed
        SplitContainer5.Panel2Collapsed = Not SplitContainer5.Panel2Collapsed
        GEAutoSize()
        GetHWght()
        Button16_Click(sender, e)
    End Sub


End Class
