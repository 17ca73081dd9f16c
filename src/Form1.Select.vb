Option Strict Off
Option Explicit On

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private mdpt As Point   ' where the mouse went down; drawing routines overwrite ScratchPoint

#Region " Show and draw the selection box "

    Private Sub selectbox()
        If lgrph = False Then MenuViewSelectBox.Checked = False : Exit Sub
        ' With no box yet, the box spans the whole visible range, as selcancel falls back to.
        If sbx1.X = 0 And sbx2.X = 0 Then
            xsbx1 = xmin : xsbx2 = xmax : isbxlo = LowIndex : isbxhi = HighIndex
        End If
        SelBoxHelp()
        MenuViewZoomin.Enabled = True
        selboxdraw()
    End Sub

    Private Sub selboxdraw()
        Dim sp As Point = ScratchPoint
        ' The previous box is erased as in selcancel. calcY, under drawcalc, overwrites
        ' ScratchPoint, so it is put back.
        grph.DrawRectangle(gperase, selbox)
        drawdata()
        If lcalc Then drawcalc()
        ScratchPoint = sp
        ' The sides are set again from their X values, since zoom and resize change the scale.
        sbx1.X = PlotOriginX + (xsbx1 - xmin) * XScale
        sbx2.X = PlotOriginX + (xsbx2 - xmin) * XScale
        ' The box keeps one pixel inside the frame of xyarea, so erasing it leaves the frame.
        selbox = Rectangle.Intersect(New Rectangle(sbx1.X, xyarea.Top, sbx2.X - sbx1.X, xyarea.Height), Rectangle.Inflate(xyarea, -1, -1))
        grph.DrawRectangle(sbxp, selbox)
    End Sub

#End Region

#Region " Mouse down and up on the form "

    Private Sub Form1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        mdpt = e.Location
        ScratchPoint = e.Location : pt2 = e.Location
        lastact = 0
        ' A shift-click, or a right click with no data crosshair, on the graph restores an erased
        ' box. Any other click moves the box's closest side or marks the nearest point.
        If Not MenuViewSelectBox.Checked And xyarea.Contains(e.Location) _
            And ((ModifierKeys And Keys.Shift) = Keys.Shift Or (e.Button = MouseButtons.Right And Not idpton)) Then
            MenuViewSelectBox.Checked = True
            selectbox()
        Else
            selecting(0)
        End If
    End Sub

    Private Sub Form1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        ' A drag moves the side the mouse-down placed to where the button is released.
        If MenuViewSelectBox.Checked And e.Location <> mdpt Then
            ScratchPoint = mdpt : pt2 = e.Location
            selboxXset()
        End If
    End Sub

#End Region

End Class
