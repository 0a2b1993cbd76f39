' Helpers of the main form that drive the Earth client through khapp and khv. They draw a bounding
' rectangle as a temporary KML placemark, capture a screen area into memoryImage and crop its
' centre into Bmp, save settings, and prepare a capture next to a previously saved image.
' Form-level fields such as lon1/lon2/la1/la2, the ad* ratios and adjusted bounds, memoryImage,
' Bmp and startpath are shared state that these methods read and write. CaptureScreen fills
' memoryImage, which Cut_Photo then crops. StartGE sets hRender, which Button4_Click uses.
' Button4_Click parses the saved record with datainstring and passes the original and target
' rectangles to DrawRect.
Imports EARTHLib

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "综合处理"
    ''' <summary>
    ''' Builds a closed LineString around lon1..lon2 by la1..la2 and writes it to GETemp.kml under
    ''' startpath, replacing any earlier file. It then has khapp open that file so the outline
    ''' appears in the view. Each point is written as longitude,latitude,altitude.
    ''' </summary>
    Private Sub CalMandN() '计算取图先计算M、N黑边范围
        Dim pXL, pYL, pXH, pYH As Decimal
        pXL = lon1 '最小经度
        pXH = lon2  '最大经度
        pYL = la1  '最小纬度
        pYH = la2  '最大纬度
        Dim strLinePos, strLine As String
        ' The fifth point repeats the first so the outline closes. Corners run low-lon/la1,
        ' high-lon/la1, high-lon/la2, low-lon/la2.
        strLinePos = pXL & "," & pYL & ",0 " & _
                     pXH & "," & pYL & ",0 " & _
                     pXH & "," & pYH & ",0 " & _
                     pXL & "," & pYH & ",0 " & _
                     pXL & "," & pYL & ",0 "
        strLine = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCr & _
                      "<Placemark>" & vbCr & _
                      Space(3) & "<name>两点定位坐标定义</name>" & vbCr & _
                      Space(3) & "<LineString>" & vbCr & _
                      Space(6) & "<coordinates>" & vbCr & _
                      Space(9) & strLinePos & vbCr & _
                      Space(6) & "</coordinates>" & vbCr & _
                      Space(3) & "</LineString>" & vbCr & _
                      "</Placemark>" & vbCr
        ' The writer is closed before OpenKmlFile, so the whole text is on disk when the client
        ' reads it.
        Dim myFile As New System.IO.StreamWriter(startpath & "\GETemp.kml")
        myFile.Write(strLine)
        myFile.Close()
        khapp.OpenKmlFile(startpath & "\GETemp.kml", 1)
    End Sub
    ''' <summary>
    ''' Copies a Panel1-sized block of the screen into memoryImage, with its top-left corner at
    ''' pPoint in screen coordinates. The previous bitmap is disposed first. Cut_Photo later crops
    ''' this image.
    ''' </summary>
    Private Sub CaptureScreen()
        Dim myGraphics As Graphics = Me.CreateGraphics() '创建新画布
        Dim s As Size = Panel1.Size '获取另一页面的尺寸
        If memoryImage IsNot Nothing Then memoryImage.Dispose()
        memoryImage = New Bitmap(s.Width, s.Height, myGraphics) '创建新位图
        Dim memoryGraphics As Graphics = Graphics.FromImage(memoryImage) '根据原画布创建复制新画布
        ' CopyFromScreen takes whatever is visible on screen, so any window covering that area
        ' ends up in the capture.
        memoryGraphics.CopyFromScreen(pPoint.X, pPoint.Y, 0, 0, s) '复制原界面的内容至新画布
        memoryGraphics.Dispose()
        myGraphics.Dispose()
    End Sub
    ''' <summary>
    ''' Splits a count of seconds into hours, minutes and seconds and leaves out leading zero units.
    ''' For 3725, h=1, m=Int(125/60)=2, s=5, giving "1小时 2分 5秒". For 65 the result is "1分 5秒". Once
    ''' hours are non-zero, minutes are shown even when they are zero.
    ''' </summary>
    Private Function ConvertTime(ByVal TimeI As Integer) As String
        ' Int floors the Double quotient, so 3599 gives h=0.
        Dim h As Integer = Int(TimeI / 3600)
        Dim m As Integer = Int((TimeI - h * 3600) / 60)
        Dim s As Integer = TimeI - h * 3600 - m * 60
        If h = 0 And m = 0 Then
            Return s & "秒"
        ElseIf h = 0 And m > 0 Then
            Return m & "分 " & s & "秒"
        Else
            Return h & "小时 " & m & "分 " & s & "秒"
        End If
    End Function
    ''' <summary>
    ''' Crops a half-width, half-height block from the middle of memoryImage into Bmp. SetChk3
    ''' chooses 32-bit pixels instead of 24-bit. Any error, such as memoryImage being Nothing, is
    ''' shown in a message box.
    ''' </summary>
    Private Sub Cut_Photo()
        Try
            '提取图像中央部分的图片，提取中间的1/4，即1/16的图导出
            Dim w, h, hx, hy As Integer
            ' Assigning the Double quotients to Integer rounds them. For 1000×800: w=500, h=400,
            ' hx=249, hy=199. The source rectangle therefore sits one pixel up and left of the
            ' exact centre.
            w = memoryImage.Width / 2
            h = memoryImage.Height / 2
            hx = memoryImage.Width / 4 - 1
            hy = memoryImage.Height / 4 - 1
            If Bmp IsNot Nothing Then Bmp.Dispose()
            If SetChk3 Then
                Bmp = New Bitmap(w, h, Drawing.Imaging.PixelFormat.Format32bppRgb)
            Else
                Bmp = New Bitmap(w, h, Drawing.Imaging.PixelFormat.Format24bppRgb)
            End If

            Dim g As Graphics = Graphics.FromImage(Bmp)
            Dim rcSource As Rectangle = New Rectangle(hx, hy, w, h)
            Dim rcDest As Rectangle = New Rectangle(0, 0, w, h)
            g.DrawImage(memoryImage, rcDest, rcSource, GraphicsUnit.Pixel)
            g.Dispose()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the n-th field (counting from 1) of a, split on b and trimmed. An empty separator
    ''' falls back to a comma. For a="One, 2,3" and n=2, a becomes "One, 2,3,". The first pass gives
    ''' i1=1, i2=4; the second gives i1=5, i2=7. Mid returns " 2", which is trimmed to "2". Asking
    ''' for more fields than exist returns "".
    ''' </summary>
    Public Function datainstring(ByVal a As String, ByVal b As String, ByVal n As Integer) As String '截取特定字符分隔的第n个数据
        '函数原型  datainstring(string, string, integer) as string   
        '函数功能  截取特定字符分隔的第n个数据
        '参数说明  string-源字符串 string-特定字符 integer-第几个
        '返回值    成功时，返回字符串
        '          失败时，返回字符串""
        Dim i1, i2 As Integer
        If a = "" Or n <= 0 Then
            Return ""
        End If
        If b = "" Then b = ","
        ' The appended separator ends the last field, so InStr also finds an end for n=3 on "One,
        ' 2,3".
        a = a + b '在最后加上特定字符
        i2 = 0
        For i = 1 To n
            '以下语句确定i1值(即第一个","之后的那个值)
            If i = 1 Then
                i1 = 1
            Else
                ' Each later field starts just past the previous separator. Using Len(b) allows
                ' separators longer than one character.
                i1 = i2 + Len(b)
            End If
            i2 = InStr(i1, a, b) '以下语句取出i1到i2之间的数据,该数据不包括两端的","
            If i2 <= 0 Then
                datainstring = ""
                Exit Function
            End If
        Next
        datainstring = Trim(Mid(a, i1, i2 - i1))
    End Function
    ''' <summary>
    ''' Joins the settings with Chr(11) after a fixed three-character prefix and writes them to
    ''' Config.ini under startpath, replacing the file. Returns 1 on success and -1 if anything
    ''' throws, such as a locked file. Any reader must parse the fields in exactly this order.
    ''' </summary>
    Private Function saveconfig() As Integer
        Try
            Dim SetConfig As String
            Dim myFile As System.IO.StreamWriter
            SetConfig = ""
            SetConfig = Chr(3) & Chr(3) & Chr(11)
            SetConfig = SetConfig & range0 & Chr(11) & iSleep & Chr(11)
            SetConfig = SetConfig & SetChk1 & Chr(11) & SetChk2 & Chr(11)
            SetConfig = SetConfig & SetTxt1 & Chr(11) & SetTxt2 & Chr(11) & SetTxt3 & Chr(11) & SetTxt4 & Chr(11) & SetTxt5 & Chr(11) & SetTxt6 & Chr(11) & SetTxt7 & Chr(11) & SetQuality & Chr(11)
            '保存配置参数
            myFile = New IO.StreamWriter(startpath & "\Config.ini")
            myFile.Write(SetConfig)
            myFile.Close()
            Return 1
        Catch
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Spins until khapp reports it is initialized, then records the main window, render window and
    ''' render-parent handles. FirstRun becomes False only if the loop body ran, meaning the client
    ''' was not yet initialized on entry. In that case, or when SetChk2 is set, the camera moves to
    ''' the saved focus point, range, tilt and azimuth from SetTxt2..SetTxt7. The function always
    ''' returns 1.
    ''' </summary>
    Private Function StartGE() As Integer
        Dim FirstRun As Boolean = True
        ' The loop has no pause or timeout, so the caller waits for as long as the client takes to
        ' initialize.
        While khapp.IsInitialized = 0

            If FirstRun Then
                FirstRun = False
            End If

        End While
        Threading.Thread.Sleep(50)
        hMain = khapp.GetMainHwnd()
        hRender = khapp.GetRenderHwnd()
        hp = GetParent(hRender)
        If FirstRun = False Or SetChk2 Then
            Threading.Thread.Sleep(50)
            ' Longitude comes from SetTxt3 and latitude from SetTxt2. Altitude is measured
            ' relative to the ground.
            khv.FocusPointLongitude = SetTxt3
            khv.FocusPointLatitude = SetTxt2
            khv.FocusPointAltitude = SetTxt4
            khv.Range = SetTxt5
            khv.Tilt = SetTxt6
            khv.Azimuth = SetTxt7
            khv.FocusPointAltitudeMode = EARTHLib.AltitudeModeGE.RelativeToGroundAltitudeGE
            khapp.SetCamera(khv, khapp.AutoPilotSpeed)
        End If
        Return 1
    End Function
    ''' <summary>
    ''' Recomputes adLon1/adLon2/adLa1/adLa2 from the base lon1..lon2 and la1..la2 on every call, so
    ''' the ratios are absolute offsets, not cumulative moves. The result is then redrawn the same
    ''' way as in CalMandN. adLaRatio and adLonRatio shift the rectangle by that fraction of its
    ''' span, and adAreaRatio scales it about its centre. pXL, pYH and pYL are scratch values whose
    ''' meaning changes from block to block.
    ''' </summary>
    Private Sub ReDrawGE()
        '重新定义两点定位坐标
        '计算经度和纬度
        Dim pXL, pYH, pYL As Decimal
        pXL = 0
        pYH = 0
        pYL = 0
        ' Here la1 is the northern edge. For la1=30, la2=20 and adLaRatio=0.1: pYL=1, adLa1=31,
        ' adLa2=21.
        pYL = adLaRatio * (la1 - la2)
        If pYL = 0 Then
            adLa1 = la1
            adLa2 = la2
        ElseIf pYL > 0 Then
            pXL = la1 + pYL
            ' Past the limit, the ratio steps back by adRatio and the method exits without
            ' redrawing. The previous adjusted bounds and outline stay in place.
            If pXL >= 85 Then
                MsgBox("由于截图方式复杂，不支持在南北极附近截图，请不要继续上移", , "提示")
                adLaRatio = adLaRatio - adRatio
                Exit Sub
            End If
            adLa1 = pXL
            adLa2 = la2 + pYL
        Else
            pYH = la2 + pYL
            If pYH <= -85 Then
                MsgBox("由于截图方式复杂，不支持在南北极附近截图，请不要继续下移", , "提示")
                adLaRatio = adLaRatio + adRatio
                Exit Sub
            End If
            adLa1 = la1 + pYL
            adLa2 = pYH
        End If

        ' For lon1=100, lon2=110 and adLonRatio=-0.2: pYL=-2, adLon1=98, adLon2=108.
        pYL = adLonRatio * (lon2 - lon1)
        If pYL = 0 Then
            adLon1 = lon1
            adLon2 = lon2
        ElseIf pYL > 0 Then
            pYH = lon2 + pYL
            If pYH > 179 Then
                MsgBox("由于截图方式复杂，不支持在180经度附近截图，请不要继续右移", , "提示")
                adLonRatio = adLonRatio - adRatio
                Exit Sub
            End If
            adLon1 = lon1 + pYL
            adLon2 = pYH
        Else
            pXL = lon1 + pYL
            If pXL < -179 Then
                MsgBox("由于截图方式复杂，不支持在180经度附近截图，请不要继续左移", , "提示")
                adLonRatio = adLonRatio + adRatio
                Exit Sub
            End If
            adLon1 = pXL
            adLon2 = lon2 + pYL
        End If

        ' Enlarging a 98..108 span by 1.2 gives pXL=0.2*10/2=1, so the span becomes 97..109.
        ' Latitude grows the same way from the already shifted edges. Shrinking needs no limit
        ' check because the rectangle only contracts toward its centre.
        If adAreaRatio <> 1 Then
            If adAreaRatio > 1 Then
                pXL = ((adAreaRatio - 1) * (adLon2 - adLon1)) / 2
                If adLon1 - pXL < -179 Or adLon2 + pXL > 179 Then
                    MsgBox("由于截图方式复杂，不支持在南北极或者180经度附近截图，请不要继续放大", , "提示")
                    adAreaRatio = adAreaRatio - adRatio
                    Exit Sub
                End If
                adLon1 = adLon1 - pXL
                adLon2 = adLon2 + pXL
                pYH = ((adAreaRatio - 1) * (adLa1 - adLa2)) / 2
                If adLa1 + pYH > 85 Or adLa2 - pYH < -85 Then
                    MsgBox("由于截图方式复杂，不支持在南北极或者180经度附近截图，请不要继续放大", , "提示")
                    adAreaRatio = adAreaRatio - adRatio
                    Exit Sub
                End If
                adLa1 = adLa1 + pYH
                adLa2 = adLa2 - pYH
            Else
                pXL = ((1 - adAreaRatio) * (adLon2 - adLon1)) / 2
                adLon1 = adLon1 + pXL
                adLon2 = adLon2 - pXL
                pYH = ((1 - adAreaRatio) * (adLa1 - adLa2)) / 2
                adLa1 = adLa1 - pYH
                adLa2 = adLa2 + pYH
            End If
        End If
        ToolStripStatusLabel1.Text = "    "
        Dim pMLon1, pMLon2, pMLa1, pMLa2 As Decimal
        pMLon1 = adLon1
        pMLon2 = adLon2
        pMLa1 = adLa1
        pMLa2 = adLa2
        Dim strLinePos, strLine As String
        strLinePos = pMLon1 & "," & pMLa1 & ",0 " & _
                     pMLon2 & "," & pMLa1 & ",0 " & _
                     pMLon2 & "," & pMLa2 & ",0 " & _
                     pMLon1 & "," & pMLa2 & ",0 " & _
                     pMLon1 & "," & pMLa1 & ",0 "
        strLine = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCr & _
                      "<Placemark>" & vbCr & _
                      Space(3) & "<name>两点定位坐标定义</name>" & vbCr & _
                      Space(3) & "<LineString>" & vbCr & _
                      Space(6) & "<coordinates>" & vbCr & _
                      Space(9) & strLinePos & vbCr & _
                      Space(6) & "</coordinates>" & vbCr & _
                      Space(3) & "</LineString>" & vbCr & _
                      "</Placemark>" & vbCr
        Dim myFile As New System.IO.StreamWriter(startpath & "\GETemp.kml")
        myFile.Write(strLine)
        myFile.Close()
        khapp.OpenKmlFile(startpath & "\GETemp.kml", 1)
    End Sub
#End Region

#Region "用户代码"

    ''' <summary>
    ''' Checks that the file named in Form6 carries a saved capture record, then sets up a capture
    ''' next to it. For .jpg files the record is read as ASCII text from image property &amp;H10E.
    ''' For other files it is the first line of a companion file named with ".log" appended. The
    ''' record's first field must be "One" or "More". Fields 5 and 6 give the original capture size,
    ''' fields 9 and 10 go into NearM and NearN, and the radio buttons choose which side the new
    ''' rectangle lies on.
    ''' </summary>
    Public Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Trim(Form6.RichTextBox1.Text) = "" Or My.Computer.FileSystem.FileExists(Form6.RichTextBox1.Text) = False Then
            ToolStripStatusLabel1.Text = "文件不存在！"
            Exit Sub
        End If
        Dim objFile As String
        Dim Exists As Boolean = True
        objFile = Form6.RichTextBox1.Text
        ' This size check only changes the status text; loading continues.
        If My.Computer.FileSystem.GetFileInfo(objFile).Length > 8 * 1024 * 1024 Then   '如果文件大于8M，显示信息
            ToolStripStatusLabel1.Text = objFile & " (图片文件超过8M，请耐心等待)"
        End If
        Dim bmp1 As Bitmap
        Dim strLibO As String = ""
        If LCase(Microsoft.VisualBasic.Right(objFile, 4)) = ".jpg" Then
            Try
                bmp1 = Image.FromFile(objFile)
            Catch ex As System.SystemException
                ToolStripStatusLabel1.Text = "文件太大，打开出现错误，无法进行测试"
                Exit Sub
            End Try
            Dim itemB1 As System.Drawing.Imaging.PropertyItem = Nothing
            Try
                ' The Finally block disposes bmp1 on both paths, including the Exit Sub in the
                ' Catch.
                itemB1 = bmp1.GetPropertyItem(&H10E)
            Catch ex As Exception
                Exists = False
                ToolStripStatusLabel1.Text = "未找到可用信息，无法进行测试"
                Exit Sub
            Finally
                bmp1.Dispose()
            End Try
            If Exists = False Or IsNothing(itemB1) Then
                Exists = False
                ToolStripStatusLabel1.Text = "未找到可用信息，无法进行测试"
                Exit Sub
            End If
            ToolStripStatusLabel1.Text = "    "
            Dim bids1 As Byte() = itemB1.Value()
            Dim bidStr1 As String = System.Text.Encoding.ASCII.GetString(bids1)
            strLibO = bidStr1
            If datainstring(strLibO, ",", 1) = "One" Or datainstring(strLibO, ",", 1) = "More" Then  '如果是第一版
                Exists = True
            Else
                ToolStripStatusLabel1.Text = "未找到可用信息，无法进行测试"
                Exists = False
                Exit Sub
            End If
        Else
            If My.Computer.FileSystem.FileExists(objFile & ".log") = False Then
                ToolStripStatusLabel1.Text = "未找到图片文件 " & objFile & " 的 .log 文件"
                Exit Sub
            Else
                Try
                    ' The image is loaded only to confirm it opens and is disposed at once; the
                    ' record itself comes from the .log file.
                    bmp1 = Image.FromFile(objFile)
                Catch ex As System.SystemException
                    ToolStripStatusLabel1.Text = "文件太大，打开出现错误，无法进行测试"
                    Exit Sub
                End Try
                bmp1.Dispose()
                Dim strLibA As IO.StreamReader
                strLibA = New System.IO.StreamReader(objFile & ".log")
                strLibO = strLibA.ReadLine()
                strLibA.Close()
                If datainstring(strLibO, ",", 1) = "One" Or datainstring(strLibO, ",", 1) = "More" Then  '如果是第一版
                    Exists = True
                Else
                    ToolStripStatusLabel1.Text = "未找到可用信息，无法进行测试"
                    Exists = False
                    Exit Sub
                End If
            End If
        End If

        If Exists Then  '如果是第一版
            ' CType throws if a field is empty or not numeric, and nothing here catches that.
            NearX1 = CType(datainstring(strLibO, ",", 5), Integer)
            NearY1 = CType(datainstring(strLibO, ",", 6), Integer)
            ' An original capture wider than NearX or taller than NearY stops the operation.
            If NearX1 > NearX Or NearY1 > NearY Then
                MsgBox("原图的截屏尺寸比适合截屏的尺寸要大，无法准确地实现邻接截图，请重新截图", , "提示")
                Exit Sub
            End If
            If NearX1 <> rWidth Or NearY1 <> rHeight Then
                '由于原图的截屏尺寸与当前屏幕尺寸不一致，拟提供自动修改当前屏幕，改成与原图一致尺寸的功能
                If MsgBox("原图的截屏尺寸与当前屏幕的尺寸不一致，需调整至原图尺寸，继续？", vbOKCancel, "提示") = vbCancel Then
                    ToolStripStatusLabel1.Text = "原图的截屏尺寸与当前屏幕的尺寸不一致，已放弃调整"
                    Exit Sub
                End If
                ' Shifts the splitters by the size difference. For example, rWidth=1200 and
                ' NearX1=1000 move SplitContainer2's splitter 200 pixels right. The render window
                ' is then hidden and shown again with ShowWindow commands 0 and 3, and GetHWght
                ' runs.
                SplitContainer2.SplitterDistance += (rWidth - NearX1)
                SplitContainer5.SplitterDistance = SplitContainer5.SplitterDistance - (rHeight - NearY1)
                Threading.Thread.Sleep(50)
                ShowWindow(hRender, 0)
                Threading.Thread.Sleep(50)
                ShowWindow(hRender, 3)
                GetHWght()
            End If

            ' Field 4 is the camera range. Fields 11 to 14 are the left longitude, top
            ' latitude, right longitude and bottom latitude.
            NearM = CType(datainstring(strLibO, ",", 9), Integer)
            NearN = CType(datainstring(strLibO, ",", 10), Integer)
            NearKH.Range = CType(datainstring(strLibO, ",", 4), Double)
            Dim pLeft, pTop, pRight, pBottom As Decimal '原图坐标
            pLeft = CType(datainstring(strLibO, ",", 11), Decimal)
            pTop = CType(datainstring(strLibO, ",", 12), Decimal)
            pRight = CType(datainstring(strLibO, ",", 13), Decimal)
            pBottom = CType(datainstring(strLibO, ",", 14), Decimal)
            Dim pXj1, pXj2, pYw1, pYw2 As Decimal
            pXj1 = 0 : pYw1 = 0 : pXj2 = 0 : pYw2 = 0   '设定初始值为0
            ' Each neighbour branch mirrors the original across the shared edge. For the right
            ' side with pLeft=100 and pRight=110, the target spans 110..120. The focus longitude
            ' reflects field 15 across pRight, so field 15 = 106 gives 114. Fields 2/3 and 15/16
            ' are reflected the same way about the bottom, left and top edges. NearPos is 1 for
            ' right, below and the default, and 2 for left and above.
            If Form6.RadioButton2.Checked = True Then
                pYw1 = pTop  '定位屏幕 上边纬度
                pYw2 = pBottom  '定位屏幕 下边纬度
                pXj1 = pRight  '定位屏幕 左边经度
                pXj2 = pRight + (pRight - pLeft)  '定位屏幕 向右边界经度
                NearPos = 1
                NearKH.FocusPointLongitude = CType(pRight, Double) + (CType(pRight, Double) - CType(datainstring(strLibO, ",", 15), Double))
                NearKH.FocusPointLatitude = CType(datainstring(strLibO, ",", 3), Double)
            ElseIf Form6.RadioButton3.Checked = True Then
                pXj1 = pLeft '定位屏幕 左边经度
                pXj2 = pRight '定位屏幕 右边经度
                pYw1 = pBottom '定位屏幕 上边纬度
                pYw2 = pBottom - (pTop - pBottom) '定位屏幕 向下边界纬度
                NearPos = 1
                NearKH.FocusPointLongitude = CType(datainstring(strLibO, ",", 2), Double)
                NearKH.FocusPointLatitude = CType(pBottom, Double) - (CType(datainstring(strLibO, ",", 16), Double) - CType(pBottom, Double))
            ElseIf Form6.RadioButton4.Checked = True Then
                pYw1 = pTop '定位屏幕 上边纬度
                pYw2 = pBottom '定位屏幕 下边纬度
                pXj1 = pLeft - (pRight - pLeft) '定位屏幕 向左边界
                pXj2 = pLeft '定位屏幕 右边经度
                NearPos = 2
                NearKH.FocusPointLongitude = CType(pLeft, Double) - (CType(datainstring(strLibO, ",", 2), Double) - CType(pLeft, Double))
                NearKH.FocusPointLatitude = CType(datainstring(strLibO, ",", 16), Double)
            ElseIf Form6.RadioButton5.Checked = True Then
                pXj1 = pLeft '定位屏幕 左边经度
                pXj2 = pRight '定位屏幕 右边经度
                pYw1 = pTop + (pTop - pBottom) '定位屏幕 向上边界
                pYw2 = pTop '定位屏幕 下边纬度
                NearPos = 2
                NearKH.FocusPointLongitude = CType(datainstring(strLibO, ",", 15), Double)
                NearKH.FocusPointLatitude = CType(pTop, Double) + (CType(pTop, Double) - CType(datainstring(strLibO, ",", 3), Double))
            Else
                pXj1 = pLeft '定位屏幕 左边经度
                pXj2 = pRight '定位屏幕 右边经度
                pYw1 = pTop '定位屏幕 上边纬度
                pYw2 = pBottom '定位屏幕 下边纬度
                NearPos = 1
                NearKH.FocusPointLongitude = CType(datainstring(strLibO, ",", 2), Double)
                NearKH.FocusPointLatitude = CType(datainstring(strLibO, ",", 3), Double)
            End If
            ' pXj1/pXj2 are the target's west and east longitudes, and pYw1/pYw2 its north and
            ' south latitudes. They are checked against the same ±179 and ±85 limits as ReDrawGE.
            If pXj2 > 179 Or pXj1 < -179 Then
                MsgBox("经度超出范围或者接近不能正常截屏的180经度附近，请检查", , "提示")
                Exit Sub
            End If
            If pYw1 > 85 Or pYw2 < -85 Then
                MsgBox("纬度超出范围或者接近不能正常截屏南北极附近，请检查", , "提示")
                Exit Sub
            End If

            ' DrawRect receives the original edges followed by the target edges. Form6's Button1
            ' is enabled only after both checks pass.
            DrawRect(pLeft, pTop, pRight, pBottom, pXj1, pYw1, pXj2, pYw2)

            Form6.Button1.Enabled = True
            ToolStripStatusLabel1.Text = objFile & " 可以实现邻接拼图。请选择 开始邻接拼图 ，进行邻接拼图操作"
        End If
    End Sub

#End Region
End Class
