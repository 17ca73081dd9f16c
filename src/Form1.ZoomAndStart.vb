' Handles the data plot's selection box, zoom in/out/restore, point picking by mouse or list keys,
' the hover label, and the setup that starts a curve fit. They share form-level state: the visible
' index window LowIndex..HighIndex, the box edges in pixels (sbx1, sbx2), data units (xsbx1,
' xsbx2) and indices (isbxlo, isbxhi), and the xmin/xmax/XScale mapping. Zoom and restore change
' the window, then call zoom, which rescans the data scatter, calls selcancel to erase the box and
' repaints. Start packs the in-fit points with xinyin, estimates scatter with thirddif, then
' estimates starting values.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Winform Designer Generated Code "

#End Region

#Region " Declarations "

#End Region

#Region " Selection box help text "

    Private Sub SelBoxHelp()
        ' firstShow starts True, so the first call always shows the help. After that, help
        ' appears only while the trend box is empty.
        Static firstShow As Boolean = True
        If TrendTextBox.Text = "" Or firstShow Then
            ' Saves whatever the trend box held so selcancel can put it back when the box is
            ' erased.
            TRtbtxt = TrendTextBox.Text
            TrendTextBox.Text = "To select a region of data:" & ControlChars.CrLf _
            & "   Drag either side of the displayed selection box or" & ControlChars.CrLf _
            & "   Click anywhere on the graph. The closest side moves to the spot clicked" & ControlChars.CrLf _
            & "Erasing the Box" & ControlChars.CrLf _
            & "   Uncheck the select data box item on the view menu by clicking it, or" & ControlChars.CrLf _
            & "   Click anywhere on the TALDEMEX window outside the area of the graph" & ControlChars.CrLf _
            & "Restoring an erased box" & ControlChars.CrLf _
            & "   Check the Select Data Box item on the view menu" & ControlChars.CrLf _
            & "   or click on any point on the graph while holding down the shift key" & ControlChars.CrLf _
            & "   or, if no data crosshair is displayed, right click on the graph" & ControlChars.CrLf _
            & "Zoom in on View Menu to restrict data to be analyzed" & ControlChars.CrLf _
            & "Use data selection box to identify the interface region to Start" & ControlChars.CrLf _
            & "See Help Menu:  'Selecting Data' for more information"
            TRtbLbl.Visible = True
            TrendTextBox.Visible = True
            firstShow = False
        End If
    End Sub

#End Region

