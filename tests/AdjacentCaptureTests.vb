' Adjacent capture through Form6, Form1.Button4_Click, Button1_Click and Button2_Click.
Public Class AdjacentCaptureTests
    ''' <summary>
    ''' Skips the leading "One", so index 0 is the first number and the indexes below line up; CDbl
    ''' throws if any later field is not numeric.
    ''' </summary>
    Private Shared Function Record(ByVal file As String) As Double()
        Return Ui.Record(file).Skip(1).Select(Function(v) CDbl(v)).ToArray()
    End Function

    ' Writes a .bmp whose record, in the .log beside it, is "One," and the given fields.
    Private Shared Function Earlier(ByVal fields As String) As String
        ' Always the same name, so a second call overwrites the picture and record of the first
        ' and each Check sees only the newest record.
        Dim file As String = IO.Path.Combine(Ui.Folder(), "earlier.bmp")
        Using picture As New Bitmap(8, 8)
            picture.Save(file, Imaging.ImageFormat.Bmp)
        End Using
        IO.File.WriteAllText(file & ".log", "One," & fields & vbCrLf)
        Return file
    End Function

    ''' <summary>
    ''' Puts the path in Form6's text box, ticks RadioButton1 to RadioButton5 for direction 1 to 5
    ''' (any other number throws), then runs Form1's Button4_Click; callers compare the result with
    ''' the message lines they expect.
    ''' </summary>
    Private Shared Function Check(ByVal f As GEtScreen.Form1, ByVal file As String, ByVal direction As Integer) As List(Of String)
        Dim dialog = GEtScreen.My.MyProject.Forms.Form6
        dialog.RichTextBox1.Text = file
        Dim choices() As RadioButton = {dialog.RadioButton1, dialog.RadioButton2, dialog.RadioButton3, dialog.RadioButton4, dialog.RadioButton5}
        choices(direction - 1).Checked = True
        Return Ui.Answering(DialogResult.OK, Sub() f.Button4_Click(f, EventArgs.Empty))
    End Function

    <Fact>
    Public Sub EachNeighbourMeetsTheEarlierMosaicsEdge()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   LocateAndCaptureTests.Locate(f, "39.92,116.38", "39.91,116.39")
                   Ui.Click(f, "Button14")
                   Dim first As String = IO.Path.GetFullPath(f.PtscFile)
                   Dim edges() As Double = Record(first)
                   Dim folder As String = Ui.Folder()
                   ' Fields counted from 0 after "One": 9 left, 10 top, 11 right, 12 bottom.
                   For Each side In {New With {.Radio = 2, .Meets = 9, .Edge = 11, .Same = 10},
                                     New With {.Radio = 3, .Meets = 10, .Edge = 12, .Same = 9},
                                     New With {.Radio = 4, .Meets = 11, .Edge = 9, .Same = 10},
                                     New With {.Radio = 5, .Meets = 12, .Edge = 10, .Same = 9}}
                       ' Each pass opens Form6 with Button8, which disables SplitContainer3 until
                       ' the neighbour capture has ended.
                       Ui.Click(f, "Button8")
                       Assert.False(f.SplitContainer3.Enabled)
                       Dim dialog = GEtScreen.My.MyProject.Forms.Form6
                       Check(f, first, side.Radio)
                       Assert.True(dialog.Button1.Enabled)
                       Dim name As String = IO.Path.Combine(folder, "side" & side.Radio & ".jpg")
                       ' Terrain that was on (-1) is on again after the capture.
                       Dim terrain = f.khapp.GetLayersDatabases()(1).GetChildren()(1)
                       terrain.Visibility = -1
                       ' The neighbour is saved as sideN.jpg, N being the radio number, and Record
                       ' reads that file below.
                       Ui.Answering(DialogResult.OK, Sub() dialog.Button1.PerformClick(), CType(Ui.Field(f, "SaveFileDialog1"), SaveFileDialog), name)
                       Assert.True(f.SplitContainer3.Enabled)
                       Assert.Equal(-1, terrain.Visibility)
                       Dim neighbour() As Double = Record(name)
                       ' Radio 2 puts the neighbour east: its left (9) equals the first mosaic's
                       ' right (11) and the tops (10) agree; 3 puts it south, 4 west and 5 north
                       ' in the same way, each within 0.0001°.
                       Assert.Equal(edges(side.Edge), neighbour(side.Meets), 0.0001)
                       Assert.Equal(edges(side.Same), neighbour(side.Same), 0.0001)
                       ' The across and down counts (7 and 8) must match exactly, so each
                       ' neighbour has as many tiles as the first mosaic.
                       Assert.Equal({edges(7), edges(8)}, {neighbour(7), neighbour(8)})
                       Assert.True(IO.File.Exists(IO.Path.ChangeExtension(name, ".map")))
                   Next
               End Sub)
    End Sub

    <Fact>
    Public Sub TheCheckChoosesWhereTheNeighbourStartsAndWhichCaptureRunsIt()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   ' Record of a 2 by 2 mosaic spanning 116.4 to 116.42 and 39.92 to 39.9, with
                   ' fields 0 and 1 at 116.405, 39.915 and fields 13 and 14 at 116.415, 39.905.
                   Dim file As String = Earlier("116.405,39.915,1000," & f.rWidth & "," & f.rHeight & ",100,100,2,2,116.4,39.92,116.42,39.9,116.415,39.905")
                   Ui.Click(f, "Button8")
                   ' Direction: NearPos, then the first tile's centre of the new mosaic.
                   Dim expected(,) As Double = {{1, 116.405, 39.915}, {1, 116.425, 39.915}, {1, 116.405, 39.895}, {2, 116.395, 39.905}, {2, 116.415, 39.925}}
                   ' Directions 1 to 3 start from fields 0 and 1 with NearPos 1, and 4 and 5 from
                   ' fields 13 and 14 with NearPos 2, shifted by one mosaic width or height of
                   ' 0.02°: east 116.405 + 0.02 = 116.425, south 39.915 − 0.02 = 39.895, west
                   ' 116.415 − 0.02 = 116.395, north 39.905 + 0.02 = 39.925; direction 1 keeps the
                   ' earlier start.
                   For direction As Integer = 1 To 5
                       Check(f, file, direction)
                       Assert.Equal(expected(direction - 1, 0), f.NearPos)
                       Assert.Equal(expected(direction - 1, 1), f.NearKH.FocusPointLongitude, 0.000001)
                       Assert.Equal(expected(direction - 1, 2), f.NearKH.FocusPointLatitude, 0.000001)
                       ' Range and the 2 by 2 tile counts are carried over from the record
                       ' unchanged.
                       Assert.Equal({1000.0, 2, 2}, {f.NearKH.Range, f.NearM, f.NearN})
                       Assert.True(GEtScreen.My.MyProject.Forms.Form6.Button1.Enabled)
                   Next
               End Sub)
    End Sub

    <Fact>
    Public Sub TheCheckRefusesWhatCannotBeJoined()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   Ui.Click(f, "Button8")
                   ' An empty path is reported in the status bar as a file that does not exist.
                   Check(f, "", 2)
                   Assert.Equal("文件不存在！", f.ToolStripStatusLabel1.Text)
                   Check(f, Ui.PlainJpeg(), 2)
                   Assert.Equal("未找到可用信息，无法进行测试", f.ToolStripStatusLabel1.Text)
                   Dim sizes As String = "," & f.rWidth & "," & f.rHeight & ",100,100,2,2,"
                   ' Direction 2 (east) from a record whose right edge is 178.95° E is refused on
                   ' longitude.
                   Assert.Equal({"经度超出范围或者接近不能正常截屏的180经度附近，请检查"}, Check(f, Earlier("178.9,40,1000" & sizes & "178.8,40.1,178.95,39.9,179,39.95"), 2))
                   ' Direction 5 (north) from a record whose top is 84.95° N is refused on
                   ' latitude.
                   Assert.Equal({"纬度超出范围或者接近不能正常截屏南北极附近，请检查"}, Check(f, Earlier("116,84.9,1000" & sizes & "115.9,84.95,116.1,84.85,116.05,84.9"), 5))
                   ' A record 4 pixels wider than the current render width cannot be matched, and
                   ' Button1 stays disabled.
                   Assert.Equal({"原图的截屏尺寸比适合截屏的尺寸要大，无法准确地实现邻接截图，请重新截图"}, Check(f, Earlier("116,40,1000," & f.rWidth + 4 & "," & f.rHeight & ",100,100,2,2,115.9,40.1,116.1,39.9,116.05,39.95"), 2))
                   Assert.False(GEtScreen.My.MyProject.Forms.Form6.Button1.Enabled)
                   ' A smaller record resizes the map panel to it first.
                   Dim width As Integer = f.rWidth - 8
                   Assert.Equal({"原图的截屏尺寸与当前屏幕的尺寸不一致，需调整至原图尺寸，继续？"}, Check(f, Earlier("116,40,1000," & width & "," & f.rHeight & ",100,100,2,2,115.9,40.1,116.1,39.9,116.05,39.95"), 2))
                   Assert.Equal(width, f.rWidth)
                   Assert.Equal(width, CType(Ui.Field(f, "Panel1"), Panel).Width)
               End Sub)
    End Sub
End Class
