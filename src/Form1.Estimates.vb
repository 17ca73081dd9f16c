Option Strict Off
Option Explicit On
Imports System.Math

Partial Public Class Form1
	Inherits System.Windows.Forms.Form
	

    'Initial guesses for the model parameters, C0,C1,XO are determined
    'from the slopes of the linear fits to the pre and post transition
    'regions.  .  This algorithms is based on the observation
    'that plotting (dY/dX)^(1/2) vs X results in a Gaussian - like curve.
    'It can be shown that the transition takes place between Xo+0.7 * \sigma
    'and Xo - 0.7 * \sigma, where \sigma is the standard deviation of this
    'smoothed gaussian curve.  Thus, \sigma^2 can be related to Do.
    'The estimate for the error of the initial parameter estimates increases
    'with depth of penetration, Do should be refined only up to an Xtrp of approximately
    '(Xmax-Xo)/10.  Q can be estimated from drdx_max , Q = rmax*Do^2.
    'NOTE That Q should only be refined for the pre-transition zone
    Private Sub estim1()
        ' indestype records the path that produced the estimates: 0 here, 1 for the maximum-slope
        ' Xo, and 4 in estim2.
        indestype = 0
        Dim im, slope, intcpt, wslope As Single
        Dim iymin, iymax As Integer
        Dim k, imp, Di, ic, npts, ilastin, ni, indexPts3c, imslope As Integer
        Dim ptc As Single
        Dim im1, im2, tol As Single
        Dim estrpt As String
        Dim bc, maxslope As Single
        Dim asymsign As Boolean
        Dim yspan As Single


        iymin = 0
        iymax = 0
        estrpt = ""
        'determine Xo from maximum slope of the init/trans line
        'and initial values of C1, C2, C3, C4

        'find max and min Y = + S2 line for all data 
        For k = 1 To nxyin
            ' Ties keep the earlier index.
            If YInput(iymin) > YInput(k) Then iymin = k
            If YInput(iymax) < YInput(k) Then iymax = k
        Next k
        If XInput(iymin) < XInput(iymax) Then
            Di = 1
        Else
            Di = -1
        End If
        ' This is the full Y range less 2·√2·s3diff. A range of 10 with s3diff = 0.5 leaves 8.586.
        yspan = YInput(iymax) - YInput(iymin)
        yspan = yspan - 2 * System.Math.Sqrt(2) * s3diff
        tol = s3diff / yspan
        ' asymsign is set when the relative noise exceeds 0.5/√nxyin. For nxyin = 100 the
        ' threshold is 0.05.
        asymsign = tol > 0.5 / System.Math.Sqrt(nxyin)

        If IFCHK(0) = 1 Then Coefficients(0) = YInput(0)
        If IFCHK(1) = 1 Then Coefficients(1) = YInput(nxyin)
        If IFCHK(3) = 1 Then Coefficients(3) = (XInput(nxyin) - XInput(0)) / (nxyin - 1)
        ' Coefficients(3) is negative only when the last X is below the first.
        If Coefficients(3) < 0 Then
            MsgBox("Cannot perform analysis because data are not in order of increasing values of X")
            unstable = True
            Exit Sub
        End If
        If yspan < s3diff Then
            MsgBox("Cannot estimate initial values of parameters from the data alone" + vbCrLf + _
            "Use the Data Selection box to identify the interface region and while it is" + vbCrLf + _
            "displayed, click ""Start""")
            unstable = True
            Exit Sub
        End If

        slope = (YInput(nxyin) - YInput(0)) / (XInput(nxyin) - XInput(0))
        intcpt = YInput(0) - slope * XInput(0)
        Dim i0pos As Integer = 0
        Dim i0neg As Integer = 0
        For k = 1 To nxyin - 1
            If YInput(k) - intcpt - slope * XInput(k) > 0 Then
                i0pos = i0pos + 1
            Else
                i0neg = i0neg + 1
            End If
        Next k
        iasymp = 0
        If rptest Then TrendTextBox.Text = ""
        'the test on Pts3c serves to identify those cases for which the 
        'data are too noisy or contain to many missing points to provide 
        'a reliable method for determining Co and C1
        indexPts3c = System.Math.Max(nxyin / 10, 4)
        ni = System.Math.Min(i0pos, i0neg)
        tol = System.Math.Max(System.Math.Sqrt(nxyin + 1), (nxyin - 1) / 10)
        ' If the points lie mostly on one side of the chord from the first point to the last, one
        ' asymptote is not reached. With nxyin = 100, tol = max(10.05, 9.9), so 10 or fewer points
        ' on the minority side mark a partial interface.
        If ni < tol Then
            xyline(0, indexPts3c, XInput(0), intcpt, slope)
            im1 = slope
            xyline(nxyin - indexPts3c, nxyin, XInput(nxyin - indexPts3c), intcpt, slope)
            im2 = slope
            ' The end with the steeper fitted slope is still in transition. iasymp = 2 means the
            ' first asymptote (index 0) is missing and iasymp = 1 means the second is missing. 7 -
            ' iasymp is then the slope parameter on that side and imp the missing asymptote.
            If Abs(im1) > Abs(im2) Then
                iasymp = 2
            Else
                iasymp = 1
            End If
            estrpt = "Warning!!  The interface region appears to be incomplete.  The " + parname(2 - iasymp) + _
            " asymptote is not reached" + vbCrLf
            If IFCHK(7 - iasymp) = 1 Then
                estrpt = estrpt + "  " + parname(7 - iasymp) + " and Q are highly correlated and cannot be simultaneously determined" + vbCrLf + _
                "  Consequently " + parname(7 - iasymp) + " and Q are initially set to 0.  Furthermore " + parname(7 - iasymp) + " will not be varied in the least squares fit " + vbCrLf + vbCrLf
            End If
            ' The warning above tests IFCHK before it is cleared here, so these two steps must
            ' stay in this order.
            IFCHK(7 - iasymp) = 0
            IFC(7 - iasymp) = 0
            ParListView.Items(7 - iasymp).Checked = False
            imp = 2 - iasymp
            ' ilastin is index 0 or nxyin, the end point on the side whose asymptote is missing.
            ilastin = imp * nxyin
            partialif = True
            'calculates maximum slope to identify area where transition starts
        End If
        If partialif Then
            maxslope = 0.0#
            ' A sliding window of 2·ic + 1 points is used. For nxyin = 100, ic = 5, so it has 11
            ' points and k runs from 5 to 95.
            ic = System.Math.Sqrt(nxyin) / 2
            For k = ic To nxyin - ic
                xyline(k - ic, k + ic, ptc, im, wslope)
                If Abs(wslope) > maxslope Then
                    maxslope = Abs(wslope)
                    imslope = k
                End If
            Next k
            ' A maximum at either end of the search range may lie further out, so it is pushed
            ' half a window outward. ic = 5 gives CInt(2.5) = 2 under banker's rounding.
            If imslope = ic Then
                imslope = imslope - ic / 2
            ElseIf imslope = nxyin - ic Then
                imslope = imslope + ic / 2
            End If
            ptc = XInput(imslope)
            indestype = 1
            estrpt = estrpt + "Xo = " + Str(ptc) + " from maximum slope method for a partial interface" + vbCrLf
        Else
            ptc = estimX0()
        End If

        If IFCHK(2) = 1 Then Coefficients(2) = ptc

        ' k ends at the first index past Xo, or nxyin + 1 if there is none.
        For k = 0 To nxyin
            If XInput(k) > ptc Then Exit For
        Next k
        indexPts3c = System.Math.Sqrt(nxyin + 1)
        ' An asymptote is averaged only with more than 2·√(nxyin + 1) points on its side, and
        ' never on the side flagged as missing.
        If k > 2 * indexPts3c And IFCHK(0) = 1 And iasymp <> 2 Then Coefficients(0) = AverageY(0, indexPts3c)
        If (nxyin - k > 2 * indexPts3c) And IFCHK(1) = 1 And iasymp <> 1 Then
            Coefficients(1) = AverageY(nxyin - indexPts3c, nxyin)
        End If

        'complete set of initial values C0 ... C6
        If IFCHK(3) = 1 Then Coefficients(3) = EstimDo()
        estrpt = estrpt + "Initial estimates:" + vbCrLf
        For k = 0 To 3
            estrpt = estrpt + parname(k) + " = " + Str(CSng(Coefficients(k))) + vbCrLf
        Next k

        If partialif And IFCHK(2) = 1 Then
            ptc = estimX0()
            estrpt = estrpt + "With the first estimate of Do = " + Str(CSng(Coefficients(3))) + _
            ", re-estimate of Xo using the trial and error method = " + Str(ptc) + vbCrLf
            Coefficients(2) = ptc
        End If

        ' DELX runs with Do marked as varied and is then restored to the user's choice. Its
        ' tolerance is the relative noise, capped at 1%. The loops below read XTransitionMin and
        ' XTransitionMax, so DELX must run first.
        IFC(3) = 1
        StandardDeviation = rmsin()
        tol = StandardDeviation / yspan
        If tol > 0.01 Then tol = 0.01
        DELX(tol, 0)
        IFC(3) = IFCHK(3)

        For k = 0 To nxyin
            If XInput(k) > XTransitionMin Then Exit For
        Next k
        ' ni is the last index at or below XTransitionMin, clamped to 0. npts below is the first
        ' index past XTransitionMax, clamped to nxyin.
        ni = k - 1
        If ni < 0 Then ni = 0
        For k = ni + 1 To nxyin
            If XInput(k) > XTransitionMax Then Exit For
        Next k
        npts = k
        If npts > nxyin Then npts = nxyin
        If iasymp <> 2 And (IFCHK(0) = 1 Or IFCHK(5) = 1) Then
            ' For noisy data with a wide transition (Do over a tenth of the X span) and at most
            ' two leading points, the first √nxyin points are used instead.
            If asymsign And (ni <= 2) And Coefficients(3) > (XInput(nxyin) - XInput(0)) / 10 Then
                ni = System.Math.Sqrt(nxyin)
            End If
            ' With two or fewer points no line is fitted. The level is averaged and the existing
            ' slope coefficient is kept.
            If ni <= 2 Or IFCHK(5) = 0 Then
                im = AverageY(0, ni)
                slope = Coefficients(5)
            Else
                xyline(0, ni, ptc, im, slope)
                ' if the derivative is too small then set the deriviatve to 0
                If Abs(slope) < StandardErrors(1) Then
                    im = AverageY(0, ni)
                    slope = 0
                End If
            End If
            If IFCHK(0) = 1 Then Coefficients(0) = im
            If IFCHK(5) = 1 Then Coefficients(5) = slope
            estrpt = estrpt + "Refined value for first asymptote determined from the first" + Str(ni) + " points, X = " _
            + Str(XInput(0)) + " to " + Str(XInput(ni)) + ":  " + parname(0) + " = " + Str(im)
            If Abs(slope) > 0 Then
                estrpt = estrpt + " " + parname(5) + " = " + Str(slope)
            End If
            estrpt = estrpt + vbCrLf
        End If
        If iasymp <> 1 And (IFCHK(1) = 1 Or IFCHK(6) = 1) Then
            If asymsign And (nxyin - npts) < 2 And Coefficients(3) > (XInput(nxyin) - XInput(0)) / 10 Then
                npts = nxyin - System.Math.Sqrt(nxyin)
            End If
            ' Here the slope is fitted only when more than two points remain and ABStartbox is
            ' checked. Otherwise Coefficients(6) is kept.
            If (nxyin - npts) <= 2 Or Not (ABStartbox.Checked) Then
                im = AverageY(npts, nxyin)
                slope = Coefficients(6)
            Else
                xyline(npts, nxyin, ptc, im, slope)
                ' if the derivative is too small then set the deriviatve to 0
                If Abs(slope) < StandardErrors(1) Then
                    im = AverageY(npts, nxyin)
                    slope = 0
                End If
            End If
            If IFCHK(1) = 1 Then Coefficients(1) = im
            If IFCHK(6) = 1 Then Coefficients(6) = slope
            estrpt = estrpt + "Refined value for second asymptote determined from the last" + Str(nxyin - npts + 1) + " points, X = " _
            + Str(XInput(npts)) + " to " + Str(XInput(nxyin)) + ":  " + parname(1) + " = " + Str(im)
            If Abs(slope) > 0 Then
                estrpt = estrpt + " " + parname(6) + " = " + Str(slope)
            End If
            estrpt = estrpt + vbCrLf
        End If
        'improves the estimate of C2 and C3
        If asymsign And (Abs(Coefficients(5)) > 0 Or Abs(Coefficients(6)) > 0) Then
            ptc = Coefficients(2)
            bc = Coefficients(3)
            StandardDeviation = rmsin()
            'trial and error xo udpate assuming a and b iare correct
            If IFCHK(2) = 1 Then Coefficients(2) = estimX0()
            If IFCHK(3) = 1 Then Coefficients(3) = EstimDo()
            If rmsin() > StandardDeviation Then
                Coefficients(2) = ptc
                Coefficients(3) = bc
            Else
                estrpt = estrpt + "Because the data are noisy, re-estimate Xo and Do from scratch with new values for A and B" + vbCrLf + _
                "Xo = " + Str(CSng(Coefficients(2))) + "  Do = " + Str(CSng(Coefficients(3))) + vbCrLf
            End If
        End If
      
        'recalculates a and b

        If iasymp > 0 And IFCHK(imp) = 1 Then
            ' tol is reused here as the fraction of the step completed at the end point on the
            ' missing side. The sign factor 1 - 2·imp is +1 when imp = 0 and -1 when imp = 1.
            tol = (XInput(ilastin) - Coefficients(2)) / Coefficients(3)
            tol = 1 / (1 + System.Math.Exp((1 - 2 * imp) * tol))
            ' This solves Y = C(other) + (C(missing) - C(other))·f for the missing asymptote. With
            ' C0 = 0, Xo = 5, Do = 1 and a last point X = 6, Y = 0.5: f = 1/(1 + e^-1) = 0.731, so
            ' C1 = 0.684.
            Coefficients(imp) = Coefficients(1 - imp) + (YInput(ilastin) - Coefficients(1 - imp)) / tol
            estrpt = estrpt + "Because " + parname(imp) + "is ill determined, recalculate " + _
            parname(imp) + " = " + Str(CSng(Coefficients(imp))) + " from the fractional completeness, " + Format(tol, "0.00") + ", at X = " + Str(XData(ilastin)) + " based on the current values of Do and Xo" + vbCrLf
        End If

        StandardDeviation = ComputeStatistics()
        ' The degrees of freedom are HighIndex - LowIndex, and the confidence level comes from
        ' CIVal. Val gives 0 for non-numeric text.
        tval = tvalcalc(HighIndex - LowIndex, Val(CIVal.Text))
        If IFCHK(3) = 1 Then
            If D0est > sD0est Then
                Coefficients(3) = D0est
                estrpt = estrpt + "Refined value for D0 = " + Str(CSng(Coefficients(3))) + " ± " + Str(sD0est) + " determined by fitting all the data to Y-Y(Do)=(dY/dDo)δDo " + vbCrLf
                StandardDeviation = ComputeStatistics()
            Else
                estrpt = estrpt + "Do could not be further refined by fitting the data because " + " the estimate of its confidence limit was larger than Do" + vbCrLf
            End If
        End If
        If IFCHK(4) = 1 Then
            ' Q is kept only if it exceeds its own uncertainty, Do is significant at tval, and
            ' both asymptotes are reached.
            If Abs(Qest) > sQest And D0est > sD0est * tval And iasymp = 0 Then
                Coefficients(4) = Qest
                estrpt = estrpt + "Initial value of Q = " + Str(Qest) + " ± " + Str(sQest) + " determined by fitting all the data to Y = (dY/dQ)Q" + vbCrLf
            Else
                Coefficients(4) = 0
                estrpt = estrpt + "Initial value of Q could not be estimated without refinement of parameter values." + vbCrLf
            End If
        End If

        ' This caps |Q·Do| at 1 and keeps the sign of Q, which leaves |Q| = 1/|Do|. With Do = 2
        ' and Q = 0.8 the product is 1.6, so Q becomes 0.5.
        If Abs(Coefficients(3) * Coefficients(4)) > 1 Then
            Coefficients(4) = Coefficients(4) / Abs(Coefficients(3) * Coefficients(4))
            estrpt = estrpt + "The magnitude of the estimated value of Q appeared to be too high with |QDo| > 1 and has been set equal to 1/Do"
        End If

        If rptest Then
            Try
                ' TPBox holds a percentage, so 5 becomes 0.05.
                tol = Val(TPBox.Text) / 100
                DELX(tol, 0)
                Estimon = True
                estimdraw()
                TrendTextBox.Text = estrpt
            Catch ex As Exception
                MsgBox("Could not draw initial estimates.  Something is wrong.")
                unstable = True
            End Try
        Else
            Estimon = False
        End If

    End Sub
    Private Sub estim2()
        'estimate the initial C[0] through C[6] from the user input
        indestype = 4
        Dim a, b As Single
        Dim ifithi, ifitlo, x As Integer
        Dim ds, x1, x2, y1, y2 As Single
        ds = 0
        'Extrapolate baseline in initial linear region (C0+C1X) alone
        'using selection box, and solve for zero-point of the sigmoid
        'function (Xo).  This information is then used to calculate initial
        'estimates for asymptotes C0 and C1 and center of displacement curve, C2.
        '(Xin(isbxlo),Yin(isbxlo)) determines the x-axis intercept for the first line

        If isbxlo = 0 Then
            a = YInput(0)
            b = 0.0#
        Else
            xyline(0, isbxlo, ds, a, b)
        End If
        Coefficients(0) = a
        IFCHK(0) = 1
        Coefficients(5) = b
        IFCHK(5) = 1


        If rptest Then
            ScratchPoint.X = PlotOriginX + (XInput(0) - xmin) * XScale
            ScratchPoint.Y = PlotOriginY - (a + b * XInput(0) - ymin) * YScale
            pt2.X = PlotOriginX + (XInput(isbxlo) - xmin) * XScale
            pt2.Y = PlotOriginY - (a + b * XInput(isbxlo) - ymin) * YScale
            grph.DrawLine(Pens.LightBlue, pt2, ScratchPoint)
            TrendTextBox.Text = "C0 = " + Str(a) + "  C1 = " + Str(b)
        End If

        'Extrapolate baseline in final linear region (C1+C4X) alone
        'using selection box, and solve for zero-point of the sigmoid
        'function (Xo).  This information is then used to calculate initial
        'estimates for asymptotes C0 and C1 and center of displacement curve, C2.
        'isbxhi, Yin(isbxhi) determines the x-axis intercept for the first line

        If isbxhi = nxyin Then
            a = YInput(nxyin)
            b = 0.0#
        Else
            xyline(isbxhi, nxyin, ds, a, b)
        End If

        Coefficients(1) = a
        IFCHK(1) = 1

        Coefficients(6) = b
        IFCHK(6) = 1

        If rptest Then
            ScratchPoint.X = PlotOriginX + (XInput(isbxhi) - xmin) * XScale
            ScratchPoint.Y = PlotOriginY - (a + b * XInput(isbxhi) - ymin) * YScale
            pt2.X = PlotOriginX + (XInput(nxyin) - xmin) * XScale
            pt2.Y = PlotOriginY - (a + b * XInput(nxyin) - ymin) * YScale
            grph.DrawLine(Pens.LightBlue, pt2, ScratchPoint)
            TrendTextBox.Text = TrendTextBox.Text + vbCrLf + "C0 = " + Str(a) + "  C1 = " + Str(b)
        End If

        'extrapolate the linear region in the transition using the selection box
        'find line joining selection box corners
        If isbxlo >= isbxhi Then
            x1 = xmin + (selbox.Left - PlotOriginX) / XScale
            x2 = xmin + (selbox.Right - PlotOriginX) / XScale
            If Coefficients(0) < Coefficients(1) Then
                y1 = ymin + (PlotOriginY - selbox.Bottom) / YScale
                y2 = ymin + (PlotOriginY - selbox.Top) / YScale
            Else
                y1 = ymin + (PlotOriginY - selbox.Top) / YScale
                y2 = ymin + (PlotOriginY - selbox.Bottom) / YScale
            End If
            b = CSng((y2 - y1) / (x2 - x1))
            a = y1 - b * x1
        Else 'use points inside selection box
            xyline(isbxlo, isbxhi, ds, a, b)
        End If

        If rptest Then
            TrendTextBox.Text = TrendTextBox.Text + vbCrLf + "C0 = " + Str(a) + "  C1 = " + Str(b)
        End If

        'Now calculate C2, the displacement midpoint

        'maximum height of the derivative = steepness / (4*b) = 1/Do requires
        'knowlege of Do, find Xo from intersections of the two tangent with the steep line

        ds = (2 * a - Coefficients(0) - Coefficients(1)) / (Coefficients(5) + Coefficients(6) - 2 * b)
        Coefficients(0) = Coefficients(0) + Coefficients(5) * ds
        Coefficients(1) = Coefficients(1) + Coefficients(6) * ds
        Coefficients(2) = ds   ' x0= ds
        ' The steep line is refit over five points centred on the point nearest ds. ifitlo ends up
        ' as the lower index and ifithi as the upper. A box with five or fewer points is used whole.
        If isbxhi > isbxlo Then
            If isbxhi - isbxlo > 5 Then
                x1 = Abs(XInput(isbxlo) - ds)
                ifithi = isbxlo
                For x = isbxlo To isbxhi
                    x2 = Abs(XInput(x) - ds)
                    If x2 < x1 Then
                        x1 = x2
                        ifithi = x
                    End If
                Next
                ifitlo = ifithi - 2
                ifithi = ifithi + 2
            Else
                ifitlo = isbxlo
                ifithi = isbxhi
            End If
            xyline(ifitlo, ifithi, ds, a, b)
        End If
        ' A sigmoid step of height C1 - C0 with width Do has its steepest slope, (C1 - C0)/(4·Do),
        ' at Xo, so Do = |ΔC/(4b)|. For ΔC = 10 and b = 10, Do = 0.25.
        Coefficients(3) = System.Math.Abs((Coefficients(1) - Coefficients(0)) / (4 * b))
        StandardDeviation = ComputeStatistics()
        'Draw a line depecting the transition midpoint
        If rptest Then
            ScratchPoint.X = PlotOriginX + (XInput(0) - xmin) * XScale
            ScratchPoint.Y = PlotOriginY - (Coefficients(0) + Coefficients(5) * (XInput(0) - Coefficients(2)) - ymin) * YScale
            pt2.X = PlotOriginX + (Coefficients(2) - xmin) * XScale
            pt2.Y = PlotOriginY - (Coefficients(0) - ymin) * YScale
            grph.DrawLine(Pens.LightBlue, ScratchPoint, pt2)

            ScratchPoint.X = PlotOriginX + (XInput(isbxlo) - xmin) * XScale
            ScratchPoint.Y = PlotOriginY - (a + b * (XInput(isbxlo) - ds) - ymin) * YScale
            pt2.X = PlotOriginX + (XInput(isbxhi) - xmin) * XScale
            pt2.Y = PlotOriginY - (a + b * (XInput(isbxhi) - ds) - ymin) * YScale
            grph.DrawLine(Pens.LightBlue, pt2, ScratchPoint)
            TrendTextBox.Text = TrendTextBox.Text + vbCrLf + "Initial Estimates calculated from above lines with Xo=0 as origin"
        End If

        ' The box path marks C0 to C4 for fitting and always starts Q at 0.
        IFCHK(2) = 1
        IFCHK(3) = 1
        Coefficients(4) = 0
        IFCHK(4) = 1

        'dont paint onestep now, maketick returns after the paint
        dontpaint = True
        If Not (special) Then ABStartbox.Checked = True
        MenuViewSelectBox.Checked = False
        MenuViewZoomin.Enabled = False
    End Sub

End Class
