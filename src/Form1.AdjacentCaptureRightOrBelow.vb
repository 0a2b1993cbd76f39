' Builds one georeferenced mosaic by stepping the EARTHLib camera across a grid of New_M columns
' by New_N rows, starting at NearKH's view. Each view is captured and cropped through
' CaptureScreen and Cut_Photo and drawn into PtscBmp. After each tile the focus moves one measured
' view width east; after each row it returns to the first column's longitude and moves one view
' height south, so the grid grows rightward and downward. Terrain and two named temporary places
' are hidden for the run and restored on finish or on a confirmed stop, which is polled through
' ifStop after DoEvents. The result is saved as BMP plus a .log text, or as JPEG with a metadata
' property, and when SetChk1 is set a .map calibration file is written from the recorded
' coordinates.
Imports System.Math
Imports System.IO
Imports System.Text
Imports System.Drawing.Imaging
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the whole capture on the UI thread, so the window stays responsive and a stop request
    ''' is seen only through the DoEvents calls and ifStop checks inside the waits and the tile
    ''' loop; any new long wait needs the same pair.
    ''' </summary>
    Public Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim PtscBmp As Bitmap '拼图 Bitmap
        ' Coordinates arrive as Format strings and are converted back to Decimal implicitly, so
        ' each keeps at most 13 decimal places. ImageRB_X/Y track the current tile centre, and
        ' ImageLT_X/Y keep the first tile centre.
        Dim ImageCornerLon, ImageCornerLat, imageAllLT_Lon, imageAllLT_Lat, imageAllRB_Lon, imageAllRB_Lat, ImageLT_X, ImageLT_Y, ImageRB_X, ImageRB_Y As Decimal
        ' ImageCornerX = -999 is the marker that no reference tile was recorded; the .map writer
        ' tests it to choose between reference tiles and mosaic corners.
        Dim ImageCornerX, ImageCornerY As Integer
        Dim ImageCornerLon2, ImageCornerLat2 As Decimal
        Dim ImageCornerX2, ImageCornerY2 As Integer

        ' Local copies of the grid size: New_M tiles across and New_N rows down.
        Dim New_M As Integer = NearM
        Dim New_N As Integer = NearN

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''对话框 '''''''''''''''''''''''''''''''''''''''''''''''''''
        SaveFileDialog1.Filter = "Jpeg图片文件(*.jpg)|*.jpg|Bmp图片文件(*.bmp)|*.bmp|所有文件(*.*)|*.*"

        ' On cancel nothing changes; once a path is chosen the panel is disabled, and each exit
        ' path below enables it again.
        If (SaveFileDialog1.ShowDialog() = DialogResult.OK) Then
            SplitContainer3.Enabled = False
            ToolStripStatusLabel1.Text = "正在邻接截图中，请不要拖动GE或者切换界面，按 Esc 键暂停"

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' 
            Try
                If SetChk3 Then '可处理
                    ' The mosaic holds New_M by New_N cells of half the panel size; for example,
                    ' an 800x600 panel with a 3x2 grid gives 1200x600. The Double results of / are
                    ' rounded to Integer. SetChk3 selects 32bpp, otherwise 24bpp.
                    PtscBmp = New Bitmap(Panel1.Width * New_M / 2, Panel1.Height * New_N / 2, Imaging.PixelFormat.Format32bppRgb)
                Else
                    PtscBmp = New Bitmap(Panel1.Width * New_M / 2, Panel1.Height * New_N / 2, Imaging.PixelFormat.Format24bppRgb)
                End If

            Catch
                ' Any exception from the Bitmap constructor, such as GDI+ refusing a very large
                ' size, ends the run here before any layer is hidden, so only the panel and status
                ' need resetting.
                MsgBox("单个拼图文件尺寸过大，请缩小横、纵数量后重新截屏，" & vbCr & "或者采用 网格截图 进行更大区域的截图", MsgBoxStyle.OkOnly, "提示")
                SplitContainer3.Enabled = True
                ToolStripStatusLabel1.Text = "单个拼图文件尺寸过大，无法进行邻接截图"
                Exit Sub
            End Try

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            PtscFile = SaveFileDialog1.FileName '拼图文件保存目录
            Dim ss1 As Integer = 0 '距离结束剩余秒
            ' PromptTime1 is the start time for both the remaining-time estimate and the final
            ' total.
            Dim PromptTime1 As DateTime = DateTime.Now '开始执行时间
            ' ifStop is cleared so a stop request left over from an earlier run is not acted on;
            ' ifPtsc stays True unless saving fails.
            ifStop = False '是否停止截屏
            ifPtsc = True

            Dim topFeatures As EARTHLib.FeatureCollectionGE
            Dim TmpFeature As EARTHLib.FeatureGE
            Dim ifTerrain As Boolean = False
            Dim KHTmpFeature As EARTHLib.FeatureGE
            Dim StrImageInfo As String = "Test2" & vbNullChar
            ' Item(1) of the layer databases is the tree searched for the terrain layer.
            topFeatures = khapp.GetLayersDatabases.Item(1).GetChildren   '获取数据库树  

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''''''''''''''''''''''''''关闭地形'''''''''''''''''''''''''''''''''

            For Each TmpFeature In topFeatures  '遍历所有顶层Feature  
                ' Remembers whether terrain was on, so the end of the run or a stop turns it back on
                ' only in that case. Both layer names are matched and only the first match is used.
                If TmpFeature.Name = "Terrain" Or TmpFeature.Name = "地形" Then
                    ifTerrain = (TmpFeature.Visibility <> 0)
                    TmpFeature.Visibility = 0
                    Exit For
                End If
            Next
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '''''''''''''''''''''''''''''' '处理截图中的任务
            ''********************************************
            topFeatures = khapp.GetTemporaryPlaces.GetChildren   '获取图层热点  
            ' Every temporary place with either name is hidden, not only the first, and the same
            ' name test is used later to show them again.
            For Each KHTmpFeature In topFeatures  '遍历所有顶层Feature  
                If KHTmpFeature.Name = "两点定位坐标定义" Or KHTmpFeature.Name = "GEtSearchPlace" Then
                    KHTmpFeature.Visibility = 0
                End If
            Next

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Threading.Thread.Sleep(iSleep)
            ' The maximum is one above the tile count, so the bar never reaches full; its value
            ' climbs to New_M * New_N.
            ToolStripProgressBar1.Minimum = 0
            ToolStripProgressBar1.Maximum = New_M * New_N + 1
            ToolStripProgressBar1.Visible = True
            '**********************************************
            ''''''**2. 生成第一幅图片''''''
            Dim i, j As Integer
            i = 0
            j = 0
            imageAllLT_Lon = 0
            imageAllRB_Lon = 0
            imageAllLT_Lat = 0
            imageAllRB_Lat = 0
            ImageRB_X = 0
            ImageRB_Y = 0
            ImageLT_X = 0
            ImageLT_Y = 0
            '调节视角与NearKH相同，并且位于可能的边界处
            khv.FocusPointLongitude = NearKH.FocusPointLongitude
            khv.FocusPointLatitude = NearKH.FocusPointLatitude
            khv.FocusPointAltitude = 0
            khv.FocusPointAltitudeMode = EARTHLib.AltitudeModeGE.RelativeToGroundAltitudeGE
            khv.Range = NearKH.Range
            khv.Tilt = 0
            khv.Azimuth = 0
            khapp.SetCamera(khv, 5)

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            While khapp.StreamingProgressPercentage < 100
                ' Waits until streaming reports 100 percent so the captured view is fully loaded,
                ' pumping messages each pass so a stop request can arrive.
                System.Windows.Forms.Application.DoEvents()
                ' A stop request needs confirmation: Cancel clears ifStop and work continues,
                ' while OK undoes the run's changes and leaves.
                If ifStop Then
                    If MsgBox("正在截屏中，是否停止截屏？", MsgBoxStyle.OkCancel, "提示") = MsgBoxResult.Ok Then
                        ToolStripProgressBar1.Visible = False
                        ToolStripStatusLabel1.Text = "已停止截屏。如果需要重新截屏，请点击 开始截屏 进行自动截屏和拼图操作"
                        ToolStripStatusLabel2.Text = "    "
                        SplitContainer3.Enabled = True
                        ' Stopping disposes the mosaic and restores the terrain and the temporary
                        ' places. Any new exit path added after they are hidden needs the same
                        ' restore.
                        PtscBmp.Dispose()
                        ' TmpFeature still refers to the terrain layer here, because the hiding
                        ' loop exited with Exit For on it, and ifTerrain can only be True when
                        ' that match happened.
                        If ifTerrain Then TmpFeature.Visibility = -1

                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        ''*********************
                        ''******************** 处理截图中的任务
                        topFeatures = khapp.GetTemporaryPlaces.GetChildren   '获取图层热点  
                        For Each KHTmpFeature In topFeatures  '遍历所有顶层Feature  
                            If KHTmpFeature.Name = "两点定位坐标定义" Or KHTmpFeature.Name = "GEtSearchPlace" Then
                                KHTmpFeature.Visibility = -1 '可见
                            End If
                        Next
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        Exit Sub
                    Else
                        ifStop = False
                    End If
                End If

            End While
            ' Additional pause of iSleep milliseconds after streaming completes, before any
            ' coordinates are read.
            Threading.Thread.Sleep(iSleep)

            ' Screen coordinates are used with (0,0) at the view centre, x of -0.5/0.5 at the
            ' left/right edges and y of 0.5/-0.5 at top/bottom. These reads give the first tile's
            ' edges and its centre.
            imageAllLT_Lon = Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0).Longitude, "###0.0000000000000")
            imageAllRB_Lon = Format(khapp.GetPointOnTerrainFromScreenCoords(0.5, 0).Longitude, "###0.0000000000000")
            imageAllLT_Lat = Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0.5).Latitude, "###0.0000000000000")
            imageAllRB_Lat = Format(khapp.GetPointOnTerrainFromScreenCoords(0, -0.5).Latitude, "###0.0000000000000")
            ImageRB_X = Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0).Longitude, "###0.0000000000000")
            ImageRB_Y = Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0).Latitude, "###0.0000000000000")
            ' The first tile centre is kept for returning to column one after each row and for the
            ' camera's final position.
            ImageLT_X = ImageRB_X
            ImageLT_Y = ImageRB_Y
            ' Stays -999 unless a reference tile is reached, which requires ImageCenterOrder above
            ' zero.
            ImageCornerX = -999
            ImageCornerX2 = -999
            Dim ImageCenterOrder As Integer
            ' Two reference tiles are chosen by 1-based capture count: ImageCenterOrder and twice
            ' it. For a 3x2 grid, Int(6/3) = 2 picks tile 2 (row 0, column 1) and tile 4 (row 1,
            ' column 0). Grids of fewer than 3 tiles give 0, and the .map then falls back to the
            ' mosaic corners.
            ImageCenterOrder = Int(New_M * New_N / 3)

            '''''''''''''''''''''''''''生成 .Map文件头的拼图文件表述信息
            Dim StrImageHead As String = "One,第一张小图片中心经度,纬度,截屏高度(米),地球分辨率X,Y,图片分辨率X,Y,横向M,纵向N,最左边经度,最上边纬度,最右边经度,最下边纬度,最后一张小图片中心经度,纬度"

            ' The record's field order follows StrImageHead, and the .map code reads fields back
            ' by position, so reordering shifts every datainstring index below. Bounds here are
            ' the first tile's left and top edges; right, bottom and last-centre fields are
            ' appended after the loop.
            StrImageInfo = "One," & ImageLT_X & "," & ImageLT_Y & "," & Format(NearKH.Range, "###########0") & "," & rWidth & "," & rHeight & "," & (Panel1.Width * New_M / 2) & "," & (Panel1.Height * New_N / 2) & "," & New_M & "," & New_N & "," & imageAllLT_Lon & "," & imageAllLT_Lat

            ' Declared Object, so the += and the progress assignment are late-bound; the same
            ' variable is reused later as the .map point counter and for elapsed seconds.
            Dim ImageCount As Object = 0
            ''''******
            For i = 0 To New_N - 1
                ' Rows are outer and columns inner, matching destRect's placement at (column times
                ' width, row times height).
                For j = 0 To New_M - 1
                    ''''''''''''''''''''''''''''''''  对每一小幅图片......
                    ImageCount += 1

                    ' ImageCount is raised before the capture, so the bar counts the tile about to
                    ' be taken.
                    ToolStripProgressBar1.Value = ImageCount
                    System.Windows.Forms.Application.DoEvents()
                    If ifStop Then
                        If MsgBox("正在截屏中，是否停止截屏？", MsgBoxStyle.OkCancel, "提示") = MsgBoxResult.Ok Then
                            ToolStripProgressBar1.Visible = False
                            ToolStripStatusLabel1.Text = "已停止截屏。如果需要重新截屏，请点击 开始截屏 进行自动截屏和拼图操作"
                            ToolStripStatusLabel2.Text = "    "
                            SplitContainer3.Enabled = True
                            PtscBmp.Dispose()
                            If ifTerrain Then TmpFeature.Visibility = -1

                            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                            ''*********************
                            ''******************** 处理截图中的任务
                            topFeatures = khapp.GetTemporaryPlaces.GetChildren   '获取图层热点  
                            For Each KHTmpFeature In topFeatures  '遍历所有顶层Feature  
                                If KHTmpFeature.Name = "两点定位坐标定义" Or KHTmpFeature.Name = "GEtSearchPlace" Then
                                    KHTmpFeature.Visibility = -1 '可见
                                End If
                            Next
                            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                            Exit Sub
                        Else
                            ifStop = False
                        End If
                    End If

                    ' CaptureScreen then Cut_Photo; the tile drawn is whatever they leave in the
                    ' form-level Bmp.
                    CaptureScreen()
                    Cut_Photo()
                    '把截图 Bmp 绘制到拼图上
                    Dim g As Graphics = Graphics.FromImage(PtscBmp)
                    Dim srcRect As New Rectangle(0, 0, Bmp.Width, Bmp.Height)
                    ' Tile (i, j) goes at pixel (Bmp.Width*j, Bmp.Height*i) using the current
                    ' tile's size, so the grid lines up only while every tile has the same size.
                    Dim destRect As New Rectangle(Bmp.Width * j, Bmp.Height * i, Bmp.Width, Bmp.Height)

                    g.DrawImage(Bmp, destRect, srcRect, GraphicsUnit.Pixel)
                    g.Dispose()
                    If ImageCenterOrder > 0 Then
                        ' The corner is read while the camera still shows this tile, so the
                        ' coordinates and pixel position describe the same point; these feed .map
                        ' point 2.
                        If ImageCenterOrder = ImageCount Then
                            ' The left-edge longitude and top-edge latitude give the tile's top-left
                            ' corner, paired with its top-left pixel stored next.
                            ImageCornerLon = Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0).Longitude, "###0.0000000000000")
                            ImageCornerLat = Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0.5).Latitude, "###0.0000000000000")
                            ImageCornerX = Bmp.Width * j
                            ImageCornerY = Bmp.Height * i
                        ElseIf ImageCenterOrder * 2 = ImageCount Then
                            ' Same reading for the second reference tile, which feeds .map point
                            ' 3.
                            ImageCornerLon2 = Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0).Longitude, "###0.0000000000000")
                            ImageCornerLat2 = Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0.5).Latitude, "###0.0000000000000")
                            ImageCornerX2 = Bmp.Width * j
                            ImageCornerY2 = Bmp.Height * i
                        End If
                    End If

                    '显示剩余时间'''''''''''''''''''''''''''''''''''''''''''
                    Dim PromptTime2 As DateTime = DateTime.Now
                    ' Remaining seconds = elapsed * total / done - elapsed + 1. For example, 20 s
                    ' after 4 of 12 tiles gives 20*12/4 - 20 + 1 = 41.
                    ss1 = CInt(DateDiff(DateInterval.Second, PromptTime1, PromptTime2) * New_M * New_N / ImageCount + DateDiff(DateInterval.Second, PromptTime2, PromptTime1) + 1)
                    ToolStripStatusLabel2.Text = "(预计剩余时间 " + ConvertTime(ss1) + ")"
                    ' No camera move after the last column; the row change below moves the camera
                    ' instead.
                    If j = New_M - 1 Then Exit For

                    ' Left, right and centre are measured on the current tile just before moving,
                    ' so each step uses this view's own width.
                    imageAllLT_Lon = Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0).Longitude, "###0.0000000000000")
                    imageAllRB_Lon = Format(khapp.GetPointOnTerrainFromScreenCoords(0.5, 0).Longitude, "###0.0000000000000")
                    ImageRB_X = Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0).Longitude, "###0.0000000000000")

                    ' Moves east by one view width: next centre = centre + (right - left). For
                    ' example, centre 116.00 with edges 115.90 and 116.10 gives 116.20. Latitude
                    ' stays at the row's ImageRB_Y so the row does not drift.
                    khv.FocusPointLongitude = ImageRB_X + imageAllRB_Lon - imageAllLT_Lon
                    khv.FocusPointLatitude = ImageRB_Y

                    khapp.SetCamera(khv, 5)
                    While khapp.StreamingProgressPercentage < 100
                        System.Windows.Forms.Application.DoEvents()
                        If ifStop Then
                            If MsgBox("正在截屏中，是否停止截屏？", MsgBoxStyle.OkCancel, "提示") = MsgBoxResult.Ok Then
                                ToolStripProgressBar1.Visible = False
                                ToolStripStatusLabel1.Text = "已停止截屏。如果需要重新截屏，请点击 开始截屏 进行自动截屏和拼图操作"
                                ToolStripStatusLabel2.Text = "    "
                                SplitContainer3.Enabled = True
                                PtscBmp.Dispose()
                                If ifTerrain Then TmpFeature.Visibility = -1

                                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                                ''*********************
                                ''******************** 处理截图中的任务
                                topFeatures = khapp.GetTemporaryPlaces.GetChildren   '获取图层热点  
                                For Each KHTmpFeature In topFeatures  '遍历所有顶层Feature  
                                    If KHTmpFeature.Name = "两点定位坐标定义" Or KHTmpFeature.Name = "GEtSearchPlace" Then
                                        KHTmpFeature.Visibility = -1 '可见
                                    End If
                                Next
                                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                                Exit Sub
                            Else
                                ifStop = False
                            End If
                        End If
                    End While
                    ' Same settling pause as after the first move, so every capture follows a full
                    ' load plus iSleep.
                    Threading.Thread.Sleep(iSleep)
                Next j
                ' No move after the last row, so the camera stays on the bottom-right tile for the
                ' measurements after the loop.
                If i = New_N - 1 Then Exit For
                ' The next row starts at the first column's longitude and one view height lower:
                ' centre - (top - bottom). For example, centre 40.00 with top 40.05 and bottom
                ' 39.95 gives 39.90. The height is the one measured at the start of the current
                ' row.
                khv.FocusPointLongitude = ImageLT_X
                ImageRB_Y = ImageRB_Y - imageAllLT_Lat + imageAllRB_Lat
                khv.FocusPointLatitude = ImageRB_Y

                khapp.SetCamera(khv, 5)
                While khapp.StreamingProgressPercentage < 100
                    System.Windows.Forms.Application.DoEvents()
                    If ifStop Then
                        If MsgBox("正在截屏中，是否停止截屏？", MsgBoxStyle.OkCancel, "提示") = MsgBoxResult.Ok Then
                            ToolStripProgressBar1.Visible = False
                            ToolStripStatusLabel1.Text = "已停止截屏。如果需要重新截屏，请点击 开始截屏 进行自动截屏和拼图操作"
                            ToolStripStatusLabel2.Text = "    "
                            SplitContainer3.Enabled = True
                            PtscBmp.Dispose()
                            If ifTerrain Then TmpFeature.Visibility = -1

                            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                            ''*********************
                            ''******************** 处理截图中的任务
                            topFeatures = khapp.GetTemporaryPlaces.GetChildren   '获取图层热点  
                            For Each KHTmpFeature In topFeatures  '遍历所有顶层Feature  
                                If KHTmpFeature.Name = "两点定位坐标定义" Or KHTmpFeature.Name = "GEtSearchPlace" Then
                                    KHTmpFeature.Visibility = -1 '可见
                                End If
                            Next
                            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                            Exit Sub
                        Else
                            ifStop = False
                        End If
                    End If
                End While
                Threading.Thread.Sleep(iSleep)
                ' Re-measures the view height on the first tile of the new row for the next row
                ' change.
                imageAllLT_Lat = Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0.5).Latitude, "###0.0000000000000")
                imageAllRB_Lat = Format(khapp.GetPointOnTerrainFromScreenCoords(0, -0.5).Latitude, "###0.0000000000000")
            Next i
            ' The camera is on the last tile, so its centre and its right and bottom edges become
            ' the mosaic's last-centre and right/bottom bounds.
            ImageRB_X = Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0).Longitude, "###0.0000000000000")
            ImageRB_Y = Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0).Latitude, "###0.0000000000000")

            imageAllRB_Lon = Format(khapp.GetPointOnTerrainFromScreenCoords(0.5, 0).Longitude, "###0.0000000000000")
            imageAllRB_Lat = Format(khapp.GetPointOnTerrainFromScreenCoords(0, -0.5).Latitude, "###0.0000000000000")

            '''''''''''''''''''''''''''''生成 .Map文件
            StrImageInfo = StrImageInfo & "," & imageAllRB_Lon & "," & imageAllRB_Lat & "," & ImageRB_X & "," & ImageRB_Y
            ' MDataInfoAll keeps the record without the header line that the BMP branch appends to
            ' StrImageInfo.
            Dim MDataInfoAll As String = StrImageInfo
            ' Property 270 with type 2 is the EXIF ImageDescription ASCII tag, and the length
            ' counts the trailing null. ASCII is enough because the record holds only the literal
            ' One, numbers and commas.
            Dim bufferM As Byte() = System.Text.Encoding.ASCII.GetBytes(StrImageInfo + vbNullChar)
            Dim objProperty As PropertyItem = NewPropertyItem()
            objProperty.Id = 270
            objProperty.Type = 2
            objProperty.Len = bufferM.Length
            objProperty.Value = bufferM

            Try
                ' Only a .bmp ending, in any letter case, selects BMP. Any other name, including
                ' one chosen under All files, is written as JPEG.
                If LCase(Strings.Right(PtscFile, 4)) = ".bmp" Then
                    PtscBmp.Save(PtscFile, Imaging.ImageFormat.Bmp)
                    Dim LogWriter As StreamWriter
                    ' The .log next to a BMP holds the data record followed by the header line
                    ' naming its fields.
                    LogWriter = New StreamWriter(PtscFile & ".log")
                    StrImageInfo += vbNewLine & StrImageHead & vbNewLine
                    LogWriter.Write(StrImageInfo)
                    LogWriter.Close()
                Else
                    Dim ImgCodecInfo As ImageCodecInfo
                    ImgCodecInfo = GetEncoderInfo("image/jpeg")

                    Dim encoder As System.Drawing.Imaging.Encoder
                    encoder = System.Drawing.Imaging.Encoder.Quality

                    Dim myEncoderParameters As New EncoderParameters(1)

                    Dim myEncoderParameter As EncoderParameter
                    ' SetQuality becomes the JPEG quality value; objProperty is passed only on
                    ' this branch.
                    myEncoderParameter = New EncoderParameter(encoder, CInt(SetQuality))
                    myEncoderParameters.Param(0) = myEncoderParameter
                    SaveJpeg(PtscBmp, PtscFile, ImgCodecInfo, myEncoderParameters, objProperty) '.jpg
                End If
            Catch ES As System.SystemException
                ' A failed save clears ifPtsc so the closing message reports failure, but the .map
                ' file below is still written.
                ifPtsc = False
                MsgBox("无法存盘拼图图片文件，请检查该文件是否被其他程序打开", MsgBoxStyle.OkOnly, "提示")
            Finally
                ' PtscBmp is disposed whether or not saving worked.
                PtscBmp.Dispose()
            End Try


            ' The form-level images from the last capture are released once the mosaic is
            ' complete.
            memoryImage.Dispose()
            Bmp.Dispose()


            '''''''''''''''''''''''''''''生成拼图的 .Map 文件
            If SetChk1 Then
                Dim MapFileName As String = ""
                Dim InputStr As String = Nothing
                Dim FileNameTmp As String = PtscFile
                ' FileNameEnd is the text after the last backslash, or the whole path if there is
                ' none.
                Dim FileNameEnd As String = Strings.Right(FileNameTmp, Len(FileNameTmp) - InStrRev(FileNameTmp, "\", -1, CompareMethod.Binary))
                ' The .map name drops only the last extension: area.v1.jpg gives area.v1.map, and
                ' a name with no dot gets .map appended. MapFileName has no folder, so
                ' StreamWriter resolves it against the current working directory.
                If InStrRev(FileNameEnd, ".", -1, CompareMethod.Binary) = 0 Then
                    MapFileName = FileNameEnd
                Else
                    MapFileName = Strings.Left(FileNameEnd, InStrRev(FileNameEnd, ".", -1, CompareMethod.Binary) - 1)
                End If
                MapFileName = MapFileName + ".map"
                Dim MapData1 As String = "OziExplorer Map Data File Version 2.2" + vbNewLine
                MapData1 = MapData1 + FileNameEnd + vbNewLine + FileNameTmp + vbNewLine + "1 ,Map Code," + vbNewLine + "WGS 84,WGS 84,   0.0000,   0.0000,WGS 84" + vbNewLine _
                + "Reserved 1" + vbNewLine + "Reserved 2" + vbNewLine _
                + "Magnetic Variation,,,E" + vbNewLine _
                + "Map Projection,Latitude/Longitude,PolyCal,No,AutoCalOnly,No,BSBUseWPX,No" + vbNewLine

                InputStr = datainstring(MDataInfoAll, ",", 3)
                ' Point01 pairs the first tile centre's latitude and longitude with a pixel
                ' position taken from two record fields divided by 4; MapChange converts each
                ' coordinate with the la or lon mode.
                MapData1 = MapData1 & "Point01,xy," & datainstring(MDataInfoAll, ",", 5) / 4 & "," & datainstring(MDataInfoAll, ",", 6) / 4 & ",in, deg, " & MapChange(InputStr, "la") & ", "

                InputStr = datainstring(MDataInfoAll, ",", 2)
                MapData1 = MapData1 + MapChange(InputStr, "lon") + ", grid,   ,           ,           , " + vbNewLine
                ' With reference tiles, points 2 and 3 are their top-left pixels and coordinates.
                ' Otherwise they fall back to the mosaic's top-left at pixel (0,0) and its
                ' bottom-right at its full pixel width and height.
                If ImageCornerX <> -999 Then
                    InputStr = CStr(ImageCornerLat)
                    MapData1 = MapData1 + "Point02,xy," + CStr(ImageCornerX) + "," + CStr(ImageCornerY) + ",in, deg, " + MapChange(InputStr, "la") + ", "
                    InputStr = CStr(ImageCornerLon)
                    MapData1 = MapData1 + MapChange(InputStr, "lon") + ", grid,   ,           ,           , " + vbNewLine
                    InputStr = CStr(ImageCornerLat2)
                    MapData1 = MapData1 + "Point03,xy," + CStr(ImageCornerX2) + "," + CStr(ImageCornerY2) + ",in, deg, " + MapChange(InputStr, "la") + ", "
                    InputStr = CStr(ImageCornerLon2)
                    MapData1 = MapData1 + MapChange(InputStr, "lon") + ", grid,   ,           ,           , " + vbNewLine
                Else
                    InputStr = datainstring(MDataInfoAll, ",", 12)
                    MapData1 = MapData1 + "Point02,xy,    0,    0,in, deg, " + MapChange(InputStr, "la") + ", "
                    InputStr = datainstring(MDataInfoAll, ",", 11)
                    MapData1 = MapData1 + MapChange(InputStr, "lon") + ", grid,   ,           ,           , " + vbNewLine
                    InputStr = datainstring(MDataInfoAll, ",", 14)
                    MapData1 = MapData1 + "Point03,xy," + datainstring(MDataInfoAll, ",", 7) + "," + datainstring(MDataInfoAll, ",", 8) + ",in, deg, " + MapChange(InputStr, "la") + ", "

                    InputStr = datainstring(MDataInfoAll, ",", 13)
                    MapData1 = MapData1 + MapChange(InputStr, "lon") + ", grid,   ,           ,           , " + vbNewLine

                End If

                ' Points 04 to 30 are written as empty placeholders, so the file lists 30 points
                ' in all.
                For ImageCount = 4 To 30 '角点为 Point 01,02,03，所以从第4个点开始
                    MapData1 = MapData1 + "Point" + Format(ImageCount, "00") + ",xy,     ,     ,in, deg,    ,        ,,    ,        ,, grid,   ,           ,           , " + vbNewLine
                Next
                ' The four MMPXY pixel corners (0,0), (W,0), (W,H) and (0,H) pair in that order
                ' with the MMPLL corners left/top, right/top, right/bottom and left/bottom.
                MapData1 = MapData1 + "Projection Setup,,,,,,,,,," + vbNewLine + "Map Feature = MF ; Map Comment = MC     These follow if they exist" + vbNewLine + "Track File = TF      These follow if they exist" + vbNewLine + "Moving Map Parameters = MM?    These follow if they exist" + vbNewLine + "MM0,Yes" + vbNewLine + "MMPNUM,4" + vbNewLine + "MMPXY,1,0,0" + vbNewLine + "MMPXY,2," + datainstring(MDataInfoAll, ",", 7) + ",0" + vbNewLine
                MapData1 = MapData1 + "MMPXY,3," + datainstring(MDataInfoAll, ",", 7) + "," + datainstring(MDataInfoAll, ",", 8) + vbNewLine + "MMPXY,4,0," + datainstring(MDataInfoAll, ",", 8) + vbNewLine
                MapData1 = MapData1 + "MMPLL,1, " + datainstring(MDataInfoAll, ",", 11) + ", " + datainstring(MDataInfoAll, ",", 12) + vbNewLine + "MMPLL,2, " + datainstring(MDataInfoAll, ",", 13) + ", " + datainstring(MDataInfoAll, ",", 12) + vbNewLine
                MapData1 = MapData1 + "MMPLL,3, " + datainstring(MDataInfoAll, ",", 13) + ", " + datainstring(MDataInfoAll, ",", 14) + vbNewLine + "MMPLL,4, " + datainstring(MDataInfoAll, ",", 11) + ", " + datainstring(MDataInfoAll, ",", 14) + vbNewLine
                ' Metres per pixel = the bottom edge's length from Point2Distance, between the
                ' right and left longitudes at the bottom latitude, divided by the mosaic's pixel
                ' width.
                Dim metresPerPixel As Decimal = Point2Distance(datainstring(MDataInfoAll, ",", 13), datainstring(MDataInfoAll, ",", 14), datainstring(MDataInfoAll, ",", 11), datainstring(MDataInfoAll, ",", 14)) / datainstring(MDataInfoAll, ",", 7)
                MapData1 = MapData1 + "MM1B," + Format(metresPerPixel, "#######0.0000000000000") + vbNewLine + "LL Grid Setup" + vbNewLine + "LLGRID,No,No Grid,Yes,255,16711680,0,No Labels,0,16777215,7,1,Yes,x" + vbNewLine + "Other Grid Setup" + vbNewLine + "GRGRID,No,No Grid,Yes,255,16711680,No Labels,0,16777215,8,1,Yes,No,No,x" + vbNewLine + "MOP,Map Open Position,0,0" + vbNewLine
                MapData1 = MapData1 + "IWH,Map Image Width/Height," + datainstring(MDataInfoAll, ",", 7) + "," + datainstring(MDataInfoAll, ",", 8) + vbNewLine
                Try
                    ' Code page 54936 (GB18030) keeps Chinese characters in the embedded file
                    ' names, and False overwrites any existing file.
                    Dim Appendstream1 As New StreamWriter(MapFileName, False, System.Text.Encoding.GetEncoding(54936))
                    Appendstream1.Write(MapData1.ToString)
                    Appendstream1.Close()
                Catch ES As System.SystemException
                    MsgBox("无法存盘 .map 文件：" + MapFileName, MsgBoxStyle.OkOnly, "提示")
                End Try
            End If

            ' Returns the camera to the first tile centre.
            khv.FocusPointLongitude = ImageLT_X
            khv.FocusPointLatitude = ImageLT_Y
            khapp.SetCamera(khv, 5)
            ' Terrain is looked up again by name and shown only if it was visible before the run.
            If ifTerrain = True Then
                topFeatures = khapp.GetLayersDatabases.Item(1).GetChildren   '获取数据库树  
                For Each TmpFeature In topFeatures  '遍历所有顶层Feature  
                    If TmpFeature.Name = "Terrain" Or TmpFeature.Name = "地形" Then
                        TmpFeature.Visibility = -1
                        Exit For
                    End If
                Next
            End If
            ToolStripProgressBar1.Visible = False

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''*********************
            ''******************** 处理最后一幅截图的任务
            topFeatures = khapp.GetTemporaryPlaces.GetChildren   '获取图层热点  
            ' The temporary places hidden at the start are shown again.
            For Each KHTmpFeature In topFeatures  '遍历所有顶层Feature  
                If KHTmpFeature.Name = "两点定位坐标定义" Or KHTmpFeature.Name = "GEtSearchPlace" Then
                    KHTmpFeature.Visibility = -1 '可见
                End If
            Next

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim PromptTime3 As DateTime = DateTime.Now
            ' ImageCount now holds the total elapsed seconds.
            ImageCount = DateDiff(DateInterval.Second, PromptTime1, PromptTime3)

            Dim TimeStr As String = ConvertTime(ImageCount)

            ToolStripStatusLabel2.Text = "    "

            ' Button15 is enabled only after a successful save.
            If ifPtsc = True Then
                MsgBox("邻接截图已完成，合计用时：" + TimeStr, MsgBoxStyle.OkOnly, "提示")

                ToolStripStatusLabel1.Text = PtscFile + " 邻接截图已完成，请点击 拼图信息 查看拼图文件和相关坐标信息"
                Button15.Enabled = True
            Else
                ToolStripStatusLabel1.Text = "无法存盘拼图文件，请重新生成文件"
            End If


            ' Cleared so the next run starts with ifPtsc reset.
            ifPtsc = False
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            SplitContainer3.Enabled = True
        End If


    End Sub

End Class
