' Draws the fitted baseline and scatter data on the form's plot, handles selecting and editing fit
' coefficients in the parameter list, and supplies random-number and normal-distribution helpers.
' BaselineDraw splits the baseline at Coefficients(2) into two quadratic pieces. Picking a list
' row sets iparsel and shows or hides the derivative menu items. Editing a value in the modal
' pdlg1 dialog recomputes the standard deviation and clears fitvalid. GASDEV draws on
' NextUniform's static shuffle state, which is seeded by a call with idum <= 0. The view menu
' handlers keep the interval, MSI and scatter modes exclusive and trigger a repaint.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.VisualBasic.VBMath

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each pixel column is mapped back to an x value and evaluated with one of two quadratics in
    ''' (x - Coefficients(2)). Left of that point the curve uses coefficients 0, 5 and 7, and right
    ''' of it coefficients 1, 6 and 8.
    ''' </summary>
    Sub BaselineDraw()

        'draw the calculated baseline as a dark gray line and mark the current location in
        'the data

        Dim xpb(PlotWidth), xpc(PlotWidth) As Point
        Dim i, iIO, iIA As Integer
        Dim X1, Y0, Y2 As Single
        Dim gdp As Pen = New Pen(System.Drawing.Color.DarkGray, 1)

        XVAL = Coefficients(2)
        DERIV(0)

        ' iIO is the pixel column of the split point, rounded to an integer and clamped to
        ' 0..PlotWidth. For example, xmin = 0, XScale = 2 and Coefficients(2) = 50 give iIO = 100,
        ' and with PlotWidth = 400 the right piece then has iIA = 300.
        iIO = (XVAL - xmin) * XScale
        If iIO < 0 Then iIO = 0 Else If iIO > PlotWidth Then iIO = PlotWidth

        'draw from start to current point
        ReDim xpb(iIO)

        ' The ReDim gives iIO + 1 points, so the last left point lies on the split column.
        For i = 0 To iIO
            ScratchPoint.X = i + PlotOriginX
            XVAL = i / XScale + xmin
            X1 = XVAL - Coefficients(2)
            Y0 = Coefficients(0) + Coefficients(5) * X1 + Coefficients(7) * X1 * X1
            ScratchPoint.Y = PlotOriginY - (Y0 - ymin) * YScale
            xpb(i) = ScratchPoint
        Next i

        'draw from end to current point
        iIA = PlotWidth - iIO
        ReDim xpc(iIA)

        ' The right piece starts at the same column, so xpc(0) and xpb(iIO) share an x.
        For i = 0 To iIA
            ScratchPoint.X = PlotOriginX + iIO + i
            XVAL = (i + iIO) / XScale + xmin
            X1 = XVAL - Coefficients(2)
            Y2 = Coefficients(1) + Coefficients(6) * X1 + Coefficients(8) * X1 * X1
            ScratchPoint.Y = PlotOriginY - (Y2 - ymin) * YScale
            xpc(i) = ScratchPoint
        Next i

        Try
            grph.SetClip(xyarea)
            If Not MenuViewResiduals.Checked Then
                ' DrawLines needs at least two points, and each piece has only one point when it
                ' has zero width.
                If iIO > 0 Then
                    grph.DrawLines(gdp, xpb)
                End If
                If iIO < PlotWidth Then
                    grph.DrawLines(gdp, xpc)
                End If
            Else
                ' In residual view the curves are skipped. The two split-column points are moved
                ' to the bottom and top of the plot, so the line below draws a full-height
                ' vertical marker at the split.
                xpb(iIO).Y = PlotOriginY
                xpc(0).Y = PlotOriginY - PlotHeight
            End If
            ' The join is drawn only when the split lies strictly inside the plot, because only
            ' then do both pieces exist.
            If iIO > 0 And iIO < PlotWidth Then grph.DrawLine(gdp, xpb(iIO), xpc(0))
            grph.SetClip(g_area)
        Catch
            TrendTextBox.Text = "Calculated baseline drawing bombed on i = " & Str(i)
        End Try
        gdp.Dispose()

    End Sub

    ''' <summary>
    ''' The derivative menu items are offered only while Coefficients(3) is positive. The extra
    ''' MenuViewDrawD item is offered only for row 3 when Coefficients(4) is nonzero. Clearing the
    ''' selection resets iparsel to -1 and repaints.
    ''' </summary>
    Private Sub ParListView_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ParListView.Click

        If ParListView.SelectedIndices.Count > 0 And Coefficients(3) > 0 Then
            Dim i As Integer = ParListView.SelectedIndices(0)
            MenuViewDrawDYDC.Text = "Draw dY/d" & Trim(parname(i))
            MenuViewDrawDYDC.Visible = True
            MenuViewDrawDYDC.Checked = False
            If i = 3 And Math.Abs(Coefficients(4)) > 0 Then
                MenuViewDrawD.Visible = True
                MenuViewDrawD.Checked = False
            Else
                MenuViewDrawD.Visible = False
                MenuViewDrawD.Checked = False
            End If
            iparsel = i
        Else
            iparsel = -1
            MenuViewDrawDYDC.Visible = False : MenuViewDrawDYDC.Checked = False
            MenuViewDrawD.Visible = False : MenuViewDrawD.Checked = False
            Me.Invalidate()
        End If

    End Sub

    Private Sub ParListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles ParListView.DoubleClick

        Dim i As Integer 'selected parameter index
        'also triggers parsel event
        If ParListView.SelectedIndices.Count > 0 Then
            i = ParListView.SelectedIndices(0)
            itemchecked = i
            iparsel = i
            itemstate = ParListView.Items(i).Checked
        End If
        ' With no selection, i stays 0, and ntrparval returns at its own selection check after
        ' only setting the dialog tag.
        ntrparval(i)
    End Sub

    ''' <summary>
    ''' Opens the modal value dialog for row ival. After OK, the dialog's text in parval becomes the
    ''' coefficient, and the row's value, error and check columns are rewritten.
    ''' </summary>
    Private Sub ntrparval(ByVal ival As Integer)
        'enter parameter values for parameters

        Dim C As String
        pdlg1.Label1.Tag = Str(ival)
        If ParListView.SelectedItems.Count = 0 Then Exit Sub
        C = ParListView.SelectedItems(0).SubItems(2).Text
        ' For row 3 under these flag values, the dialog is prefilled from the stored coefficient
        ' instead of the list text.
        If ival = 3 And IFCHK(ival) = 1 And IFC(ival) = 0 Then
            C = FormatParameter(Coefficients(ival), 0, 4, 0)
        End If

        pdlg1.Label1.Text = "Enter value for " & parname(ival)
        pdlg1.Text = parname(ival)
        pdlg1.TextBox1.Text = C
        pdlg1.TextBox1.SelectAll()
        pdlg1.TextBox1.Select()
        pdlgloc.X = Me.Location.X + ParListView.Left + ParListView.Width + 6
        pdlgloc.Y = Me.Location.Y + ParListView.Top + 41
        iparsel = ival

        pdlg1.ShowDialog()


        If pdlg1.DialogResult = DialogResult.Cancel Then Exit Sub

        If pdlg1.DialogResult = DialogResult.OK Then
            ' Val reads only a leading number, so non-numeric input becomes 0 and takes the zero
            ' branch.
            Coefficients(ival) = Val(parval)
            ParListView.Items(ival).SubItems(1).Text = "="
            If Coefficients(ival) = 0 Then
                ' A zero in rows 0 to 3 shows as "0". From row 4 on, zero blanks the row, so those
                ' terms appear unused.
                If ival < 4 Then
                    ParListView.Items(ival).SubItems(2).Text = "0"
                Else
                    ParListView.Items(ival).SubItems(1).Text = ""
                    ParListView.Items(ival).SubItems(2).Text = ""
                End If
            Else
                ParListView.Items(ival).SubItems(2).Text = FormatParameter(Coefficients(ival), 0, Len(Trim(parval)), 0)
            End If
            ParListView.Items(ival).SubItems(3).Text = ""
            ParListView.Items(ival).SubItems(4).Text = ""
            ParListView.Items(ival).Checked = False
            ' A manual edit invalidates the previous fit, so the statistics are recomputed and
            ' fitvalid is cleared.
            StdDevBox.Text = "Recalculated Std Dev = " & Str(ComputeStatistics())
            fitvalid = False
            If MenuViewResiduals.Checked Then
                setyaxis()
                Me.Invalidate()
            End If
        End If

    End Sub

    ''' <summary>
    ''' The polar method picks (v1, v2) uniformly in the unit disk and turns it into two independent
    ''' normal deviates. One is returned and the other is cached for the next call.
    ''' </summary>
    Function GASDEV(ByRef idum As Integer) As Single
        'generate Gaussian deviates using Box-Muller method
        Static _gaussianPending As Integer = 0
        Static _gaussianNext As Single
        Dim fac As Single, r As Single, v1 As Single, v2 As Single
        If (_gaussianPending = 0) Then
            r = 0
            ' Points outside the disk or at the origin are rejected, because the origin would make
            ' Log(r) infinite. About 79% of tries are accepted.
            While (r >= 1 Or r = 0)
                v1 = 2 * NextUniform(idum) - 1
                v2 = 2 * NextUniform(idum) - 1
                r = v1 ^ 2 + v2 ^ 2
            End While
            ' For example, v1 = 0.6 and v2 = 0 give r = 0.36 and fac ≈ 2.382, which returns 0 and
            ' caches ≈ 1.429.
            fac = Math.Sqrt(-2 * Math.Log(r) / r)
            _gaussianNext = v1 * fac
            GASDEV = v2 * fac
            _gaussianPending = 1
        Else
            ' The cached value is returned without calling NextUniform, so a reseeding idum passed
            ' here takes effect only on the following call.
            GASDEV = _gaussianNext
            _gaussianPending = 0
        End If
    End Function
    ''' <summary>
    ''' This is a multiplicative congruential generator (multiplier 16807, modulus 2^31 - 1) whose
    ''' outputs are shuffled through a 32-entry table. idum carries the state between calls.
    ''' </summary>
    Function NextUniform(ByRef idum As Integer) As Single
        'generate uniform random deviate using minimal standard*
        Static _lastDeviate As Integer
        Static _shuffleTable(32) As Integer
        Dim IA As Integer, IR As Integer, ntab As Integer, ndiv As Integer
        Dim j As Integer, k As Integer, AM As Single, EPS As Single, RNMX As Single
        IA = 16807
        IR = 2836
        ntab = 32
        EPS = 0.0000001
        AM = 1 / 2147483647
        RNMX = 1 - EPS
        ndiv = 1 + Int(((2147483647 - 1) / ntab))
        ' A zero or negative idum reseeds: eight warm-up steps are discarded, then
        ' _shuffleTable(1..32) is filled. The first call must pass idum <= 0, otherwise the table is
        ' still all zeros.
        If (idum <= 0) Then
            idum = Math.Max(-idum, 1)
            For j = ntab + 8 To 1 Step -1
                k = Int((idum / 127773))
                ' 127773 and 2836 are the quotient and remainder of 2147483647 divided by 16807.
                ' Splitting the product this way keeps 16807 * idum from overflowing 32-bit
                ' integers, and a negative result is wrapped by adding the modulus.
                idum = IA * (idum - k * 127773) - IR * k
                If (idum < 0) Then idum = idum + 2147483647
                If (j <= ntab) Then _shuffleTable(j) = idum
            Next j
            _lastDeviate = _shuffleTable(1)
        End If
        k = Int((idum / 127773))
        idum = IA * (idum - k * 127773) - IR * k
        If (idum < 0) Then idum = idum + 2147483647
        ' ndiv is 67108864, so any state below 2147483647 maps j into 1..32; element 0 of
        ' _shuffleTable is never used.
        j = 1 + Int((_lastDeviate / ndiv))
        ' The output is an older table entry, chosen by the previous output, and the fresh state
        ' replaces that entry. This breaks up correlations between consecutive values.
        _lastDeviate = _shuffleTable(j)
        _shuffleTable(j) = idum
        ' Scaling by AM gives a value in (0, 1), and RNMX caps it so Single rounding never returns
        ' exactly 1.
        NextUniform = Math.Min(AM * _lastDeviate, RNMX)
    End Function

    ''' <summary>
    ''' A is a polynomial-in-t approximation of erfc(|X|/√2), so the result is Φ(|X|), which never
    ''' falls below 0.5. For X = 0, the exponent's constants cancel to about 0, so A = 1 and the
    ''' result is 0.5.
    ''' </summary>
    Function NormalCdf(ByVal X As Single) As Single
        'calculates cumulative normal area up to the absolute value of X (common statistics commands)
        Dim ZX As Single, t As Double, A As Double
        Dim ZZ As Single
        ZX = X / Math.Sqrt(2.0#)
        ZZ = Math.Abs(ZX)
        t = 1 / (1 + ZZ / 2)
        A = t * Math.Exp(-ZZ * ZZ - 1.26551223 + t * (1.00002368 + t * (0.37409196 + t * (0.09678418 + t * (-0.18628806 + t * (0.27886807 + t * (-1.13520398 + t * (1.48851587 + t * (-0.82215223 + t * 0.17087277)))))))))
        A = 1.0# - A / 2.0#
        NormalCdf = A
    End Function

	''' <summary>
	''' Uses Newton's method to find z with NormalCdf(z) equal to the adjusted target, starting from
	''' z = 1.
	''' </summary>
	Function CINORM(ByVal TARGET As Single) As Single
		'approximates the inverse normal (common statistics commands)
		Dim EPS As Single, DEL As Single, ZX As Single, DIF As Single
		Dim ITS As Integer
		Dim RT2PI As Single = Math.Sqrt(2 * Math.PI)
		
		EPS = 0.00000001
		' The input is treated as a two-sided central probability. For example, 0.95 becomes the
		' one-sided level 0.975, whose root is about 1.96.
		TARGET = (1 + TARGET)/2
		DEL = 1
		ZX = 1
		ITS = 0
		
		While System.Math.Abs(DEL) > EPS
			DIF = Math.Exp(- (ZX * ZX)/2)/RT2PI
			' DIF is the normal density, which is the derivative of the CDF. The step is damped to
			' 97% to soften overshoot.
			DEL = 0.97 * (TARGET - NormalCdf(ZX))/DIF
			ZX = ZX + DEL
			ITS = ITS + 1
			' After more than 100 steps without convergence, the result falls back to 1.
			If (ITS > 100) Then
				ZX = 1
				Exit While
			End If
		End While
		
		CINORM = ZX
	End Function
	
	Private Sub TPBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TPBox.TextChanged
		
		If fitvalid = False Then Exit Sub
		
		StatusMessage = "from TPBox_TextChanged"
		
		' Invalidate only queues a repaint, so the paint runs after the interval view has been
		' unchecked.
		If MenuViewInterval.Checked Then
			Invalidate()
			MenuViewInterval.Checked = False
		End If
		
	End Sub
	
	''' <summary>
	''' The interval and MSI views and the scatter view are kept exclusive, and zoom-in is disabled
	''' while they are toggled.
	''' </summary>
	Private Sub MenuViewInterval_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuViewInterval.Click
		
		MenuViewInterval.Checked = Not MenuViewInterval.Checked
		MenuViewMSI.Checked = False
		MenuViewScatter.Checked = False
		MenuViewZoomin.Enabled = False
		
		StatusMessage = "from MenuViewInterval_Click"
		Invalidate()
		
	End Sub
	
	Private Sub MenuViewMSI_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuViewMSI.Click
		
		MenuViewMSI.Checked = Not MenuViewMSI.Checked
		MenuViewInterval.Checked = False
		MenuViewScatter.Checked = False
		MenuViewZoomin.Enabled = False
		StatusMessage = "from MenuViewMSI_Click"
		Invalidate()
		
	End Sub
	
	Private Sub MenuViewScatter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuViewScatter.Click
		
		MenuViewInterval.Checked = False
		MenuViewMSI.Checked = False
		MenuViewSelectBox.Checked = False
		MenuViewScatter.Checked = Not MenuViewScatter.Checked
		' Turning scatter on clears the residual, trend, derivative and XY-line modes and hands
		' drawing to G3d, while turning it off just repaints.
		If MenuViewScatter.Checked Then
			MenuViewTrends.Enabled = False
			MenuViewResiduals.Checked = False
			MenuViewTrends.Checked = False
			MenuViewDrawD.Checked = False
			MenuViewDrawDYDC.Checked = False
			MenuToolsXYLine.Checked = False
			G3d()
		Else
			StatusMessage = "from MenuViewScatter_Click"
			Invalidate()
		End If
	End Sub
	
	''' <summary>
	''' Plots the stored X3d/Y3d series as filled markers of size idw, optionally joined by lines.
	''' The current y range and scale are saved in the y3d fields.
	''' </summary>
	Private Sub Draw3dData()
		
		Dim j, i As Integer
		Dim iSW As Integer
		Dim darea As Rectangle
		
		' Points 0 through iSW are used, so dpt, X3d and Y3d must hold at least iSW + 1 entries.
		iSW = HighIndex - LowIndex - 3
		y3dmin = ymin
		y3dmax = ymax
		y3ds = YScale
		
		dpt(0).X = PlotOriginX + (X3d(0) - xmin) * XScale
		dpt(0).Y = PlotOriginY - (Y3d(0) - ymin) * YScale
		' j is the half-width that centres the marker. For example, idw = 5 gives j = 2.
		j = (idw - 1)/2
		
		' Point 0 is converted before the loop so that segment 1 has a start point, and markers
		' are drawn from point 1 on.
		For i = 1 To iSW
			dpt(i).X = PlotOriginX + (X3d(i) - xmin) * XScale
			dpt(i).Y = PlotOriginY - (Y3d(i) - ymin) * YScale
			If connecton Then grph.DrawLine(Pens.Black, dpt(i), dpt(i - 1))
			darea = New Rectangle(dpt(i).X - j, dpt(i).Y - j, idw, idw)
			grph.DrawEllipse(gdp, darea)
			grph.FillEllipse(dpbrush, darea)
		Next i
		
		If MenuViewMemD.Checked Then DrawMemData()
		
	End Sub
	
	Private Sub MenuToolsStatistics_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuToolsStatistics.Click
		statistics()
	End Sub
End Class
