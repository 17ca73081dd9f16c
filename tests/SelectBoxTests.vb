Public Class SelectBoxTests
    ' Data X runs from 2.5 to 7.5 in steps of 0.125.
    Private Function Plotted() As Form1
        Dim f = UI.Start()
        UI.Enter(f, UI.Sigmoid(41, 1, 5, 5, 0.5, 0.01))
        f.Refresh()
        Application.DoEvents()
        Return f
    End Function

    ' Raises the form's own mouse event, as a press or release on the form does.
    Private Sub Mouse(f As Form1, name As String, p As Point, Optional button As MouseButtons = MouseButtons.Left)
        GetType(Control).GetMethod(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {New MouseEventArgs(button, 1, p.X, p.Y, 0)})
        Application.DoEvents()
    End Sub

    ' The pixel on the middle line of the plot at data value x.
    Private Function Pixel(f As Form1, x As Double) As Point
        Dim area = CType(UI.GetField(f, "xyarea"), Rectangle)
        Dim px = CInt(UI.GetField(f, "PlotOriginX")) + (x - CDec(UI.GetField(f, "xmin"))) * CDec(UI.GetField(f, "XScale"))
        Return New Point(CInt(px), area.Top + area.Height \ 2)
    End Function

    <Fact>
    Public Sub DraggingBothSidesSelectsThePointsInsideAndZoomInShowsJustThem()
        Dim f = Plotted()
        Try
            f.MenuViewSelectBox.PerformClick()
            Assert.True(f.MenuViewZoomin.Enabled)
            ' The box starts as the whole range: each side is dragged in from its end.
            Mouse(f, "OnMouseDown", Pixel(f, 2.45))
            Mouse(f, "OnMouseUp", Pixel(f, 4.0625))
            Mouse(f, "OnMouseDown", Pixel(f, 7.55))
            Mouse(f, "OnMouseUp", Pixel(f, 6.0625))
            Assert.Equal(13, UI.GetField(f, "isbxlo"))
            Assert.Equal(28, UI.GetField(f, "isbxhi"))
            f.MenuViewZoomin.PerformClick()
            Application.DoEvents()
            Assert.Equal(13, UI.GetField(f, "LowIndex"))
            Assert.Equal(28, UI.GetField(f, "HighIndex"))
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
            Mouse(f, "OnMouseDown", Pixel(f, 5.3))
            Mouse(f, "OnMouseUp", Pixel(f, 5.3))
            Dim area = CType(UI.GetField(f, "xyarea"), Rectangle)
            Mouse(f, "OnMouseDown", New Point(area.Left - 10, area.Top + 10))
            Mouse(f, "OnMouseUp", New Point(area.Left - 10, area.Top + 10))
            Assert.False(f.MenuViewSelectBox.Checked)
            Assert.False(f.MenuViewZoomin.Enabled)
            Mouse(f, "OnMouseDown", Pixel(f, 3.0), MouseButtons.Right)
            Mouse(f, "OnMouseUp", Pixel(f, 3.0), MouseButtons.Right)
            Assert.True(f.MenuViewSelectBox.Checked)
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
            Mouse(f, "OnMouseDown", Pixel(f, 4.0))
            Mouse(f, "OnMouseUp", Pixel(f, 4.0))
            f.Width += 100
            Application.DoEvents()
            Dim box = CType(UI.GetField(f, "selbox"), Rectangle)
            Assert.InRange(box.Left, Pixel(f, 4.0).X - 1, Pixel(f, 4.0).X + 1)
        Finally
            f.Dispose()
        End Try
    End Sub
End Class
