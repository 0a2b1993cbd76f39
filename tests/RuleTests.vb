' The rules that the program rests on: field splitting, degree-minute text, distances, times and the
' ordering of the corners.
Public Class RuleTests
    <Fact>
    Public Sub DatainstringCountsFieldsFromOneAndTrimsThem()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   Assert.Equal("3", f.datainstring("One,2, 3 ", ",", 3))
                   Assert.Equal("One", f.datainstring("One,2", "", 1))
                   Assert.Equal("", f.datainstring("One,2", ",", 3))
                   Assert.Equal("", f.datainstring("One,2", ",", 0))
                   ' The vertical tab is also the separator between Config.ini's fields.
                   Assert.Equal("b", f.datainstring("a" & vbVerticalTab & "b", vbVerticalTab, 2))
               End Sub)
    End Sub

    <Fact>
    Public Sub MapChangeWritesDegreesAndMinutesWithTheHemisphere()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   Assert.Equal("116, 30.0,E", Ui.Invoke(f, "MapChange", "116.5", "lon"))
                   Assert.Equal("-73, 15.00,W", Ui.Invoke(f, "MapChange", "-73.25", "lon"))
                   Assert.Equal("39, 54.0,N", Ui.Invoke(f, "MapChange", "39.9", "la"))
                   Assert.Equal("-33, 52.80,S", Ui.Invoke(f, "MapChange", "-33.88", "la"))
               End Sub)
    End Sub

    <Fact>
    Public Sub Point2DistanceMeasuresOnTheSphereAndRefusesOutOfRange()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   ' Arguments run longitude, latitude, longitude, latitude. One degree along the
                   ' equator gives 111319 whole metres, and a longitude past 180 or a latitude
                   ' past 90 gives -1.
                   Assert.Equal(111319, Ui.Invoke(f, "Point2Distance", 1D, 0D, 0D, 0D))
                   Assert.Equal(0, Ui.Invoke(f, "Point2Distance", 116.4D, 39.9D, 116.4D, 39.9D))
                   Assert.Equal(-1, Ui.Invoke(f, "Point2Distance", 181D, 0D, 0D, 0D))
                   Assert.Equal(-1, Ui.Invoke(f, "Point2Distance", 0D, 0D, 0D, -91D))
               End Sub)
    End Sub

    <Fact>
    Public Sub ConvertTimeShowsHoursMinutesAndSeconds()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   ' Larger units appear only when needed, but once hours show a zero minute is
                   ' still written, as in 3605 = 1 h 0 min 5 s.
                   Assert.Equal("5秒", Ui.Invoke(f, "ConvertTime", 5))
                   Assert.Equal("1分 5秒", Ui.Invoke(f, "ConvertTime", 65))
                   Assert.Equal("1小时 0分 5秒", Ui.Invoke(f, "ConvertTime", 3605))
               End Sub)
    End Sub

    <Fact>
    Public Sub LeftRightPutsTheNorthWestCornerFirstAndRefusesPolesAndThe180Line()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   ' With la1 south of la2 and lon1 east of lon2, both pairs are swapped so that
                   ' la1, lon1 is the north-west corner, and the call returns 1.
                   f.la1 = 10 : f.la2 = 20 : f.lon1 = 120 : f.lon2 = 110
                   Assert.Equal(1, Ui.Invoke(f, "LeftRight"))
                   Assert.Equal({20D, 10D, 110D, 120D}, {f.la1, f.la2, f.lon1, f.lon2})
                   ' Corners at 85 and 80 degrees, or a span from -40 to 50, are refused with -1.
                   f.la1 = 85 : f.la2 = 80
                   Assert.Equal(-1, Ui.Invoke(f, "LeftRight"))
                   f.la1 = -40 : f.la2 = 50
                   Assert.Equal(-1, Ui.Invoke(f, "LeftRight"))
                   ' A box crossing the 180 line returns -2. The latitudes have already been
                   ' swapped by then, while lon1 stays 179.5.
                   f.la1 = 10 : f.la2 = 20 : f.lon1 = 179.5D : f.lon2 = -179.5D
                   Assert.Equal(-2, Ui.Invoke(f, "LeftRight"))
                   Assert.Equal({20D, 179.5D}, {f.la1, f.lon1})
               End Sub)
    End Sub
End Class
