' Drives an automated grid capture of the globe view. The camera is stepped across a rectangle one
' capture at a time, and each capture is pasted into a mosaic bitmap. The requested capture count
' is split into a square of mosaics, which are saved as numbered JPEG or BMP files. Button3_Click
' owns the whole run: it validates the counts, hides the terrain layer and two named placemarks,
' walks the camera band by band and mosaic by mosaic, then restores the camera and layers. Each
' mosaic carries a comma-separated coordinate record, which can optionally also become a .map
' calibration file. The ifStop flag is polled during every streaming wait and before each capture.
Imports System.IO
Imports System.Text
Imports System.Threading

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Reads form-level state it does not set, such as range0, khstart, rWidth, rHeight, iSleep,
    ''' adGrid, SetChk1, SetChk3 and SetQuality. Nothing runs until ifCal is True.
    ''' </summary>
    Public Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ifCal = False Then
            ToolStripStatusLabel1.Text = "请先进行 图片计算 ，确定所需各项参数"
            Exit Sub
        End If

        ' Both counts must be numeric. Int then floors them, so "12.7" becomes 12.
        If IsNumeric(TextBox7.Text) = False Or IsNumeric(TextBox8.Text) = False Then
            ToolStripStatusLabel1.Text = "截屏横、纵数量非数字型，请检查"
            Exit Sub
        End If

        Dim ippP, ippN, sTemp As Integer
        ippP = Int(TextBox7.Text)
        ippN = Int(TextBox8.Text)
        If ippP * ippN <= 0 Then
            ToolStripStatusLabel1.Text = "截屏数量需大于零，请检查"
            Exit Sub
        End If
        If ippP * ippN > 12000 Then
            MsgBox("截屏数量不能大于12000张", , "提示")
            Exit Sub
        End If

        '截屏模式
        Dim iPhotoM, iPhotoN, j1 As Integer
        Dim picbmp As Bitmap

        ' Splits the capture total into an iPhotoM by iPhotoM square of mosaics, roughly one per
        ' adGrid captures, with CInt rounding the square root. Example: 100 x 100 = 10000 captures
        ' with adGrid 500 gives Sqrt(21) = 4.58, so 5 x 5 mosaics. This uses adGrid as it stands
        ' before the Form5 choice further down is stored.
        iPhotoM = CInt(Math.Sqrt(ippP * ippN / adGrid + 1))
        iPhotoN = iPhotoM
        j1 = iPhotoM
        Form5.TextBox1.Text = iPhotoM
        Form5.TextBox2.Text = iPhotoM
        ' Captures per mosaic in each direction: Int(x - 0.5) + 1 rounds x = count / iPhotoM to
        ' the nearest whole number, with halves going up. 100 / 5 = 20 stays 20, while 103 / 5 =
        ' 20.6 becomes 21, so the split totals can differ slightly from the entered counts.
        ippP = Int(ippP / iPhotoM - 0.5) + 1
        ippN = Int(ippN / iPhotoM - 0.5) + 1
        ' sTemp is the capture total after rounding, 20 x 20 x 5 x 5 = 10000 in the example above.
        ' It sizes the progress bar and the remaining-time estimate.
        sTemp = ippP * ippN * iPhotoN * j1


        ' Output files get a three-digit mosaic number appended to the chosen name, so the title
        ' shows that range. The overwrite prompt is off for the chosen name itself and is switched
        ' back on once a name is accepted.
        SaveFileDialog1.Title = "另存为( filename001--" & Format(iPhotoM * iPhotoM, "000") & " )"
        SaveFileDialog1.OverwritePrompt = False
        SaveFileDialog1.Filter = "Jpeg图片文件(*.jpg)|*.jpg|Bmp图片文件(*.bmp)|*.bmp|所有文件(*.*)|*.*"
        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            SaveFileDialog1.Title = ""
            SaveFileDialog1.OverwritePrompt = True
            SplitContainer3.Enabled = False

            ' Stores the mosaic-size choice from Form5 in adGrid, falling back to 500 when none of
            ' the listed buttons is checked. The split above has already been computed with the
            ' earlier value.
            If Form5.RadioButton1.Checked = True Then
                adGrid = 100
            ElseIf Form5.RadioButton2.Checked = True Then
                adGrid = 200
            ElseIf Form5.RadioButton4.Checked = True Then
                adGrid = 700
            ElseIf Form5.RadioButton5.Checked = True Then
                adGrid = 800
            Else
                adGrid = 500
            End If

            ' The canvas holds ippP by ippN tiles, each allotted half the panel width and height.
            ' An 800 x 600 panel with 20 x 20 tiles gives 8000 x 6000 pixels. If the canvas is too
            ' large to allocate, the Bitmap constructor throws; the catch reports an oversized
            ' mosaic and re-enables the form. SetChk3 selects 32-bit instead of 24-bit pixels.
            Try
                If CBool(SetChk3) = True Then
                    picbmp = New Bitmap(CInt(Panel1.Width * ippP / 2), CInt(Panel1.Height * ippN / 2), System.Drawing.Imaging.PixelFormat.Format32bppRgb)
                Else
                    '24bit  
                    picbmp = New Bitmap(CInt(Panel1.Width * ippP / 2), CInt(Panel1.Height * ippN / 2), System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                End If
            Catch
                MsgBox("单个拼图文件尺寸过大，请缩小横、纵数量后重新截屏", , "提示")
                SplitContainer3.Enabled = True
                ToolStripStatusLabel1.Text = "所需截屏数量计算完成，请点击 开始截屏 进行自动截屏和拼图操作"
                Exit Sub
            End Try

            ' PtscFile is the chosen path minus its last four characters, which assumes a dot plus
            ' a three-letter extension such as .jpg. Mosaic numbers and extensions are appended to
            ' it later.
            PtscFile = Strings.Left(SaveFileDialog1.FileName, Len(SaveFileDialog1.FileName) - 4)
            Dim iSeconds As Integer = 0
            Dim myDate1 As Date = DateTime.Now
            ' Clearing ifStop keeps an earlier Esc from stopping this run at once. ifPtsc stays
            ' True unless a mosaic image fails to save.
            ifStop = False
            ifPtsc = True
            Dim objFeaturecoll As EARTHLib.FeatureCollectionGE
            Dim subFeat As EARTHLib.FeatureGE
            Dim ifTerrainBJ As Boolean = False
            Dim subFeat1 As EARTHLib.FeatureGE
            Dim strOne As String = ""

            '隐藏Terrain地形图
            objFeaturecoll = khapp.GetLayersDatabases().Item(1).GetChildren()
            ' Only the first feature named Terrain, or its localized name, is touched. After Exit
            ' For, subFeat still refers to it, and the stop paths use that reference to switch it
            ' back on.
            For Each subFeat In objFeaturecoll
                If subFeat.Name = "Terrain" Or subFeat.Name = "地形" Then
                    ' Terrain visibility is remembered so it is switched back on at the end or on a
                    ' stop only if it was on before.
                    ifTerrainBJ = subFeat.Visibility <> 0
                    subFeat.Visibility = False
                    Exit For
                End If
            Next

            '先把GETs搜索定位的标注隐藏掉
            objFeaturecoll = khapp.GetTemporaryPlaces.GetChildren
            ' Hides the two named placemarks so they are not captured. The stop paths and the
            ' normal end both show them again.
            For Each subFeat1 In objFeaturecoll
                If subFeat1.Name = "两点定位坐标定义" Or subFeat1.Name = "GEtSearchPlace" Then
                    subFeat1.Visibility = False
                End If
            Next

            ToolStripProgressBar1.Minimum = 0
            ' Maximum is one more than the capture total, so the final Value of sTemp stays within
            ' range.
            ToolStripProgressBar1.Maximum = sTemp + 1
            ToolStripProgressBar1.Visible = True
            Thread.Sleep(iSleep)
            ToolStripStatusLabel1.Text = "正在网格截图中，请不要拖动GE或者切换界面，按 Esc 键暂停"
            Dim PtscXY As String = ""

            'GE摆正位置
            Dim iLeft As Integer = 0
            Dim jTop As Integer = 0
            Dim longitude_left As Decimal = 0
            Dim longitude_right As Decimal = 0
            Dim latitude_up As Decimal = 0
            Dim latitude_down As Decimal = 0
            Dim longitude_end As Decimal = 0
            Dim latitude_end As Decimal = 0
            Dim longitude_start As Decimal = 0
            Dim latitude_start As Decimal = 0
            ' Centres the camera on the start point at range0, looking straight down with north up
            ' (tilt 0, azimuth 0). This way, screen-edge samples map to plain longitude and
            ' latitude steps.
            khv.FocusPointLongitude = khstart.FocusPointLongitude
            khv.FocusPointLatitude = khstart.FocusPointLatitude
            khv.FocusPointAltitude = 0
            khv.FocusPointAltitudeMode = 1
            khv.Range = range0
            khv.Tilt = 0
            khv.Azimuth = 0
            khapp.SetCamera(khv, 5)

            ' Waits for streaming to finish while pumping messages, so a key handler can set
            ' ifStop. On a confirmed stop, the mosaic bitmap is released, terrain and placemarks
            ' are restored, and the method exits. Cancel clears ifStop and the wait continues. The
            ' same block guards every later camera move and each capture.
            While khapp.StreamingProgressPercentage < 100
                Application.DoEvents()
                If ifStop = True Then
                    If MsgBox("正在截屏中，是否停止截屏？", vbOKCancel, "提示") = vbOK Then
                        ToolStripProgressBar1.Visible = False
                        ToolStripStatusLabel1.Text = "已停止截屏。如果需要重新截屏，请点击 开始截屏 进行自动截屏和拼图操作"
                        ToolStripStatusLabel2.Text = "    "
                        SplitContainer3.Enabled = True

                        picbmp.Dispose()
                        If ifTerrainBJ Then subFeat.Visibility = True
                        objFeaturecoll = khapp.GetTemporaryPlaces.GetChildren
                        For Each subFeat1 In objFeaturecoll
                            If subFeat1.Name = "两点定位坐标定义" Or subFeat1.Name = "GEtSearchPlace" Then
                                subFeat1.Visibility = True
                            End If
                        Next
                        Exit Sub
                    Else
                        ifStop = False
                    End If
                End If
            End While

            ' -999 marks that no interior reference has been taken. Hp1 is fixed and iCount
            ' restarts per mosaic, so every mosaic reaches the reference tiles at the same
            ' positions.
            Dim refX1 As Integer = -999
            Dim refX2 As Integer = -999
            ' The Hp1-th and (2*Hp1)-th capture of each mosaic supply two interior calibration
            ' points. Example: 20 x 15 = 300 captures gives captures 100 and 200. With fewer than
            ' 3 captures Hp1 is 0, refX1 stays -999, and the image corners are used instead.
            Dim Hp1 As Integer = Int(ippP * ippN / 3)
            Dim PtscXX As String = strOne

            ' Reused as the carrier for the coordinate text of every mosaic.
            Dim obj1 As System.Drawing.Imaging.PropertyItem = NewPropertyItem()
            obj1.Id = 270
            obj1.Type = 2
            ' Names the 16 comma-separated fields of strOne. It is written only to the BMP .log
            ' file, after the data line.
            Dim sHeader1 As String = "One,第一张小图片中心经度,纬度,截屏高度(米),地球分辨率X,Y,图片分辨率X,Y,横向M,纵向N,最左边经度,最上边纬度,最右边经度,最下边纬度,最后一张小图片中心经度,纬度"

            Dim MM As Integer = 0
            Dim NN As Integer = 0
            ' startLong and startLat are the grid's origin. long_start and lat_start track the
            ' first capture of the current mosaic and band. long_left and long_right give one
            ' capture width for stepping between mosaics.
            Dim startLong As Decimal = khstart.FocusPointLongitude
            Dim startLat As Decimal = khstart.FocusPointLatitude
            ' The terrain is sampled at screen offsets -0.5 and 0.5 horizontally and 0.5 and -0.5
            ' vertically, and these are treated as the left, right, top and bottom edges of one
            ' capture. Formatting to 13 decimals and converting back through CDec rounds each
            ' coordinate to 13 places.
            Dim long_left As Decimal = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0).Longitude, "###0.0000000000000"))
            Dim long_right As Decimal = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0.5, 0).Longitude, "###0.0000000000000"))
            Dim lat_up As Decimal = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0.5).Latitude, "###0.0000000000000"))
            Dim lat_down As Decimal = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, -0.5).Latitude, "###0.0000000000000"))
            Dim long_start As Decimal = startLong
            Dim lat_start As Decimal = startLat
            Dim i1 As Integer = 0
            Dim iCount As Integer = 0
            Dim ii As Integer = 0
            Dim iPic As Integer = 0
            Dim myDate2 As Date
            Dim MapText As String
            Dim sCoord As String
            Dim bInfo As Byte()

            ' MM walks bands of mosaics from top to bottom, and NN walks mosaics from left to
            ' right, so iPic numbers them row by row. With 5 x 5 mosaics, MM = 1 and NN = 2 give
            ' file 008.
            For MM = 0 To j1 - 1
                For NN = 0 To iPhotoN - 1
                    Dim refLat1 As Decimal = 0
                    Dim refLon1 As Decimal = 0
                    Dim refY1 As Integer = 0
                    Dim refLat2 As Decimal = 0
                    Dim refLon2 As Decimal = 0
                    Dim refY2 As Integer = 0
                    ' iCount counts captures inside this mosaic to locate the Hp1 reference tiles.
                    ' ii counts across the whole run to drive the progress bar and time estimate.
                    iCount = 0
                    iPic = iPic + 1
                    Thread.Sleep(iSleep)

                    ' Samples are taken at the mosaic's first capture, after the camera move that
                    ' ended the previous mosaic. That centre becomes longitude_start, the
                    ' longitude each new row of this mosaic returns to, and the left and top edges
                    ' form the mosaic's top-left corner.
                    longitude_left = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0).Longitude, "###0.0000000000000"))
                    longitude_right = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0.5, 0).Longitude, "###0.0000000000000"))
                    latitude_up = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0.5).Latitude, "###0.0000000000000"))
                    latitude_down = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, -0.5).Latitude, "###0.0000000000000"))
                    longitude_end = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0).Longitude, "###0.0000000000000"))
                    latitude_end = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0).Latitude, "###0.0000000000000"))
                    longitude_start = longitude_end
                    latitude_start = latitude_end
                    ' Fills the first 12 fields: tag, first centre, range, rWidth, rHeight, mosaic
                    ' pixel size, tile counts and the top-left corner. The last four fields are
                    ' appended once the mosaic is finished.
                    strOne = "One," & longitude_start & "," & latitude_start & "," & range0 & "," & _
                            rWidth & "," & rHeight & "," & (Panel1.Width * ippP / 2) & "," & (Panel1.Height * ippN / 2) & "," & ippP & "," & ippN & "," & _
                            longitude_left & "," & latitude_up

                    ' Rows run top to bottom and columns left to right. Each tile lands at
                    ' (Bmp.Width * iLeft, Bmp.Height * jTop), so with 400 x 300 captures, tile
                    ' iLeft = 3, jTop = 2 starts at pixel (1200, 600).
                    For jTop = 0 To ippN - 1
                        For iLeft = 0 To ippP - 1
                            ii = ii + 1
                            iCount = iCount + 1
                            ToolStripProgressBar1.Value = ii
                            Application.DoEvents()
                            If ifStop = True Then
                                If MsgBox("正在截屏中，是否停止截屏？", vbOKCancel, "提示") = vbOK Then
                                    ToolStripProgressBar1.Visible = False
                                    ToolStripStatusLabel1.Text = "已停止截屏。如果需要重新截屏，请点击 开始截屏 进行自动截屏和拼图操作"
                                    ToolStripStatusLabel2.Text = "    "
                                    SplitContainer3.Enabled = True

                                    picbmp.Dispose()
                                    If ifTerrainBJ Then subFeat.Visibility = True
                                    objFeaturecoll = khapp.GetTemporaryPlaces.GetChildren
                                    For Each subFeat1 In objFeaturecoll
                                        If subFeat1.Name = "两点定位坐标定义" Or subFeat1.Name = "GEtSearchPlace" Then
                                            subFeat1.Visibility = True
                                        End If
                                    Next
                                    Exit Sub
                                Else
                                    ifStop = False
                                End If
                            End If

                            ' Bmp is read after CaptureScreen and Cut_Photo run and is copied
                            ' pixel for pixel into its slot of picbmp.
                            CaptureScreen()
                            Cut_Photo()
                            Dim G As Graphics = Graphics.FromImage(picbmp)
                            Dim fromRectangle As New Rectangle(0, 0, Bmp.Width, Bmp.Height)
                            Dim toRectangle As New Rectangle(Bmp.Width * iLeft, Bmp.Height * jTop, Bmp.Width, Bmp.Height)
                            G.DrawImage(Bmp, toRectangle, fromRectangle, GraphicsUnit.Pixel)
                            G.Dispose()
                            If Hp1 > 0 Then
                                If Hp1 = iCount Then
                                    ' The longitude of the left edge and the latitude of the top
                                    ' edge give the top-left corner of this capture, which matches
                                    ' pixel (refX1, refY1) in the mosaic.
                                    refLon1 = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0).Longitude, "###0.0000000000000"))
                                    refLat1 = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0.5).Latitude, "###0.0000000000000"))
                                    refX1 = Bmp.Width * iLeft
                                    refY1 = Bmp.Height * jTop
                                ElseIf Hp1 * 2 = iCount Then
                                    refLon2 = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0).Longitude, "###0.0000000000000"))
                                    refLat2 = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0.5).Latitude, "###0.0000000000000"))
                                    refX2 = Bmp.Width * iLeft
                                    refY2 = Bmp.Height * jTop
                                End If
                            End If

                            myDate2 = DateTime.Now()
                            ' Elapsed seconds times sTemp / ii, minus elapsed, plus one, estimates
                            ' the time left. Example: 120 s after 100 of 10000 captures gives
                            ' 12000 - 120 + 1 = 11881 s.
                            iSeconds = DateDiff(DateInterval.Second, myDate1, myDate2) * sTemp / ii + DateDiff(DateInterval.Second, myDate2, myDate1) + 1
                            ToolStripStatusLabel2.Text = "(预计剩余时间 " & ConvertTime(iSeconds) & ")"
                            ' There is no camera move after the last column, so the camera stays
                            ' over the row's last capture until the row step below.
                            If iLeft = ippP - 1 Then Exit For

                            ' The edges are re-sampled after every capture, so each step equals
                            ' the current capture width. The focus moves right by right minus left
                            ' while the latitude stays at the row centre. Example: left 116.30,
                            ' right 116.34, centre 116.32 moves the focus to 116.36.
                            longitude_left = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0).Longitude, "###0.0000000000000"))
                            longitude_right = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0.5, 0).Longitude, "###0.0000000000000"))
                            longitude_end = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0).Longitude, "###0.0000000000000"))

                            khv.FocusPointLongitude = longitude_end + longitude_right - longitude_left
                            khv.FocusPointLatitude = latitude_end
                            khapp.SetCamera(khv, 5)
                            While khapp.StreamingProgressPercentage < 100
                                Application.DoEvents()
                                If ifStop = True Then
                                    If MsgBox("正在截屏中，是否停止截屏？", vbOKCancel, "提示") = vbOK Then
                                        ToolStripProgressBar1.Visible = False
                                        ToolStripStatusLabel1.Text = "已停止截屏。如果需要重新截屏，请点击 开始截屏 进行自动截屏和拼图操作"
                                        ToolStripStatusLabel2.Text = "    "
                                        SplitContainer3.Enabled = True

                                        picbmp.Dispose()
                                        If ifTerrainBJ Then subFeat.Visibility = True
                                        objFeaturecoll = khapp.GetTemporaryPlaces.GetChildren
                                        For Each subFeat1 In objFeaturecoll
                                            If subFeat1.Name = "两点定位坐标定义" Or subFeat1.Name = "GEtSearchPlace" Then
                                                subFeat1.Visibility = True
                                            End If
                                        Next
                                        Exit Sub
                                    Else
                                        ifStop = False
                                    End If
                                End If
                            End While
                            Thread.Sleep(iSleep)
                        Next
                        ' The first row's last capture supplies long_start and the capture width.
                        ' These are used to place the next mosaic to the right, one capture width
                        ' beyond this one's first row.
                        If jTop = 0 Then
                            long_start = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0).Longitude, "###0.0000000000000"))
                            long_left = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0).Longitude, "###0.0000000000000"))
                            long_right = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0.5, 0).Longitude, "###0.0000000000000"))
                        End If
                        ' Leaving at the last row keeps the camera on the mosaic's bottom-right
                        ' capture, whose edges complete strOne below.
                        If jTop = ippN - 1 Then Exit For

                        ' Returns to the first column's centre and moves down by one capture
                        ' height (top minus bottom). Example: centre 40.000, top 40.010, bottom
                        ' 39.990 gives 39.980. The new row's top and bottom are re-read after
                        ' streaming for the next step.
                        khv.FocusPointLongitude = longitude_start
                        latitude_end = latitude_end - latitude_up + latitude_down
                        khv.FocusPointLatitude = latitude_end
                        khapp.SetCamera(khv, 5)
                        While khapp.StreamingProgressPercentage < 100
                            Application.DoEvents()
                            If ifStop = True Then
                                If MsgBox("正在截屏中，是否停止截屏？", vbOKCancel, "提示") = vbOK Then
                                    ToolStripProgressBar1.Visible = False
                                    ToolStripStatusLabel1.Text = "已停止截屏。如果需要重新截屏，请点击 开始截屏 进行自动截屏和拼图操作"
                                    ToolStripStatusLabel2.Text = "    "
                                    SplitContainer3.Enabled = True

                                    picbmp.Dispose()
                                    If ifTerrainBJ Then subFeat.Visibility = True
                                    objFeaturecoll = khapp.GetTemporaryPlaces.GetChildren
                                    For Each subFeat1 In objFeaturecoll
                                        If subFeat1.Name = "两点定位坐标定义" Or subFeat1.Name = "GEtSearchPlace" Then
                                            subFeat1.Visibility = True
                                        End If
                                    Next
                                    Exit Sub
                                Else
                                    ifStop = False
                                End If
                            End If
                        End While
                        Thread.Sleep(iSleep)

                        latitude_up = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0.5).Latitude, "###0.0000000000000"))
                        latitude_down = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, -0.5).Latitude, "###0.0000000000000"))
                    Next
                    ' The camera is still on the last capture. Its right and bottom edges become
                    ' fields 13 and 14, the mosaic's bottom-right corner, and its centre becomes
                    ' fields 15 and 16.
                    longitude_end = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0).Longitude, "###0.0000000000000"))
                    latitude_end = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0).Latitude, "###0.0000000000000"))

                    longitude_right = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0.5, 0).Longitude, "###0.0000000000000"))
                    latitude_down = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, -0.5).Latitude, "###0.0000000000000"))

                    strOne = strOne & "," & longitude_right & "," & latitude_down & "," & longitude_end & "," & latitude_end

                    ' The text is null-terminated for the ASCII property type, and Len counts that
                    ' terminator.
                    bInfo = Encoding.ASCII.GetBytes(strOne & Chr(0))
                    obj1.Len = bInfo.Length
                    obj1.Value = bInfo

                    ' The chosen extension decides the format. .bmp saves the bitmap plus a .log
                    ' text file; anything else is encoded as JPEG at quality SetQuality, with obj1
                    ' passed to SaveJpeg. A save error only clears ifPtsc and warns, so the run
                    ' continues with the next mosaic.
                    Try
                        If LCase(Strings.Right(SaveFileDialog1.FileName, 4)) = ".bmp" Then
                            PtscXY = PtscFile & Format(iPic, "000") & ".bmp"
                            picbmp.Save(PtscXY, System.Drawing.Imaging.ImageFormat.Bmp)
                            Dim writer As New System.IO.StreamWriter(PtscFile & Format(iPic, "000") & ".bmp.log")
                            ' Appending the header line also changes strOne, which reaches PtscXX
                            ' with that extra line. The .map step reads fields only up to 14,
                            ' which lie before that line.
                            strOne = strOne & vbNewLine & sHeader1 & vbNewLine
                            writer.Write(strOne)
                            writer.Close()
                        Else
                            Dim bmpEncoder As System.Drawing.Imaging.ImageCodecInfo = GetEncoderInfo("image/jpeg")
                            Dim myEncoder As System.Drawing.Imaging.Encoder = System.Drawing.Imaging.Encoder.Quality
                            Dim myEncoderParameters As New System.Drawing.Imaging.EncoderParameters(1)
                            Dim myEncoderParameter As System.Drawing.Imaging.EncoderParameter
                            myEncoderParameter = New System.Drawing.Imaging.EncoderParameter(myEncoder, CInt(SetQuality))
                            myEncoderParameters.Param(0) = myEncoderParameter
                            PtscXY = PtscFile & Format(iPic, "000") & ".jpg"
                            SaveJpeg(picbmp, PtscXY, bmpEncoder, myEncoderParameters, obj1)
                        End If
                    Catch ex As SystemException
                        ifPtsc = False
                        MsgBox("无法存盘拼图图片文件，请检查该文件是否被其他程序打开", , "提示")
                    End Try
                    memoryImage.Dispose()
                    Bmp.Dispose()

                    ' When SetChk1 is on, a .map file is built from strOne. pic_Name3 is the file
                    ' name after the last backslash, and pic_Name2 is that name with its extension
                    ' swapped for .map.
                    If CBool(SetChk1) = True Then
                        Dim pic_Name2, pic_Name3, s1 As String
                        s1 = PtscXY
                        pic_Name3 = Strings.Right(s1, Len(s1) - InStrRev(s1, "\"))
                        If InStrRev(pic_Name3, ".") = 0 Then
                            pic_Name2 = pic_Name3
                        Else
                            pic_Name2 = Strings.Left(pic_Name3, InStrRev(pic_Name3, ".") - 1)
                        End If
                        pic_Name2 = pic_Name2 & ".map"

                        PtscXX = strOne
                        MapText = "OziExplorer Map Data File Version 2.2" & vbCrLf _
                                    & pic_Name3 & vbCrLf _
                                    & s1 & vbCrLf _
                                    & "1 ,Map Code," & vbCrLf _
                                    & "WGS 84,WGS 84,   0.0000,   0.0000,WGS 84" & vbCrLf _
                                    & "Reserved 1" & vbCrLf _
                                    & "Reserved 2" & vbCrLf _
                                    & "Magnetic Variation,,,E" & vbCrLf _
                                    & "Map Projection,Latitude/Longitude,PolyCal,No,AutoCalOnly,No,BSBUseWPX,No" & vbCrLf
                        ' datainstring picks fields by position. The usage here treats 2 and 3 as
                        ' the first capture's centre, 5 and 6 as rWidth and rHeight, 7 and 8 as
                        ' the mosaic's pixel size, and 11 to 14 as its left, top, right and bottom
                        ' edges. Point01 pairs the first centre with pixel (rWidth / 4, rHeight /
                        ' 4).
                        sCoord = datainstring(PtscXX, ",", 3)
                        MapText = MapText & "Point01,xy," & datainstring(PtscXX, ",", 5) / 4 & "," & datainstring(PtscXX, ",", 6) / 4 & _
                        ",in, deg, " & MapChange(sCoord, "la") & ", "
                        sCoord = datainstring(PtscXX, ",", 2)
                        MapText = MapText & MapChange(sCoord, "lon") & ", grid,   ,           ,           , " & vbCrLf

                        ' When interior references exist, Point02 and Point03 are the top-left
                        ' corners of the Hp1-th and 2*Hp1-th tiles. Otherwise they are the
                        ' mosaic's top-left corner (0, 0) and its bottom-right corner (width,
                        ' height).
                        If refX1 <> -999 Then
                            sCoord = CStr(refLat1)
                            MapText = MapText & "Point02,xy," & refX1 & "," & refY1 & _
                            ",in, deg, " & MapChange(sCoord, "la") & ", "
                            sCoord = CStr(refLon1)
                            MapText = MapText & MapChange(sCoord, "lon") & ", grid,   ,           ,           , " & vbCrLf
                            sCoord = CStr(refLat2)
                            MapText = MapText & "Point03,xy," & refX2 & "," & refY2 & _
                            ",in, deg, " & MapChange(sCoord, "la") & ", "
                            sCoord = CStr(refLon2)
                            MapText = MapText & MapChange(sCoord, "lon") & ", grid,   ,           ,           , " & vbCrLf
                        Else
                            sCoord = datainstring(PtscXX, ",", 12)
                            MapText = MapText & "Point02,xy,    0,    0,in, deg, " & MapChange(sCoord, "la") & ", "

                            sCoord = datainstring(PtscXX, ",", 11)
                            MapText = MapText & MapChange(sCoord, "lon") & ", grid,   ,           ,           , " & vbCrLf
                            sCoord = datainstring(PtscXX, ",", 14)
                            MapText = MapText & "Point03,xy," & datainstring(PtscXX, ",", 7) & "," & datainstring(PtscXX, ",", 8) & _
                            ",in, deg, " & MapChange(sCoord, "la") & ", "
                            sCoord = datainstring(PtscXX, ",", 13)
                            MapText = MapText & MapChange(sCoord, "lon") & ", grid,   ,           ,           , " & vbCrLf
                        End If
                        ' Point04 to Point30 are written as empty rows, keeping the format's fixed
                        ' 30-point block.
                        For i1 = 4 To 30
                            MapText = MapText & "Point" & Format(i1, "00") & ",xy,     ,     ,in, deg,    ,        ,,    ,        ,, grid,   ,           ,           , " & vbCrLf
                        Next
                        ' The four moving-map corners pair pixels (0,0), (W,0), (W,H) and (0,H)
                        ' with left-top, right-top, right-bottom and left-bottom longitude and
                        ' latitude, where W and H are fields 7 and 8.
                        MapText = MapText & "Projection Setup,,,,,,,,,," & vbCrLf _
                                    & "Map Feature = MF ; Map Comment = MC     These follow if they exist" & vbCrLf _
                                    & "Track File = TF      These follow if they exist" & vbCrLf _
                                    & "Moving Map Parameters = MM?    These follow if they exist" & vbCrLf _
                                    & "MM0,Yes" & vbCrLf _
                                    & "MMPNUM,4" & vbCrLf _
                                    & "MMPXY,1,0,0" & vbCrLf _
                                    & "MMPXY,2," & datainstring(PtscXX, ",", 7) & ",0" & vbCrLf _
                                    & "MMPXY,3," & datainstring(PtscXX, ",", 7) & "," & datainstring(PtscXX, ",", 8) & vbCrLf _
                                    & "MMPXY,4,0," & datainstring(PtscXX, ",", 8) & vbCrLf _
                                    & "MMPLL,1, " & datainstring(PtscXX, ",", 11) & ", " & datainstring(PtscXX, ",", 12) & vbCrLf _
                                    & "MMPLL,2, " & datainstring(PtscXX, ",", 13) & ", " & datainstring(PtscXX, ",", 12) & vbCrLf _
                                    & "MMPLL,3, " & datainstring(PtscXX, ",", 13) & ", " & datainstring(PtscXX, ",", 14) & vbCrLf _
                                    & "MMPLL,4, " & datainstring(PtscXX, ",", 11) & ", " & datainstring(PtscXX, ",", 14) & vbCrLf

                        ' Metres per pixel is the Point2Distance result between the right and left
                        ' longitudes at the bottom latitude, divided by the pixel width. Example:
                        ' 4000 m across 8000 pixels gives 0.5.
                        Dim metresPerPixel As Decimal = Point2Distance(CDec(datainstring(PtscXX, ",", 13)), CDec(datainstring(PtscXX, ",", 14)), CDec(datainstring(PtscXX, ",", 11)), CDec(datainstring(PtscXX, ",", 14))) / CDbl(datainstring(PtscXX, ",", 7))

                        MapText = MapText & "MM1B," & Format(metresPerPixel, "#######0.0000000000000") & vbCrLf _
                                    & "LL Grid Setup" & vbCrLf _
                                    & "LLGRID,No,No Grid,Yes,255,16711680,0,No Labels,0,16777215,7,1,Yes,x" & vbCrLf _
                                    & "Other Grid Setup" & vbCrLf _
                                    & "GRGRID,No,No Grid,Yes,255,16711680,No Labels,0,16777215,8,1,Yes,No,No,x" & vbCrLf _
                                    & "MOP,Map Open Position,0,0" & vbCrLf _
                                    & "IWH,Map Image Width/Height," & datainstring(PtscXX, ",", 7) & "," & datainstring(PtscXX, ",", 8) & vbCrLf

                        Try
                            ' Code page 54936 is GB18030, so Chinese characters in the path text
                            ' are kept. A write failure only shows a warning.
                            Dim sWrite As New StreamWriter(pic_Name2, False, System.Text.Encoding.GetEncoding(54936))
                            sWrite.Write(MapText.ToString)
                            sWrite.Close()
                        Catch ex As SystemException
                            MsgBox("无法存盘 .map 文件：" & pic_Name2, , "提示")
                        End Try
                    End If
                    ' Re-reads the last row's centre latitude and its top and bottom edges. The
                    ' next band's starting latitude is derived from these below.
                    If jTop = ippN - 1 Then
                        latitude_end = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0).Latitude, "###0.0000000000000"))

                        latitude_up = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0.5).Latitude, "###0.0000000000000"))
                        latitude_down = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, -0.5).Latitude, "###0.0000000000000"))
                    End If

                    ' The next mosaic starts one capture width to the right of this mosaic's
                    ' first-row last capture, at the band's latitude lat_start. There is no
                    ' streaming wait here, only the iSleep pause.
                    long_start = long_start + long_right - long_left
                    khv.FocusPointLongitude = long_start
                    khv.FocusPointLatitude = lat_start
                    khapp.SetCamera(khv, 5)
                    Thread.Sleep(iSleep)
                Next
                ' After a band, the camera returns to the grid's start longitude and moves one
                ' capture height below the last row of the band's final mosaic.
                khv.FocusPointLongitude = startLong
                lat_start = latitude_end - latitude_up + latitude_down
                khv.FocusPointLatitude = lat_start
                khapp.SetCamera(khv, 5)
                Thread.Sleep(iSleep)
            Next
            picbmp.Dispose()

            ' Returns the camera to the original start point. Terrain is found again by name and
            ' switched back on only if it was visible before the run.
            khv.FocusPointLongitude = startLong
            khv.FocusPointLatitude = startLat
            khapp.SetCamera(khv, 5)
            If ifTerrainBJ = True Then
                objFeaturecoll = khapp.GetLayersDatabases().Item(1).GetChildren()
                For Each subFeat In objFeaturecoll
                    If subFeat.Name = "Terrain" Or subFeat.Name = "地形" Then
                        subFeat.Visibility = True
                        Exit For
                    End If
                Next
            End If

            ToolStripProgressBar1.Visible = False

            objFeaturecoll = khapp.GetTemporaryPlaces.GetChildren

            For Each subFeat1 In objFeaturecoll
                If subFeat1.Name = "两点定位坐标定义" Or subFeat1.Name = "GEtSearchPlace" Then
                    subFeat1.Visibility = True
                End If
            Next


            Dim myDate3 As Date = DateTime.Now
            ' Total elapsed seconds for the completion message, formatted by ConvertTime.
            i1 = DateDiff(DateInterval.Second, myDate1, myDate3)
            Dim sTime As String = ConvertTime(i1)

            ToolStripStatusLabel2.Text = "    "
            ' PtscFile now names the first mosaic, such as base001.jpg, for the status line, which
            ' also shows the last number, iPhotoM squared.
            If LCase(Strings.Right(SaveFileDialog1.FileName, 4)) = ".bmp" Then
                PtscFile = PtscFile & "001.bmp"
            Else
                PtscFile = PtscFile & "001.jpg"
            End If


            ' ifPtsc is False here if any mosaic image failed to save, so Button15 is enabled only
            ' after a run in which every image saved.
            If ifPtsc = True Then
                MsgBox("网格截图已完成，合计用时：" & sTime, , "提示")
                ToolStripStatusLabel1.Text = PtscFile & "(至 " & Format(iPhotoM * iPhotoM, "000") & ") 网格截图已完成，请点击 拼图信息 查看拼图文件和相关坐标信息"
                Button15.Enabled = True
            Else
                ToolStripStatusLabel1.Text = "无法存盘拼图文件，请重新生成文件"
            End If

            ' Clears ifPtsc for the next run and re-enables the panel.
            ifPtsc = False
            SplitContainer3.Enabled = True
        End If
    End Sub


End Class
