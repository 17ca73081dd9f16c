''' <summary>
''' Builds a form plotted on a 41-point sigmoid and drives the select-box tool with the form's own
''' mouse handlers. It checks, through private fields, which point indices the box holds and how
''' zooming uses them. It also checks that a click off the plot and a right click toggle the box,
''' and where the box is drawn after a resize.
''' </summary>
Public Class SelectBoxTests
    ' Data X runs from 2.5 to 7.5 in steps of 0.125.
    Private Function Plotted() As Form1
        Dim f = UI.Start()
        UI.Enter(f, UI.Sigmoid(41, 1, 5, 5, 0.5, 0.01))
        f.Refresh()
        ' Pending messages are processed so the plot is drawn before the tests read its layout
        ' fields through Pixel.
        Application.DoEvents()
        Return f
    End Function

    <Fact>
    Public Sub DraggingBothSidesSelectsThePointsInsideAndZoomInShowsJustThem()
        Dim f = Plotted()
        Try
            f.MenuViewSelectBox.PerformClick()
            Assert.True(f.MenuViewZoomin.Enabled)
            ' The box starts as the whole range: each side is dragged in from its end.
            UI.Mouse(f, "OnMouseDown", UI.Pixel(f, 2.45))
            ' The left side is released at 4.0625, between point 12 (X = 4.0) and point 13 (X =
            ' 4.125).
            UI.Mouse(f, "OnMouseUp", UI.Pixel(f, 4.0625))
            UI.Mouse(f, "OnMouseDown", UI.Pixel(f, 7.55))
            UI.Mouse(f, "OnMouseUp", UI.Pixel(f, 6.0625))
            ' With X = 2.5 + 0.125·i, a box from 4.0625 to 6.0625 holds indices 13 (4.125) through
            ' 28 (6.0).
            Assert.Equal(13, UI.GetField(f, "isbxlo"))
            Assert.Equal(28, UI.GetField(f, "isbxhi"))
            f.MenuViewZoomin.PerformClick()
            Application.DoEvents()
            Assert.Equal(13, UI.GetField(f, "LowIndex"))
            Assert.Equal(28, UI.GetField(f, "HighIndex"))
            ' After zooming, the axis ends lie within one step of the first and last boxed X.
            Assert.InRange(CDec(UI.GetField(f, "xmin")), 4.0D, 4.125D)
            Assert.InRange(CDec(UI.GetField(f, "xmax")), 6.0D, 6.125D)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ClickOutsideThePlotErasesTheBoxAndARightClickOnItRestoresIt()
        Dim f = Plotted()
        Try
            f.MenuViewSelectBox.PerformClick()
            UI.Mouse(f, "OnMouseDown", UI.Pixel(f, 5.3))
            UI.Mouse(f, "OnMouseUp", UI.Pixel(f, 5.3))
            Dim area = CType(UI.GetField(f, "xyarea"), Rectangle)
            ' This point is ten pixels left of the plot area, so it falls outside the plot.
            UI.Mouse(f, "OnMouseDown", New Point(area.Left - 10, area.Top + 10))
            UI.Mouse(f, "OnMouseUp", New Point(area.Left - 10, area.Top + 10))
            Assert.False(f.MenuViewSelectBox.Checked)
            Assert.False(f.MenuViewZoomin.Enabled)
            UI.Mouse(f, "OnMouseDown", UI.Pixel(f, 3.0), MouseButtons.Right)
            UI.Mouse(f, "OnMouseUp", UI.Pixel(f, 3.0), MouseButtons.Right)
            Assert.True(f.MenuViewSelectBox.Checked)
            ' The restored box keeps the side set by the first click at 5.3.
            Assert.InRange(CSng(UI.GetField(f, "xsbx2")), 5.25F, 5.35F)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AResizedGraphDrawsTheBoxAtItsDataValues()
        Dim f = Plotted()
        Try
            f.MenuViewSelectBox.PerformClick()
            UI.Mouse(f, "OnMouseDown", UI.Pixel(f, 4.0))
            UI.Mouse(f, "OnMouseUp", UI.Pixel(f, 4.0))
            f.Width += 100
            Application.DoEvents()
            Dim box = CType(UI.GetField(f, "selbox"), Rectangle)
            ' Pixel reads the current origin and scale, so the box edge must follow 4.0 under the
            ' widened scale.
            Assert.InRange(box.Left, UI.Pixel(f, 4.0).X - 1, UI.Pixel(f, 4.0).X + 1)
        Finally
            f.Dispose()
        End Try
    End Sub
End Class
