Imports System.Drawing.Imaging

' Locate an area, adjust it, calculate the tiles and capture one mosaic.
Public Class LocateAndCaptureTests
    ''' <summary>
    ''' Finds the frame's temporary place by its name; FirstOrDefault gives Nothing when no frame
    ''' has been drawn, so reading Visibility then throws.
    ''' </summary>
    Friend Shared Function Place(ByVal f As GEtScreen.Form1) As EARTHLib.FeatureGE
        Return f.khapp.GetTemporaryPlaces().GetChildren().FirstOrDefault(Function(p) p.Name = "两点定位坐标定义")
    End Function

    ' Types the corners (RadioButton2, Button17) and calculates the tiles at 1 km (Button13).
    Friend Shared Sub Locate(ByVal f As GEtScreen.Form1, ByVal topLeft As String, ByVal bottomRight As String)
        ' RadioButton2 makes the corner boxes editable, as the next test checks.
        CType(Ui.Field(f, "RadioButton2"), RadioButton).Checked = True
        CType(Ui.Field(f, "TextBox2"), TextBox).Text = topLeft
        CType(Ui.Field(f, "TextBox6"), TextBox).Text = bottomRight
        Ui.Click(f, "Button17")
        ' TextBox10 sets iSleep; 18 is also what an entry of 5 leaves it at.
        Ui.Type(f, "TextBox10", "18")
        Ui.Click(f, "Button13")
    End Sub

    <Fact>
    Public Sub TypedCornersAreCheckedDrawnAndCalculated()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   CType(Ui.Field(f, "RadioButton2"), RadioButton).Checked = True
                   Assert.False(CType(Ui.Field(f, "TextBox2"), TextBox).ReadOnly)
                   ' Corners typed the wrong way round: the first box holds the bottom-right
                   ' point.
                   CType(Ui.Field(f, "TextBox2"), TextBox).Text = "39.90,116.41"
                   CType(Ui.Field(f, "TextBox6"), TextBox).Text = "39.92,116.38"
                   Ui.Click(f, "Button17")
                   ' LeftRight orders the corners: top-left first.
                   Assert.Equal("39.9200000000000,116.3800000000000", CType(Ui.Field(f, "TextBox2"), TextBox).Text)
                   Assert.Equal("39.9000000000000,116.4100000000000", CType(Ui.Field(f, "TextBox6"), TextBox).Text)
                   Assert.True(CType(Ui.Field(f, "GroupBox1"), GroupBox).Enabled)
                   Assert.Equal(1, Place(f).Visibility)
                   Ui.Click(f, "Button13")
                   Dim across As Integer = f.TextBox7.Text, down As Integer = f.TextBox8.Text
                   Assert.Equal(CStr(across * down), CType(Ui.Field(f, "TextBox1"), TextBox).Text)
                   ' Each tile covers the span between screen points -0.5 and 0.5 at 1 km.
                   f.khv.Range = 1000
                   f.khapp.SetCamera(f.khv, 5)
                   ' Screen x and y run from −1 to 1 across the view, so −0.5 to 0.5 is half the
                   ' view span; in the stub at latitude 39.91 and 1 km that is 2 × 1000 × tan 30°
                   ' / (111319.49 × cos 39.91°) / 2 ≈ 0.00676° of longitude.
                   Dim tileLon As Double = f.khapp.GetPointOnTerrainFromScreenCoords(0.5, 0).Longitude - f.khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0).Longitude
                   Dim tileLat As Double = f.khapp.GetPointOnTerrainFromScreenCoords(0, 0.5).Latitude - f.khapp.GetPointOnTerrainFromScreenCoords(0, -0.5).Latitude
                   ' The frame is 116.41 − 116.38 = 0.03° wide and 39.92 − 39.90 = 0.02° high, so
                   ' at 0.00676° per tile across needs ceil(4.44) = 5 tiles.
                   Assert.Equal(Math.Ceiling(0.03 / tileLon), across, 0)
                   Assert.Equal(Math.Ceiling(0.02 / tileLat), down, 0)
                   Assert.True(CType(Ui.Field(f, "Button14"), Button).Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub TypedCornersAreRefusedWithTheirMessages()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   CType(Ui.Field(f, "RadioButton2"), RadioButton).Checked = True
                   Dim box2 As TextBox = Ui.Field(f, "TextBox2"), box6 As TextBox = Ui.Field(f, "TextBox6")
                   ' Each row holds the top-left text, the bottom-right text and the one message
                   ' line it must raise.
                   Dim cases As String(,) = {{"39.9,116.4", "39.9,116.4", "截图区域不能是同一个点，请重新输入"},
                                             {"39.9,abc", "39.8,116.5", "经纬度非数字型，请检查"},
                                             {"39.9,179.5", "39.8,116.5", "经度超出范围或者接近不能正常截屏的180经度附近，请检查"},
                                             {"85.5,116.4", "39.8,116.5", "纬度超出范围或者接近不能正常截屏南北极附近，请检查"},
                                             {"80,116.4", "-10,116.5", "由于截图方式复杂，不支持在南北极附近或横跨180经度截图，请重新输入"}}
                   For i As Integer = 0 To cases.GetLength(0) - 1
                       box2.Text = cases(i, 0)
                       box6.Text = cases(i, 1)
                       ' Every refusal leaves Button13 disabled, so nothing can be calculated from
                       ' a bad pair.
                       Assert.Equal({cases(i, 2)}, Ui.Answering(DialogResult.OK, Sub() Ui.Click(f, "Button17")))
                       Assert.False(CType(Ui.Field(f, "Button13"), Button).Enabled)
                   Next
                   ' A blank corner is reported in the status bar instead.
                   box2.Text = " "
                   Ui.Click(f, "Button17")
                   Assert.Equal("左上角或者右下角两点坐标不得为空", f.ToolStripStatusLabel1.Text)
                   ' After an accepted pair, a refused one leaves the accepted corners in place, and they
                   ' are what is captured.
                   Locate(f, "39.92,116.38", "39.918,116.382")
                   ' Rows 0 (one point twice) and 4 (80° N to 10° S) are refused again after an
                   ' accepted pair.
                   For Each i As Integer In {0, 4}
                       box2.Text = cases(i, 0)
                       box6.Text = cases(i, 1)
                       Ui.Answering(DialogResult.OK, Sub() Ui.Click(f, "Button17"))
                       Assert.Equal({39.92D, 39.918D, 116.38D, 116.382D}, {f.la1, f.la2, f.lon1, f.lon2})
                   Next
                   Ui.Click(f, "Button14")
                   ' The mosaic is named from the accepted top-left corner, latitude then
                   ' longitude to four decimals.
                   Assert.Equal("C:\39.9200-116.3800.jpg", f.PtscFile)
               End Sub)
    End Sub

    <Fact>
    Public Sub TwoRightClicksOnTheMapLocateTheFrame()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   Dim panel As Panel = Ui.Field(f, "Panel1")
                   ' Button12 starts locating, and its caption turns to the abandon text until the
                   ' second corner is taken.
                   Ui.Click(f, "Button12")
                   Assert.Equal("放弃定位", CType(Ui.Field(f, "Button12"), Button).Text)
                   ' The first right-click is at three quarters of the panel (lower right) and the
                   ' second at one quarter (upper left), so the corners arrive bottom-right first.
                   Dim first As Point = panel.PointToScreen(New Point(panel.Width * 3 \ 4, panel.Height * 3 \ 4))
                   Dim second As Point = panel.PointToScreen(New Point(panel.Width \ 4, panel.Height \ 4))
                   ' A pixel a quarter across maps to 2 × 0.25 − 1 = −0.5, and a quarter down to
                   ' +0.5 since y runs upwards, provided the render view fills Panel1.
                   Dim expected = f.khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0.5)
                   RightClick(first)
                   RightClick(second)
                   Dim corner() As String = CType(Ui.Field(f, "TextBox2"), TextBox).Text.Split(","c)
                   ' Compared to 3 decimal places, which allows for the whole-pixel click
                   ' positions.
                   Assert.Equal(expected.Latitude, CDbl(corner(0)), 3)
                   Assert.Equal(expected.Longitude, CDbl(corner(1)), 3)
                   Assert.Equal("两点定位", CType(Ui.Field(f, "Button12"), Button).Text)
                   Assert.True(CType(Ui.Field(f, "Button13"), Button).Enabled)
                   Assert.Equal(1, Place(f).Visibility)
                   Assert.False(CType(Ui.Field(f, "Timer1"), Timer).Enabled)
                   ' Clicking Button12 twice abandons a new locating and hides the frame.
                   Ui.Click(f, "Button12")
                   Ui.Click(f, "Button12")
                   Assert.Equal("两点定位", CType(Ui.Field(f, "Button12"), Button).Text)
                   Assert.Equal(0, Place(f).Visibility)
                   Assert.False(CType(Ui.Field(f, "Timer1"), Timer).Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub AdjustingTheFrameMovesResizesAndRestoresIt()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   Locate(f, "39.92,116.38", "39.90,116.41")
                   ' RadioButton13's step moves the frame by 20 % and RadioButton14's grows it by
                   ' 50 %, as the ratio boxes read afterwards.
                   CType(Ui.Field(f, "RadioButton13"), RadioButton).Checked = True
                   Ui.Click(f, "Button24")
                   Ui.Click(f, "Button23")
                   CType(Ui.Field(f, "RadioButton14"), RadioButton).Checked = True
                   Ui.Click(f, "Button21")
                   Assert.Equal({"150%", "20%", "20%"}, {"TextBox21", "TextBox22", "TextBox23"}.Select(Function(n) CType(Ui.Field(f, n), TextBox).Text))
                   ' Moved right and up by 20 % of the frame, then grown by half around its centre.
                   Assert.Equal({116.3785D, 116.4235D, 39.929D, 39.899D}, {f.adLon1, f.adLon2, f.adLa1, f.adLa2})
                   ' The redrawn frame is written to GETemp.kml beside the program.
                   Assert.Contains("116.4235", IO.File.ReadAllText(Application.StartupPath & "\GETemp.kml"))
                   ' Shrinking stops at 20 %.
                   CType(Ui.Field(f, "RadioButton15"), RadioButton).Checked = True
                   Ui.Click(f, "Button22")
                   Assert.Equal({"注意：最大的缩小比率不得小于20％"}, Ui.Answering(DialogResult.OK, Sub() Ui.Click(f, "Button22")))
                   Assert.Equal("20%", CType(Ui.Field(f, "TextBox21"), TextBox).Text)
                   ' Image calculation applies the changed frame when asked to.
                   Ui.Answering(DialogResult.Yes, Sub() Ui.Click(f, "Button13"))
                   Assert.Equal("100%", CType(Ui.Field(f, "TextBox21"), TextBox).Text)
                   ' Applied at 20 % around the moved centre, the half-width is 0.03 × 0.2 / 2 =
                   ' 0.003° and the half-height 0.002°, so the new top-left is 39.914 + 0.002,
                   ' 116.401 − 0.003; the ratios then read 100 % against the new frame.
                   Assert.Equal("39.9160000000000,116.3980000000000", CType(Ui.Field(f, "TextBox2"), TextBox).Text)
                   ' Button28 restores the default ratios and Button27 does nothing more without a change.
                   Ui.Click(f, "Button26")
                   Ui.Click(f, "Button28")
                   Assert.Equal({"100%", "0%", "0%"}, {"TextBox21", "TextBox22", "TextBox23"}.Select(Function(n) CType(Ui.Field(f, n), TextBox).Text))
                   Ui.Click(f, "Button27")
                   Assert.StartsWith("默认设置未经改变", f.ToolStripStatusLabel1.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub ReDrawRefusesToPassThePolesOrThe180Line()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   ' A 1° by 1° frame whose top is at 84.5° N and right edge at 178.6° E, close to
                   ' both limits.
                   Locate(f, "84.5,177.6", "83.5,178.6")
                   CType(Ui.Field(f, "RadioButton15"), RadioButton).Checked = True
                   ' Moving up, moving right and enlarging by the RadioButton15 step are each
                   ' refused, and the matching ratio stays at its start (0 for moves, 1 for area).
                   Assert.Equal({"由于截图方式复杂，不支持在南北极附近截图，请不要继续上移"}, Ui.Answering(DialogResult.OK, Sub() Ui.Click(f, "Button23")))
                   Assert.Equal(0D, f.adLaRatio)
                   Assert.Equal({"由于截图方式复杂，不支持在180经度附近截图，请不要继续右移"}, Ui.Answering(DialogResult.OK, Sub() Ui.Click(f, "Button24")))
                   Assert.Equal(0D, f.adLonRatio)
                   Assert.Equal({"由于截图方式复杂，不支持在南北极或者180经度附近截图，请不要继续放大"}, Ui.Answering(DialogResult.OK, Sub() Ui.Click(f, "Button21")))
                   Assert.Equal(1D, f.adAreaRatio)
                   Ui.Click(f, "Button25")
                   ' Moving down is allowed: the bottom edge drops from 83.5 to 82.5, a step of
                   ' one whole frame height (84.5 − 83.5).
                   Assert.Equal(82.5D, f.adLa2)
               End Sub)
    End Sub

    <Fact>
    Public Sub CaptureSettingsAreTakenWhenTheBoxIsLeft()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   Ui.Type(f, "TextBox9", "2.5")
                   ' TextBox9 is in kilometres and range0 in metres: 2.5 gives 2500, and text that
                   ' is not a number gives 1000.
                   Assert.Equal(2500, f.range0)
                   Ui.Type(f, "TextBox9", "x")
                   Assert.Equal(1000, f.range0)
                   Ui.Type(f, "TextBox10", "5")
                   ' An entry of 5 leaves iSleep at 18, while 250 is taken and setifchange is then
                   ' True.
                   Assert.Equal(18, f.iSleep)
                   Ui.Type(f, "TextBox10", "250")
                   Assert.Equal(250, f.iSleep)
                   Assert.True(f.setifchange)
                   Ui.Type(f, "TextBox7", "3.7")
                   Ui.Type(f, "TextBox8", "4")
                   ' 3.7 is counted as 3, so the total is 3 × 4 = 12 rather than 14.8.
                   Assert.Equal("12", CType(Ui.Field(f, "TextBox1"), TextBox).Text)
                   Ui.Type(f, "TextBox8", "")
                   Assert.Equal("***", CType(Ui.Field(f, "TextBox1"), TextBox).Text)
                   ' Image calculation refuses a height outside 0 to 100 km.
                   Locate(f, "39.92,116.38", "39.90,116.41")
                   ' Set directly rather than typed, the 150 km height is still checked when
                   ' Button13 runs.
                   f.TextBox9.Text = "150"
                   Ui.Click(f, "Button13")
                   Assert.Equal("截屏高度在0--100公里( >0 )之间，请重新设定", f.ToolStripStatusLabel1.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub CaptureStitchesTheTilesAndWritesTheRecordAndTheMap()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   Locate(f, "39.92,116.38", "39.9,116.39")
                   Dim across As Integer = f.TextBox7.Text, down As Integer = f.TextBox8.Text
                   Dim panel As Panel = Ui.Field(f, "Panel1")
                   Ui.Click(f, "Button14")
                   Assert.True(CType(Ui.Field(f, "Button15"), Button).Enabled)
                   ' After the capture the frame place holds −1 (True in Visual Basic) and the
                   ' Terrain layer, first child of the first database, holds 0, hidden.
                   Assert.Equal(-1, Place(f).Visibility)
                   Assert.Equal(0, f.khapp.GetLayersDatabases()(1).GetChildren()(1).Visibility)
                   Assert.Equal("C:\39.9200-116.3800.jpg", f.PtscFile)
                   Dim record As String
                   Using mosaic As New Bitmap(f.PtscFile)
                       ' Tag 270 is the TIFF/EXIF ImageDescription, which carries the record as
                       ' ASCII; TrimEnd removes the NUL characters ending it.
                       record = Text.Encoding.ASCII.GetString(mosaic.GetPropertyItem(270).Value).TrimEnd(ChrW(0))
                       ' Each tile adds half the panel each way, so for example an 800-pixel panel
                       ' and 3 tiles across give 800 × 3 \ 2 = 1200 pixels.
                       Assert.Equal(New Size(panel.Width * across \ 2, panel.Height * down \ 2), mosaic.Size)
                       Assert.StartsWith("One,", record)
                       ' The graticule runs on across each seam between tiles.
                       For seam As Integer = panel.Width \ 2 To mosaic.Width - 1 Step panel.Width \ 2
                           Dim x As Integer = seam
                           Assert.InRange(Enumerable.Range(0, mosaic.Height).Count(Function(y) Differs(mosaic.GetPixel(x - 1, y), mosaic.GetPixel(x, y))), 0, mosaic.Height \ 10)
                       Next
                       For seam As Integer = panel.Height \ 2 To mosaic.Height - 1 Step panel.Height \ 2
                           Dim y As Integer = seam
                           Assert.InRange(Enumerable.Range(0, mosaic.Width).Count(Function(x) Differs(mosaic.GetPixel(x, y - 1), mosaic.GetPixel(x, y))), 0, mosaic.Width \ 10)
                       Next
                   End Using
                   Dim fields() As String = record.Split(","c)
                   Assert.Equal(16, fields.Length)
                   ' Field 3 is the 1000 m range, and 8 and 9 are the across and down counts.
                   Assert.Equal({"One", "1000", CStr(across), CStr(down)}, {fields(0), fields(3), fields(8), fields(9)})
                   ' The mosaic starts at the frame's top-left corner and covers it.
                   Assert.Equal(116.38, CDbl(fields(10)), 6)
                   Assert.Equal(39.92, CDbl(fields(11)), 6)
                   ' The right and bottom edges may lie past the frame's 116.39 and 39.9, by less
                   ' than 0.01°.
                   Assert.InRange(CDbl(fields(12)), 116.39, 116.4)
                   Assert.InRange(CDbl(fields(13)), 39.89, 39.9)
                   ' The .map goes to F:\ under the same base name and is read as GB18030 (code
                   ' page 54936).
                   Dim map() As String = IO.File.ReadAllLines("F:\39.9200-116.3800.map", Text.Encoding.GetEncoding(54936))
                   Assert.Equal("OziExplorer Map Data File Version 2.2", map(0))
                   Assert.Equal("C:\39.9200-116.3800.jpg", map(2))
                   ' MMPLL 1 is the mosaic's top-left and 3 its bottom-right, written from record
                   ' fields 10 to 13 as they stand.
                   Assert.Equal("MMPLL,1, " & fields(10) & ", " & fields(11), map.First(Function(l) l.StartsWith("MMPLL,1")))
                   Assert.Equal("MMPLL,3, " & fields(12) & ", " & fields(13), map.First(Function(l) l.StartsWith("MMPLL,3")))
                   Assert.Equal("IWH,Map Image Width/Height," & fields(6) & "," & fields(7), map.Last())
                   ' Point01 pairs the first tile's centre, in degrees and minutes, with a quarter of the render size.
                   Assert.Equal("Point01,xy," & fields(4) / 4 & "," & fields(5) / 4 & ",in, deg, 39, " & (CDec(fields(2)) - 39) * 60 & ",N, 116, " & (CDec(fields(1)) - 116) * 60 & ",E, grid,   ,           ,           , ", map(9))
                   Assert.StartsWith("Point02,xy,0," & panel.Height \ 2 & ",in, deg, 39, ", map(10))
                   Assert.Equal(30, map.Count(Function(l) l.StartsWith("Point")))
                   ' A .map that can't be written is reported, and the capture still ends.
                   IO.File.Delete("F:\39.9200-116.3800.map")
                   ' A folder in the .map's place makes writing it fail.
                   IO.Directory.CreateDirectory("F:\39.9200-116.3800.map")
                   Try
                       Assert.Equal({"无法存盘 .map 文件：F:\39.9200-116.3800.map"}, Ui.Answering(DialogResult.OK, Sub() Ui.Click(f, "Button14")))
                       Assert.True(f.SplitContainer3.Enabled)
                       Assert.StartsWith("C:\39.9200-116.3800.jpg 截屏和拼图已完成", f.ToolStripStatusLabel1.Text)
                   Finally
                       ' Removes the folder even when an assertion fails, so later captures can
                       ' write the .map again.
                       IO.Directory.Delete("F:\39.9200-116.3800.map")
                   End Try
               End Sub)
    End Sub

    Private Shared Function Differs(ByVal a As Color, ByVal b As Color) As Boolean
        ' Sums the absolute channel differences: (200,180,150) against (150,170,140) gives 50 + 10
        ' + 10 = 70, not above 90, so the pair counts as the same colour.
        Return Math.Abs(CInt(a.R) - b.R) + Math.Abs(CInt(a.G) - b.G) + Math.Abs(CInt(a.B) - b.B) > 90
    End Function

    <Fact>
    Public Sub EscStopsACaptureAndRestoresThePanelAndThePlaces()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   Locate(f, "39.92,116.38", "39.88,116.43")
                   ' Deleting the mosaic first lets the end check show that a stopped capture
                   ' saves none.
                   IO.File.Delete("C:\39.9200-116.3800.jpg")
                   ' A Windows Forms timer ticks only through the message loop, so the Esc can
                   ' arrive only while the capture keeps pumping messages; the timer stops itself
                   ' so Esc is sent once.
                   Dim timer As New Timer With {.Interval = 200}
                   AddHandler timer.Tick, Sub()
                                              timer.Stop()
                                              Ui.Invoke(f, "OnKeyPress", New KeyPressEventArgs(ChrW(27)))
                                          End Sub
                   timer.Start()
                   Assert.Equal({"正在截屏中，是否停止截屏？"}, Ui.Answering(DialogResult.OK, Sub() Ui.Click(f, "Button14")))
                   Assert.StartsWith("已停止截屏", f.ToolStripStatusLabel1.Text)
                   Assert.True(f.SplitContainer3.Enabled)
                   ' The frame place is back at −1, as after a finished capture.
                   Assert.Equal(-1, Place(f).Visibility)
                   Assert.False(IO.File.Exists("C:\39.9200-116.3800.jpg"))
               End Sub)
    End Sub

    <Fact>
    Public Sub TheWheelOverTheMapZoomsIt()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   Dim panel As Panel = Ui.Field(f, "Panel1")
                   Dim before As Double = f.khapp.GetCamera(1).Range
                   Cursor.Position = panel.PointToScreen(New Point(panel.Width \ 2, panel.Height \ 2))
                   ' A delta of 120 is one wheel notch, sent to the form with the cursor over the
                   ' panel centre.
                   Ui.Invoke(f, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 0, 0, 120))
                   Assert.True(f.khapp.GetCamera(1).Range < before)
                   ' Button16 makes the render view, the panel's first control, fill the panel's
                   ' client area again.
                   Ui.Click(f, "Button16")
                   Assert.Equal(panel.ClientSize, panel.Controls(0).Size)
               End Sub)
    End Sub

    ''' <summary>
    ''' Sends X11 button 3, the right button, through xdotool, so the test needs an X display and
    ''' xdotool on the path; the pauses let the form handle the press before the release and the
    ''' release before the next click.
    ''' </summary>
    Private Shared Sub RightClick(ByVal at As Point)
        Xdotool("mousemove " & at.X & " " & at.Y & " mousedown 3")
        Pump(300)
        Xdotool("mouseup 3")
        Pump(150)
    End Sub

    Friend Shared Sub Xdotool(ByVal args As String)
        ' WaitForExit makes each xdotool command finish before pumping starts; Start throws if
        ' xdotool cannot be found.
        Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False}).WaitForExit()
    End Sub

    Friend Shared Sub Pump(ByVal ms As Integer)
        ' Calls DoEvents every 10 ms until ms milliseconds have passed, so form events and timers
        ' run while the test waits; Sleep alone would block the message loop.
        Dim until As Date = Now.AddMilliseconds(ms)
        While Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub
End Class