#Region " Mouse Down on graph to set ScratchPoint / mouse move to set pt2 / reverse for pixel location of ScratchPoint to be < pt2 / Draw box "

    ''' <summary>
    ''' Moves the selection box edge nearest the press point to the current pointer position, keeps
    ''' the edges ordered, converts them to data units and, for an ordinary selection, finds the
    ''' data indices they enclose.
    ''' </summary>
    Private Sub selboxXset()
        Dim i As Integer, ipt1 As Integer
        Dim ptb As Point
        ' Does nothing until a graph has been drawn; also unchecks the interval views, since a new
        ' box replaces them.
        If lgrph = False Then Exit Sub
        MenuViewInterval.Checked = False
        MenuViewMSI.Checked = False

        ' both points must be inside the plot area
        If ScratchPoint.X < xyarea.Left Or ScratchPoint.X > xyarea.Left + xyarea.Width _
            Or pt2.X < xyarea.Left Or pt2.X > xyarea.Left + xyarea.Width Then
            ' A press or drag outside the plot area erases the box instead of moving it.
            selcancel()
            Exit Sub
        End If
        If ScratchPoint.Y < xyarea.Top Or ScratchPoint.Y > xyarea.Top + xyarea.Height _
             Or pt2.Y < xyarea.Top Or pt2.Y > xyarea.Top + xyarea.Height Then
            selcancel()
            Exit Sub
        End If

        'reset pixel location for ends of selection box if necessary ... closest moves
        If pt2.X <> sbx2.X Then
            ipt1 = 1
            If Math.Abs(ScratchPoint.X - sbx2.X) < Math.Abs(ScratchPoint.X - sbx1.X) Then
                ipt1 = 2
            End If
            If ipt1 = 1 Then
                sbx1.X = pt2.X
            Else
                sbx2.X = pt2.X
            End If
        End If
        ' reverse if necessary so sbx1 is always < sbx2
        If sbx2.X < sbx1.X Then
            ' Swapping whole points keeps sbx1 the left edge even after one edge is dragged past
            ' the other.
            ptb = sbx1 : sbx1 = sbx2 : sbx2 = ptb
        End If
        'reset X values
        xsbx1 = xmin + (sbx1.X - PlotOriginX) / XScale
        xsbx2 = xmin + (sbx2.X - PlotOriginX) / XScale

        'normal select for estimate draw: reset selection box data pt index
        If lastact = 0 Then
            ' The loops treat XData as ascending: isbxlo is the first point at or right of the
            ' left edge, isbxhi the last at or left of the right edge, defaulting to HighIndex
            ' when no point lies beyond it.
            isbxhi = HighIndex
            For i = LowIndex To HighIndex
                If XData(i) >= xsbx1 Then
                    isbxlo = i
                    Exit For
                End If
            Next
            For i = isbxlo + 1 To HighIndex
                If XData(i) > xsbx2 Then
                    isbxhi = i - 1
                    Exit For
                End If
            Next
        End If
        selboxdraw() 'draw selection box
    End Sub

#End Region

#Region " Cancel Select box "

    ''' <summary>
    ''' Erases the selection box, puts back the trend text saved by SelBoxHelp (or hides the empty
    ''' box), redraws data and any fitted curve, and resets the box selection to the whole window
    ''' while zoomed.
    ''' </summary>
    Private Sub selcancel()
        'erase selection box & reset defaults
        MenuViewSelectBox.Checked = False
        MenuViewZoomin.Enabled = False
        If Len(Trim(TRtbtxt)) > 0 Then
            TrendTextBox.Text = TRtbtxt
        Else
            TrendTextBox.Text = ""
            TRtbLbl.Visible = False
            TrendTextBox.Visible = False
        End If
        ' Drawing the rectangle again with the erase pen wipes the box outline before the data are
        ' redrawn over it.
        grph.DrawRectangle(gperase, selbox)
        grph.FillRectangle(Brushes.White, Titlerec)
        drawdata()
        If lcalc Then drawcalc()
        ' Restore is enabled only while zoomed, so the box range falls back to the full zoomed
        ' window there.
        If MenuViewRestore.Enabled Then
            isbxlo = LowIndex : isbxhi = HighIndex : xsbx1 = xmin : xsbx2 = xmax
        End If

    End Sub

#End Region

#Region " View Menu click Zoom In / Zoom Out / Zoom Restore "

    Private Sub MenuViewZoomin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewZoomin.Click
        zoominsetup()
    End Sub

    ''' <summary>
    ''' Makes the box contents the new window: the index range and x limits come from the box, and
    ''' XScale is recomputed so xmin..xmax spans PlotWidth.
    ''' </summary>
    Private Sub zoominsetup()
        LowIndex = isbxlo
        HighIndex = isbxhi
        xmin = xsbx1
        xmax = xsbx2
        XScale = PlotWidth / (xmax - xmin)
        ' Marker size grows with the pixels available per point: 800 pixels over 50 points gives
        ' 16, square root 4, halved 2, doubled plus one 5; from 36 pixels per point upward it caps
        ' at 7.
        idw = PlotWidth / (HighIndex - LowIndex + 1)
        idw = Math.Sqrt(idw) / 2
        idw = (2 * idw) + 1
        If idw > 7 Then idw = 7
        MenuViewInterval.Checked = False
        MenuViewMSI.Checked = False
        MenuViewRestore.Enabled = True
        MenuViewZoomOut.Enabled = True
        ' sync data listview with selected points
        DataLV.Items(LowIndex).Selected = True
        DataLV.Items(LowIndex).EnsureVisible()
        DataLV.Items(LowIndex).Focused = True

        zoom()
    End Sub

    ''' <summary>
    ''' Widens the x range by a tenth of its span on each side: 0..100 becomes -10..110, so each
    ''' click shows 20% more range.
    ''' </summary>
    Private Sub MenuViewZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewZoomOut.Click
        Dim i As Integer, xadd As Single
        xadd = (xmax - xmin) / 10
        xmax = CSng(xmax) + xadd
        xmin = CSng(xmin) - xadd
        XScale = PlotWidth / (xmax - xmin)
        ' LowIndex becomes the first point above the new xmin (0 if none), HighIndex the last
        ' point not above xmax, scanning XData as ascending.
        LowIndex = 0 : HighIndex = nval
        For i = 0 To nval
            If XData(i) > xmin Then
                LowIndex = i : Exit For
            End If
        Next i
        For i = LowIndex To nval
            If XData(i) > xmax Then Exit For
            HighIndex = i
        Next i
        ' idw uses the LowIndex..HighIndex range the loops above found.
        idw = PlotWidth / (HighIndex - LowIndex + 1)
        idw = Math.Sqrt(idw) / 2
        idw = (2 * idw) + 1
        If idw > 7 Then idw = 7
        ' Zooming out only widens the range, so restoring the full view is always possible
        ' afterwards.
        MenuViewRestore.Enabled = True  ' always possible to restore the zoomout cuz doesn't change points
        zoom()
    End Sub

    Private Sub MenuViewRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewRestore.Click
        ' Full view is the whole data array, indices 0 to nval; the axis is then reset and the
        ' menus return to the unzoomed state.
        LowIndex = 0 : HighIndex = nval
        setxaxis()
        MenuViewRestore.Enabled = False
        MenuViewInterval.Checked = False
        MenuViewMSI.Checked = False
        zoom()
    End Sub

