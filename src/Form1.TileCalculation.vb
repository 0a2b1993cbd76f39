' Works out how many top-down screen captures are needed to cover the rectangle set by two-point
' location, using the EARTHLib camera. ComputeSheet checks the inputs and hides terrain. It then
' flies the shared khv camera to the rectangle's centre at the chosen height and measures the
' ground span of the view. It divides the rectangle by that span to get column and row counts, and
' stores the start viewpoint in khstart. Afterwards it restores the earlier camera and terrain,
' sets ifCal and enables Button14, whose handler passes on to GetScreenPic.
Imports EARTHLib
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Threading.Thread


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub ComputeSheet(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Both location text boxes must be filled before the corners lon1/lon2/la1/la2 can be
        ' used.
        If TextBox2.Text = "" Or TextBox6.Text = "" Then
            ToolStripStatusLabel1.Text = "请先进行 两点定位 ，确定截屏区域"
            Exit Sub
        End If

        If IsNumeric(TextBox9.Text) = False Then
            ToolStripStatusLabel1.Text = "截屏高度非数字型，请检查"
            Exit Sub
        End If


        ' The height is entered in kilometres, so 2.5 becomes a camera range of 2500 metres.
        range0 = TextBox9.Text * 1000
        If range0 <= 0 Or range0 > 100000 Then
            ToolStripStatusLabel1.Text = "截屏高度在0--100公里( >0 )之间，请重新设定"
            Exit Sub
        End If


        ' Any change to the area ratio or the offsets means the user must apply the change
        ' (Button27) or discard it (Button28) before measuring.
        If adAreaRatio = 1 And adLonRatio = 0 And adLaRatio = 0 Then
        Else
            If MsgBox("坐标位置或者大小已调整，是否应用新的设置？", _
                MsgBoxStyle.YesNo, _
                "提示") = MsgBoxResult.Yes Then
                Button27_Click(sender, e)
            Else
                Button28_Click(sender, e)
            End If
        End If

        '关闭地形。
        Dim layers1 As FeatureCollectionGE
        Dim layer1 As FeatureGE
        ' Records whether terrain was visible, so that only a layer this method hid gets turned
        ' back on at the end.
        Dim ifLayerControlOpen1 As Boolean = False
        layers1 = khapp.GetLayersDatabases.Item(1).GetChildren
        For Each layer1 In layers1
            If layer1.Name = "Terrain" Or layer1.Name = "地形" Then
                ifLayerControlOpen1 = layer1.Visibility <> 0
                layer1.Visibility = 0
                Exit For
            End If
        Next

        '这个用来采集结束后 复位视点
        '存入ove 起始位置视点

        Dim lat0, lon0 As Decimal
        lat0 = 0
        lon0 = 0

        ' The smaller longitude and the larger latitude give the rectangle's north-west corner,
        ' where capturing starts.
        If Me.lon1 > Me.lon2 Then
            lon0 = Me.lon2

        Else : lon0 = Me.lon1
        End If
        If Me.la1 > Me.la2 Then
            lat0 = Me.la1
        Else : lat0 = Me.la2
        End If

        ' Keeps the current range, tilt and azimuth, centred on the rectangle, to restore the view
        ' once measuring is done.
        Dim khend As New CameraInfoGE
        khend.FocusPointLongitude = (Me.lon1 + Me.lon2) / 2
        khend.FocusPointLatitude = (Me.la1 + Me.la2) / 2
        khend.FocusPointAltitude = 0

        khend.Range = khapp.GetCamera(1).Range
        khend.Tilt = khapp.GetCamera(1).Tilt
        khend.Azimuth = khapp.GetCamera(1).Azimuth
        khend.FocusPointAltitudeMode = AltitudeModeGE.RelativeToGroundAltitudeGE

        '存入eps 终值视点
        Thread.Sleep(iSleep)

        khv.FocusPointLongitude = (Me.lon1 + Me.lon2) / 2
        khv.FocusPointLatitude = (Me.la1 + Me.la2) / 2
        khv.FocusPointAltitude = 0
        khv.FocusPointAltitudeMode = AltitudeModeGE.RelativeToGroundAltitudeGE
        khv.Range = range0
        ' Zero tilt and azimuth give a straight-down, north-up view, so screen axes line up with
        ' longitude and latitude.
        khv.Tilt = 0
        khv.Azimuth = 0
        khapp.SetCamera(khv, 5)
        Thread.Sleep(iSleep)

        Dim lon_dd, lat_dd, lon_zone, lat_zone As Decimal
        lon_dd = 0
        lat_dd = 0
        lon_zone = 0
        lat_zone = 0


        ' Measures the degrees covered between normalised screen points -0.5 and +0.5 on each
        ' axis. Format rounds each value to 13 decimals before the text is turned back into
        ' Decimal.
        lon_dd = Format(khapp.GetPointOnTerrainFromScreenCoords((0.5), 0).Longitude, "###0.0000000000000") - _
            Format(khapp.GetPointOnTerrainFromScreenCoords((-0.5), 0).Longitude, "###0.0000000000000")

        lat_dd = Format(khapp.GetPointOnTerrainFromScreenCoords(0, 0.5).Latitude, "###0.0000000000000") - _
           Format(khapp.GetPointOnTerrainFromScreenCoords(0, -0.5).Latitude, "###0.0000000000000")

        ' Rounds the count up, with a minimum of 1. A span of 0.25° over a step of 0.1° gives 2.5,
        ' which becomes 3 columns.
        lon_zone = Math.Abs(Me.lon1 - Me.lon2) / lon_dd
        If lon_zone < 1 Then
            TextBox7.Text = 1
        ElseIf Int(lon_zone) = lon_zone Then
            TextBox7.Text = Int(lon_zone)
        Else : TextBox7.Text = Int(lon_zone) + 1
        End If


        lat_zone = Math.Abs(Me.la1 - Me.la2) / lat_dd
        If lat_zone < 1 Then
            TextBox8.Text = 1
        ElseIf Int(lat_zone) = lat_zone Then
            TextBox8.Text = Int(lat_zone)
        Else : TextBox8.Text = Int(lat_zone) + 1
        End If


        khv.FocusPointLongitude = lon0
        khv.FocusPointLatitude = lat0
        khapp.SetCamera(khv, 5)
        Thread.Sleep(iSleep)
        '以上 结束视点变化

        khstart.FocusPointLongitude = Format(khapp.GetPointOnTerrainFromScreenCoords((0.5), 0).Longitude, "###0.0000000000000")
        ' The start focus is read half a step east and south of the corner, so the first capture's
        ' edge sits on the corner.
        khstart.FocusPointLatitude = Format(khapp.GetPointOnTerrainFromScreenCoords(0, -0.5).Latitude, "###0.0000000000000")
        khstart.Range = range0
        khapp.SetCamera(khend, 5)

        '打开地形。
        If ifLayerControlOpen1 Then
            For Each layer1 In layers1
                If layer1.Name = "Terrain" Or layer1.Name = "地形" Then
                    layer1.Visibility = True
                    Exit For
                End If
            Next
        End If

        ' Total captures are columns times rows, for example 3 × 2 = 6.
        TextBox1.Text = Int(TextBox7.Text) * Int(TextBox8.Text)
        ifCal = True
        Button14.Enabled = True
        ToolStripStatusLabel1.Text = "所需截屏数量计算完成，请点击 开始截屏 进行自动截屏和拼图操作"


    End Sub

    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        GetScreenPic(sender, e)

    End Sub

    '获得短值名称
    Private Function getShortOne(ByVal strSource As String) As String
        Dim iPosition As Integer = 0

        ' Keeps the whole part and the first four characters after the first dot: "123.456789"
        ' gives "123.4567". The input needs a dot followed by at least four characters, or
        ' Substring throws.
        iPosition = strSource.IndexOf(".")
        Dim strOne As String = ""
        strOne = strSource.Substring(iPosition + 1)
        strOne = strOne.Substring(0, 4)

        Return strSource.Substring(0, iPosition) + "." + strOne

    End Function


End Class
