' Stand-in for Google Earth's COM library EARTHLib: only the types and members that GEtScreen
' calls. Every object here works on the one running Google Earth stand-in (Earth.vb).

Public Enum AltitudeModeGE
    RelativeToGroundAltitudeGE = 1
End Enum

Public Class KHInterface
    Public Sub New()
        Earth.Start()
    End Sub

    Public Sub QuitApplication()
        ' Closes only this stub's window, where Google Earth would quit the whole program.
        Earth.MainWindow.Close()
    End Sub
End Class

Public Class KHInterfaceClass
    Inherits KHInterface
End Class

Public Class ApplicationGE
    Public Sub New()
        Earth.Start()
    End Sub

    Public Property ElevationExaggeration As Double
        Get
            Return Earth.ElevationExaggeration
        End Get
        Set(ByVal value As Double)
            Earth.ElevationExaggeration = value
        End Set
    End Property

    Public ReadOnly Property AutoPilotSpeed As Double
        Get
            ' Fixed at 1 in this stub, whatever auto-pilot speed Google Earth is set to.
            Return 1
        End Get
    End Property

    Public ReadOnly Property IsInitialized As Integer
        Get
            Return If(Earth.View.IsHandleCreated, 1, 0)
        End Get
    End Property

    ' Below 100 until the view has been drawn for the current camera.
    Public ReadOnly Property StreamingProgressPercentage As Integer
        Get
            Return If(Earth.View.Drawn OrElse Not Earth.View.Visible, 100, 50)
        End Get
    End Property

    Public Function GetMainHwnd() As Integer
        Return CInt(Earth.MainWindow.Handle)
    End Function

    Public Function GetRenderHwnd() As Integer
        Return CInt(Earth.View.Handle)
    End Function

    Public Function GetCamera(ByVal considerTerrain As Integer) As CameraInfoGE
        ' considerTerrain is ignored here, and every call returns a fresh copy of the one shared
        ' camera.
        Return Earth.Camera.Copy()
    End Function

    Public Sub SetCamera(ByVal camera As CameraInfoGE, ByVal speed As Double)
        ' speed is ignored in this stub: the camera jumps at once and the view is redrawn before
        ' returning, where Google Earth flies there at the given speed.
        Earth.Camera = camera.Copy()
        Earth.View.Redraw()
    End Sub

    ' x and y run from -1 to 1 across the render view, y upwards.
    Public Function GetPointOnTerrainFromScreenCoords(ByVal x As Double, ByVal y As Double) As PointOnTerrainGE
        Dim span As SizeF = Earth.View.ViewSpan()
        Return New PointOnTerrainGE(Earth.Camera.FocusPointLongitude + x * span.Width / 2, Earth.Camera.FocusPointLatitude + y * span.Height / 2)
    End Function

    Public Sub OpenKmlFile(ByVal fileName As String, ByVal suppressMessages As Integer)
        ' suppressMessages is ignored in this stub.
        Earth.OpenKml(fileName)
    End Sub

    Public Function GetLayersDatabases() As FeatureCollectionGE
        Return Earth.Databases
    End Function

    Public Function GetTemporaryPlaces() As FeatureGE
        Return Earth.TemporaryPlaces
    End Function
End Class

Public Class ApplicationGEClass
    Inherits ApplicationGE
End Class

Public Class CameraInfoGE
    Public FocusPointLongitude As Double
    Public FocusPointLatitude As Double
    Public FocusPointAltitude As Double
    Public FocusPointAltitudeMode As AltitudeModeGE = AltitudeModeGE.RelativeToGroundAltitudeGE
    Public Range As Double = 1000
    Public Tilt As Double
    Public Azimuth As Double

    Friend Function Copy() As CameraInfoGE
        Return CType(MemberwiseClone(), CameraInfoGE)
    End Function
End Class

Public Class CameraInfoGEClass
    Inherits CameraInfoGE
End Class

Public Interface IPointOnTerrainGE
    ReadOnly Property Longitude As Double
    ReadOnly Property Latitude As Double
End Interface

Public Class PointOnTerrainGE
    Implements IPointOnTerrainGE
    Private ReadOnly lon, lat As Double

    Public Sub New()
    End Sub

    Friend Sub New(ByVal longitude As Double, ByVal latitude As Double)
        lon = longitude
        lat = latitude
    End Sub

    Public ReadOnly Property Longitude As Double Implements IPointOnTerrainGE.Longitude
        Get
            Return lon
        End Get
    End Property

    Public ReadOnly Property Latitude As Double Implements IPointOnTerrainGE.Latitude
        Get
            Return lat
        End Get
    End Property
End Class

Public Class PointOnTerrainGEClass
    Inherits PointOnTerrainGE
End Class

Public Interface IFeatureGE
    ReadOnly Property Name As String
    Property Visibility As Integer
    Function GetChildren() As FeatureCollectionGE
End Interface

' A layer, a database or a temporary place; a place keeps the lines and points of its KML file.
Public Class FeatureGE
    Implements IFeatureGE
    Friend FeatureName As String = ""
    ' Reads back the value it was given, such as -1 for True; 0 is hidden.
    Friend Visible As Integer = 1
    Friend ReadOnly Children As New FeatureCollectionGE
    Friend Source As String = ""
    Friend Shapes As New List(Of PointF())

    Public ReadOnly Property Name As String Implements IFeatureGE.Name
        Get
            Return FeatureName
        End Get
    End Property

    Public Property Visibility As Integer Implements IFeatureGE.Visibility
        Get
            Return Visible
        End Get
        Set(ByVal value As Integer)
            Visible = value
            Earth.View.Invalidate()
        End Set
    End Property

    Public Function GetChildren() As FeatureCollectionGE Implements IFeatureGE.GetChildren
        Return Children
    End Function
End Class

Public Class FeatureGEClass
    Inherits FeatureGE
End Class

Public Class FeatureCollectionGE
    Implements IEnumerable(Of FeatureGE)
    Friend ReadOnly Items As New List(Of FeatureGE)

    ' Counted from 1.
    Default Public ReadOnly Property Item(ByVal index As Integer) As FeatureGE
        Get
            Return Items(index - 1)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of FeatureGE) Implements IEnumerable(Of FeatureGE).GetEnumerator
        Return New List(Of FeatureGE)(Items).GetEnumerator()
    End Function

    Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class

Public Class FeatureCollectionGEClass
    Inherits FeatureCollectionGE
End Class