#End Region

#Region " Toolbar buttons pressed to change display options in menus (selected by menu clicks) "

    ''' <summary>
    ''' Common tail for every change of the visible window: disables Zoom In until a new box exists,
    ''' refreshes the scatter estimate if it is showing, resets the y axis, erases the box and
    ''' queues a repaint.
    ''' </summary>
    Private Sub zoom()
        Dim i1 As Integer, i2 As Integer
        MenuViewZoomin.Enabled = False
        If EstSTDBox.Visible Then
            ' xinyin rewrites isbxlo and isbxhi as packed indices for thirddif, so their data
            ' indices are taken back from i1 and i2 once the scatter is recomputed.
            xinyin(i1, i2)
            thirddif()
            isbxlo = i1 : isbxhi = i2
            EstSTDBox.Text = "Data Scatter = " & FormatParameter(s3diff, 0, 4, ney)
        End If
        setyaxis()
        selcancel()   'erase selection box & reset defaults
        StatusMessage = "from zoom"
        Invalidate()
    End Sub

    Private Sub Form1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
    End Sub

#End Region

#Region " Scroll through listview with 'cursor' and update idpt position for the baseline marker "

    ''' <summary>
    ''' Keyboard navigation of the data list: Delete and Insert act on points, Left and Right step
    ''' the highlighted point within the window.
    ''' </summary>
    Private Sub DataLV_KeyDown1(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataLV.KeyDown
        ' Control key combinations are left to the list's own handling.
        If e.Control Then Exit Sub
        Dim i As Integer, ipt As Integer = 0
        If DataLV.SelectedItems.Count > 0 Then
            iDataLV = DataLV.SelectedIndices(0)
            ' A list selection outside a zoomed window first restores the full view, with the same
            ' steps as the Restore menu.
            If iDataLV < LowIndex Or iDataLV > HighIndex Then
                If MenuViewRestore.Enabled Then
                    LowIndex = 0
                    HighIndex = nval
                    setxaxis()
                    MenuViewRestore.Enabled = False
                    MenuViewInterval.Checked = False
                    MenuViewMSI.Checked = False
                    zoom()
                End If
            End If
        Else
            iDataLV = LowIndex
        End If
        If e.KeyCode = Keys.Delete Then
            ' With a box present and no crosshair, Delete applies igdatum to every in-fit point in
            ' the box range; otherwise only to the selected point isel, if it is in the fit.
            ' Insert below mirrors this for points with infit 0.
            If MenuViewZoomin.Enabled And idpton = False Then
                For i = isbxlo To isbxhi
                    If infit(i) = 1 Then
                        igdatum(i)
                    End If
                Next i
            ElseIf isel >= 0 Then
                If infit(isel) = 1 Then
                    igdatum(isel)
                End If
            End If
        ElseIf e.KeyCode = Keys.Insert Then
            If MenuViewZoomin.Enabled And idpton = False Then
                For i = isbxlo To isbxhi
                    If infit(i) = 0 Then
                        igdatum(i)
                    End If
                Next i
            ElseIf isel >= 0 Then
                If infit(isel) = 0 Then
                    igdatum(isel)
                End If
            End If
        ElseIf e.KeyCode = Keys.Left Then
            ipt = -1
            ' Steps stop at the window ends, so the cursor never leaves LowIndex..HighIndex.
            If iDataLV > LowIndex Then iDataLV += ipt
        ElseIf e.KeyCode = Keys.Right Then
            ipt = 1
            If iDataLV < HighIndex Then iDataLV += ipt
        ElseIf e.KeyCode = Keys.Home Then
            iDataLV = LowIndex
        ElseIf e.KeyCode = Keys.End Then
            iDataLV = HighIndex
        End If
        ' Only Left and Right set ipt, so only they reach the reselection below.
        If ipt = 0 Then Exit Sub
        lastact = 1
        ' Both points set to the chosen data point's pixel so selecting treats it like a click on
        ' that point.
        ScratchPoint = dpt(iDataLV) : pt2 = dpt(iDataLV)
        selecting(1)        '1= called from keydown
    End Sub

    Private Sub DataLV_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataLV.LostFocus
        ' Removes the point crosshair once the list no longer has focus.
        If idpton Then idpt_erase()
    End Sub

    ''' <summary>
    ''' Handles a press on the graph or a keyboard step: moves the selection box if it is shown and
    ''' the call is a press, otherwise finds the data point to highlight.
    ''' </summary>
    Private Sub selecting(ByVal icon As Integer) 'from mousedown or keydown
        'click to set dragable pointer for selection box or show vertical line
        ' icon  =0 from mouse down; =1 from keyboard selection
        Dim i As Integer, d As Integer, dpmin As Integer, ipdmin As Integer
        If lgrph = False Then Exit Sub
        If MenuViewSelectBox.Checked And icon = 0 Then
            selboxXset()
            Exit Sub
        End If
        ' A press while the scatter view is on just turns that view off and repaints.
        If MenuViewScatter.Checked Then
            MenuViewScatter.Checked = False
            StatusMessage = "from selecting when menuviewscatter is checked"
            Invalidate()
            Exit Sub
        End If
        dsel = False
        clickpt = ScratchPoint
        ' only do something if click in graph area
        If clickpt.X > PlotOriginX And clickpt.X < PlotOriginX + PlotWidth And clickpt.Y < PlotOriginY And clickpt.Y > PlotOriginY - PlotHeight Then

            ' find nearest point to clickpt
            dpmin = PlotWidth
            If icon = 0 Then
                For i = 0 To nval
                    d = Math.Sqrt((dpt(i).X - clickpt.X) _
                    * (dpt(i).X - clickpt.X) + (dpt(i).Y - clickpt.Y) _
                    * (dpt(i).Y - clickpt.Y))
                    If d < dpmin Then
                        dpmin = d : ipdmin = i
                    End If
                Next
            Else        'key board selection: use selected item 
                ipdmin = iDataLV
                dpmin = 0
            End If

            ' Reset idpt position...if point clicked is within idw of a point
            ' The hit radius is three marker widths, so with idw = 5 a click must land within 15
            ' pixels. Keyboard selection sets dpmin to 0, so it always selects.
            If dpmin < 3 * idw Then
                dsel = True
                ' The matching list row is selected and scrolled into view, and the click point
                ' snaps to the data point.
                DataLV.Items(ipdmin).Selected = True
                DataLV.Items(ipdmin).EnsureVisible()
                DataLV.Items(ipdmin).Focused = True
                HighlightPoint(ipdmin)    ' draw crosshairs at dpt(ipdmin), update idpt, idpton
                clickpt = dpt(ipdmin)
            Else
                dsel = False
                HighlightPoint(-1)     'erase id
            End If

            'set selection box right limit again if active... always at end
            If MenuViewSelectBox.Checked Then
                selboxdraw()
            End If
        Else
            ' Pressing outside the plot area only clears any crosshair.
            If idpton Then
                idpt_erase()
                Exit Sub
            End If
        End If
    End Sub

#End Region

#Region " Label for the top .... putting it here permits it to be placed in both the resizing and the mouse move plotting when hovering "

    
    ''' <summary>
    ''' Builds and draws the hover label for point ival or for the crosshair position, adding
    ''' derivative, uncertainty or outlier information according to the view state.
    ''' </summary>
    Private Sub Toplabel(ByVal ival As Integer)
        Dim sgn As Integer, xstd As Single
        Dim Yscat As String, Yval As Single
        If dsel = True Then
            XVAL = XData(ival) : Yval = YData(ival)
        Else
            ' Without a selected point the crosshair pixel is mapped back to data units; Y is
            ' flipped because pixel Y grows downward.
            XVAL = xmin + ((idpt.X - PlotOriginX) / XScale)
            Yval = ymin + ((PlotOriginY - idpt.Y) / YScale)
        End If

        DERIV(iitr)

        ' point index ival to xylbl
        grph.SetClip(g_area)
        ' With a fitted curve a selected point is reported as the residual observed minus
        ' calculated.
        If dsel = True And lcalc = True Then Yval -= YCalculated
        xylbl = strxyc(XVAL, Yval, dsel)

        If drawDon Then
            Dim dv As Single
            ' Logistic-shaped value: at XVAL = Coefficients(2) the exponential is 1, so dv equals
            ' Coefficients(3).
            dv = 2 * Coefficients(3) / (1 + Math.Exp(Coefficients(4) * (XVAL - Coefficients(2))))
            parval = FormatParameter(dv, tval * U(3), 0, 0)
            xylbl &= " D = " & parval
        Else
            'plot obs - calc or observed or calculated y value value (if not drawanderiv)
            If derivon Then
                Dim ipar As Integer
                ipar = ParListView.SelectedIndices(0)
                DERIV(iitr)
                xylbl = xylbl & " dY/d" & Trim(parname(idderiv)) & " = " & FormatParameter(Gradients(ipar), 0, 3, npexp(ipar))
            ElseIf dsel = True And iitr > 0 And fitvalid And lcalc = True Then
                ' sgn is -1 for a point in the fit and +1 for one left out, so the curve's
                ' uncertainty uyc is subtracted or added to the point's scatter; Math.Abs keeps
                ' the root real.
                sgn = 1 - 2 * infit(ival)
                xstd = Math.Sqrt(Math.Abs(Weights(ival) * StandardDeviation * StandardDeviation + sgn * uyc * uyc))
                Yscat = FormatParameter(Yval, xstd, 0, ney)
                xylbl = xylbl & " ± " & clval
                If ifout(ival) = 0 And MenuViewOutliers.Checked Then
                    Dim z As Single
                    z = Math.Abs((YData(ival) - YCalculated) / xstd)
                    Dim pct As Single
                    ' Two-sided tail percentage of the standardized residual: z = 1.96 gives about
                    ' 5%.
                    pct = 200 * (1 - NormalCdf(z))
                    xylbl = xylbl & " (" & FormatParameter(pct, pct, 3, 0) & "%)"
                    ' Each such outlier label is also appended to the trend box.
                    TrendTextBox.Text = TrendTextBox.Text & ControlChars.CrLf & xylbl
                End If
            ElseIf fitvalid Then
                Yscat = FormatParameter(YCalculated, uyc * tval, 0, ney)
                xylbl = xylbl & " Y(calc) = " & FormatParameter(YCalculated, uyc, 0, ney) & " ± " & clval
            End If
        End If
        Dim offst As Integer
        offst = idpt.X
        XYLblsize = grph.MeasureString(xylbl, xyfont)
        ' Shifts the label left so its right end stays at the plot's right edge.
        If offst + XYLblsize.Width > xyarea.Left + xyarea.Width Then
            offst = xyarea.Left + xyarea.Width - XYLblsize.Width
        End If
        grph.FillRectangle(Brushes.White, Titlerec)
        grph.DrawString(xylbl, xyfont, Brushes.Black, offst, LbltextY)
    End Sub

    ''' <summary>
    ''' Formats the x and y of the label, passing one pixel's share of each axis range (for example
    ''' 100 units over 500 pixels gives 0.2) as FormatParameter's second argument, and names y by
    ''' the active view.
    ''' </summary>
    Private Function strxyc(ByVal Xrpt As Single, ByVal Yrpt As Single, ByVal dsel As Boolean) As String
        Dim xstr As String, ystr As String, rxs As Single, rys As Single
        rxs = (xmax - xmin) / xyarea.Width
        xstr = FormatParameter(Xrpt, rxs, 0, nex)
        rys = (ymax - ymin) / xyarea.Height
        ystr = FormatParameter(Yrpt, rys, 0, ney)
        If MenuViewScatter.Checked Then
            strxyc = " X = " + xstr + ", 3rd Difference = " + ystr
        ElseIf MenuViewResiduals.Checked Then
            If dsel = True Then
                strxyc = " X = " + xstr + ", Y(obs)-Y(calc) = " + ystr
            Else
                strxyc = " X = " + xstr + ", Y(clicked) = " + ystr
            End If
        Else
            If dsel = True Then
                If lcalc = True Then
                    strxyc = " X = " + xstr + ", Y(obs)-Y(calc) = " + ystr
                Else
                    strxyc = " X = " + xstr + ", Y = " + ystr
                End If
            Else
                strxyc = " X = " + xstr + ", Y(clicked) = " + ystr
            End If
        End If
        Return strxyc
    End Function

