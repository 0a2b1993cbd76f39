''' <summary>
''' Checks that at start the window at hRender is Panel1's only child, sized to its client area,
''' that the title ends with that size, and that the layer's Visibility reads 0.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub StartShowsTheMapInsidePanel1WithItsSizeInTheTitle()
        Ui.Run(Sub()
                   Dim f = Ui.Start()
                   Dim panel As Panel = Ui.Field(f, "Panel1")
                   Assert.Equal(1, panel.Controls.Count)
                   Dim view As Control = panel.Controls(0)
                   Assert.Equal(f.hRender, CInt(view.Handle))
                   Assert.Equal(panel.ClientSize, view.Size)
                   Assert.EndsWith("(" & view.Width & "*" & view.Height & ")", f.Text)
                   Assert.Equal(0, f.khapp.GetLayersDatabases()(1).GetChildren()(1).Visibility)
               End Sub)
    End Sub
End Class
