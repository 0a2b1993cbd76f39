' Builds KML overlays of the working rectangle and hosts the external earth viewer's render window
' (hRender) inside Panel1, keeping the form layout, viewer size and settings in step. DrawGrid and
' DrawRect both write the same GETemp.kml under startpath and pass it to khapp.OpenKmlFile.
' LeftRight normalises the shared la1/la2/lon1/lon2 fields that DrawGrid reads. Form1_Load reads
' Config.ini, starts and re-parents the viewer, then sizes it. Form1_Resize repeats the sizing and
' measuring, and Form1_FormClosing hands the window back and restores the terrain layer.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns 1 in every case. With iGrid below 2 both loops are skipped and only the outer frame
    ''' is written.
    ''' </summary>
    Public Function DrawGrid(ByVal iGrid As Integer)
        Dim i As Decimal = 0
        Dim j As Decimal = 0
        Dim lngTop, lngLeft, lngBottom, lngRight As Decimal
        ' la1 is taken as the top edge and lon1 as the left edge, which is the order LeftRight
        ' leaves them in.
        lngTop = (la1)
        lngBottom = (la2)
        lngLeft = (lon1)
        lngRight = (lon2)
        Dim strOutKML, strKML As String
        strOutKML = ""
        ' The five lon,lat,0 tuples close the ring by repeating the first corner, so the
        ' LineString draws all four sides.
        strOutKML = CStr(lngLeft) & "," & CStr(lngTop) & ",0 " &
                    CStr(lngRight) & "," & CStr(lngTop) & ",0 " &
                    CStr(lngRight) & "," & CStr(lngBottom) & ",0 " &
                    CStr(lngLeft) & "," & CStr(lngBottom) & ",0 " &
                    CStr(lngLeft) & "," & CStr(lngTop) & ",0 "

        strKML = ""
        strKML = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCr &
                 "<Document>" & vbCr &
                 Space(3) & "<name>" & "两点定位坐标定义" & "</name>" & vbCr &
                 "<Placemark>" & vbCr &
                 Space(3) & "<name>" & "两点定位坐标框-示意图" & "</name>" & vbCr &
                 Space(3) & "<LineString>" & vbCr &
                 Space(6) & "<coordinates>" & vbCr &
                 Space(9) & strOutKML & vbCr &
            Space(6) & "</coordinates>" & vbCr &
            Space(3) & "</LineString>" & vbCr &
            "</Placemark>" & vbCr
        ' Each horizontal line lies at top minus i/iGrid of the height. With top 40, bottom 39 and
        ' iGrid 4, the lines fall at 39.75, 39.5 and 39.25.
        For i = 1 To iGrid - 1
            strOutKML = CStr(lngLeft) & "," & Format(lngTop - (lngTop - lngBottom) * i / iGrid, "###0.0000000000000") & ",0 " &
                        CStr(lngRight) & "," & Format(lngTop - (lngTop - lngBottom) * i / iGrid, "###0.0000000000000") & ",0 "

            strKML = strKML &
                     "<Placemark>" & vbCr &
                     Space(3) & "<LineString>" & vbCr &
                     Space(6) & "<coordinates>" & vbCr &
                     Space(9) & strOutKML & vbCr &
                Space(6) & "</coordinates>" & vbCr &
                Space(3) & "</LineString>" & vbCr &
                "</Placemark>" & vbCr
        Next
        ' Vertical lines use the same split across the width, running from the top edge to the
        ' bottom edge at each interior longitude.
        For j = 1 To iGrid - 1
            strKML = strKML &
                     "<Placemark>" & vbCr &
                     Space(3) & "<LineString>" & vbCr &
                     Space(6) & "<coordinates>" & vbCr &
                     Space(9) & Format(lngLeft + (lngRight - lngLeft) * j / iGrid, "###0.0000000000000") & "," & CStr(lngTop) & ",0 " &
                    Format(lngLeft + (lngRight - lngLeft) * j / iGrid, "###0.0000000000000") & "," & CStr(lngBottom) & ",0 " & vbCr &
                Space(6) & "</coordinates>" & vbCr &
                Space(3) & "</LineString>" & vbCr &
                "</Placemark>" & vbCr
        Next
        strKML = strKML & "</Document>" & vbCr
        ' Any earlier GETemp.kml is overwritten. The same name is used by DrawRect and deleted in
        ' Form1_FormClosing.
        Dim fsOutKML As New System.IO.StreamWriter(startpath & "\GETemp.kml")
        fsOutKML.Write(strKML)
        fsOutKML.Close()
        khapp.OpenKmlFile(startpath & "\GETemp.kml", 1)
        Return 1
    End Function
    ''' <summary>
    ''' Writes two closed rectangles, the first given as iLeft/iTop/iRight/iBottom and the second as
    ''' Near*, each with a Point placemark at its centre, then opens the file in the viewer.
    ''' </summary>
    Private Function DrawRect(ByVal iLeft As Decimal, ByVal iTop As Decimal, ByVal iRight As Decimal, ByVal iBottom As Decimal,
                              ByVal NearLeft As Decimal, ByVal NearTop As Decimal, ByVal NearRight As Decimal, ByVal NearBottom As Decimal)
        Dim strOutKML, strKML As String
        strOutKML = ""
        strOutKML = CStr(iLeft) & "," & CStr(iTop) & ",0 " &
        CStr(iRight) & "," & CStr(iTop) & ",0 " &
        CStr(iRight) & "," & CStr(iBottom) & ",0 " &
        CStr(iLeft) & "," & CStr(iBottom) & ",0 " &
        CStr(iLeft) & "," & CStr(iTop) & ",0 "

        strKML = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCr &
                 "<Document>" & vbCr &
                 Space(3) & "<name>" & "两点定位坐标定义" & "</name>" & vbCr &
                 "<Placemark>" & vbCr &
                 Space(3) & "<name>" & "两点定位坐标框-原图" & "</name>" & vbCr &
                 Space(3) & "<LineString>" & vbCr &
                 Space(6) & "<coordinates>" & vbCr &
                 Space(9) & strOutKML & vbCr &
            Space(6) & "</coordinates>" & vbCr &
            Space(3) & "</LineString>" & vbCr &
            "</Placemark>" & vbCr &
            "<Placemark>" & vbCr &
            Space(3) & "<name>" & "两点定位-原图" & "</name>" & vbCr &
            Space(3) & "<Point>" & vbCr &
            Space(6) & "<coordinates>" & vbCr
        ' The centre is the midpoint of each axis. For left 116, right 117, top 40 and bottom 39,
        ' the point is 116.5,39.5.
        strKML = strKML &
        Space(9) & Format((iLeft + iRight) / 2, "###0.0000000000000") & "," & Format((iTop + iBottom) / 2, "###0.0000000000000") & ",0" & vbCr &
                Space(6) & "</coordinates>" & vbCr &
                Space(3) & "</Point>" & vbCr &
                "</Placemark>" & vbCr &
                "<Placemark>" & vbCr &
                Space(3) & "<name>" & "两点定位坐标框-邻接图" & "</name>" & vbCr &
                Space(3) & "<LineString>" & vbCr &
                Space(6) & "<coordinates>" & vbCr &
                Space(9) & CStr(NearLeft) & "," & CStr(NearTop) & ",0 " &
                CStr(NearRight) & "," & CStr(NearTop) & ",0 " &
                CStr(NearRight) & "," & CStr(NearBottom) & ",0 " &
                CStr(NearLeft) & "," & CStr(NearBottom) & ",0 " &
                CStr(NearLeft) & "," & CStr(NearTop) & ",0 " & vbCr &
                Space(6) & "</coordinates>" & vbCr &
                Space(3) & "</LineString>" & vbCr &
                "</Placemark>" & vbCr &
                "<Placemark>" & vbCr &
                Space(3) & "<name>" & "两点定位-邻接图" & "</name>" & vbCr &
            Space(3) & "<Point>" & vbCr &
            Space(6) & "<coordinates>" & vbCr &
            Space(9) & Format((NearLeft + NearRight) / 2, "###0.0000000000000") & "," & Format((NearTop + NearBottom) / 2, "###0.0000000000000") & ",0" & vbCr &
                Space(6) & "</coordinates>" & vbCr &
                Space(3) & "</Point>" & vbCr &
                "</Placemark>" & vbCr &
                "</Document>" & vbCr
        Dim fsOutKML As New System.IO.StreamWriter(startpath & "\GETemp.kml")
        fsOutKML.Write(strKML)
        fsOutKML.Close()
        khapp.OpenKmlFile(startpath & "\GETemp.kml", 1)
        Return 1
    End Function

    ''' <summary>
    ''' Shifts SplitContainer2 by the remainder of Panel1's width divided by 4, adding it when the
    ''' splitter sits less than 3 px past 299 and subtracting it otherwise.
    ''' </summary>
    Private Sub GEAutoSize()
        Dim iOffset As Integer = 0
        iOffset = SplitContainer2.SplitterDistance - 299
        If iOffset < 3 Then
            SplitContainer2.SplitterDistance += Panel1.Width Mod 4
        Else
            SplitContainer2.SplitterDistance -= Panel1.Width Mod 4
        End If
        ' The distance is rounded down to a multiple of 4, then 4 more is taken off. A height of
        ' 603 gives 603 - 3 - 4 = 596.
        SplitContainer5.SplitterDistance = SplitContainer5.Height - SplitContainer5.Height Mod 4 - 4
        System.Threading.Thread.Sleep(50)
        ' Hiding (0) and then maximising (3) the render window makes it refill its new parent
        ' area.
        ShowWindow(hRender, 0)
        System.Threading.Thread.Sleep(50)
        ShowWindow(hRender, 3)
    End Sub
    ''' <summary>
    ''' Linear search by MIME type such as "image/jpeg". Returns Nothing when no installed encoder
    ''' matches.
    ''' </summary>
    Private Shared Function GetEncoderInfo(ByVal mimeType As String) As Imaging.ImageCodecInfo
        Dim j As Integer
        Dim encoders As Imaging.ImageCodecInfo()
        encoders = Imaging.ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then
                Return encoders(j)
            End If
        Next j
        Return Nothing
    End Function

    ''' <summary>
    ''' Needs hRender to be set first. The window is moved into Panel1 and then hidden and maximised
    ''' so it fills the panel. The pauses give the other process time to handle each change.
    ''' </summary>
    Private Sub GetGE()
        System.Threading.Thread.Sleep(50)
        SetParent(hRender, Panel1.Handle)
        System.Threading.Thread.Sleep(50)
        ShowWindow(hRender, 0)
        System.Threading.Thread.Sleep(50)
        ShowWindow(hRender, 3)
        System.Threading.Thread.Sleep(50)
    End Sub
    ''' <summary>
    ''' Caches the render window's screen size in rWidth/rHeight and shows it in the title bar.
    ''' Always returns 1.
    ''' </summary>
    Private Function GetHWght() As Integer
        Dim rRect As New RECT
        GetWindowRect(hRender, rRect)
        rWidth = rRect.Right - rRect.Left
        rHeight = rRect.Bottom - rRect.Top
        pPoint.X = 0
        pPoint.Y = 0
        ' pPoint becomes Panel1's top-left corner in screen coordinates.
        pPoint = Panel1.PointToScreen(pPoint)
        Me.Text = "GEtScreen -- 自动截屏拼图工具 支持生成OZI格式的GPS导航图(" & (rWidth) & "*" & (rHeight) & ")"
        Return 1
    End Function

    ''' <summary>
    ''' Returns -1 for latitudes outside ±85, -2 for a pair straddling ±179 longitude, and 1 after
    ''' sorting so that la1 ≥ la2 and lon1 ≤ lon2.
    ''' </summary>
    Private Function LeftRight() As Integer
        If la1 >= 85 Or la1 < -85 Or la2 > 85 Or la2 < -85 Then Return -1
        ' Also rejects pairs whose latitudes sum to 170 or more in magnitude, or that lie 90 or
        ' more degrees apart.
        If Math.Abs(la1 + la2) >= 170 Or Math.Abs(la1 - la2) >= 90 Then Return -1
        Dim t As Decimal = 0
        If la1 < la2 Then
            t = la1
            la1 = la2
            la2 = t
        End If
        ' These checks run before the swap, so both argument orders are tested explicitly.
        If lon1 > 179 And lon2 < -179 Then Return -2
        If lon2 > 179 And lon1 < -179 Then Return -2
        If lon1 > lon2 Then
            t = lon1
            lon1 = lon2
            lon2 = t
        End If
        Return 1
    End Function

    ''' <summary>
    ''' Config.ini is split on vertical tabs and read by field position through datainstring.
    ''' Returns -1 if the header field is wrong or any field fails to convert, and 1 on success.
    ''' </summary>
    Private Function loadconfig() As Integer
        Dim bb As String = ""
        Dim cc As String
        Dim sr As New StreamReader(startpath & "\Config.ini")
        bb = sr.ReadToEnd
        cc = datainstring(bb, vbVerticalTab, 1)
        sr.Close()
        ' The first field must be two Chr(3) characters. Otherwise no setting is applied.
        If cc <> Chr(3) & Chr(3) Then Return -1
        Try
            ' If a conversion throws part way through, the fields assigned before it keep their
            ' new values.
            range0 = CInt(datainstring(bb, vbVerticalTab, 2))
            iSleep = CInt(datainstring(bb, vbVerticalTab, 3))
            ' range0 is shown divided by 1000, so a stored 5000 appears as 5.
            TextBox9.Text = range0 / 1000
            TextBox10.Text = iSleep
            SetChk1 = datainstring(bb, vbVerticalTab, 4)
            SetChk2 = datainstring(bb, vbVerticalTab, 5)
            SetTxt1 = datainstring(bb, vbVerticalTab, 6)
            SetTxt2 = datainstring(bb, vbVerticalTab, 7)
            SetTxt3 = datainstring(bb, vbVerticalTab, 8)
            SetTxt4 = datainstring(bb, vbVerticalTab, 9)
            SetTxt5 = datainstring(bb, vbVerticalTab, 10)
            SetTxt6 = datainstring(bb, vbVerticalTab, 11)
            SetTxt7 = datainstring(bb, vbVerticalTab, 12)
            SetQuality = datainstring(bb, vbVerticalTab, 13)
            ' An empty quality field falls back to "100".
            If SetQuality = "" Then SetQuality = "100"
        Catch
            Return -1
        End Try
        Return 1
    End Function

    ''' <summary>
    ''' Splits decimal degrees into whole degrees and decimal minutes plus a hemisphere letter. For
    ''' example, -33.25 with "la" gives "-33, 15.00,S". Only "lon" picks E/W, and "la" is tested
    ''' only for non-negative values, so every other case takes the S branch.
    ''' </summary>
    Private Function MapChange(ByVal jwd As String, ByVal lonORla As String) As String
        Dim buf As Decimal
        buf = CDec(jwd)
        If buf >= 0 And lonORla = "lon" Then
            Return CStr(Int(buf)) & ", " & CStr((buf - Int(buf)) * 60) & ",E"
        ElseIf buf < 0 And lonORla = "lon" Then
            buf = Math.Abs(buf)
            Return "-" & CStr(Int(buf)) & ", " & CStr((buf - Int(buf)) * 60) & ",W"
        ElseIf buf >= 0 And lonORla = "la" Then
            Return CStr(Int(buf)) & ", " & CStr((buf - Int(buf)) * 60) & ",N"
        Else
            buf = Math.Abs(buf)
            Return "-" & CStr(Int(buf)) & ", " & CStr((buf - Int(buf)) * 60) & ",S"
        End If
    End Function

    ''' <summary>
    ''' Forwards wheel turns to the render window as message 0x20A, since it lives in another
    ''' process and does not receive the form's wheel events.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim rStart As New Point
        rStart.X = 0
        rStart.Y = 0
        rStart = Panel1.PointToScreen(rStart)
        Dim mousePos As Point = MousePosition
        ' The hit area is Panel1's screen origin extended by the cached rWidth × rHeight.
        ' Forwarding is suppressed once ifStop is set.
        If mousePos.X >= rStart.X And MousePosition.Y >= rStart.Y And MousePosition.X <= rStart.X + rWidth And MousePosition.Y <= rStart.Y + rHeight And ifStop = False Then
            SendMessage(hRender, &H20A&, e.Delta, 0&)
        End If
    End Sub

    ''' <summary>
    ''' Great-circle distance in whole metres by the spherical law of cosines on a sphere of radius
    ''' 6378137 m. Returns 0 for identical points and -1 for out-of-range input.
    ''' </summary>
    Private Function Point2Distance(ByVal jd1 As Decimal, ByVal wd1 As Decimal, ByVal jd2 As Decimal, ByVal wd2 As Decimal) As Integer
        If jd1 > 180 Or jd1 < -180 Or wd1 > 90 Or wd1 < -90 Or jd2 > 180 Or jd2 < -180 Or wd2 > 90 Or wd2 < -90 Then Return -1
        If jd1 = jd2 And wd1 = wd2 Then Return 0
        Dim cpi As Decimal = 3.14159265358979D
        Dim fa As Decimal = (jd1 - jd2) * cpi / 180
        fa = Math.Sin(wd1 * cpi / 180) * Math.Sin(wd2 * cpi / 180) + Math.Cos(wd1 * cpi / 180) * Math.Cos(wd2 * cpi / 180) * Math.Cos(fa)
        ' Guards Math.Acos against rounding pushing the cosine just outside [-1, 1].
        If fa > 1 Or fa < -1 Then Return -1
        ' One degree apart on the equator gives acos(cos 1°) ≈ 0.0174533 rad, which is about
        ' 111319 m.
        Dim da As Decimal = Math.Acos(fa) * 6378137
        Return CInt(da)
    End Function

    ''' <summary>
    ''' Skipped when ifQuitGE is True. Otherwise the viewer is put back as Load found it: terrain
    ''' visibility restored, the window re-parented to hp and maximised.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If ifQuitGE = False Then
            Dim fc As EARTHLib.FeatureCollectionGE
            fc = khapp.GetLayersDatabases.Item(1).GetChildren
            ' ifTerrain holds the visibility recorded in Form1_Load, before Load switched the
            ' layer off.
            fc.Item(1).Visibility = ifTerrain
            SetParent(hRender, hp)
            System.Threading.Thread.Sleep(iSleep)
            ShowWindow(hRender, 3)
            If setifchange = True Then Call saveconfig()
            Dim GEtemp As String = startpath & "\GETemp.kml"
            Try
                If My.Computer.FileSystem.FileExists(GEtemp) Then My.Computer.FileSystem.DeleteFile(GEtemp)
                If My.Computer.FileSystem.FileExists(startpath & "GETemp.jpg") Then My.Computer.FileSystem.DeleteFile(startpath & "GETemp.jpg")
            Catch
                ' The form is closing already; a file that can't be deleted is left behind.
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Esc only sets the stop flag while ifPtsc is True. Code that checks ifStop, including
    ''' OnMouseWheel, then stands down.
    ''' </summary>
    Private Sub Form1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(27) And ifPtsc = True Then ifStop = True
    End Sub

    ''' <summary>
    ''' Order matters: the configuration is loaded before the viewer starts, and GetGE must set the
    ''' parent before Form1_Resize sizes and measures hRender.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SEdit.Sorted = True
        startpath = Application.StartupPath
        ' Without Config.ini the existing defaults stay in place.
        If My.Computer.FileSystem.FileExists(startpath & "\Config.ini") Then loadconfig()
        Button1.Hide()
        Button2.Hide()
        Button3.Hide()
        Button4.Hide()
        StartGE()
        GetGE()
        Form1_Resize(sender, e)
        'initial some value
        SplitX = SplitContainer2.SplitterDistance
        ' NearX/NearY start as the measured render size from the resize just above.
        SplitY = SplitContainer5.SplitterDistance
        NearX = rWidth
        NearY = rHeight
        'deal with UI
        Dim fc As EARTHLib.FeatureCollectionGE
        fc = khapp.GetLayersDatabases.Item(1).GetChildren
        ' The first child layer's visibility is remembered so FormClosing can restore it, then the
        ' layer is hidden while the tool runs.
        ifTerrain = fc.Item(1).Visibility <> 0
        fc.Item(1).Visibility = 0
        GetHWght()
        ' The viewer's main window is hidden and then minimised (2), leaving only its render view
        ' inside this form.
        ShowWindow(hMain, 0)
        System.Threading.Thread.Sleep(50)
        ShowWindow(hMain, 2)
    End Sub

    ''' <summary>
    ''' Each resize re-aligns the splitters, re-measures the render window and keeps the viewer's
    ''' main window minimised.
    ''' </summary>
    Public Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        GEAutoSize()
        GetHWght()
        ShowWindow(hMain, 2)
    End Sub
End Class