#End Region

#Region " Start button, checkbox, setup for the start of a curve fit "


    Private Sub ABStartbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ABStartbox.CheckedChanged
        SlopeSet()
    End Sub

    ''' <summary>
    ''' Ties parameters 5 and 6 to the checkbox; unchecking it zeroes every coefficient from 5 to
    ''' npar and blanks their list columns 1 to 4.
    ''' </summary>
    Private Sub SlopeSet()
        ParListView.Items(5).Checked = ABStartbox.Checked
        ParListView.Items(6).Checked = ABStartbox.Checked
        If ABStartbox.Checked = False Then
            Dim ipar As Integer, j As Integer
            For ipar = 5 To npar
                Coefficients(ipar) = 0
                For j = 1 To 4
                    ParListView.Items(ipar).SubItems(j).Text = ""
                Next
                ParListView.Items(ipar).Checked = False
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the fit flags: parameters 0 to 6 are fitted when checked, and a checked one gets
    ''' its coefficient zeroed; parameters above 6 are never fitted and always zeroed.
    ''' </summary>
    Private Sub resetIFCHK()
        Dim i As Integer
        ParListView.Items(5).Checked = ABStartbox.Checked
        ParListView.Items(6).Checked = ABStartbox.Checked
        For i = 0 To npar
            StandardErrors(i) = 0
            If i < 7 Then
                If ParListView.Items(i).Checked = True Then
                    IFCHK(i) = 1
                    Coefficients(i) = 0
                Else
                    IFCHK(i) = 0
                End If
            Else
                IFCHK(i) = 0
                Coefficients(i) = 0
            End If
            ' Column 1 is cleared only for zero coefficients, so fixed unchecked values stay
            ' displayed; the other columns are always cleared.
            If Coefficients(i) = 0 Then ParListView.Items(i).SubItems(1).Text = ""
            ParListView.Items(i).SubItems(2).Text = ""
            ParListView.Items(i).SubItems(3).Text = ""
            ParListView.Items(i).SubItems(4).Text = ""
        Next i
    End Sub

    ''' <summary>
    ''' fitvalid stays False while start runs and is set True only after it returns.
    ''' </summary>
    Private Sub StartBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartBtn.Click
        rptest = True
        MenuViewScatter.Checked = False
        resetIFCHK()
        fitvalid = False
        start()
        fitvalid = True
        MenuViewANotes.Enabled = True
    End Sub

    ''' <summary>
    ''' Clears fit state, resets the view menus when rptest is set and special is off, packs the
    ''' in-fit data, estimates the scatter and starting values, then reports them.
    ''' </summary>
    Private Sub start()
        unstable = False
        lcalc = False
        Dodivrg = False
        Xodivrg = False
        partialif = False
        nitr = 0
        'reset menu items ands controls so only start is available
        If special = False And rptest Then
            MenuViewResiduals.Checked = False ' residual button 'going down: restore y axis etc. 
            setyaxis()
            Grafit()
            MenuViewTrends.Checked = False  'reset respond to start
            MenuViewCLimits.Checked = False
            MenuViewErrorBars.Checked = False
            MenuViewInterval.Checked = False
            MenuViewMSI.Checked = False
            MenuViewResiduals.Enabled = False
            MenuViewTrends.Enabled = False
            MenuViewCLimits.Enabled = False
            MenuViewErrorBars.Enabled = False
            MenuViewInterval.Enabled = False
            MenuViewMSI.Enabled = False
            MenuViewBaseline.Enabled = False
            MenuToolsStatistics.Enabled = False
            CILbl.Visible = False
            CIVal.Visible = False
            TValLbl.Visible = False 'curve fit statistic labels not visible
            TVALBox.Visible = False
            TRtbLbl.Visible = True
            NValBox.Visible = False
            NValLbl.Visible = False
            TrendTextBox.Visible = True
            TRtbLbl.Visible = True
        End If
        Dim i As Integer, i2 As Integer, i1 As Integer
        'setup for the call to estim
        xinyin(i1, i2)  ' ... initialize XInput, YInput, Win, nxyin ... reset isbxlo, isbxhi for XInput, YInput, Win
        thirddif()
        ' estimate starting values in estim
        iitr = 0 'so partial derivatives are computed for the starting graph in estim
        ' With a selection box shown, estimates come from estim2 and the box range; otherwise
        ' estim1 is used.
        If MenuViewSelectBox.Checked Then   'select box i.e. set x range for estimates
            estim2()
            Estimon = False
        Else
            estim1()
        End If
        ' Puts back the data indices that xinyin replaced with packed ones.
        isbxlo = i1 : isbxhi = i2
        If special = False And rptest = True Then 'when start is chosen from menu this clears a horrible blue square in the upper left
            drawcalc()
        End If
        i = 0
        nparfit = 0
        started = True 'start has been done
        If special = False Then            ' while multipoint isn't choosen
            EstSTDBox.Text = "Data Scatter = " & FormatParameter(s3diff, 0, 4, ney)
            parreport(1) 'calls grafit and displays estimates StandardErrors(i)
            ParLVLbl.Visible = True
            EstSTDBox.Visible = True
            MenuViewOutliers.Enabled = True
            StdDevBox.Text = "Residual Standard Deviation = " & FormatParameter(StandardDeviation, 0, 4, ney)
            StdDevBox.Width = EstSTDBox.Width
            StdDevBox.Visible = True
            ChiSqBox.Visible = False
            StdDev2Box.Visible = False
            OutRptBox.Visible = False
            CILbl.Visible = False
            CIVal.Visible = False
            TVALBox.Visible = False
            TValLbl.Visible = False
            NValBox.Visible = False
            NValLbl.Visible = False
            MenuCopyResults.Enabled = True
            MenuViewResiduals.Enabled = True
            TrendTextBox.Visible = True
            TRtbLbl.Visible = True
            lgrph = True
            'coefficients are reported in parreport and drawn in baseline here grafit requires class val
            lcalc = True
        End If
        ' Bad starting estimates leave a hint in the trend box and set dontpaint.
        If unstable Then
            TrendTextBox.Text &= "The initial estimates generated by the program appear to be irrational.  Suggest identifying the interface region with the data selection box and while it is displayed, restart the analysis."
            dontpaint = True
            Exit Sub
        End If
    End Sub

#End Region

#Region " Setup data for estimations: XData, YData ... XInput, YInput, Win, nxyin ... about current selection box "

    ''' <summary>
    ''' Packs the in-fit points of the window into XInput, YInput and Win, returning the box's data
    ''' indices in i1, i2 and replacing isbxlo, isbxhi with packed indices.
    ''' </summary>
    Private Sub xinyin(ByRef i1 As Integer, ByRef i2 As Integer)
        'XData, YData, Weights arrays assumed to have no missing points between 0 and nval
        'setup XInput, YInput, Win, nxyin: the x, y and w arrays in the selection box region defined by 
        '   isbxlo and isbxhi to global arrays XData, YData, and Weights defined by LowIndex and HighIndex
        Dim i As Integer, k As Integer
        k = -1
        For i = LowIndex To HighIndex
            If infit(i) = 1 Then
                k += 1
                XInput(k) = XData(i)
                YInput(k) = YData(i)
                Win(k) = Weights(i)
            End If
            ' With LowIndex 0, point 2 excluded and isbxlo 5, the packed positions are 0,1,2,3,4,
            ' so isbxlo becomes 4 and i1 is 5; an excluded box end takes the previous included
            ' point's position.
            If i = isbxlo Then i1 = isbxlo : isbxlo = k
            If i = isbxhi Then i2 = isbxhi : isbxhi = k
        Next i
        ' nxyin is the last packed index, not a count; it is -1 when no point is in the fit.
        nxyin = k
    End Sub

#End Region

#Region " Reset standard deviation based on third order differences"

    ''' <summary>
    ''' Estimates the data scatter s3diff from weighted third differences, then recomputes it
    ''' without the largest jump and keeps that value if it is under half.
    ''' </summary>
    Private Sub thirddif()
        'estimate statistics from subtracting adjacent values to estimate variation
        '   from drift in the average y value... 
        'drift is expected to be ydif(i) = a0 + a1x + a2xx + a3xxx; if ydif is over 
        'three times the avg of the other 2s^2, it  is considered an outlier
        Dim i As Integer, k As Integer, xm As String
        Dim dymax As Single, sum As Single, sum3 As Single
        Dim dy As Single, dy3 As Single
        sum = 0 : dymax = 0
        For i = 1 To nxyin
            dy = YInput(i) - YInput(i - 1)
            ' k records where the largest single step between neighbours occurs, used below to
            ' exclude it.
            If Math.Abs(dy) > dymax Then dymax = Math.Abs(dy) : k = i
            If i > 2 Then
                ' Each value is scaled by the square root of its weight; a quadratic trend in
                ' evenly spaced data cancels in a third difference.
                dy3 = YInput(i) * Math.Sqrt(Win(i)) - 3 * YInput(i - 1) * Math.Sqrt(Win(i - 1)) _
                + 3 * YInput(i - 2) * Math.Sqrt(Win(i - 2)) - YInput(i - 3) * Math.Sqrt(Win(i - 3))
                sum += dy3 ^ 2
            End If
        Next i
        If nxyin > 3 Then
            ' With independent noise of deviation s the third difference has variance (1+9+9+1)s²
            ' = 20s², hence the 20; the loop adds nxyin - 2 terms.
            s3diff = Math.Sqrt(sum / (20 * (nxyin - 2)))
            ndf3d = nxyin - 2
        Else
            s3diff = 0
            ndf3d = 1 ' this is used to estimate an iteration precision
        End If
        'check for other outliers in the third difference ... i.e. excluding bad value at maxdif
        Dim nn As Integer
        sum3 = 0 : nn = 0
        For i = 3 To nxyin
            ' Skips the four differences, i = k to k+3, that contain YInput(k).
            If i < k Or i > k + 3 Then
                dy3 = YInput(i) * Math.Sqrt(Win(i)) - 3 * YInput(i - 1) * Math.Sqrt(Win(i - 1)) _
                    + 3 * YInput(i - 2) * Math.Sqrt(Win(i - 2)) - YInput(i - 3) * Math.Sqrt(Win(i - 3))
                sum3 += dy3 ^ 2
                nn += 1
            End If
        Next i
        If nn > 3 Then
            dy3 = Math.Sqrt(sum3 / (20 * nn))
            ' The trimmed value replaces s3diff only when under half of it: 0.8 against 2 gives
            ' 0.4, so it is used with nn - 1 degrees of freedom.
            If dy3 / s3diff < 0.5 Then
                s3diff = dy3 : ndf3d = nn - 1
            End If
        End If
    End Sub

#End Region

End Class
