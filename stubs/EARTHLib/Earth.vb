' Stand-in for the running Google Earth program: a plain window holding a render view that
' draws the straight-down view of the current camera (a colour field, a labelled graticule and
' the lines and points of visible temporary places). Dragging pans and the wheel zooms.
Imports System.Text.RegularExpressions

Friend Module Earth
    Friend MainWindow As Form
    Friend View As RenderView
    Friend Camera As New CameraInfoGE With {.FocusPointLongitude = 116.4, .FocusPointLatitude = 39.9, .Range = 20000}
    Friend Databases As FeatureCollectionGE
    Friend TemporaryPlaces As FeatureGE
    Friend ElevationExaggeration As Double = 1

    Friend Sub Start()
        If MainWindow IsNot Nothing AndAlso Not MainWindow.IsDisposed AndAlso Not View.IsDisposed Then Exit Sub
        Dim database As New FeatureGE With {.FeatureName = "Earth"}
        database.Children.Items.Add(New FeatureGE With {.FeatureName = "Terrain"})
        Databases = New FeatureCollectionGE
        Databases.Items.Add(database)
        TemporaryPlaces = New FeatureGE With {.FeatureName = "Temporary Places"}
        View = New RenderView With {.Dock = DockStyle.Fill}
        MainWindow = New Form With {.Text = "Google Earth", .ClientSize = New Size(800, 600), .StartPosition = FormStartPosition.Manual, .Location = New Point(0, 0)}
        MainWindow.Controls.Add(View)
        MainWindow.Show()
        User32.Register()
    End Sub

    ' Reads the name and the coordinates of a KML file into a temporary place; opening the same
    ' file again replaces its earlier place.
    Friend Sub OpenKml(ByVal fileName As String)
        Dim text As String = IO.File.ReadAllText(fileName)
        Dim place As FeatureGE = TemporaryPlaces.Children.Items.Find(Function(f) f.Source = fileName)
        If place Is Nothing Then
            place = New FeatureGE With {.Source = fileName}
            TemporaryPlaces.Children.Items.Add(place)
        End If
        ' Only the first <name> in the file names the place, where Google Earth keeps the whole
        ' KML tree of folders and placemarks with their own names.
        place.FeatureName = Regex.Match(text, "<name>(.*?)</name>").Groups(1).Value
        place.Visible = 1
        place.Shapes.Clear()
        For Each block As Match In Regex.Matches(text, "<coordinates>(.*?)</coordinates>", RegexOptions.Singleline)
            Dim shape As New List(Of PointF)
            For Each tuple As String In block.Groups(1).Value.Split(New Char() {" "c, ControlChars.Cr, ControlChars.Lf, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                Dim parts() As String = tuple.Split(","c)
                ' The altitude in each tuple is dropped, and styles, icons and every other element
                ' are ignored, where Google Earth draws them.
                shape.Add(New PointF(CSng(Val(parts(0))), CSng(Val(parts(1)))))
            Next
            place.Shapes.Add(shape.ToArray())
        Next
        View.Invalidate()
    End Sub
End Module

Friend Class RenderView
    Inherits Control
    Private Const MetresPerDegree As Double = 111319.49
    Private drawnCamera As CameraInfoGE
    Private dragFrom As Point

    Public Sub New()
        DoubleBuffered = True
        ResizeRedraw = True
    End Sub

    ' True once the view shows the current camera.
    Friend ReadOnly Property Drawn As Boolean
        Get
            Return drawnCamera IsNot Nothing AndAlso drawnCamera.FocusPointLongitude = Earth.Camera.FocusPointLongitude AndAlso
                drawnCamera.FocusPointLatitude = Earth.Camera.FocusPointLatitude AndAlso drawnCamera.Range = Earth.Camera.Range
        End Get
    End Property

    ' Degrees of longitude and latitude across the whole view: a 60° field of view seen from
    ' Range metres above the focus point.
    Friend Function ViewSpan() As SizeF
        Dim metres As Double = 2 * Earth.Camera.Range * Math.Tan(Math.PI / 6)
        Dim aspect As Double = If(Width > 0 AndAlso Height > 0, Height / Width, 0.75)
        Return New SizeF(CSng(metres / (MetresPerDegree * Math.Cos(Earth.Camera.FocusPointLatitude * Math.PI / 180))), CSng(metres * aspect / MetresPerDegree))
    End Function

    Friend Sub Redraw()
        Invalidate()
        Update()
    End Sub

    Friend Sub Zoom(ByVal delta As Integer)
        Earth.Camera.Range = Math.Min(20000000.0, Math.Max(50.0, Earth.Camera.Range * Math.Pow(0.8, delta / 120)))
        Invalidate()
    End Sub

    Private Function ToScreen(ByVal lon As Double, ByVal lat As Double, ByVal span As SizeF) As PointF
        Return New PointF(CSng(Width / 2 + (lon - Earth.Camera.FocusPointLongitude) / span.Width * Width),
                          CSng(Height / 2 - (lat - Earth.Camera.FocusPointLatitude) / span.Height * Height))
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim span As SizeF = ViewSpan()
        Dim cam As CameraInfoGE = Earth.Camera
        ' A graticule step giving four to ten lines across the view.
        Dim stepDeg As Double = 1.0E-05
        Dim factors() As Double = {2, 2.5, 2}
        Dim k As Integer = 0
        While span.Width / stepDeg > 10
            stepDeg *= factors(k Mod 3)
            k += 1
        End While
        Dim west As Double = Math.Floor((cam.FocusPointLongitude - span.Width / 2) / stepDeg)
        Dim north As Double = Math.Ceiling((cam.FocusPointLatitude + span.Height / 2) / stepDeg)
        Dim digits As Integer = Math.Max(0, CInt(Math.Ceiling(-Math.Log10(stepDeg))))
        Using font As New Font(FontFamily.GenericSansSerif, 8), pen As New Pen(Color.DimGray)
            For i As Double = west To west + span.Width / stepDeg + 1
                For j As Double = north To north - span.Height / stepDeg - 1 Step -1
                    Dim topLeft As PointF = ToScreen(i * stepDeg, j * stepDeg, span)
                    Dim bottomRight As PointF = ToScreen((i + 1) * stepDeg, (j - 1) * stepDeg, span)
                    Dim hue As Integer = CInt(((i Mod 7) + 7) Mod 7) * 30 + CInt(((j Mod 5) + 5) Mod 5) * 12
                    Using brush As New SolidBrush(Color.FromArgb(150 + hue Mod 90, 170 + (hue * 3) Mod 80, 140 + (hue * 7) Mod 100))
                        g.FillRectangle(brush, topLeft.X, topLeft.Y, bottomRight.X - topLeft.X, bottomRight.Y - topLeft.Y)
                    End Using
                    g.DrawRectangle(pen, topLeft.X, topLeft.Y, bottomRight.X - topLeft.X, bottomRight.Y - topLeft.Y)
                    g.DrawString(FormatNumber(j * stepDeg, digits, , , TriState.False) & "," & FormatNumber(i * stepDeg, digits, , , TriState.False), font, Brushes.Black, topLeft.X + 2, topLeft.Y + 2)
                Next
            Next
        End Using
        Using placePen As New Pen(Color.Red, 2)
            For Each place As FeatureGE In Earth.TemporaryPlaces.Children
                If place.Visible = 0 Then Continue For
                For Each shape As PointF() In place.Shapes
                    Dim points() As PointF = Array.ConvertAll(shape, Function(p) ToScreen(p.X, p.Y, span))
                    If points.Length = 1 Then
                        g.FillEllipse(Brushes.Yellow, points(0).X - 4, points(0).Y - 4, 8, 8)
                        g.DrawEllipse(placePen, points(0).X - 4, points(0).Y - 4, 8, 8)
                    ElseIf points.Length > 1 Then
                        g.DrawLines(placePen, points)
                    End If
                Next
            Next
        End Using
        drawnCamera = cam.Copy()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        dragFrom = e.Location
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        If e.Button <> MouseButtons.Left OrElse Width = 0 OrElse Height = 0 Then Exit Sub
        Dim span As SizeF = ViewSpan()
        Earth.Camera.FocusPointLongitude -= (e.X - dragFrom.X) / Width * span.Width
        Earth.Camera.FocusPointLatitude += (e.Y - dragFrom.Y) / Height * span.Height
        dragFrom = e.Location
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        Zoom(e.Delta)
    End Sub
End Class
