' Mosaic info, settings kept in Config.ini, the about box, the menus and Form7.
Public Class SettingsAndMenuTests
    ''' <summary>
    ''' Config.ini sits beside the executable; Ui.Start deletes it unless keepConfig is True, so
    ''' each test begins from the built-in defaults.
    ''' </summary>
    Private Shared ReadOnly Config As String = Application.StartupPath & "\Config.ini"

    ''' <summary>
    ''' The menu items are reached by their numbered field names through reflection, so PerformClick
    ''' runs the same handler a user's click would.
    ''' </summary>
    Private Shared Function Menu(ByVal f As GEtScreen.Form1, ByVal number As Integer) As ToolStripMenuItem
        Return Ui.Field(f, "ToolStripMenuItem" & number)
    End Function

    <Fact>
    Public Sub MosaicInfoShowsThePictureAndEachNamedField()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   LocateAndCaptureTests.Locate(f, "39.92,116.38", "39.918,116.382")
                   ' Button14 captures a mosaic to PtscFile, and Button15 then opens Form3 with
                   ' that file as Pict1.
                   Ui.Click(f, "Button14")
                   Ui.Click(f, "Button15")
                   Dim info = GEtScreen.My.MyProject.Forms.Form3
                   Assert.Equal(f.PtscFile, info.Pict1)
                   Assert.NotNull(info.PictureBox1.Image)
                   ' The leftmost longitude comes out as 116.38, the longitude of the first
                   ' located point, read back from the mosaic's own record.
                   Assert.Contains("最左边经度：116.38", info.TextBox1.Text)
                   Assert.Contains("横向M：1" & vbCrLf, info.TextBox1.Text)
                   ' A JPEG with no record makes Button2 end the text with the not-found message
                   ' instead of the fields.
                   info.Pict1 = Ui.PlainJpeg()
                   info.Button2_Click(f, EventArgs.Empty)
                   Assert.EndsWith("未找到可用的坐标信息", info.TextBox1.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub SettingsSurviveARestartAndTheStartViewIsApplied()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   Menu(f, 17).PerformClick()
                   Dim settings = GEtScreen.My.MyProject.Forms.Form2
                   ' The defaults show the view distance with thousands separators, quality as a
                   ' percentage and the slider at 10.
                   Assert.Equal("4,551,054", settings.TextBox5.Text)
                   Assert.Equal("100%", settings.TextBox8.Text)
                   Assert.Equal(10, settings.TrackBar1.Value)
                   settings.TextBox2.Text = "30.5"
                   settings.TextBox3.Text = "104.06"
                   ' Separators and the percent sign are dropped on save, so "12,000" is stored as
                   ' "12000" and "50%" as "50", and the check boxes become "0" or "1".
                   settings.TextBox5.Text = "12,000"
                   settings.TextBox8.Text = "50%"
                   settings.CheckBox1.Checked = False
                   settings.CheckBox2.Checked = True
                   settings.Button1.PerformClick()
                   Assert.Equal({"0", "1", "30.5", "104.06", "12000", "50"}, {f.SetChk1, f.SetChk2, f.SetTxt2, f.SetTxt3, f.SetTxt5, f.SetQuality})
                   Assert.True(f.setifchange)
                   ' Type also runs TextBox9_Leave, which is where the new value takes effect.
                   Ui.Type(f, "TextBox9", "3")
                   Ui.Quit()
                   ' Restarting with keepConfig re-reads Config.ini, so every setting has to come
                   ' back unchanged. TextBox9 = "3" gives range0 = 3000, which matches the
                   ' defaults of 1 and 1000.
                   f = Ui.Start(keepConfig:=True)
                   Assert.Equal({"0", "1", "30.5", "104.06", "12000", "50"}, {f.SetChk1, f.SetChk2, f.SetTxt2, f.SetTxt3, f.SetTxt5, f.SetQuality})
                   Assert.Equal(3000, f.range0)
                   Assert.Equal("3", f.TextBox9.Text)
                   ' The saved start view is applied to the camera: longitude 104.06, latitude
                   ' 30.5 and a range of 12000.
                   Dim view = f.khapp.GetCamera(1)
                   Assert.Equal({104.06, 30.5, 12000.0}, {view.FocusPointLongitude, view.FocusPointLatitude, view.Range})
               End Sub)
    End Sub

    <Fact>
    Public Sub SettingsRefuseANonNumericView()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   Menu(f, 17).PerformClick()
                   Dim settings = GEtScreen.My.MyProject.Forms.Form2
                   settings.TextBox2.Text = "north"
                   ' A non-numeric latitude raises exactly one message box, and nothing is taken:
                   ' SetTxt2 keeps its default and setifchange stays False.
                   Assert.Equal({"纬度、经度、高度、视点距离、倾斜角或方位角非数字型，请检查"}, Ui.Answering(DialogResult.OK, Sub() settings.Button1.PerformClick()))
                   Assert.Equal("35.206256", f.SetTxt2)
                   Assert.False(f.setifchange)
               End Sub)
    End Sub

    <Fact>
    Public Sub QualityAndMapSettingsTakeEffectInTheNextCapture()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   LocateAndCaptureTests.Locate(f, "39.92,116.38", "39.918,116.382")
                   Ui.Click(f, "Button14")
                   Dim best As Long = New IO.FileInfo(f.PtscFile).Length
                   ' The map file is named after the first point with four decimals, 39.92 and
                   ' 116.38 giving 39.9200-116.3800.
                   Dim map As String = "F:\39.9200-116.3800.map"
                   Assert.True(IO.File.Exists(map))
                   IO.File.Delete(map)
                   Menu(f, 17).PerformClick()
                   Dim settings = GEtScreen.My.MyProject.Forms.Form2
                   settings.TextBox8.Text = "10%"
                   settings.CheckBox1.Checked = False
                   settings.Button1.PerformClick()
                   Ui.Click(f, "Button14")
                   ' At 10% quality the next capture is under half the size of the 100% one, and
                   ' with CheckBox1 cleared no map file is written.
                   Assert.True(New IO.FileInfo(f.PtscFile).Length < best / 2)
                   Assert.False(IO.File.Exists(map))
               End Sub)
    End Sub

    <Fact>
    Public Sub ConfigIsRefusedWithoutItsMarkerOrWithAFieldThatIsNotANumber()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   Dim tab As String = vbVerticalTab
                   ' Without its marker the file is refused as a whole, so range0 and iSleep keep
                   ' their defaults of 1000 and 100.
                   IO.File.WriteAllText(Config, "XX" & tab & "5000" & tab & "50" & tab)
                   Assert.Equal(-1, Ui.Invoke(f, "loadconfig"))
                   Assert.Equal({1000, 100}, {f.range0, f.iSleep})
                   ' With the two ChrW(3) characters as the marker, the fields are taken in order.
                   ' The distance 5000 is already applied when "soon" fails, so loadconfig returns
                   ' -1 with range0 at 5000.
                   IO.File.WriteAllText(Config, ChrW(3) & ChrW(3) & tab & "5000" & tab & "soon" & tab)
                   Assert.Equal(-1, Ui.Invoke(f, "loadconfig"))
                   Assert.Equal({5000, 100}, {f.range0, f.iSleep})
                   Assert.Equal("1", f.TextBox9.Text)
                   ' saveconfig writes the current state, and loading it back sets TextBox9 to
                   ' "5", that is 5000 / 1000.
                   Assert.Equal(1, Ui.Invoke(f, "saveconfig"))
                   Assert.Equal(1, Ui.Invoke(f, "loadconfig"))
                   Assert.Equal("5", f.TextBox9.Text)
                   ' The file is written under startpath, so a folder that does not exist makes
                   ' saveconfig return -1.
                   f.startpath = IO.Path.Combine(Ui.Folder(), "missing", "folder")
                   Assert.Equal(-1, Ui.Invoke(f, "saveconfig"))
               End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsTheProgramsTitleAndVersion()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   ' Item 18 opens the about box with the program's title and version, and its
                   ' Button1 disposes it.
                   Menu(f, 18).PerformClick()
                   Dim about = GEtScreen.My.MyProject.Forms.AboutBox1
                   Assert.True(about.Visible)
                   Assert.Equal("GEtScreen", about.Label1.Text)
                   Assert.Equal("版本 1.0.0.0", about.Label2.Text)
                   about.Button1.PerformClick()
                   Assert.True(about.IsDisposed)
               End Sub)
    End Sub

    <Fact>
    Public Sub TheMenuHidesAndShowsTheControlPanelAndTheMapRefits()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   Dim panel As Panel = Ui.Field(f, "Panel1")
                   Dim width As Integer = panel.Width
                   ' Item 19 collapses the control side of SplitContainer2 and hides the status
                   ' strip. Panel1 widens, the embedded map is refitted to its client size and the
                   ' title reports the new width*height.
                   Menu(f, 19).PerformClick()
                   Assert.True(f.SplitContainer2.Panel1Collapsed)
                   Assert.False(CType(Ui.Field(f, "StatusStrip1"), StatusStrip).Visible)
                   Assert.True(panel.Width > width)
                   Assert.Equal(panel.ClientSize, panel.Controls(0).Size)
                   Assert.EndsWith("(" & panel.Width & "*" & panel.Height & ")", f.Text)
                   ' A second click restores the control side, and Panel1 returns to its old
                   ' width.
                   Menu(f, 19).PerformClick()
                   Assert.False(f.SplitContainer2.Panel1Collapsed)
                   Assert.Equal(width, panel.Width)
               End Sub)
    End Sub

    <Fact>
    Public Sub ExitHandsTheMapBackAndQuittingAlsoClosesGoogleEarth()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   Dim view As Control = CType(Ui.Field(f, "Panel1"), Panel).Controls(0)
                   ' Exit (item 15) closes Form1, gives the map window back to the window at
                   ' hMain, sets the layer's Visibility to -1 and deletes GETemp.kml.
                   Menu(f, 15).PerformClick()
                   Assert.True(f.IsDisposed)
                   Assert.Equal(f.hMain, CInt(view.Parent.Handle))
                   Assert.Equal(-1, f.khapp.GetLayersDatabases()(1).GetChildren()(1).Visibility)
                   Assert.False(IO.File.Exists(Application.StartupPath & "\GETemp.kml"))
                   ' The next start takes that -1 for visible, so closing shows the terrain again.
                   f = Ui.Start()
                   Menu(f, 15).PerformClick()
                   Assert.Equal(-1, f.khapp.GetLayersDatabases()(1).GetChildren()(1).Visibility)
                   f = Ui.Start()
                   Dim main As Form = Control.FromHandle(New IntPtr(f.hMain))
                   ' Quit (item 16) closes Google Earth's main window as well as Form1.
                   Menu(f, 16).PerformClick()
                   Assert.True(f.IsDisposed)
                   Assert.True(main.IsDisposed)
               End Sub)
    End Sub

    <Fact>
    Public Sub Button6MinimizesGoogleEarthAndShowsForm7()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   ' Button6 minimizes the window at hMain and shows Form7.
                   Ui.Click(f, "Button6")
                   Assert.Equal(FormWindowState.Minimized, CType(Control.FromHandle(New IntPtr(f.hMain)), Form).WindowState)
                   Assert.True(GEtScreen.My.MyProject.Forms.Form7.Visible)
               End Sub)
    End Sub
End Class
