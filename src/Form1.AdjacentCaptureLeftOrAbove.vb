' Builds one large georeferenced mosaic from a grid of M by N screenshots of the globe view. It
' starts from the view stored in NearKH and captures a tile, then pans the camera one view width
' west. After each row it returns to the start longitude and moves one view height north, so tiles
' fill the bitmap from the bottom-right corner toward the top-left. Every camera move waits for
' streaming to reach 100 percent, and the shared ifStop flag, checked at each wait, lets Esc abort
' with the layers restored. Coordinates gathered along the way go into the image description (or a
' .log beside a BMP) and, when SetChk1 is set, into a .map calibration file.
Imports System.Text
Imports EARTHLib

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim PtscBmp As System.Drawing.Bitmap

        Dim x1 As Decimal = 0
        Dim y1 As Decimal = 0
        Dim xy1 As Integer = 0
        Dim x2 As Decimal = 0
        Dim y2 As Decimal = 0
        Dim xy2 As Integer = 0

        ' M is the number of tile columns and N the number of tile rows.
        Dim M As Integer = NearM
        Dim N As Integer = NearN

        SaveFileDialog1.Filter = "Jpeg图片文件(*.jpg)|*.jpg|Bmp图片文件(*.bmp)|*.bmp|所有文件(*.*)|*.*"
        If SaveFileDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If
        ' The panel stays disabled until one of the exits below switches it back on: the
        ' allocation failure, any of the stop prompts, or the normal end.
        SplitContainer3.Enabled = False

        Try
            ' The composite is M half-panel widths by N half-panel heights, and SetChk3 selects 32
            ' bpp over 24 bpp. For example, an 800x600 panel with M=4 and N=3 gives 1600x900. A
            ' size the Bitmap constructor rejects throws here, before any camera work starts.
            If SetChk3 Then
                PtscBmp = New Bitmap(CInt(Panel1.Width * M / 2), CInt(Panel1.Height * N / 2), System.Drawing.Imaging.PixelFormat.Format32bppRgb)
            Else
                PtscBmp = New Bitmap(CInt(Panel1.Width * M / 2), CInt(Panel1.Height * N / 2), System.Drawing.Imaging.PixelFormat.Format24bppRgb)
            End If
        Catch
            MsgBox("单个拼图文件尺寸过大，请缩小横、纵数量后重新截屏，" & vbCr & "或者采用 网格截图 进行更大区域的截图", MsgBoxStyle.OkOnly, "提示")
            SplitContainer3.Enabled = True
            ToolStripStatusLabel1.Text = "单个拼图文件尺寸过大，无法进行邻接截图"
            Return
        End Try
        ' PtscFile is only updated after the bitmap exists, so a failed allocation leaves it
        ' unchanged.
        PtscFile = SaveFileDialog1.FileName

        Dim pRemain As Integer = 0
        Dim pStart As Date = Date.Now

        ' ifStop is the Esc request polled at every wait. ifPtsc stays True unless saving fails,
        ' and it selects the final status text.
        ifStop = False
        ifPtsc = True

        Dim SearchPlace As FeatureCollectionGE
        Dim oneprj As FeatureGE
        Dim Ifvisible As Boolean = False
        Dim SearchPrj As FeatureGE
        Dim thecode As String = "Test2" & vbNullChar

        ' The terrain layer is hidden for the whole run. Ifvisible remembers whether it was on, so
        ' only a layer that was visible is switched back on at the end or on a stop.
        SearchPlace = khapp.GetLayersDatabases()(1).GetChildren
        For Each oneprj In SearchPlace
            If oneprj.Name = "Terrain" Or oneprj.Name = "地形" Then
                Ifvisible = (oneprj.Visibility <> 0)
                oneprj.Visibility = 0
                ' Exit For leaves oneprj on the terrain layer, and the stop paths later reuse it
                ' to switch the layer back on.
                Exit For
            End If
        Next

        ' The two named temporary places are hidden during capture. They are made visible again at
        ' the end and on every stop.
        SearchPlace = khapp.GetTemporaryPlaces.GetChildren
        For Each SearchPrj In SearchPlace
            If SearchPrj.Name = "两点定位坐标定义" Or SearchPrj.Name = "GEtSearchPlace" Then
                SearchPrj.Visibility = 0
            End If
        Next

        System.Threading.Thread.Sleep(iSleep)

        ToolStripProgressBar1.Minimum = 0
        ToolStripProgressBar1.Maximum = M * N + 1
        ToolStripProgressBar1.Visible = True
        ToolStripStatusLabel1.Text = "正在邻接截图中，请不要拖动GE或者切换界面，按 Esc 键暂停"

        Dim m1 As Integer = 0
        Dim n1 As Integer = 0
        Dim checklon1 As Decimal = 0 '屏幕右侧的经度
        Dim checklat1 As Decimal = 0 '屏幕下侧的纬度
        Dim movelon As Decimal = 0 '屏幕左侧的经度
        Dim movelat As Decimal = 0 '屏幕上侧的纬度
        Dim firstlon As Decimal = 0 '第一个点的经度
        Dim firstlat As Decimal = 0 '第一个点的纬度
        Dim startlon As Decimal = 0 '每次开始的经度的起点
        Dim startlat As Decimal = 0 '每次开始的纬度的起点


        '先设定一下范围
        khv.FocusPointLongitude = NearKH.FocusPointLongitude
        khv.FocusPointLatitude = NearKH.FocusPointLatitude
        khv.FocusPointAltitude = 0
        khv.FocusPointAltitudeMode = AltitudeModeGE.RelativeToGroundAltitudeGE
        khv.Range = NearKH.Range
        ' A tilt and azimuth of 0 give a straight-down, north-up view, so a longitude change pans
        ' horizontally and a latitude change pans vertically. The tile placement below depends on
        ' this.
        khv.Tilt = 0 '倾斜角度
        khv.Azimuth = 0 '方位角度

        khapp.SetCamera(khv, 5)
        ' Capture must wait until the view has finished streaming. DoEvents keeps the form
        ' responsive so Esc can set ifStop.
        While khapp.StreamingProgressPercentage < 100
            Application.DoEvents()
            ' Esc prompt: Ok restores the UI, the terrain and the temporary places, frees the
            ' bitmap and leaves. Cancel clears ifStop and keeps waiting. The same prompt is
            ' repeated at each wait below.
            If ifStop Then
                If MsgBox("正在截屏中，是否停止截屏？", MsgBoxStyle.OkCancel, "提示") = MsgBoxResult.Ok Then
                    ToolStripProgressBar1.Visible = False
                    ToolStripStatusLabel1.Text = "已停止截屏。如果需要重新截屏，请点击 开始截屏 进行自动截屏和拼图操作"
                    ToolStripStatusLabel2.Text = "    "
                    SplitContainer3.Enabled = True
                    PtscBmp.Dispose()
                    If Ifvisible Then oneprj.Visibility = -1
                    SearchPlace = khapp.GetTemporaryPlaces.GetChildren
                    For Each SearchPrj In SearchPlace
                        If SearchPrj.Name = "两点定位坐标定义" Or SearchPrj.Name = "GEtSearchPlace" Then
                            SearchPrj.Visibility = -1
                        End If
                    Next
                    Exit Sub
                Else
                    ifStop = False
                End If
            End If
        End While
        System.Threading.Thread.Sleep(iSleep)

        '获取屏幕左右两侧的经度和上下两侧的纬度
        movelon = Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0.0).Longitude, "###0.0000000000000")
        checklon1 = Format(khapp.GetPointOnTerrainFromScreenCoords(0.5, 0.0).Longitude, "###0.0000000000000")
        movelat = Format(khapp.GetPointOnTerrainFromScreenCoords(0.0, 0.5).Latitude, "###0.0000000000000")
        checklat1 = Format(khapp.GetPointOnTerrainFromScreenCoords(0.0, -0.5).Latitude, "###0.0000000000000")

        '获取这次的第一个点坐标，用于计算下次相对的第一个点的坐标
        firstlon = Format(khapp.GetPointOnTerrainFromScreenCoords(0.0, 0.0).Longitude, "###0.0000000000000")
        firstlat = Format(khapp.GetPointOnTerrainFromScreenCoords(0.0, 0.0).Latitude, "###0.0000000000000")
        ' The starting centre is kept so each new row can return to the first column and the
        ' camera can be restored at the end.
        startlon = firstlon
        startlat = firstlat

        ' -999 means the extra calibration tiles were never reached, and the .map writer tests mp2
        ' for it.
        Dim mp2 As Integer = -999 '第二张图片X的起始点
        Dim np2 As Integer = -999 '第三张图片X的起始点

        ' cpoint picks the tiles at one third and two thirds of the run as extra calibration
        ' points. For example, M=3 and N=2 give 6 tiles and cpoint 2, so tiles 2 and 4 are used.
        ' With fewer than 3 tiles cpoint is 0 and only the corners are used.
        Dim cpoint As Integer = Int(M * N / 3)

        ' Slots 2 to 16 become the comma-separated description, in the field order tmpstr lists
        ' after its leading One. Slots 0 and 1 are never filled.
        Dim mysetting(16) As String
        mysetting.SetValue(Format(NearKH.Range, "###########0"), 4)
        mysetting.SetValue(Format(rWidth), 5)
        mysetting.SetValue(Format(rHeight), 6)
        mysetting.SetValue(Format(Panel1.Width * M / 2, ""), 7)
        mysetting.SetValue(Format(Panel1.Height * N / 2, ""), 8)
        mysetting.SetValue(Format(M, ""), 9)
        mysetting.SetValue(Format(N, ""), 10)

        ' The east and south sample values are stored from the first view, which is the
        ' bottom-right tile, before the loop overwrites checklon1 and checklat1.
        mysetting.SetValue(Format(checklon1, ""), 13)
        mysetting.SetValue(Format(checklat1, ""), 14)
        mysetting.SetValue(Format(startlon, ""), 15)
        mysetting.SetValue(Format(startlat, ""), 16)

        Dim tmpstr As String = "One,第一张小图片中心经度,纬度,截屏高度(米),地球分辨率X,Y,图片分辨率X,Y,横向M,纵向N,最左边经度,最上边纬度,最右边经度,最下边纬度,最后一张小图片中心经度,纬度"
        '先循环将图片全部放上去。从上而下。
        Dim xx As Object = 0
        ' Both loops count down, so the first capture is drawn at the bottom-right of the bitmap
        ' and the run ends on the top-left tile.
        For n1 = N - 1 To 0 Step -1
            For m1 = M - 1 To 0 Step -1

                ' xx counts captured tiles from 1 and drives the progress bar, which has a maximum
                ' of M*N+1.
                xx = xx + 1
                ToolStripProgressBar1.Value = xx
                Application.DoEvents()
                If ifStop Then
                    If MsgBox("正在截屏中，是否停止截屏？", MsgBoxStyle.OkCancel, "提示") = MsgBoxResult.Ok Then
                        ToolStripProgressBar1.Visible = False
                        ToolStripStatusLabel1.Text = "已停止截屏。如果需要重新截屏，请点击 开始截屏 进行自动截屏和拼图操作"
                        ToolStripStatusLabel2.Text = "    "
                        SplitContainer3.Enabled = True
                        PtscBmp.Dispose()
                        If Ifvisible Then oneprj.Visibility = -1
                        SearchPlace = khapp.GetTemporaryPlaces.GetChildren
                        For Each SearchPrj In SearchPlace
                            If SearchPrj.Name = "两点定位坐标定义" Or SearchPrj.Name = "GEtSearchPlace" Then
                                SearchPrj.Visibility = -1
                            End If
                        Next
                        Exit Sub
                    Else
                        ifStop = False
                    End If
                End If

                ' Bmp is read right after these two calls as the current tile image.
                CaptureScreen()
                Cut_Photo()
                Dim tGraphics As Graphics = Graphics.FromImage(PtscBmp)
                Dim srcRect As New System.Drawing.Rectangle(0, 0, Bmp.Width, Bmp.Height)
                ' The tile lands at (Bmp.Width*m1, Bmp.Height*n1).
                Dim destRect As Rectangle = New Rectangle(Bmp.Width * m1, Bmp.Height * n1, Bmp.Width, Bmp.Height)
                tGraphics.DrawImage(Bmp, destRect, srcRect, GraphicsUnit.Pixel)
                tGraphics.Dispose()

                ' At the two chosen tiles, the west and north sample values of the current view
                ' are stored with that tile's top-left pixel offset. This pairs ground coordinates
                ' with mosaic pixels for .map points 2 and 3.
                If cpoint > 0 Then
                    If cpoint = xx Then
                        x1 = Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0.0).Longitude, "###0.0000000000000")
                        y1 = Format(khapp.GetPointOnTerrainFromScreenCoords(0.0, 0.5).Latitude, "###0.0000000000000")
                        mp2 = Bmp.Width * m1
                        xy1 = Bmp.Height * n1
                    ElseIf cpoint * 2 = xx Then
                        x2 = Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0.0).Longitude, "###0.0000000000000")
                        y2 = Format(khapp.GetPointOnTerrainFromScreenCoords(0.0, 0.5).Latitude, "###0.0000000000000")
                        np2 = Bmp.Width * m1
                        xy2 = Bmp.Height * n1
                    End If
                End If

                '显示大概的截屏完成时间，用时秒为单位
                Dim pNow As Date = Date.Now
                ' Elapsed*M*N/xx projects the total time and the second DateDiff subtracts the
                ' elapsed time, plus one second. For example, 10 s after 2 of 8 tiles gives 40 -
                ' 10 + 1 = 31 s.
                pRemain = ((DateDiff(DateInterval.Second, pStart, pNow) * M * N / xx) + DateDiff(DateInterval.Second, pNow, pStart)) + 1
                ToolStripStatusLabel2.Text = "(预计剩余时间 " & ConvertTime(pRemain) & ")"

                ' At column 0 the row is finished, so no west pan is done here; the row change
                ' happens after the inner loop.
                If m1 = 0 Then
                    Exit For
                Else
                    '移动一下经度，继续截屏。
                    movelon = Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0.0).Longitude, "###0.0000000000000")
                    checklon1 = Format(khapp.GetPointOnTerrainFromScreenCoords(0.5, 0.0).Longitude, "###0.0000000000000")
                    firstlon = Format(khapp.GetPointOnTerrainFromScreenCoords(0.0, 0.0).Longitude, "###0.0000000000000")

                    ' The new centre is the current one moved west by checklon1 - movelon, at the
                    ' row's fixed latitude. For example, a centre of 116.5 with samples 116.4 and
                    ' 116.6 gives 116.5 - 116.6 + 116.4 = 116.3.
                    khv.FocusPointLongitude = firstlon - checklon1 + movelon
                    khv.FocusPointLatitude = firstlat

                    khapp.SetCamera(khv, 5)
                    While khapp.StreamingProgressPercentage < 100
                        Application.DoEvents()
                        If ifStop Then
                            If MsgBox("正在截屏中，是否停止截屏？", MsgBoxStyle.OkCancel, "提示") = MsgBoxResult.Ok Then
                                ToolStripProgressBar1.Visible = False
                                ToolStripStatusLabel1.Text = "已停止截屏。如果需要重新截屏，请点击 开始截屏 进行自动截屏和拼图操作"
                                ToolStripStatusLabel2.Text = "    "
                                SplitContainer3.Enabled = True
                                PtscBmp.Dispose()
                                If Ifvisible Then oneprj.Visibility = -1
                                SearchPlace = khapp.GetTemporaryPlaces.GetChildren
                                For Each SearchPrj In SearchPlace
                                    If SearchPrj.Name = "两点定位坐标定义" Or SearchPrj.Name = "GEtSearchPlace" Then
                                        SearchPrj.Visibility = -1
                                    End If
                                Next
                                Exit Sub
                            Else
                                ifStop = False
                            End If
                        End If
                    End While
                End If
                System.Threading.Thread.Sleep(iSleep)
            Next
            ' After the top row the loop ends without moving, so the camera stays on the top-left
            ' tile that the code after the loop reads.
            If n1 = 0 Then
                Exit For
            Else '移动一下纬度，继续截屏。
                ' Each new row starts again at the first column's longitude and moves north by
                ' movelat - checklat1. For example, firstlat 39.9 with samples 39.95 and 39.85
                ' becomes 39.9 + 0.1 = 40.0.
                khv.FocusPointLongitude = startlon
                firstlat = firstlat + movelat - checklat1
                khv.FocusPointLatitude = firstlat

                khapp.SetCamera(khv, 5)
                While khapp.StreamingProgressPercentage < 100
                    Application.DoEvents()
                    If ifStop Then
                        If MsgBox("正在截屏中，是否停止截屏？", MsgBoxStyle.OkCancel, "提示") = MsgBoxResult.Ok Then
                            ToolStripProgressBar1.Visible = False
                            ToolStripStatusLabel1.Text = "已停止截屏。如果需要重新截屏，请点击 开始截屏 进行自动截屏和拼图操作"
                            ToolStripStatusLabel2.Text = "    "
                            SplitContainer3.Enabled = True
                            PtscBmp.Dispose()
                            If Ifvisible Then oneprj.Visibility = -1
                            SearchPlace = khapp.GetTemporaryPlaces.GetChildren
                            For Each SearchPrj In SearchPlace
                                If SearchPrj.Name = "两点定位坐标定义" Or SearchPrj.Name = "GEtSearchPlace" Then
                                    SearchPrj.Visibility = -1
                                End If
                            Next
                            Exit Sub
                        Else
                            ifStop = False
                        End If
                    End If
                End While
            End If
            System.Threading.Thread.Sleep(iSleep)
            ' The vertical span is re-read from the new row's view for the next northward step.
            movelat = Format(khapp.GetPointOnTerrainFromScreenCoords(0.0, 0.5).Latitude, "###0.0000000000000")
            checklat1 = Format(khapp.GetPointOnTerrainFromScreenCoords(0.0, -0.5).Latitude, "###0.0000000000000")
        Next
        ' From the final top-left view, its centre goes to slots 2 and 3 and its west and north
        ' sample values go to slots 11 and 12.
        firstlon = Format(khapp.GetPointOnTerrainFromScreenCoords(0.0, 0.0).Longitude, "###0.0000000000000")
        firstlat = Format(khapp.GetPointOnTerrainFromScreenCoords(0.0, 0.0).Latitude, "###0.0000000000000")
        movelon = Format(khapp.GetPointOnTerrainFromScreenCoords(-0.5, 0.0).Longitude, "###0.0000000000000")
        movelat = Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0.5).Latitude, "###0.0000000000000")
        mysetting.SetValue(Format(firstlon, ""), 2)
        mysetting.SetValue(Format(firstlat, ""), 3)
        mysetting.SetValue(Format(movelon, ""), 11)
        mysetting.SetValue(Format(movelat, ""), 12)

        ' The line is One followed by slots 2 to 16. Because One is the first field, comma field k
        ' of the string holds mysetting(k).
        thecode = "One"
        '将像素信息写到文件的ImageDescription fdID = 270
        For xx = 2 To 16
            thecode = thecode & "," & mysetting.GetValue(xx)
        Next

        ' pdata keeps only this line, because the BMP branch appends the header to thecode before
        ' the .map code reads fields from pdata.
        Dim pdata As String = thecode
        ' The value is ASCII bytes plus a terminating null, matching type 2 (ASCII) on tag 270.
        ' Len counts the null too.
        Dim bt() As Byte = System.Text.Encoding.ASCII.GetBytes(thecode & vbNullChar)

        '得到 属性集  
        Dim sPropItem As System.Drawing.Imaging.PropertyItem = NewPropertyItem()
        '设置 ImageDescription 属性  
        sPropItem.Id = 270 ' ExifTagDescription
        '设置 类型  
        sPropItem.Type = 2
        sPropItem.Len = bt.Length
        '设置值  
        sPropItem.Value = bt

        Try
            ' A BMP is saved without the property, so the same line and the tmpstr header go to a
            ' .log file next to it. Any other extension is saved as JPEG at quality SetQuality,
            ' with the description property attached.
            If LCase(Strings.Right(PtscFile, 4)) = ".bmp" Then
                PtscBmp.Save(PtscFile, System.Drawing.Imaging.ImageFormat.Bmp)
                Dim sw As System.IO.StreamWriter
                sw = New System.IO.StreamWriter(PtscFile & ".log")
                thecode = thecode & vbCrLf & tmpstr & vbCrLf
                sw.Write(thecode)
                sw.Close()
            Else
                Dim encoderType As System.Drawing.Imaging.ImageCodecInfo = GetEncoderInfo("image/jpeg")
                Dim myEncoder As System.Drawing.Imaging.Encoder = System.Drawing.Imaging.Encoder.Quality
                Dim myEncoderParameters As New System.Drawing.Imaging.EncoderParameters(1)
                Dim myEncoderParameter As New System.Drawing.Imaging.EncoderParameter(myEncoder, CInt(SetQuality))
                myEncoderParameters.Param(0) = myEncoderParameter

                SaveJpeg(PtscBmp, PtscFile, encoderType, myEncoderParameters, sPropItem)
            End If
        Catch ex As SystemException
            ' A save failure clears ifPtsc, which switches the closing status to the failure text.
            ' The Finally frees the composite in both cases.
            ifPtsc = False
            MsgBox("无法存盘拼图图片文件，请检查该文件是否被其他程序打开", MsgBoxStyle.OkOnly, "提示")
        Finally
            PtscBmp.Dispose()
        End Try

        ' The last tile and memoryImage are released once the mosaic has been drawn and saved.
        memoryImage.Dispose()
        Bmp.Dispose()

        If SetChk1 Then
            '写OZI文件
            Dim mapfile As String = ""
            Dim pdata2 As String
            Dim ziName As String = PtscFile
            ' The .map name is the saved file name after the last backslash, with its final
            ' extension replaced; no folder is kept, so it is written relative to the current
            ' directory. For example, D:\maps\area.jpg gives area.map.
            Dim fnames As String = Strings.Right(ziName, Len(ziName) - InStrRev(ziName, "\", -1, vbBinaryCompare))
            If InStrRev(fnames, ".", -1, vbBinaryCompare) = 0 Then
                mapfile = fnames
            Else
                mapfile = Strings.Left(fnames, InStrRev(fnames, ".", -1, vbBinaryCompare) - 1)
            End If
            mapfile = mapfile & ".map"

            Dim oziFile As String = "OziExplorer Map Data File Version 2.2" & vbCrLf
            oziFile = oziFile & fnames & vbCrLf
            oziFile = oziFile & ziName & vbCrLf
            oziFile = oziFile & "1 ,Map Code," & vbCrLf & "WGS 84,WGS 84,   0.0000,   0.0000,WGS 84" & vbCrLf
            oziFile = oziFile & "Reserved 1" & vbCrLf & "Reserved 2" & vbCrLf
            oziFile = oziFile & "Magnetic Variation,,,E" & vbCrLf
            oziFile = oziFile & "Map Projection,Latitude/Longitude,PolyCal,No,AutoCalOnly,No,BSBUseWPX,No" & vbCrLf

            pdata2 = datainstring(pdata, ",", 3)
            ' Point01 pairs pixel (rWidth/4, rHeight/4) with the top-left tile's centre from
            ' fields 3 and 2, each passed through MapChange with la or lon.
            oziFile = oziFile & "Point01,xy," & datainstring(pdata, ",", 5) / 4 & "," & datainstring(pdata, ",", 6) / 4 & ",in, deg, " & MapChange(pdata2, "la") & ", "
            pdata2 = datainstring(pdata, ",", 2)
            oziFile = oziFile & MapChange(pdata2, "lon") & ", grid,   ,           ,           , " & vbCrLf
            ' If the one-third and two-thirds tiles were reached, points 2 and 3 use their
            ' top-left pixels and west/north values. Otherwise point 2 is pixel (0,0) with fields
            ' 12 and 11, and point 3 is the full image size with the first view's south and east
            ' values from fields 14 and 13.
            If mp2 <> -999 Then
                pdata2 = CStr(y1)
                oziFile = oziFile & "Point02,xy," & mp2 & "," & xy1 & ",in, deg, " & MapChange(pdata2, "la") & ", "
                pdata2 = CStr(x1)
                oziFile = oziFile & MapChange(pdata2, "lon") & ", grid,   ,           ,           , " & vbCrLf
                pdata2 = CStr(y2)
                oziFile = oziFile & "Point03,xy," & np2 & "," & xy2 & ",in, deg, " & MapChange(pdata2, "la") & ", "
                pdata2 = CStr(x2)
                oziFile = oziFile & MapChange(pdata2, "lon") & ", grid,   ,           ,           , " & vbCrLf
            Else
                pdata2 = datainstring(pdata, ",", 12)
                oziFile = oziFile & "Point02,xy,    0,    0,in, deg, " & MapChange(pdata2, "la") & ", "
                pdata2 = datainstring(pdata, ",", 11)
                oziFile = oziFile & MapChange(pdata2, "lon") & ", grid,   ,           ,           , " & vbCrLf
                pdata2 = datainstring(pdata, ",", 14)
                oziFile = oziFile & "Point03,xy," & datainstring(pdata, ",", 7) & "," & datainstring(pdata, ",", 8) & ",in, deg, " & MapChange(pdata2, "la") & ", "
                pdata2 = datainstring(pdata, ",", 13)
                oziFile = oziFile & MapChange(pdata2, "lon") & ", grid,   ,           ,           , " & vbCrLf
            End If
            ' Points 4 to 30 are written as empty rows, so the file always lists 30 points.
            For xx = 4 To 30
                oziFile = oziFile & "Point" & Format(xx, "00") & ",xy,     ,     ,in, deg,    ,        ,,    ,        ,, grid,   ,           ,           , " & vbCrLf
            Next
            oziFile = oziFile & "Projection Setup,,,,,,,,,," & vbCrLf
            oziFile = oziFile & "Map Feature = MF ; Map Comment = MC     These follow if they exist" & vbCrLf
            oziFile = oziFile & "Track File = TF      These follow if they exist" & vbCrLf
            oziFile = oziFile & "Moving Map Parameters = MM?    These follow if they exist" & vbCrLf
            oziFile = oziFile & "MM0,Yes" & vbCrLf
            oziFile = oziFile & "MMPNUM,4" & vbCrLf
            ' The moving-map corners run clockwise from pixel (0,0). They pair with fields 11 to
            ' 14 as west/north, east/north, east/south and west/south.
            oziFile = oziFile & "MMPXY,1,0,0" & vbCrLf
            oziFile = oziFile & "MMPXY,2," & datainstring(pdata, ",", 7) & ",0" & vbCrLf
            oziFile = oziFile & "MMPXY,3," & datainstring(pdata, ",", 7) & "," & datainstring(pdata, ",", 8) & vbCrLf
            oziFile = oziFile & "MMPXY,4,0," & datainstring(pdata, ",", 8) & vbCrLf

            oziFile = oziFile & "MMPLL,1, " & datainstring(pdata, ",", 11) & ", " & datainstring(pdata, ",", 12) & vbCrLf
            oziFile = oziFile & "MMPLL,2, " & datainstring(pdata, ",", 13) & ", " & datainstring(pdata, ",", 12) & vbCrLf
            oziFile = oziFile & "MMPLL,3, " & datainstring(pdata, ",", 13) & ", " & datainstring(pdata, ",", 14) & vbCrLf
            oziFile = oziFile & "MMPLL,4, " & datainstring(pdata, ",", 11) & ", " & datainstring(pdata, ",", 14) & vbCrLf

            ' The scale is the Point2Distance result between the east/south and west/south field
            ' values, divided by the image width in pixels.
            Dim metresPerPixel As Decimal = Point2Distance(datainstring(pdata, ",", 13), datainstring(pdata, ",", 14), datainstring(pdata, ",", 11), datainstring(pdata, ",", 14)) / datainstring(pdata, ",", 7)

            oziFile = oziFile & "MM1B," & Format(metresPerPixel, "#######0.0000000000000") & vbCrLf
            oziFile = oziFile & "LL Grid Setup" & vbCrLf
            oziFile = oziFile & "LLGRID,No,No Grid,Yes,255,16711680,0,No Labels,0,16777215,7,1,Yes,x" & vbCrLf
            oziFile = oziFile & "Other Grid Setup" & vbCrLf
            oziFile = oziFile & "GRGRID,No,No Grid,Yes,255,16711680,No Labels,0,16777215,8,1,Yes,No,No,x" & vbCrLf
            oziFile = oziFile & "MOP,Map Open Position,0,0" & vbCrLf
            oziFile = oziFile & "IWH,Map Image Width/Height," & datainstring(pdata, ",", 7) & "," & datainstring(pdata, ",", 8) & vbCrLf

            Dim sw As System.IO.StreamWriter
            Try
                ' Code page 54936 (GB18030) is used for the text. A write failure only shows a
                ' message, and the cleanup after it still runs.
                sw = New System.IO.StreamWriter(mapfile, False, System.Text.Encoding.GetEncoding(54936))

                sw.Write(oziFile.ToString)
                sw.Close()
            Catch ex As SystemException
                MsgBox("无法存盘 .map 文件：" & mapfile, MsgBoxStyle.OkOnly, "提示")
            End Try
        End If

        ' The camera returns to the first view's centre, which is the bottom-right tile.
        khv.FocusPointLongitude = startlon
        khv.FocusPointLatitude = startlat
        khapp.SetCamera(khv, 5)

        ' Terrain is searched again by name and switched on only if it was visible before the run.
        If Ifvisible Then
            SearchPlace = khapp.GetLayersDatabases()(1).GetChildren
            For Each oneprj In SearchPlace
                If oneprj.Name = "Terrain" Or oneprj.Name = "地形" Then
                    oneprj.Visibility = -1
                    Exit For
                End If
            Next
        End If

        ToolStripProgressBar1.Visible = False
        SearchPlace = khapp.GetTemporaryPlaces.GetChildren
        For Each SearchPrj In SearchPlace
            If SearchPrj.Name = "两点定位坐标定义" Or SearchPrj.Name = "GEtSearchPlace" Then
                SearchPrj.Visibility = -1
            End If
        Next

        Dim pEnd As Date = Date.Now

        ' xx is reused to hold the total elapsed seconds for the completion message.
        xx = DateDiff(DateInterval.Second, pStart, pEnd)
        Dim ptimestr As String
        ptimestr = ConvertTime(xx)

        ToolStripStatusLabel2.Text = "    "
        ' Button15 is enabled only after a successful save, and ifPtsc is reset for the next run.
        If ifPtsc Then
            MsgBox("邻接截图已完成，合计用时：" & ptimestr, MsgBoxStyle.OkOnly, "提示")
            ToolStripStatusLabel1.Text = PtscFile & " 邻接截图已完成，请点击 拼图信息 查看拼图文件和相关坐标信息"
            Button15.Enabled = True
        Else
            ToolStripStatusLabel1.Text = "无法存盘拼图文件，请重新生成文件"
        End If
        ifPtsc = False
        SplitContainer3.Enabled = True
    End Sub

End Class
