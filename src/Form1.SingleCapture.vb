' Captures a grid of views from the Earth client one tile at a time and stitches them into a
' single image, then writes coordinate metadata and, optionally, a calibration file for that
' image. GetScreenPic first checks the grid counts and allocates the mosaic. It then hides the
' terrain layer and two temporary placemarks and centres a north-up, untilted camera at a fixed
' range. After that it walks the grid row by row, capturing each tile through CaptureScreen and
' Cut_Photo, and moves the camera by the ground span it sampled on screen. On every exit path it
' re-enables SplitContainer3 and restores the layers it hid; ifStop, set elsewhere, lets the user
' abort between steps.
Imports System.Drawing.Imaging
Imports System.Text
Imports EARTHLib

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "截屏并拼图"
    ''' <summary>
    ''' The form's parameters must already be computed, which the ifCal flag records, because
    ''' range0, rWidth, rHeight, khstart and la1/lon1 are read here without further checks.
    ''' </summary>
    Private Sub GetScreenPic(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MyBmp As Bitmap
        Dim ptY0 As Decimal = 0 '第m*n/3张图片中心点需要使用的纬度信息
        Dim ptX0 As Decimal = 0 '第m*n/3张图片中心点需要使用的经度信息
        Dim ptY00 As Integer = 0
        Dim ptY1 As Decimal = 0 '第2m*n/3张图片中心点需要使用的纬度信息
        Dim ptX1 As Decimal = 0 '第2m*n/3张图片中心点需要使用的经度信息
        Dim ptY11 As Integer = 0
        '<ifCal> 增加了输入值不能为字符型或者0的判断
        If ifCal = False Then
            ToolStripStatusLabel1.Text = "请先进行 图片计算 ，确定所需各项参数"
            Exit Sub
        End If
        If IsNumeric(TextBox7.Text) = False Or IsNumeric(TextBox8.Text) = False Then
            ToolStripStatusLabel1.Text = "截屏横、纵数量非数字型，请检查"
            Exit Sub
        End If
        ' Int drops the fraction, so "2.7" gives 2 and "0.4" gives 0; the zero case is rejected
        ' just below.
        Dim tX As Integer = Int(TextBox7.Text) '截屏横向数量
        Dim tY As Integer = Int(TextBox8.Text) '截屏纵向数量
        If tX * tY <= 0 Then
            ToolStripStatusLabel1.Text = "截屏数量需大于零，请检查"
            Exit Sub
        End If
        '增加图片大于800张的提示
        If tX * tY > 800 Then
            ' No carries on with capture, but the 2000 limit below still applies.
            Dim answer As Integer = MsgBox("单张截屏拼图数量大于800张，建议采用 网格截图 进行更大区域的截图，确认？", MsgBoxStyle.YesNoCancel, "提示")
            If answer = vbCancel Then
                ToolStripStatusLabel1.Text = "所需截屏数量计算完成，请点击 开始截屏 进行自动截屏和拼图操作"
                Exit Sub
            ElseIf answer = vbYes Then
                ' Answering Yes hands over to the grid-calculation button's handler and captures
                ' nothing here; No falls through to the 2000-tile limit.
                Call Button5_Click(sender, e) '人为地点击 <图片计算> 按钮
                Exit Sub
            End If
        End If
        If tX * tY > 2000 Then
            ToolStripStatusLabel1.Text = "单个截屏拼图不得大于 2000 张"
            Exit Sub
        End If
        ' The parameter panel stays disabled for the whole capture so the grid and camera values
        ' can't change midway; every exit below turns it back on.
        SplitContainer3.Enabled = False
        ToolStripStatusLabel1.Text = "正在截屏拼图中，请不要拖动GE或者切换界面，按 Esc 键暂停"
        Try
            If SetChk3 Then '二级选择菜单，设置是否需要透明通道
                ' The mosaic holds tX columns of half the panel width and tY rows of half its
                ' height. For example, a 1000×800 panel with a 4×3 grid gives 2000×1200 pixels.
                MyBmp = New Bitmap(Panel1.Width * tX / 2, Panel1.Height * tY / 2, PixelFormat.Format32bppRgb) '建立Bmp文件并用背景色填充，此处必须 .Format32bppRgb，否则地球会发生闪烁
            Else
                MyBmp = New Bitmap(Width:=Panel1.Width * tX / 2, Height:=Panel1.Height * tY / 2, format:=PixelFormat.Format24bppRgb) '建立Bmp文件并用背景色填充
            End If
        Catch
            MsgBox("单个拼图文件尺寸过大，请缩小横、纵数量后重新截屏，" + vbCr + "或者采用 网格截图 进行更大区域的截图", MsgBoxStyle.OkOnly, "提示")
            SplitContainer3.Enabled = True
            ToolStripStatusLabel1.Text = "所需截屏数量计算完成，请点击 开始截屏 进行自动截屏和拼图操作"
            Exit Sub
        End Try
        Dim PtscPath As String = ""
        Dim PtscName As String = ""
        Dim PtscResult As Integer = 0
        ' The accepted top-left corner, as TextBox2 shows it after locating. The box itself may hold
        ' a refused or half-typed pair, which getShortOne can't shorten.
        PtscPath = CStr(la1) + "," + CStr(lon1)
        PtscResult = PtscPath.IndexOf(",")
        ' The name is the shortened latitude and longitude joined by "-", and is split at the
        ' first comma of the pair built above.
        PtscName = getShortOne(PtscPath.Substring(0, PtscResult)) + "-" + getShortOne(PtscPath.Substring(PtscResult + 1))
        PtscFile = "C:\" + PtscName + ".jpg" '暂存文件
        Dim Resu As Integer = 0  '截屏时间估算值,单位为秒
        Dim tB As DateTime = System.DateTime.Now  '记录截屏开始时间
        ' ifStop is cleared so an Esc pressed before this run doesn't stop it at once. ifPtsc
        ' stays true unless saving the image fails.
        ifStop = False
        ifPtsc = True
        '-----------------------------下面是关闭地形和临时Place显示的程序
        Dim FAFs As EARTHLib.FeatureCollectionGE
        Dim FAF As EARTHLib.FeatureGE
        Dim Terain As Boolean = False
        Dim faitt As EARTHLib.FeatureGE
        Dim ptinstring As String = "Test2" + vbNullChar
        '关闭地形图层
        FAFs = khapp.GetLayersDatabases().Item(1).GetChildren()
        For Each FAF In FAFs
            If FAF.Name = "Terrain" Or FAF.Name = "地形" Then
                Terain = FAF.Visibility <> 0
                FAF.Visibility = 0
                Exit For
            End If
        Next
        '隐藏已有的 <两点定位坐标定义> 和 <GEtSearchPlace> Place
        FAFs = khapp.GetTemporaryPlaces().GetChildren
        For Each faitt In FAFs
            If faitt.Name = "两点定位坐标定义" Or faitt.Name = "GEtSearchPlace" Then
                faitt.Visibility = False
            End If
        Next
        System.Threading.Thread.Sleep(iSleep)
        '-----------------------------下面是截屏拼图的程序
        ToolStripProgressBar1.Minimum = 0
        ' The maximum is one more than the tile count, so setting Value to the tile number, which
        ' runs from 1 to tX*tY, always stays in range.
        ToolStripProgressBar1.Maximum = tX * tY + 1
        ToolStripProgressBar1.Visible = True
        Dim ct As Integer = 0, ct0 As Integer = 0
        Dim px1, px2, py1, py2, fchangX, fchangY, ptX2, ptY2 As Decimal
        px1 = 0
        px2 = 0
        py1 = 0
        py2 = 0
        fchangX = 0
        fchangY = 0
        ptX2 = 0
        ptY2 = 0
        ' Zero tilt and azimuth keep the screen's horizontal and vertical axes aligned with
        ' longitude and latitude, which the left/right and top/bottom sampling below depends on.
        ' The fixed range gives every tile the same scale.
        With khv
            .FocusPointLongitude = khstart.FocusPointLongitude
            .FocusPointLatitude = khstart.FocusPointLatitude
            .FocusPointAltitude = 0
            .FocusPointAltitudeMode = AltitudeModeGE.RelativeToGroundAltitudeGE
            .Range = range0 '定义了中心点和控制北方向的右键点击旋转值均为0
            .Tilt = 0
            .Azimuth = 0
        End With
        khapp.SetCamera(khv, 5.0F) ' 设置视图
        ' DoEvents keeps the form processing input while tiles stream in, so ifStop can be set.
        ' Declining the stop prompt clears it and keeps waiting.
        While khapp.StreamingProgressPercentage < 100 '一直等待地图刷新完毕后才继续操作
            System.Windows.Forms.Application.DoEvents()
            If ifStop = True Then
                If MsgBox("正在截屏中，是否停止截屏？", MsgBoxStyle.OkCancel, "提示") = MsgBoxResult.Ok Then
                    ToolStripProgressBar1.Visible = False
                    ToolStripStatusLabel1.Text = "已停止截屏。如果需要重新截屏，请点击 开始截屏 进行自动截屏和拼图操作"
                    ToolStripStatusLabel2.Text = "    "
                    SplitContainer3.Enabled = True
                    MyBmp.Dispose()
                    ' Terain is true only when the terrain loop exited early, so FAF here is that
                    ' layer.
                    If Terain Then FAF.Visibility = True
                    '显示出Place，否则会错过左键点击定位时的 <两点定位坐标定义> 和 <GEtSearchPlace> Place
                    FAFs = khapp.GetTemporaryPlaces().GetChildren
                    For Each faitt In FAFs
                        If faitt.Name = "两点定位坐标定义" Or faitt.Name = "GEtSearchPlace" Then
                            faitt.Visibility = True
                        End If
                    Next
                    Exit Sub
                Else
                    ifStop = False
                End If
            End If
        End While
        System.Threading.Thread.Sleep(iSleep)
        ' The view is sampled at horizontal offsets -0.5 and +0.5 and vertical offsets +0.5 and
        ' -0.5 along the centre lines, plus at the centre. Formatting to 13 decimals before CDec
        ' stores each value as a rounded Decimal.
        px1 = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0).Longitude, "###0.0000000000000")) '每次新的截屏都重新进行定位
        px2 = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0.5, 0).Longitude, "###0.0000000000000"))
        py1 = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0.5).Latitude, "###0.0000000000000"))
        py2 = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, -0.5).Latitude, "###0.0000000000000"))
        fchangX = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0).Longitude, "###0.0000000000000"))
        fchangY = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0).Latitude, "###0.0000000000000"))
        ' ptX2 and ptY2 are kept for the whole run. Each row restarts from ptX2, and the camera
        ' returns to this point at the end.
        ptX2 = fchangX        '记录第一张图片的中心点经纬度坐标，写入 .map 配置文件使用
        ptY2 = fchangY
        '-999 表示尚未记录第m*n/3张和第2m*n/3张图片的左上角像素值
        Dim ptX00 As Integer = -999
        Dim ptX11 As Integer = -999
        ' Tiles number ptNum and 2*ptNum supply two extra calibration points. For example, 4×3 =
        ' 12 gives ptNum 4, so tiles 4 and 8 are used. With fewer than 3 tiles ptNum is 0, ptX00
        ' stays -999, and the mosaic corners are used instead.
        Dim ptNum As Integer = Int(tX * tY / 3)
        '开始写入每小张截屏的左上角和右下角信息以及中心点的经纬度信息
        Dim ptinstring0 As String
        ptinstring0 = "One,第一张小图片中心经度,纬度,截屏高度(米),地球分辨率X,Y,图片分辨率X,Y,横向M,纵向N,最左边经度,最上边纬度,最右边经度,最下边纬度,最后一张小图片中心经度,纬度"
        ' The record's comma-separated fields follow ptinstring0: first centre, range, the two
        ' resolution pairs, grid counts, then the left longitude and top latitude sampled on the
        ' first tile. The right, bottom and last-centre values are appended after the loop.
        ptinstring = "One," & ptX2 & "," & ptY2 & "," & range0 & "," & rWidth & "," & rHeight & "," & Panel1.Width * tX / 2 & "," & Panel1.Height * tY / 2 & "," & tX & "," & tY & "," & px1 & "," & py1
        '开始自动截小张屏幕图和拼图
        Dim pst1 As Object = 0
        ' The tiles go row-major: ct is the column and ct0 the row. pst1 counts tiles from 1, and
        ' that count drives the progress bar, the ptNum checks and the time estimate.
        For ct0 = 0 To tY - 1
            For ct = 0 To tX - 1
                pst1 = pst1 + 1  '要保存到 .map 文件的图片编号
                ToolStripProgressBar1.Value = pst1 '移动进度条
                System.Windows.Forms.Application.DoEvents()
                If ifStop = True Then
                    If MsgBox("正在截屏中，是否停止截屏？", MsgBoxStyle.OkCancel, "提示") = MsgBoxResult.Ok Then
                        ToolStripProgressBar1.Visible = False
                        ToolStripStatusLabel1.Text = "已停止截屏。如果需要重新截屏，请点击 开始截屏 进行自动截屏和拼图操作"
                        ToolStripStatusLabel2.Text = "    "
                        SplitContainer3.Enabled = True
                        MyBmp.Dispose()
                        If Terain Then FAF.Visibility = True
                        FAFs = khapp.GetTemporaryPlaces().GetChildren
                        For Each faitt In FAFs
                            If faitt.Name = "两点定位坐标定义" Or faitt.Name = "GEtSearchPlace" Then
                                faitt.Visibility = True
                            End If
                        Next
                        Exit Sub
                    Else
                        ifStop = False
                    End If
                End If
                ' CaptureScreen and Cut_Photo leave the cropped tile in the Bmp field, so the
                ' order of these two calls matters.
                CaptureScreen() '【截屏】先将GE界面截屏放入 memoryImage 中
                Cut_Photo()     '【裁剪】再将GE截屏文件按相应大小裁剪 后放入 Bmp 中
                Dim g As Graphics = Graphics.FromImage(MyBmp) '从MyBmp文件创建一个Graphics对象
                Dim srcRect As New Rectangle(0, 0, Bmp.Width, Bmp.Height) '所截的Bmp小区域
                ' The tile is placed by its own size times its grid position. For example, a
                ' 500×400 tile at column 2, row 1 lands at (1000, 400).
                Dim destRect As New Rectangle(Bmp.Width * ct, Bmp.Height * ct0, Bmp.Width, Bmp.Height) '设置目的矩形大小区域
                g.DrawImage(Bmp, destRect, srcRect, GraphicsUnit.Pixel) '拼图,将Bmp区域的图像绘制到MyBmp区域，要求设置最后一个参数 为 GraphicsUnit.Pixel，单位为 “像素”
                g.Dispose()
                '以下为各种坐标的描述
                If ptNum > 0 Then
                    ' The sampling happens before the camera moves on, so the coordinates belong
                    ' to the tile just drawn.
                    If ptNum = pst1 Then '记录第m*n/3张图片的中心点经纬度坐标
                        ' ptX0 holds the longitude of the left sample and ptY0 the latitude of the top
                        ' sample, paired with this tile's top-left pixel stored below.
                        ptX0 = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0).Longitude, "###0.0000000000000"))
                        ptY0 = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0.5).Latitude, "###0.0000000000000"))
                        ptX00 = Bmp.Width * ct   '记录该图片的左上角像素值
                        ptY00 = Bmp.Height * ct0   '记录该图片的左上角像素值
                    ElseIf ptNum * 2 = pst1 Then '记录第2m*n/3张图片的中心点经纬度坐标
                        ptX1 = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0).Longitude, "###0.0000000000000"))
                        ptY1 = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0.5).Latitude, "###0.0000000000000"))
                        ptX11 = Bmp.Width * ct   '记录该图片的左上角像素值
                        ptY11 = Bmp.Height * ct0   '记录该图片的左上角像素值
                    End If
                End If
                Dim tE As DateTime = System.DateTime.Now() ' 测算保存图片时间
                ' Remaining time is elapsed × total / done − elapsed + 1, since the second
                ' DateDiff is the negative elapsed time. For example, 10 s for 5 of 20 tiles gives
                ' 40 − 10 + 1 = 31 s.
                Resu = DateDiff(DateInterval.Second, tB, tE, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) * tX * tY / pst1 + DateDiff(DateInterval.Second, tE, tB, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1 '预计剩余时间（秒）
                ToolStripStatusLabel2.Text = "(预计剩余时间 " + ConvertTime(Resu) + ")"
                ' The last tile of a row leaves the camera where it is; the row step below resets
                ' the longitude itself.
                If ct = tX - 1 Then Exit For  '如果是横向最后一张图则退出
                ' The horizontal step is re-sampled at each tile. The next centre is centre + (px2
                ' − px1): with centre 116.40, px1 116.39 and px2 116.41 it becomes 116.42.
                ' Latitude stays at fchangY, so a row keeps one latitude.
                px1 = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0).Longitude, "###0.0000000000000")) 'Get longitude value
                px2 = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0.5, 0).Longitude, "###0.0000000000000"))
                fchangX = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0).Longitude, "###0.0000000000000"))
                khv.FocusPointLongitude = CDbl(fchangX + px2 - px1)  '移动到下一个中心点
                khv.FocusPointLatitude = CDbl(fchangY)
                khapp.SetCamera(khv, 5.0F) ' 设置视图
                While khapp.StreamingProgressPercentage < 100 '一直等待地图刷新完毕后才继续操作
                    System.Windows.Forms.Application.DoEvents()
                    If ifStop = True Then
                        If MsgBox("正在截屏中，是否停止截屏？", MsgBoxStyle.OkCancel, "提示") = MsgBoxResult.Ok Then
                            ToolStripProgressBar1.Visible = False
                            ToolStripStatusLabel1.Text = "已停止截屏。如果需要重新截屏，请点击 开始截屏 进行自动截屏和拼图操作"
                            ToolStripStatusLabel2.Text = "    "
                            SplitContainer3.Enabled = True
                            MyBmp.Dispose()
                            If Terain Then FAF.Visibility = True
                            FAFs = khapp.GetTemporaryPlaces().GetChildren
                            For Each faitt In FAFs
                                If faitt.Name = "两点定位坐标定义" Or faitt.Name = "GEtSearchPlace" Then
                                    faitt.Visibility = True
                                End If
                            Next
                            Exit Sub
                        Else
                            ifStop = False
                        End If
                    End If
                End While
                System.Threading.Thread.Sleep(iSleep)
            Next ct
            If ct0 = tY - 1 Then Exit For
            ' Each row starts again at the first column's longitude.
            khv.FocusPointLongitude = CDbl(ptX2)  '回到第一列的经度，向上一个中心点
            ' The centre latitude moves by the span between the two vertical samples taken on the
            ' current row, which matches the bitmap placing the next row one tile height further
            ' down.
            fchangY = fchangY - py1 + py2
            khv.FocusPointLatitude = CDbl(fchangY)
            khapp.SetCamera(khv, 5.0F) ' 设置视图
            While khapp.StreamingProgressPercentage < 100 '一直等待地图刷新完毕后才继续操作
                System.Windows.Forms.Application.DoEvents()
                If ifStop = True Then
                    If MsgBox("正在截屏中，是否停止截屏？", MsgBoxStyle.OkCancel, "提示") = MsgBoxResult.Ok Then
                        ToolStripProgressBar1.Visible = False
                        ToolStripStatusLabel1.Text = "已停止截屏。如果需要重新截屏，请点击 开始截屏 进行自动截屏和拼图操作"
                        ToolStripStatusLabel2.Text = "    "
                        SplitContainer3.Enabled = True
                        MyBmp.Dispose()
                        If Terain Then FAF.Visibility = True
                        FAFs = khapp.GetTemporaryPlaces().GetChildren
                        For Each faitt In FAFs
                            If faitt.Name = "两点定位坐标定义" Or faitt.Name = "GEtSearchPlace" Then
                                faitt.Visibility = True
                            End If
                        Next
                        Exit Sub
                    Else
                        ifStop = False
                    End If
                End If
            End While
            System.Threading.Thread.Sleep(iSleep)
            ' The vertical span is re-sampled at each new row for the next row step.
            py1 = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0.5).Latitude, "###0.0000000000000"))
            py2 = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, -0.5).Latitude, "###0.0000000000000"))
        Next ct0
        ' After the loop the camera sits on the last tile, so its centre, right longitude and
        ' bottom latitude close the record as the mosaic's far edges.
        fchangX = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0).Longitude, "###0.0000000000000")) '记录最后一张图片的中心点经纬度坐标
        fchangY = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0).Latitude, "###0.0000000000000"))
        px2 = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0.5, 0).Longitude, "###0.0000000000000"))
        py2 = CDec(Format(khapp.GetPointOnTerrainFromScreenCoords(0, -0.5).Latitude, "###0.0000000000000"))
        ptinstring = ptinstring + "," + CStr(px2) + "," + CStr(py2) + "," + CStr(fchangX) + "," + CStr(fchangY)
        '以下为 .map 文件需要录入的信息
        Dim ptinstring2 As String = ptinstring '截屏拼图时最左上、右下、中心经纬度坐标信息【用于生成地图的 .map 文件】
        '以下为图片所附带的经纬度信息
        Dim gpson As Byte() = System.Text.Encoding.ASCII.GetBytes(ptinstring + vbNullChar) '将经纬度信息转化为可写入 JPEG 文件的二进制格式
        '将经纬度信息写入图片中 -- 开始
        Dim propItem As System.Drawing.Imaging.PropertyItem = NewPropertyItem()
        propItem.Id = 270 '270 = ImageDescription 相关信息参数
        propItem.Type = 2 '2 = ASCII String
        propItem.Len = gpson.Length
        propItem.Value = gpson
        Try
            ' The encoder is chosen by the file's extension. The JPEG branch uses SetQuality as
            ' the encoder's quality value and passes propItem so the description is embedded.
            If LCase(Microsoft.VisualBasic.Right(PtscFile, 4)) = ".bmp" Then  '图片格式为 bmp
                MyBmp.Save(PtscFile, Imaging.ImageFormat.Bmp)
                Dim ptsinfofiles As IO.StreamWriter '存储坐标信息到另一个 .log 文件
                ptsinfofiles = New IO.StreamWriter(PtscFile + ".log")
                ptinstring = ptinstring + vbCrLf + ptinstring0 + vbCrLf
                ptsinfofiles.Write(ptinstring)
                ptsinfofiles.Close()
            Else '默认保存成 jpg 文件
                Dim encoderInfo As ImageCodecInfo = GetEncoderInfo("image/jpeg")
                Dim myEncoder As System.Drawing.Imaging.Encoder
                Dim myEncoderParameters As EncoderParameters
                myEncoder = System.Drawing.Imaging.Encoder.Quality
                myEncoderParameters = New EncoderParameters(1)
                Dim myEncoderParameter As EncoderParameter
                myEncoderParameter = New EncoderParameter(myEncoder, CInt(SetQuality))
                myEncoderParameters.Param(0) = myEncoderParameter
                SaveJpeg(MyBmp, PtscFile, encoderInfo, myEncoderParameters, propItem)
            End If
        Catch ex As SystemException
            ifPtsc = False
            MsgBox("无法存盘拼图图片文件，请检查该文件是否被其他程序打开", MsgBoxStyle.OkOnly, "提示")
        Finally
            ' The mosaic is disposed whether or not saving succeeded. memoryImage and Bmp, left
            ' over from the last tile, are freed after it.
            MyBmp.Dispose()
        End Try
        memoryImage.Dispose()
        Bmp.Dispose()
        '将经纬度信息写入图片中 -- 结束
        '设置是否需要生成并保存 .map 文件
        If SetChk1 Then
            Dim MapFile1 As String = "" '.map文件完整名称，包括存储路径
            Dim MapFileF As String = PtscFile
            ' This takes the part after the last backslash and then drops the text from its last
            ' dot on, so C:\a-b.jpg gives a-b for the .map name.
            Dim MapFileN As String = Microsoft.VisualBasic.Right(MapFileF, Microsoft.VisualBasic.Len(MapFileF) - InStrRev(MapFileF, "\"))
            If InStrRev(MapFileN, ".") = 0 Then
                MapFile1 = MapFileN
            Else
                MapFile1 = Microsoft.VisualBasic.Left(MapFileN, InStrRev(MapFileN, ".", -1, CompareMethod.Binary) - 1)
            End If
            MapFile1 = "F:\" + MapFile1 + ".map" '写入MAP文件路径
            '开始填入参数
            Dim MapInfo As String = "OziExplorer Map Data File Version 2.2" + vbCrLf
            ' These are the fixed header lines of the OziExplorer .map layout, with the image's
            ' file name and full path on the second and third lines.
            MapInfo = MapInfo + MapFileN + vbCrLf + MapFileF + vbCrLf + "1 ,Map Code," + vbCrLf + "WGS 84,WGS 84,   0.0000,   0.0000,WGS 84" + vbCrLf + "Reserved 1" + vbCrLf + "Reserved 2" + vbCrLf + "Magnetic Variation,,,E" + vbCrLf + "Map Projection,Latitude/Longitude,PolyCal,No,AutoCalOnly,No,BSBUseWPX,No" + vbCrLf
            '以下涉及到<两点定义>坐标需要考虑【取第一张、第m*n/3张和第2m*n/3张的点】
            Dim ptinstring20 As String = datainstring(ptinstring2, ",", 3)
            MapInfo = MapInfo + "Point01,xy," + CType(datainstring(ptinstring2, ",", 5) / 4, String) + "," + CType(datainstring(ptinstring2, ",", 6) / 4, String) + ",in, deg, " + MapChange(ptinstring20, "la") + ", " '第一张图片中心点坐标
            ptinstring20 = datainstring(ptinstring2, ",", 2)
            MapInfo = MapInfo + MapChange(ptinstring20, "lon") + ", grid,   ,           ,           , " + vbCrLf
            ' Points 2 and 3 pair each recorded tile's top-left pixel with its left-sample
            ' longitude and top-sample latitude.
            If ptX00 <> -999 Then '有三张或以上截屏
                '第m*n/3张图片坐标
                ptinstring20 = CType(ptY0, String)
                MapInfo = MapInfo + "Point02,xy," + CType(ptX00, String) + "," + CType(ptY00, String) + ",in, deg, " + MapChange(ptinstring20, "la") + ", "
                ptinstring20 = CType(ptX0, String)
                MapInfo = MapInfo + MapChange(ptinstring20, "lon") + ", grid,   ,           ,           , " + vbCrLf
                '第2m*n/3张图片坐标
                ptinstring20 = CType(ptY1, String)
                MapInfo = MapInfo + "Point03,xy," + CType(ptX11, String) + "," + CType(ptY11, String) + ",in, deg, " + MapChange(ptinstring20, "la") + ", "
                ptinstring20 = CType(ptX1, String)
                MapInfo = MapInfo + MapChange(ptinstring20, "lon") + ", grid,   ,           ,           , " + vbCrLf
            Else '截屏少于三张，采用拼图的左上角和右下角坐标
                ' With fewer than three tiles, the top-left pixel (0,0) is paired with the
                ' left/top edges, and the bottom-right pixel (width, height) with the right/bottom
                ' edges.
                ptinstring20 = datainstring(ptinstring2, ",", 12)
                MapInfo = MapInfo + "Point02,xy,    0,    0,in, deg, " + MapChange(ptinstring20, "la") + ", " '左上角坐标
                ptinstring20 = datainstring(ptinstring2, ",", 11)
                MapInfo = MapInfo + MapChange(ptinstring20, "lon") + ", grid,   ,           ,           , " + vbCrLf
                '右下角坐标
                ptinstring20 = datainstring(ptinstring2, ",", 14)
                MapInfo = MapInfo + "Point03,xy," + datainstring(ptinstring2, ",", 7) + "," + datainstring(ptinstring2, ",", 8) + ",in, deg, " + MapChange(ptinstring20, "la") + ", "
                ptinstring20 = datainstring(ptinstring2, ",", 13)
                MapInfo = MapInfo + MapChange(ptinstring20, "lon") + ", grid,   ,           ,           , " + vbCrLf
            End If
            ' The layout lists 30 calibration points, so points 4 to 30 are written empty. pst1 is
            ' reused here as the counter.
            For pst1 = 4 To 30
                MapInfo = MapInfo + "Point" + Format(pst1, "00") + ",xy,     ,     ,in, deg,    ,        ,,    ,        ,, grid,   ,           ,           , " + vbCrLf
            Next pst1
            ' The moving-map section pairs the four pixel corners (0,0), (W,0), (W,H) and (0,H)
            ' with the matching longitude/latitude corners from fields 11 to 14.
            MapInfo = MapInfo + "Projection Setup,,,,,,,,,," + vbCrLf + _
                "Map Feature = MF ; Map Comment = MC     These follow if they exist" + vbCrLf + _
                "Track File = TF      These follow if they exist" + vbCrLf + _
                "Moving Map Parameters = MM?    These follow if they exist" + vbCrLf + _
                "MM0,Yes" + vbCrLf + _
                "MMPNUM,4" + vbCrLf + _
                "MMPXY,1,0,0" + vbCrLf + _
                "MMPXY,2," + datainstring(ptinstring2, ",", 7) + ",0" + vbCrLf
            MapInfo = MapInfo + "MMPXY,3," + datainstring(ptinstring2, ",", 7) + "," + datainstring(ptinstring2, ",", 8) + vbCrLf + "MMPXY,4,0," + datainstring(ptinstring2, ",", 8) + vbCrLf
            MapInfo = MapInfo + "MMPLL,1, " + datainstring(ptinstring2, ",", 11) + ", " + datainstring(ptinstring2, ",", 12) + vbCrLf
            MapInfo = MapInfo + "MMPLL,2, " + datainstring(ptinstring2, ",", 13) + ", " + datainstring(ptinstring2, ",", 12) + vbCrLf
            MapInfo = MapInfo + "MMPLL,3, " + datainstring(ptinstring2, ",", 13) + ", " + datainstring(ptinstring2, ",", 14) + vbCrLf
            MapInfo = MapInfo + "MMPLL,4, " + datainstring(ptinstring2, ",", 11) + ", " + datainstring(ptinstring2, ",", 14) + vbCrLf
            ' Scale is the ground distance Point2Distance gives along the bottom edge, from the
            ' right-bottom to the left-bottom corner, divided by the image width. For example,
            ' 3000 m over 2000 px gives 1.5.
            Dim metresPerPixel As Decimal = Point2Distance(datainstring(ptinstring2, ",", 13), datainstring(ptinstring2, ",", 14), datainstring(ptinstring2, ",", 11), datainstring(ptinstring2, ",", 14)) / (datainstring(ptinstring2, ",", 7))
            MapInfo = MapInfo + "MM1B," + Format(metresPerPixel, "#######0.0000000000000") + vbCrLf + "LL Grid Setup" + vbCrLf + "LLGRID,No,No Grid,Yes,255,16711680,0,No Labels,0,16777215,7,1,Yes,x" + _
                vbCrLf + "Other Grid Setup" + vbCrLf + "GRGRID,No,No Grid,Yes,255,16711680,No Labels,0,16777215,8,1,Yes,No,No,x" + _
                vbCrLf + "MOP,Map Open Position,0,0" + vbCrLf
            MapInfo = MapInfo + "IWH,Map Image Width/Height," + datainstring(ptinstring2, ",", 7) + "," + datainstring(ptinstring2, ",", 8) + vbCrLf
            '.map文件创建完毕，开始存盘
            Dim ptsmapfiles As IO.StreamWriter '存储坐标信息到 .map 文件
            Try
                ' Code page 54936 lets non-ASCII characters in the file name be written. A failed
                ' write only shows a message, and the rest of the cleanup still runs.
                ptsmapfiles = New IO.StreamWriter(MapFile1, False, Encoding.GetEncoding(54936)) 'Chinese Simplified (GB18030)
                ptsmapfiles.Write(MapInfo.ToString)
                ptsmapfiles.Close()
            Catch ex As SystemException
                MsgBox("无法存盘 .map 文件：" + MapFile1, MsgBoxStyle.OkOnly, "提示")
            End Try
        End If
        '恢复原来所在的经纬度
        khv.FocusPointLongitude = CDbl(ptX2)
        khv.FocusPointLatitude = CDbl(ptY2)
        khapp.SetCamera(khv, 5.0F) ' 设置视图
        If Terain = True Then '还原地形图层
            FAFs = khapp.GetLayersDatabases().Item(1).GetChildren()
            For Each FAF In FAFs
                If FAF.Name = "Terrain" Or FAF.Name = "地形" Then
                    FAF.Visibility = True
                    Exit For
                End If
            Next
        End If
        ToolStripProgressBar1.Visible = False
        '-----------------------------下面是恢复显示Place的程序
        FAFs = khapp.GetTemporaryPlaces().GetChildren
        For Each faitt In FAFs
            If faitt.Name = "两点定位坐标定义" Or faitt.Name = "GEtSearchPlace" Then
                faitt.Visibility = True
            End If
        Next
        Dim tE0 As DateTime = System.DateTime.Now()
        ' pst1 now holds the total run time in seconds.
        pst1 = DateDiff(DateInterval.Second, tB, tE0, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) '截屏保存完毕的时间
        ConvertTime(pst1)
        ToolStripStatusLabel2.Text = "    "
        ' Button15, which shows the mosaic's information, is enabled only after a successful save.
        ' ifPtsc is then cleared for the next run.
        If ifPtsc = True Then
            ToolStripStatusLabel1.Text = PtscFile + " 截屏和拼图已完成，请点击 拼图信息 查看拼图文件和相关坐标信息"
            Button15.Enabled = True
        Else
            ToolStripStatusLabel1.Text = "无法存盘拼图文件，请重新生成文件"
        End If
        ifPtsc = False
        SplitContainer3.Enabled = True
    End Sub
#End Region
End Class
