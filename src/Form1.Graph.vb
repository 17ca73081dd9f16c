Option Strict Off
Option Explicit On

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub fmtwndw()
        'lays out the graph area and the controls around it; iformw = 0 means new data or Reset
        Dim top0, bottom, i, ylw, lblh, hdr As Integer
        Dim newdata As Boolean

        If iformw = Width And iformh = Height Then Exit Sub
        top0 = ContinueBtn.Top + ContinueBtn.Height + 24
        bottom = Height - 76
        DataLV.Top = top0 : DataLV.Height = bottom - top0

        ' Parameter list column: label, list and A,B start box stacked up from the bottom.
        ABStartbox.Top = bottom - ABStartbox.Height
        ParListView.Top = ABStartbox.Top - ParListView.Height
        ParLVLbl.Top = ParListView.Top - ParLVLbl.Height
        ParLVLbl.Left = DataLV.Left + DataLV.Width + 12
        ParListView.Left = ParLVLbl.Left : ABStartbox.Left = ParLVLbl.Left

        ' Statistics boxes in rows beside the list, the trend box beside them.
        i = EstSTDBox.Height + 8
        EstSTDBox.Top = ParLVLbl.Top
        StdDevBox.Top = EstSTDBox.Top + i
        ChiSqBox.Top = StdDevBox.Top + i
        StdDev2Box.Top = ChiSqBox.Top + i
        OutRptBox.Top = StdDev2Box.Top + i
        CILbl.Top = OutRptBox.Top + i : CIVal.Top = CILbl.Top
        TValLbl.Top = CILbl.Top + i : TVALBox.Top = TValLbl.Top
        NValLbl.Top = TValLbl.Top + i : NValBox.Top = NValLbl.Top
        TRtbLbl.Top = ParLVLbl.Top
        TrendTextBox.Top = TRtbLbl.Top + TRtbLbl.Height
        TrendTextBox.Height = bottom - TrendTextBox.Top
        iformh = Height
        ' parreport reads iformw as the form width
        newdata = iformw = 0
        iformw = Width
        parreport(3)

        ' The graph area fills the space right of the data list and above the parameter list.
        If Not grph Is Nothing Then grph.Dispose()
        grph = CreateGraphics() : grphg = grph
        gax = DataLV.Left + DataLV.Width + 12 : gay = top0
        gaw = Width - 24 - gax : gah = ParLVLbl.Top - 12 - gay
        g_area = New Rectangle(gax, gay, gaw, gah)
        ' Room for the y values left, the x values below and the header strip above the plot box.
        lblh = Axfont.Height
        ylw = grph.MeasureString("-0.00000E+00", Axfont).Width
        hdr = xyfont.Height + 6
        Titlerec = New Rectangle(gax, gay, gaw, hdr)
        LbltextY = gay + 3
        xyarea = New Rectangle(gax + ylw, gay + hdr, gaw - ylw - 24, gah - hdr - lblh - 6)
        PlotOriginX = xyarea.Left : PlotWidth = xyarea.Width
        PlotOriginY = xyarea.Bottom : PlotHeight = xyarea.Height
        ReDim cpts(PlotWidth), ucpts(PlotWidth), dpt(nval)

        If newdata Then
            setxaxis()
        Else
            ' a resize keeps the zoomed x range
            XScale = PlotWidth / (xmax - xmin)
            idw = PlotWidth / (HighIndex - LowIndex)
            idw = Int(Math.Sqrt(idw) / 2)
            idw = 2 * idw + 1
            If idw > 7 Then idw = 7
        End If
        setyaxis()
        Invalidate()

    End Sub

    Private Sub Grafit()
        'window, plot axes, gridlines, & labels
        grph.SetClip(g_area)
        grph.FillRectangle(Brushes.White, g_area)
        grph.DrawRectangle(gpn, xyarea)
        Tick()
        drawdata()
        lgrph = True

    End Sub

    Private Sub G3d()
        'Data Scatter view: third differences of the data from LowIndex to HighIndex
        Dim i, k, n As Integer
        Dim ydp, ylo, yhi As Single

        ' H - L + 1 points give H - L - 2 third differences, indexes 0 to n.
        n = HighIndex - LowIndex - 3
        If n < 1 Then
            ' Unchecked first: the message box lets a paint run, which would call G3d again.
            MenuViewScatter.Checked = False
            MsgBox("At least five points are needed to show the data scatter.")
            Invalidate()
            Exit Sub
        End If
        ReDim X3d(n), Y3d(n)
        For i = 0 To n
            k = LowIndex + i
            ' X at the centre of the four points; each Y is scaled by √w as in thirddif.
            X3d(i) = (XData(k + 1) + XData(k + 2)) / 2
            Y3d(i) = YData(k + 3) * Math.Sqrt(Weights(k + 3)) - 3 * YData(k + 2) * Math.Sqrt(Weights(k + 2)) _
                + 3 * YData(k + 1) * Math.Sqrt(Weights(k + 1)) - YData(k) * Math.Sqrt(Weights(k))
        Next i
        ylo = Y3d(0) : yhi = Y3d(0)
        For i = 1 To n
            ylo = Math.Min(ylo, Y3d(i))
            yhi = Math.Max(yhi, Y3d(i))
        Next i
        If yhi = ylo Then yhi += 1 : ylo -= 1
        ' 10 pixels worth of range on each side, as setyaxis does
        ydp = 10 * (yhi - ylo) / PlotHeight
        ymin = ylo - ydp : ymax = yhi + ydp
        YScale = PlotHeight / (ymax - ymin)

        grph.SetClip(g_area)
        grph.FillRectangle(Brushes.White, g_area)
        grph.DrawRectangle(gpn, xyarea)
        Tick()
        grph.SetClip(xyarea)
        Draw3dData()
        grph.SetClip(g_area)
        ' Draw3dData kept the scatter scale in y3dmin, y3dmax and y3ds; the axes return to the data.
        setyaxis()

    End Sub

End Class
