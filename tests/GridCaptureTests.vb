' Grid capture through Form5 and Form1.Button3_Click.
Public Class GridCaptureTests
    <Fact>
    Public Sub GridCaptureSavesNumberedMosaicsThatTileTheFrame()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   ' A 0.05° by 0.04° frame; the counts 12 and 11 are then typed over whatever the
                   ' calculation gave.
                   LocateAndCaptureTests.Locate(f, "39.92,116.38", "39.88,116.43")
                   Ui.Type(f, "TextBox7", "12")
                   Ui.Type(f, "TextBox8", "11")
                   Ui.Click(f, "Button5")
                   Dim grid = GEtScreen.My.MyProject.Forms.Form5
                   Assert.True(grid.RadioButton3.Checked)
                   Assert.False(f.SplitContainer3.Enabled)
                   Assert.Equal("1", grid.TextBox1.Text)
                   ' Choosing RadioButton1 at once sets adGrid to 100 and redraws the frame as 2
                   ' by 2 cells, before any capture.
                   grid.RadioButton1.Checked = True
                   Assert.Equal(100, f.adGrid)
                   Assert.Equal("2", grid.TextBox1.Text)
                   ' The frame is drawn cut into 2 by 2 cells: its outline and one line each way.
                   Assert.Equal(4, IO.File.ReadAllText(Application.StartupPath & "\GETemp.kml").Split({"<LineString>"}, StringSplitOptions.None).Length)
                   Dim dialog As SaveFileDialog = Ui.Field(f, "SaveFileDialog1")
                   Dim folder As String = Ui.Folder()
                   Ui.Answering(DialogResult.OK, Sub() grid.Button1.PerformClick(), dialog, IO.Path.Combine(folder, "grid.jpg"))
                   ' The base name grid.jpg becomes grid001.jpg to grid004.jpg, numbered row by
                   ' row: 2 is right of 1, 3 below 1 and 4 right of 3.
                   Dim records = Enumerable.Range(1, 4).Select(Function(i) Ui.Record(IO.Path.Combine(folder, "grid00" & i & ".jpg"))).ToList()
                   Assert.True(IO.File.Exists(IO.Path.Combine(folder, "grid004.map")))
                   ' Each mosaic holds 6 by 6 captures; neighbours meet without a gap (to a metre: the view's
                   ' span in longitude follows the latitude of each row).
                   Assert.All(records, Sub(r) Assert.Equal({"6", "6"}, {r(8), r(9)}))
                   ' 12 across and 11 down split into 2 by 2 give 6 by 6 per mosaic, the odd row
                   ' rounding up; these indexes include "One", so 10 to 13 are left, top, right
                   ' and bottom.
                   Assert.Equal(116.38, CDbl(records(0)(10)), 6)
                   Assert.Equal(39.92, CDbl(records(0)(11)), 6)
                   Assert.Equal(CDbl(records(0)(12)), CDbl(records(1)(10)), 0.0001)
                   Assert.Equal(CDbl(records(0)(11)), CDbl(records(1)(11)), 0.0001)
                   Assert.Equal(CDbl(records(0)(13)), CDbl(records(2)(11)), 0.0001)
                   Assert.Equal(CDbl(records(0)(10)), CDbl(records(2)(10)), 0.0001)
                   Assert.Equal(CDbl(records(2)(12)), CDbl(records(3)(10)), 0.0001)
                   Ui.Quit()
                   ' SplitContainer3, disabled since Form5 opened, is enabled again once the run
                   ' has ended.
                   Assert.True(f.SplitContainer3.Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub TheSizeChosenInForm5IsTheSizeSaved()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   LocateAndCaptureTests.Locate(f, "39.92,116.38", "39.915,116.385")
                   Ui.Click(f, "Button5")
                   Dim grid = GEtScreen.My.MyProject.Forms.Form5
                   ' RadioButton5 stands for 800 in adGrid, and the choice is still ticked when
                   ' Form5 opens again.
                   grid.RadioButton5.Checked = True
                   Dim dialog As SaveFileDialog = Ui.Field(f, "SaveFileDialog1")
                   Ui.Answering(DialogResult.OK, Sub() grid.Button1.PerformClick(), dialog, IO.Path.Combine(Ui.Folder(), "size.jpg"))
                   Assert.Equal(800, f.adGrid)
                   Ui.Click(f, "Button5")
                   Assert.True(GEtScreen.My.MyProject.Forms.Form5.RadioButton5.Checked)
               End Sub)
    End Sub

    <Fact>
    Public Sub GridCaptureIsRefusedBeforeCalculationAndPastItsLimits()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   Ui.Click(f, "Button5")
                   ' Before any calculation Button5 is refused in the status bar.
                   Assert.Equal("在网格截图前，请先进行 图片计算 ，确定所需各项参数", f.ToolStripStatusLabel1.Text)
                   LocateAndCaptureTests.Locate(f, "39.92,116.38", "39.915,116.385")
                   f.TextBox7.Text = "x"
                   ' Button3_Click is called directly to reach its own checks on the counts.
                   f.Button3_Click(f, EventArgs.Empty)
                   Assert.Equal("截屏横、纵数量非数字型，请检查", f.ToolStripStatusLabel1.Text)
                   f.TextBox7.Text = "0"
                   f.Button3_Click(f, EventArgs.Empty)
                   Assert.Equal("截屏数量需大于零，请检查", f.ToolStripStatusLabel1.Text)
                   ' 120 × 101 = 12120 captures, over the 12000 limit, gives a message box rather
                   ' than a status line.
                   f.TextBox7.Text = "120"
                   f.TextBox8.Text = "101"
                   Assert.Equal({"截屏数量不能大于12000张"}, Ui.Answering(DialogResult.OK, Sub() f.Button3_Click(f, EventArgs.Empty)))
               End Sub)
    End Sub
End Class
