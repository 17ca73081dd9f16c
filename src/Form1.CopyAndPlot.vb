' Turns the current fit and data into tab-separated text for the clipboard, renders the graph into
' a bitmap for the clipboard or an image file, and holds the axis, tick, data-point and
' calculated-curve drawing that the graph uses. The drawing routines all draw through grph and
' place points with xmin, ymin, XScale, YScale, PlotOriginX and PlotOriginY, so setxaxis and
' setyaxis must run before Tick, drawdata and calcY. setyaxis must follow setxaxis because it
' evaluates the curve at the padded xmin and xmax. Tick stores its first tick positions and steps,
' which ReTick later reuses. MenuCopyGraph_Click points grph at a bitmap and sets gtype to 1 while
' it replays the paint sequence, then puts both back.
#Region "Imports statements"
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports Microsoft.Win32
Imports System.Math
#End Region

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one text block: a timestamp, the form title, a row per parameter with a nonzero
    ''' coefficient, the fit statistics, the t value, the trend text and a table of X, observed Y
    ''' and calculated Y. The block then goes to the clipboard.
    ''' </summary>
    Private Sub MenuCopyResults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCopyResults.Click

        Dim s As String
        Dim i, ix As Integer

        s = Now & ControlChars.CrLf
        s &= "The values of the parameters for the least squares fit of" & ControlChars.CrLf & Me.Text & _
             ControlChars.CrLf & "to the extended logistic function were:" & ControlChars.CrLf & ControlChars.CrLf

        ' Each row joins the first five columns of the parameter list with tabs, so every row also
        ' ends in a tab.
        For i = 0 To npar
            If Coefficients(i) <> 0 Then
                For ix = 0 To 4
                    s = s & Me.ParListView.Items(i).SubItems(ix).Text & ControlChars.Tab
                Next ix
                s = s & ControlChars.CrLf
            End If
        Next i

        s = s & Me.StdDevBox.Text & ControlChars.CrLf
        s = s & Me.ChiSqBox.Text & " assuming a chi squared distribution" & ControlChars.CrLf
        s = s & Me.EstSTDBox.Text & " calculated from third differences" & ControlChars.CrLf

        If Me.MenuViewOutliers.Checked = True Then
            s = s & Me.StdDev2Box.Text & ControlChars.CrLf
            s = s & Me.OutRptBox.Text & ControlChars.CrLf
        End If

        ' Str puts a leading space before positive numbers. With CIVal 0.95 the text reads " 95%",
        ' and with nfit = 19 and nparfit = 4 it reports 16 degrees of freedom.
        s = s & "The Student's t value for " & Str(100 * CIVal.Text) & "% confidence limits and " _
            & Str(nfit + 1 - nparfit) & " degrees of freedom was " & Trim(TVALBox.Text) & ControlChars.CrLf

        s = s & ControlChars.CrLf & TrendTextBox.Text

        s = s & ControlChars.CrLf & "X" & ControlChars.Tab & "Y(obs)" & ControlChars.Tab & "Y(calc)" & ControlChars.CrLf

        ' X and observed Y come from the stored strings. The calculated Y is read from YCalculated
        ' after XVAL is set from XInput and DERIV(0) runs, then rounded to nsfY digits and
        ' formatted with fstry.
        For i = LowIndex To HighIndex
            XVAL = XInput(i)
            DERIV(0)
            s = s & XStrings(i) & ControlChars.Tab & stry(i) & ControlChars.Tab & Format(Round(YCalculated, nsfY), fstry) & ControlChars.CrLf
        Next i

        System.Windows.Forms.Clipboard.SetDataObject(s)
        MsgBox("Values of parameters and other results" & ControlChars.Cr & "of the analysis have been copied to the" & _
               ControlChars.Cr & "clipboard.")

    End Sub

    ''' <summary>
    ''' Copies whatever is on display. The scatter view gives X3d/Y3d pairs. Otherwise each point
    ''' gives X with either its observed Y or its residual, plus its weight string when the data are
    ''' weighted.
    ''' </summary>
    Private Sub MenuCopyData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCopyData.Click

        Dim s As String = ""
        Dim i, n As Integer
        Dim z As Single

        If MenuViewScatter.Checked = True Then
            ' The loop runs from 0 to HighIndex - LowIndex - 3, so LowIndex 0 and HighIndex 20
            ' give 18 rows.
            n = HighIndex - LowIndex - 3
            For i = 0 To n
                s = s & Str(X3d(i)) & ControlChars.Tab & Str(Y3d(i))
                s = s & ControlChars.CrLf
            Next i
        Else
            For i = LowIndex To HighIndex
                If Me.MenuViewResiduals.Checked = True Then
                    XVAL = XData(i)
                    DERIV(0)
                    ' The residual is the stored observed value minus the calculated value at the
                    ' stored X.
                    z = YData(i) - YCalculated
                    s = s & XStrings(i) & ControlChars.Tab & Str(z)
                Else
                    s = s & XStrings(i) & ControlChars.Tab & stry(i)
                End If
                If weighted = True Then s = s & ControlChars.Tab & WStrings(i)
                s = s & ControlChars.CrLf
            Next i
        End If

        System.Windows.Forms.Clipboard.SetDataObject(s)
        MsgBox("Values of the displayed data" & ControlChars.Cr & "have been copied to the clipboard.")

    End Sub

    ''' <summary>
    ''' Returns its results through ByRef. The image format and file extension come from the radio
    ''' buttons, with PNG when none of the four is checked. saveit is set to True only when the
    ''' dialog returns OK, so the caller must pass it in as False.
    ''' </summary>
    Private Sub SaveGrph(ByRef saveit As Boolean, ByRef iftype As ImageFormat, ByRef gfname As String)

        'Display the file save browser and flag return code
        Dim dialog As SaveFileDialog = Nothing
        Dim gftype, fpath As String
        iftype = ImageFormat.Png
        gftype = "png"
        Select Case True
            Case gcpy.RBBMP.Checked
                gftype = "bmp"
                iftype = ImageFormat.Bmp
            Case gcpy.RBGIF.Checked
                gftype = "gif"
                iftype = ImageFormat.Gif
            Case gcpy.RBJPEG.Checked
                gftype = "jpg"
                iftype = ImageFormat.Jpeg
            Case gcpy.RBTIFF.Checked
                gftype = "tif"
                iftype = ImageFormat.Tiff
        End Select

        ' Opening dfname for writing tests whether that file can be written. If the open throws,
        ' the suggested name uses FBpath instead of outpath. The dialog still opens in outpath
        ' either way.
        fpath = outpath : Dim fs As System.IO.FileStream
        Try
            fs = New FileStream(dfname, FileMode.Open, FileAccess.Write)
            fs.Close()
        Catch e As Exception
            fpath = FBpath
        End Try

        'Display the file dialog to the user
        gfname = fpath & curdf & gftype
        ' The suggested name is fpath, curdf and the extension joined directly, with no dot added
        ' here.
        dialog = New SaveFileDialog
        With dialog
            .Filter = gftype & " files (*." & gftype & ")|*." & gftype & "|All files (*.*)|*.*"
            .FilterIndex = 1
            .InitialDirectory = outpath
            .RestoreDirectory = True
            .FileName = gfname
        End With
        ' On Cancel, gfname keeps the suggested name and saveit stays False, so the caller quits.
        If dialog.ShowDialog() = DialogResult.OK Then gfname = dialog.FileName : saveit = True

    End Sub

    Private Sub MenuCopyGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCopyGraph.Click

        Dim saveit As Boolean = False
        Dim iftype As ImageFormat = Nothing
        Dim gfname As String = ""
        Dim lbfont As Font
        Dim sf As New StringFormat
        Dim i, j, k, h As Integer

        ' gcpy is shown modally first. Its radio buttons and check boxes steer everything below.
        If gcpy.ShowDialog() = DialogResult.Cancel Then Exit Sub
        ' A file format asks for the file name first; Cancel there ends here.
        If Not gcpy.RBCopy.Checked Then
            SaveGrph(saveit, iftype, gfname)
            If Not saveit Then Exit Sub
        End If

        ' An empty or zero font size keeps the size of the axis values.
        lbfont = New Font(Axfont.FontFamily, IIf(Val(gcpy.TBFontSize.Text) > 0, Val(gcpy.TBFontSize.Text), Axfont.Size))
        ' The bitmap holds the framed graph area with one line of label height at its left for the
        ' Y label and two below it for the X label and the caption.
        h = lbfont.Height + 4
        ' Example: gaw 600, gah 400 and a label font height of 16 give h = 20 and a 623 x 443
        ' bitmap.
        mycanvas = New Bitmap(gaw + 3 + h, gah + 3 + 2 * h)
        grphb = Graphics.FromImage(mycanvas)
        grphb.Clear(Color.White)
        ' The graph is drawn in form coordinates shifted so that its frame starts at (h, 0).
        grphb.TranslateTransform(h - gax + 1, 1 - gay)
        ' gtype 1 keeps paint from drawing on the form while grph is the bitmap's.
        grphg = grph : gtype = 1
        ' Finally hands grph and gtype back to the form even if a drawing routine throws, so later
        ' paints draw on the form again.
        Try
            grph = grphb
            ' The drawing sequence of form1_paint.
            If MenuViewScatter.Checked Then
                G3d()
                If MenuToolsXYLine.Checked Then drawxyline()
            Else
                Grafit()
                If MenuViewTrends.Checked Then
                    drawtrnd()
                ElseIf lcalc Then
                    drawcalc()
                End If
                If MenuViewSelectBox.Checked Then selboxdraw()
                If MenuViewInterval.Checked Then drawtr()
                If MenuViewMSI.Checked Then drawstr()
                If MenuViewBaseline.Checked Then BaselineDraw()
                If MenuViewMemD.Checked Then DrawMemData()
                If MenuViewMemC.Checked Then DrawMemCalc()
                If drawDon Then DrawDvalue()
                If derivon Then DerivDraw(iparsel)
                If Estimon And Not MenuViewResiduals.Checked Then estimdraw()
                If xylineon Then drawxyline()
            End If
            grph.ResetClip()
            ' With the header unchecked, the title rectangle is painted white over whatever was
            ' drawn there.
            If Not gcpy.ChkBoxHdr.Checked Then grph.FillRectangle(Brushes.White, Titlerec)
            ' The border sits one pixel outside the graph area and uses form coordinates, like the
            ' graph itself.
            If gcpy.ChkBoxBdr.Checked Then grph.DrawRectangle(Pens.Black, New Rectangle(gax - 1, gay - 1, gaw + 2, gah + 2))
        Finally
            grph = grphg : gtype = 0
        End Try

        ' The labels are placed in plain bitmap coordinates.
        grphb.ResetTransform()
        sf.Alignment = StringAlignment.Center
        ' The X label is centred in a strip h high just under the framed graph, starting h pixels
        ' in.
        grphb.DrawString(gcpy.XAXISLabelTB.Text, lbfont, Brushes.Black, New RectangleF(h, gah + 5, gaw + 3, h), sf)
        ' The caption uses the axis font rather than the label font and sits in the second strip
        ' at the left edge.
        If gcpy.ChkBoxCap.Checked Then grphb.DrawString(dfname & "  " & Now, Axfont, Brushes.Black, 2, gah + 5 + h)
        ' The Y label reads upward, centred on the height of the graph.
        grphb.TranslateTransform(0, gah + 3)
        grphb.RotateTransform(-90)
        ' After the shift to the bottom-left corner and the -90 degree turn, the rectangle's width
        ' of gah + 3 runs up the left strip.
        grphb.DrawString(gcpy.YAXISLabelTB.Text, lbfont, Brushes.Black, New RectangleF(0, 2, gah + 3, h), sf)
        ' The drawing surface is released before the pixels are read or the bitmap is saved.
        grphb.Dispose()

        If gcpy.RBBW.Checked Then
            ' Each pixel takes the grey of its luminance.
            For i = 0 To mycanvas.Width - 1
                For j = 0 To mycanvas.Height - 1
                    grphc = mycanvas.GetPixel(i, j)
                    ' Luminance uses 30/59/11 percent weights with integer division, so pure red
                    ' (255, 0, 0) becomes 76.
                    k = (30 * grphc.R + 59 * grphc.G + 11 * grphc.B) \ 100
                    mycanvas.SetPixel(i, j, Color.FromArgb(k, k, k))
                Next j
            Next i
        End If

        If gcpy.RBCopy.Checked Then
            System.Windows.Forms.Clipboard.SetDataObject(mycanvas)
            MsgBox("The graph has been copied to the clipboard.")
        Else
            mycanvas.Save(gfname, iftype)
            MsgBox("The graph has been saved as" & ControlChars.Cr & gfname)
        End If

    End Sub

    ''' <summary>
    ''' Chooses a major tick step of 1, 2 or 5 times a power of ten that gives fewer than 8 steps
    ''' across the range. It draws labelled major ticks and unlabelled minor ticks at a fifth of
    ''' that step, first up the Y axis and then along the X axis. It records where each series
    ''' starts and its step in YTM/YTinc/YTMmin/YTmininc and the X equivalents.
    ''' </summary>
    Private Sub Tick()

        Dim i, j, loint, nstp, lyplaces, lxplaces, wdth As Integer
        Dim incr, exOfinc, ytb, ytu, xtb, xtu As Single
        Dim yi, xi, xa As Single
        Dim incTicX, incxtrm As Single
        Dim lys As String
        Dim incptsX() As Integer = {1, 2, 5}
        Dim sf As New StringFormat
        Dim r As RectangleF
        Dim s As SizeF

        ' A graph copied without tick marks and axis values (gtype 1) skips them.
        If gtype = 1 And Not gcpy.ChkBoxTck.Checked Then Exit Sub
        ' xi holds the Y range at this point.
        xi = ymax - ymin
        ' The exponent of range/10 is read from scientific notation. A range of 37 formats 3.7 as
        ' about "3.700000E+000", giving exponent 0.
        lys = Format(xi / 10, "E")
        loint = lys.IndexOf("E")
        exOfinc = Val(lys.Substring(loint + 1))
        nstp = 10                       'nstp = number of steps between tick marks
        incTicX = 1
        'set inc to give desired number of tick mark steps and calculate spacings
        While nstp > 8
            For j = 0 To 2
                incr = incTicX * incptsX(j) * 10 ^ exOfinc
                nstp = Int(xi / incr)
                If nstp < 8 Then Exit For
            Next j
            incTicX = incTicX * 10
        End While
        ' Int rounds toward minus infinity. With ymin -3.2 and step 5, ytu starts at -5 and is
        ' raised to 0. ytb starts at -5 and rises in steps of 1 to -3, the first minor position at
        ' or above ymin.
        ytu = Int(ymin / incr) * incr
        ytb = ytu
        While ytu < ymin : ytu += incr : End While
        YTM = ytu : YTinc = incr
        'calculate the spacings of the minor tick marks
        incxtrm = incr / 5
        While ytb < ymin : ytb += incxtrm : End While
        YTMmin = ytb
        YTmininc = incxtrm

        'draw y ticks
        sf.Alignment = StringAlignment.Far
        ' Each pixel row i maps to the value ymin + i/YScale. A tick is drawn at the first row
        ' whose value reaches the next pending tick value, so each tick lands within one pixel of
        ' its value.
        For i = 0 To PlotHeight
            yi = ymin + i / YScale
            If yi >= ytu Then
                lys = FormatParameter(ytu, incr * 100, 0, ney)
                ' Without Y decimals, everything from the first "." onward is dropped and the
                ' first "," is removed, so "1,250.0" becomes "1250".
                If ydp = False Then
                    lyplaces = InStr(lys, ".") : lys = Strings.Left(lys, lyplaces - 1)
                    lyplaces = InStr(lys, ",")
                    If lyplaces > 0 Then lys = Strings.Left(lys, lyplaces - 1) & Strings.Right(lys, Len(lys) - lyplaces)
                End If
                s = grph.MeasureString(lys, Axfont) : wdth = s.Width + 5
                ' The label is right-aligned in a box that ends at PlotOriginX and is centred
                ' vertically on the tick row.
                r = New RectangleF(PlotOriginX - wdth, PlotOriginY - i - s.Height / 2, wdth, s.Height)
                grph.DrawString(lys, Axfont, Brushes.Black, r, sf)
                grph.DrawLine(gpn, xyarea.Left, PlotOriginY - i, xyarea.Left + 10, PlotOriginY - i)
                ' Moving ytb on with the major tick keeps a minor tick from being drawn at the
                ' same place.
                ytu += incr : ytb += incxtrm
            ElseIf yi >= ytb Then
                grph.DrawLine(gpn, xyarea.Left, PlotOriginY - i, xyarea.Left + 5, PlotOriginY - i)
                ytb += incxtrm
            End If
        Next i

        'set inc and associated variables for x axis
        xi = xmax - xmin
        lys = Format(xi / 10, "E")
        loint = lys.IndexOf("E")
        exOfinc = Val(lys.Substring(loint + 1))
        nstp = 10                       'nstp = number of steps between tick marks
        incTicX = 1
        'set inc to give desired number of tick mark steps and calculate spacings
        While nstp > 8
            For j = 0 To 2
                incr = incTicX * incptsX(j) * 10 ^ exOfinc
                nstp = Int(xi / incr)
                If nstp < 8 Then Exit For
            Next j
            incTicX = incTicX * 10
        End While
        ' From here the chosen X step is held in incTicX. It has the same value as incr, which the
        ' drawing loop below uses.
        incTicX = incr
        xtu = Int(xmin / incTicX) * incTicX
        xtb = xtu
        While xtu < xmin : xtu += incTicX : End While
        XTM = xtu : XTinc = incTicX
        'calculate the spacings of the minor tick marks
        incxtrm = incTicX / 5
        While xtb < xmin : xtb += incxtrm : End While
        XTMmin = xtb
        XTmininc = incxtrm

        'draw x ticks
        sf.Alignment = StringAlignment.Center
        ' Uses the same pixel scan as the Y axis. Labels are centred under their tick, 2 pixels
        ' below the axis, and ticks rise from PlotOriginY.
        For i = 0 To PlotWidth
            xa = xmin + i / XScale
            If xa >= xtu Then
                lys = FormatParameter(xtu, incr * 100, 0, nex)
                If xdp = False Then
                    lxplaces = InStr(lys, ".") : lys = Strings.Left(lys, lxplaces - 1)
                    lxplaces = InStr(lys, ",")
                    If lxplaces > 0 Then lys = Strings.Left(lys, lxplaces - 1) & Strings.Right(lys, Len(lys) - lxplaces)
                End If
                s = grph.MeasureString(lys, Axfont) : wdth = s.Width + 4
                r = New RectangleF(i + PlotOriginX - wdth / 2, PlotOriginY + 2, wdth, s.Height)
                grph.DrawString(lys, Axfont, Brushes.Black, r, sf)
                grph.DrawLine(gpn, PlotOriginX + i, PlotOriginY, PlotOriginX + i, PlotOriginY - 10)
                xtu += incr : xtb += incxtrm
            ElseIf xa >= xtb Then
                grph.DrawLine(gpn, PlotOriginX + i, PlotOriginY, PlotOriginX + i, PlotOriginY - 5)
                xtb += incxtrm
            End If
        Next i

    End Sub


    ''' <summary>
    ''' Redraws only the tick marks, without labels, from the starting values and steps Tick stored.
    ''' It is valid only while the axes match those set when Tick last ran.
    ''' </summary>
    Private Sub ReTick()
        Dim i As Integer
        Dim incy, incx, ytu, ytb, xtu, xtb, y, x As Single
        Dim incytb, incxtb As Single

        ytu = YTM : incy = YTinc : ytb = YTMmin : incytb = YTmininc
        For i = 0 To PlotHeight
            y = ymin + i / YScale
            If y >= ytu Then
                grph.DrawLine(gpn, xyarea.Left, PlotOriginY - i, xyarea.Left + 10, PlotOriginY - i)
                ytu += incy : ytb += incytb
            ElseIf y >= ytb Then
                grph.DrawLine(gpn, xyarea.Left, PlotOriginY - i, xyarea.Left + 5, PlotOriginY - i)
                ytb += incytb
            End If
        Next i

        xtu = XTM : incx = XTinc : xtb = XTMmin : incxtb = XTmininc
        For i = 0 To PlotWidth
            x = xmin + i / XScale
            If x >= xtu Then
                grph.DrawLine(gpn, PlotOriginX + i, PlotOriginY, PlotOriginX + i, PlotOriginY - 10)
                xtu += incx : xtb += incxtb
            ElseIf x >= xtb Then
                grph.DrawLine(gpn, PlotOriginX + i, PlotOriginY, PlotOriginX + i, PlotOriginY - 5)
                xtb += incxtb
            End If
        Next i

    End Sub


    ''' <summary>
    ''' Points are drawn in two passes, those with infit 0 first and those with infit 1 on top. Each
    ''' point's pixel position is kept in dpt for connect. Drawing is clipped to the plot area, and
    ''' the clip is set to g_area at the end.
    ''' </summary>
    Private Sub drawdata()

        Dim i, k, ieb As Integer
        Dim yc, clfSTDs As Single

        clfSTDs = ConfidenceLimitFactor * StandardDeviation
        grph.SetClip(xyarea)
        For k = 0 To 1
            For i = LowIndex To HighIndex
                If infit(i) = k Then
                    'x coordinate
                    dpt(i).X = PlotOriginX + (XData(i) - xmin) * XScale
                    'size of error bar
                    If Weights(i) > 0 Then
                        ' The error bar half-length is ConfidenceLimitFactor × StandardDeviation ×
                        ' YScale / √weight. For example, 2 × 0.5 × 40 / √4 gives 20 pixels. A
                        ' weight of 0 or less gives no bar.
                        ieb = clfSTDs * YScale / Sqrt(Weights(i))
                    Else
                        ieb = 0
                    End If
                    'y coordinate
                    If Me.MenuViewResiduals.Checked = True Then
                        XVAL = XData(i)
                        DERIV(0)
                        yc = YData(i) - YCalculated
                    Else
                        yc = YData(i)
                    End If
                    ' Screen Y grows downward, so larger values sit higher above PlotOriginY.
                    dpt(i).Y = PlotOriginY - (yc - ymin) * YScale
                    Drawdp(dpt(i), infit(i), ifout(i), ieb)
                End If
            Next i
        Next k
        If connecton = True Then connect()
        grph.SetClip(g_area)

    End Sub

    Private Sub MenuViewConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewConnect.Click

        ' The menu check is the state, and connecton mirrors it for drawdata. Invalidate triggers
        ' a repaint.
        Me.MenuViewConnect.Checked = Not (Me.MenuViewConnect.Checked)
        connecton = Me.MenuViewConnect.Checked
        Me.Invalidate()

    End Sub


    Private Sub connect()

        Dim i As Integer

        ' Joins consecutive points in index order, using the pixel positions drawdata has just
        ' stored.
        For i = LowIndex + 1 To HighIndex
            grph.DrawLine(Pens.Black, dpt(i), dpt(i - 1))
        Next i

    End Sub


    ''' <summary>
    ''' Sets the X range over LowIndex..HighIndex padded by 2% at each end. For example, 0..50
    ''' becomes -1..51 and XScale = PlotWidth/52. It also sets the symbol size from the pixels
    ''' available per point.
    ''' </summary>
    Private Sub setxaxis()

        Dim i As Integer
        Dim mnX As Single

        xmin = XData(LowIndex) : xmax = XData(LowIndex)
        For i = LowIndex + 1 To HighIndex
            xmin = Min(XData(i), xmin)
            xmax = Max(XData(i), xmax)
        Next i
        'adjust for the case where all x values are the same
        If xmax = xmin Then
            ' When all shown X values are equal, the padding is a tenth of the average spacing
            ' across the whole data set instead.
            mnX = 0.1 * Abs((XData(nval) - XData(0)) / nval)
        Else
            mnX = 0.02 * (xmax - xmin)
        End If
        xmin = xmin - mnX : xmax = xmax + mnX
        If xmax = xmin Then Console.WriteLine(mnX)
        XScale = PlotWidth / (xmax - xmin)                    'scale factor for the x axis

        'set width of plt symbols
        idw = PlotWidth / (HighIndex - LowIndex)
        idw = Int(Sqrt(idw) / 2)
        idw = 2 * idw + 1
        If idw > 7 Then idw = 7

    End Sub


    ''' <summary>
    ''' Sets ymin, ymax and YScale. The range covers the observed values, or their residuals in
    ''' residual view. With a valid fit outside residual view, it also covers the calculated values,
    ''' the curve at both X ends and, when shown, the baseline.
    ''' </summary>
    Private Sub setyaxis()

        Dim i As Integer
        Dim ydp, z, ybase, ymnX, dpY As Single

        If Me.MenuViewResiduals.Checked = True Then
            XVAL = XData(LowIndex)
            DERIV(0)
            dpY = YData(LowIndex) - YCalculated
        Else
            dpY = YData(LowIndex)
        End If
        ymin = dpY : ymax = ymin
        ' z becomes the largest 1/√weight, but never less than 1, so a valid fit pads by at least
        ' ConfidenceLimitFactor × StandardDeviation.
        z = 1.0F
        Dim z1, z2 As Single
        For i = LowIndex To HighIndex
            XVAL = XData(i)
            DERIV(0)
            If Me.MenuViewResiduals.Checked = True Then
                ' YCalculated is zeroed in residual view, and the fitted-curve test below is
                ' skipped there anyway.
                dpY = YData(i) - YCalculated : YCalculated = 0
            Else
                dpY = YData(i)
            End If
            ymin = Min(ymin, dpY)
            ymax = Max(ymax, dpY)
            If fitvalid = True And Me.MenuViewResiduals.Checked = False Then
                ymin = Min(ymin, YCalculated)
                ymax = Max(ymax, YCalculated)
            End If
            If Weights(i) > 0 Then
                ydp = 1 / Sqrt(Weights(i))
                If ydp > z Then z = ydp
            End If
        Next i
        'ymnx is the correction for minimum y separation 
        If fitvalid = True Then
            ymnX = ConfidenceLimitFactor * StandardDeviation * z
        Else
            ymnX = 0
        End If

        ' Uses the padded xmin and xmax from setxaxis, so setxaxis must already have run.
        If Me.MenuViewResiduals.Checked = False And fitvalid = True Then
            XVAL = xmin
            DERIV(0)
            z2 = YCalculated
            XVAL = xmax
            DERIV(0)
            If YCalculated < z2 Then
                z1 = z2
                z2 = YCalculated
            Else
                z1 = YCalculated
            End If
            ymin = Min(ymin, z2)
            ymax = Max(ymax, z1)
            ' The left baseline end is a quadratic in (x − Coefficients(2)) built from
            ' Coefficients(0), (5) and (7), and the right end uses (1), (6) and (8). The values at
            ' x = Coefficients(2), which are Coefficients(0) and (1), are included too.
            If Me.MenuViewBaseline.Checked = True Then
                'next will be the left end of the base line at x=xmin
                ybase = Coefficients(0) + (Coefficients(5) + Coefficients(7) * (xmin - Coefficients(2))) * (xmin - Coefficients(2))
                If ybase > ymax Then
                    ymax = ybase
                ElseIf ybase < ymin Then
                    ymin = ybase
                End If
                ybase = Coefficients(0)
                If ybase > ymax Then
                    ymax = ybase
                ElseIf ybase < ymin Then
                    ymin = ybase
                End If
                'next will be the right end of the base line at x=xmax
                ybase = Coefficients(1) + (Coefficients(6) + Coefficients(8) * (xmax - Coefficients(2))) * (xmax - Coefficients(2))
                If ybase > ymax Then
                    ymax = ybase
                ElseIf ybase < ymin Then
                    ymin = ybase
                End If
                ybase = Coefficients(1)
                If ybase > ymax Then
                    ymax = ybase
                ElseIf ybase < ymin Then
                    ymin = ybase
                End If
            End If
        End If

        ydp = 0
        ' When the range is flat, a nonzero value pads by 0.1% of |ymax|. An all-zero range
        ' becomes ± the mean Y divided by 100.
        If ymax = ymin Then
            If ymax = 0 Then
                'patch to deal with fitting data to equations without a y axis intercept
                For i = 0 To nval
                    ydp += YData(i)
                Next i
                ydp = ydp / (100 * nval)
                ymin = -ydp : ymax = ydp
            Else
                ydp = Abs(0.001 * ymax)
            End If
        Else
            ' This is ten pixels' worth of range. With PlotHeight 400 and a range of 8, it is 0.2.
            ydp = 10 * (ymax - ymin) / PlotHeight
        End If
        ' The larger of the confidence padding and the pixel padding is applied to both ends.
        If ymnX > ydp Then
            ymin -= ymnX : ymax += ymnX
        Else
            ymax += ydp : ymin -= ydp
        End If
        YScale = PlotHeight / (ymax - ymin)

    End Sub

    ''' <summary>
    ''' Draws the optional error bar, then the symbol. Fitted points (itype 1) get a filled circle.
    ''' Other points get a cross spanning 2·idw, a single pixel or an open circle, depending on the
    ''' menu. When outliers are shown, a point with io = 0 also gets a ring 4 pixels wider on each
    ''' side.
    ''' </summary>
    Private Sub Drawdp(ByVal dpsel As Point, ByVal itype As Integer, ByVal io As Integer, ByVal ieb As Integer)

        Dim Elpsrct As Rectangle : Dim hw As Integer
        Dim gy As New Pen(colorr, 2)

        If fitvalid = True And MenuViewErrorBars.Checked = True Then
            grph.DrawLine(Pens.DarkGray, dpsel.X, dpsel.Y + ieb, dpsel.X, dpsel.Y - ieb)
        End If
        ' idw is odd, so hw puts the symbol's centre on the data point.
        hw = (idw - 1) / 2

        If itype = 1 Then
            Elpsrct = New Rectangle(dpsel.X - hw, dpsel.Y - hw, idw, idw)
            Try
                grph.DrawEllipse(gdp, Elpsrct)
                grph.FillEllipse(dpbrush, Elpsrct)
            Catch ex As Exception
                MsgBox("problem with drawing data point")
                Exit Sub
            End Try
        Else
            If Me.MenuViewIgX.Checked = True Then
                grph.DrawLine(gdp, dpsel.X - idw, dpsel.Y - idw, dpsel.X + idw, dpsel.Y + idw)
                grph.DrawLine(gdp, dpsel.X + idw, dpsel.Y - idw, dpsel.X - idw, dpsel.Y + idw)
            ElseIf Me.MenuViewIgPixel.Checked = True Then
                Elpsrct = New Rectangle(dpsel.X, dpsel.Y, 1, 1)
                grph.DrawEllipse(gpn, Elpsrct)
            Else
                Elpsrct = New Rectangle(dpsel.X - hw, dpsel.Y - hw, idw, idw)
                grph.DrawEllipse(gdpi, Elpsrct)
            End If
        End If

        If MenuViewOutliers.Checked = True AndAlso io = 0 Then
            Elpsrct = New Rectangle(dpsel.X - hw - 4, dpsel.Y - hw - 4, idw + 8, idw + 8)
            grph.DrawEllipse(gy, Elpsrct)
        End If
        gy.Dispose()

    End Sub

    ''' <summary>
    ''' Only flips the menu check and repaints. calcY and drawcalc read the check when the form
    ''' paints.
    ''' </summary>
    Private Sub MenuViewCLimits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewCLimits.Click

        Me.MenuViewCLimits.Checked = Not (Me.MenuViewCLimits.Checked)
        StatusMessage = "from MenuViewCLimits_Click"
        Me.Invalidate()

    End Sub

    Private Sub MenuViewErrorBars_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewErrorBars.Click

        Me.MenuViewErrorBars.Checked = Not (Me.MenuViewErrorBars.Checked)
        StatusMessage = "from MenuViewErrorBars_Click"
        Me.Invalidate()

    End Sub

    ''' <summary>
    ''' Fills cpts with one point per pixel column from 0 to PlotWidth by evaluating DERIV(iitr) at
    ''' each column's X value. In residual view the curve is flat at zero. With confidence limits
    ''' on, ucpts gets a band half-height of uyc × tval × YScale pixels.
    ''' </summary>
    Private Sub calcY()

        Dim ix As Integer

        For ix = 0 To PlotWidth
            ScratchPoint.X = PlotOriginX + ix
            XVAL = xmin + ix / XScale
            DERIV(iitr)
            If Me.MenuViewResiduals.Checked = True Then YCalculated = 0
            ScratchPoint.Y = PlotOriginY - (YCalculated - ymin) * YScale
            cpts(ix) = ScratchPoint
            If MenuViewCLimits.Checked = True Then ucpts(ix) = uyc * tval * YScale
        Next ix

    End Sub

    Private Sub drawcalc()

        Dim i As Integer
        Dim pt2, pt3 As Point
        Dim calcpen As New Pen(colorr, 1)
        Dim clutpen As New Pen(colorgr, 1)

        ' Draws the confidence band as vertical lines on the inner columns, then the curve through
        ' every point in cpts. lcalc marks that a curve has been drawn, which the graph copy
        ' checks.
        calcY()
        Try
            grph.SetClip(xyarea)
            If MenuViewCLimits.Checked = True Then
                For i = 1 To PlotWidth - 1
                    pt2.X = cpts(i).X : pt2.Y = cpts(i).Y + ucpts(i)
                    pt3.X = cpts(i).X : pt3.Y = cpts(i).Y - ucpts(i)
                    grph.DrawLine(clutpen, pt2, pt3)
                Next i
                ' Data points are drawn again so the band does not hide them. drawdata leaves the
                ' clip at g_area, so the curve gets the plot area back.
                drawdata()
                grph.SetClip(xyarea)
            End If
            grph.DrawLines(calcpen, cpts)
            lcalc = True
        Catch
            ' Reports the column index reached in the trend text instead of stopping the paint.
            TrendTextBox.Text &= ControlChars.CrLf & "Calculated curve drawing bombed on ix = " & Str(i)
        End Try
        grph.SetClip(g_area)
        calcpen.Dispose() : clutpen.Dispose()

    End Sub

    Private Sub MenuViewRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewRefresh.Click

        ' Passing 0 resets without the overflow message.
        resetall(0)

    End Sub


    ''' <summary>
    ''' Turns off view options, hides the statistics, widens the range to the whole data set and
    ''' marks the fit invalid. It zeroes every coefficient, checks the first five parameters and
    ''' sets IFCHK to 1 for them, and sets parameters 5 and 6 from ABStartbox. With icon = 1 it also
    ''' explains an overflow in the fitting routine.
    ''' </summary>
    Private Sub resetall(ByVal icon As Integer)

        Dim i As Integer
        Dim s As String

        Me.MenuViewInterval.Checked = False : Me.MenuViewMSI.Checked = False : Me.MenuViewResiduals.Checked = False
        Me.MenuViewResiduals.Enabled = False : Me.MenuViewRestore.Enabled = False : Me.MenuViewZoomin.Enabled = False
        Me.MenuViewZoomOut.Enabled = False : Me.MenuViewSelectBox.Checked = False
        Me.MenuViewZoomin.Checked = False : Me.MenuViewDrawD.Visible = False
        Me.MenuViewDrawDYDC.Visible = False : Me.MenuViewOutliers.Enabled = False
        Me.MenuViewErrorBars.Enabled = False
        Me.MenuViewInterval.Enabled = False : Me.MenuViewMSI.Enabled = False : Me.MenuViewBaseline.Enabled = False
        Me.MenuViewBaseline.Checked = False : Me.MenuViewCLimits.Enabled = False
        Me.MenuToolsStatistics.Enabled = False
        Me.CILbl.Visible = False : Me.CIVal.Visible = False : Me.TVALBox.Visible = False : Me.TValLbl.Visible = False
        Me.NValBox.Visible = False : Me.NValLbl.Visible = False : Me.EstSTDBox.Visible = False : Me.StdDevBox.Visible = False
        Me.ChiSqBox.Visible = False : Me.StdDev2Box.Visible = False : Me.OutRptBox.Visible = False

        ' The X axis must be rebuilt after the range is widened so the scale covers all points.
        LowIndex = 0 : HighIndex = nval : setxaxis()
        fitvalid = False : Me.MenuViewANotes.Enabled = False
        parreport(0)

        For i = 0 To npar
            Coefficients(i) = 0
            If i < 5 Then
                IFCHK(i) = 1
                Me.ParListView.Items(i).Checked = True
            ElseIf i < 7 Then
                Me.ParListView.Items(i).Checked = Me.ABStartbox.Checked
            End If
        Next i

        'empty the text tied into the report text box on the report screen. 
        TrendTextBox.Text = ""
        started = False
        ReDraw()
        If icon = 1 Then
            s = "The least squares fitting routine, Subroutine Ortho, encountered" _
            & " a numerical overflow and the calculation was aborted." & ControlChars.CrLf & ControlChars.CrLf _
            & "More information is reported in the Analysis Notes."
            ' The step-by-step advice is added only when more than one iteration had run.
            If iitr > 1 Then s = s & "  In addition, it might be helpful to recalculate the initial estimates" _
            & ControlChars.CrLf & "and then click 'FIT (STEP)' until the overflow occurs to determine the" _
            & " possible cause."
            s = s & ControlChars.CrLf & ControlChars.CrLf & "TALDEMEX has reset the analysis to the opening" _
            & " conditions for " & dfname

            MsgBox(s)
        End If

    End Sub

    ''' <summary>
    ''' Puts every point back in the fit and out of the outlier set, copies the stored data back to
    ''' the inputs and blacks out the list colours. If trends were shown, it returns to the fit
    ''' range nlofit..nhifit and runs a single-iteration IterFit before redrawing the window.
    ''' </summary>
    Private Sub ReDraw()

        Dim i As Integer

        For i = 0 To Me.nval
            ifout(i) = 1 : infit(i) = 1
            XInput(i) = XData(i)
            YInput(i) = YData(i)
            Me.DataLV.Items(i).ForeColor = Color.Black
        Next i

        lcalc = False : dontpaint = False
        Me.MenuViewSelectBox.Checked = False : Me.MenuViewCLimits.Checked = False
        If MenuViewTrends.Checked Then
            If Not HighIndex = nhifit Or Not LowIndex = nlofit Then
                LowIndex = nlofit : HighIndex = nhifit
                If LowIndex = 0 And HighIndex = nval Then MenuViewRestore.Enabled = False
            End If
            ' A single iteration refits over the restored range before trends are turned off.
            maxitr = 1
            IterFit(0)
            MenuViewTrends.Checked = False
        End If

        iformw = 0
        fmtwndw()

    End Sub

    Private Sub MenuViewSelectBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewSelectBox.Click

        ' Turning the box off calls selcancel, and turning it on calls selectbox.
        Me.MenuViewSelectBox.Checked = Not (Me.MenuViewSelectBox.Checked)
        If Me.MenuViewSelectBox.Checked = False Then
            selcancel()
        Else
            selectbox()
        End If

    End Sub

End Class
