''' <summary>
''' Checks the plot through Form1's private fields. It covers where the graph area lies beside the
''' lists, that entered points fall inside the plotting rectangle, and the third-difference scatter
''' view and its refusal of too few points. It also checks that resizing keeps a zoom while Refresh
''' restores the axes. Each test starts a form, enters data, drives menu items, lets queued messages
''' run with Application.DoEvents, reads fields by reflection and disposes the form.
''' </summary>
Public Class GraphTests
    <Fact>
    Public Sub EnteredDataArePlottedInsideTheGraphArea()
        Dim f = UI.Start()
        Try
            UI.Enter(f, UI.Sigmoid(40, 1, 5, 10, 1, 0.05))
            Dim g As Rectangle = UI.GetField(f, "g_area")
            Dim xy As Rectangle = UI.GetField(f, "xyarea")
            ' xyarea lies inside g_area, which lies inside the window, to the right of the data
            ' list and above the parameter list.
            Assert.True(f.ClientRectangle.Contains(g))
            Assert.True(g.Contains(xy))
            Assert.True(f.DataLV.Right < g.Left)
            Assert.True(f.ParListView.Top > g.Bottom)
            Assert.True(CBool(UI.GetField(f, "lgrph")))
            Dim dpt As Point() = UI.GetField(f, "dpt")
            For i = 0 To 39
                Assert.True(xy.Contains(dpt(i)), "point " & i)
            Next
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub DataScatterShowsTheThirdDifferencesAndUncheckingReturnsToTheData()
        Dim f = UI.Start()
        Try
            ' Doubling Y gives third differences y(i+3) - 3y(i+2) + 3y(i+1) - y(i) of 1, 2 and 4,
            ' one for each run of four points.
            UI.Enter(f, "1 1" & vbCrLf & "2 2" & vbCrLf & "3 4" & vbCrLf & "4 8" & vbCrLf & "5 16" & vbCrLf & "6 32")
            Dim ymax = UI.GetField(f, "ymax")
            f.MenuViewScatter.PerformClick()
            Application.DoEvents()
            ' 16 - 3·8 + 3·4 - 2 = 2, at the centre of X = 2..5
            Assert.Equal(New Single() {2.5, 3.5, 4.5}, UI.GetField(f, "X3d"))
            Assert.Equal(New Single() {1, 2, 4}, UI.GetField(f, "Y3d"))
            ' The largest difference is 4, and showing the differences leaves the data's ymax
            ' unchanged.
            Assert.True(UI.GetField(f, "y3dmax") < 5)
            Assert.Equal(ymax, UI.GetField(f, "ymax"))
            f.MenuViewScatter.PerformClick()
            Application.DoEvents()
            Assert.False(f.MenuViewScatter.Checked)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub DataScatterOfTooFewPointsWarnsAndUnchecksTheView()
        Dim f = UI.Start()
        Try
            ' Four points give a single third difference, and the view refuses this with one
            ' message.
            UI.Enter(f, "1 1" & vbCrLf & "2 2" & vbCrLf & "3 4" & vbCrLf & "4 8")
            UI.Answering(Sub() f.MenuViewScatter.PerformClick(), "OK")
            Assert.Equal(1, UI.Seen.Count)
            Assert.False(f.MenuViewScatter.Checked)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ResizeKeepsTheZoomAndResetRestoresTheAxes()
        Dim f = UI.Start()
        Try
            UI.Enter(f, UI.Sigmoid(40, 1, 5, 10, 1, 0.05))
            Dim xmin = UI.GetField(f, "xmin")
            Dim gaw As Integer = UI.GetField(f, "gaw")
            f.MenuViewZoomOut.PerformClick()
            Application.DoEvents()
            Dim zoomed = UI.GetField(f, "xmin")
            Assert.True(zoomed < xmin)
            f.Width += 100
            Application.DoEvents()
            Assert.Equal(gaw + 100, UI.GetField(f, "gaw"))
            Assert.Equal(zoomed, UI.GetField(f, "xmin"))
            ' The X scale is recomputed from the new plot width over the zoomed range kept from
            ' before.
            Assert.Equal(CDec(UI.GetField(f, "PlotWidth")) / (UI.GetField(f, "xmax") - zoomed), UI.GetField(f, "XScale"))
            f.MenuViewRefresh.PerformClick()
            Application.DoEvents()
            Assert.Equal(xmin, UI.GetField(f, "xmin"))
        Finally
            f.Dispose()
        End Try
    End Sub
End Class
