' Fits a model that switches smoothly between two quadratic baselines, and reports the results.
' ContinueBtn and StepBtn copy the parameter check boxes into the IFCHK and IFC flags and then
' call IterFit. DERIV evaluates the model value, its parameter gradients and the standard error of
' the fitted value. Ortho solves a weighted linear least-squares problem by Gram–Schmidt
' orthogonalization and fills Corrections, StandardErrors and VCV. ComputeStatistics, idoutliers
' and outrpt turn residuals into standard deviations, outlier flags and F tests, while parreport
' shows the parameters in ParListView using FormatParameter, which also writes the shared strings
' parval and clval.
Option Explicit On

Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    Dim nparfit0 As Integer
    Dim parlvwidth As Integer

    ''' <summary>
    ''' Runs up to maxitr iterations from the current parameters. The fit restarts through start()
    ''' when it has not started, or when MenuViewRestore is enabled and the center Coefficients(2)
    ''' has left the X range of the data; otherwise only the data scatter is refreshed.
    ''' </summary>
    Private Sub ContinueBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContinueBtn.Click
        MenuViewScatter.Checked = False
        MenuViewTrends.Checked = False
        maxitr = Val(MaxItrBx.Text)
        unstable = False
        ' Example: with XData(LowIndex) = 10 and XData(HighIndex) = 50, a center of 55 sets
        ' started = False, so start() reinitializes the fit.
        If MenuViewRestore.Enabled = True And (Coefficients(2) < XData(LowIndex) Or Coefficients(2) > XData(HighIndex)) Then started = False
        If started = False Then
            rptest = False
            resetIFCHK()
            start()
        Else
            thirddif()
            EstSTDBox.Text = "Data Scatter = " + FormatParameter(s3diff, 0, 4, ney)
            unstable = False
        End If
        Estimon = False
        nitr = 0
        Dim i, j As Integer
        ' The list's check boxes decide which parameters are fitted: IFCHK keeps the user's
        ' request and IFC the working set, and both are reloaded from the list before every run.
        For i = 0 To npar
            If ParListView.Items(i).Checked = True Then
                IFCHK(i) = 1
                IFC(i) = 1
            Else
                IFCHK(i) = 0
                IFC(i) = 0
            End If
        Next
        IterFit(0)
        ' At most two extra passes run, and only when maxitr reads 0 after the preceding IterFit
        ' call. Each pass forces parameters 2 and 3 into IFC, restores maxitr from MaxItrBx and
        ' passes the pass number to IterFit.
        For j = 1 To 2
            If maxitr <> 0 Then Exit For
            IFC(2) = 1
            IFC(3) = 1
            maxitr = Val(MaxItrBx.Text)
            IterFit(j)
        Next
    End Sub

    ''' <summary>
    ''' Uses the same setup as ContinueBtn_Click, but with an iteration limit of 1. It has no
    ''' restart check on Coefficients(2) and no extra passes.
    ''' </summary>
    Private Sub StepBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StepBtn.Click
        MenuViewScatter.Checked = False
        MenuViewTrends.Checked = False
        unstable = False
        If started = False Then
            rptest = False
            resetIFCHK()
            start()
        Else
            thirddif()
            EstSTDBox.Text = "Data Scatter = " + FormatParameter(s3diff, 0, 4, ney)
        End If
        Estimon = False
        maxitr = 1
        Dim i As Integer
        For i = 0 To npar
            If ParListView.Items(i).Checked = True Then
                IFCHK(i) = 1
                IFC(i) = 1
            Else
                IFCHK(i) = 0
                IFC(i) = 0
            End If
        Next
        IterFit(0)
    End Sub
    ''' <summary>
    ''' Walks LowIndex..HighIndex, evaluating the model with DERIV(0) and summing weighted squared
    ''' residuals of points with infit = 1. Returns the standard deviation over all fitted points.
    ''' Also sets std2, the three segment mean squares rrms with their F ratios, and the
    ''' one-parameter estimates D0est and Qest with their errors.
    ''' </summary>
    Private Function ComputeStatistics() As Single
        Dim i, iu, idf, ndfnolo As Integer
        Dim j, nn, ju As Integer
        Dim ff() As Integer
        Dim Ch2Pt() As Double
        ' Ch2Pt is indexed by data index; entries for points outside the fit stay 0 from the
        ' ReDim.
        ReDim Ch2Pt(nval)
        Dim sumD0, sumD0t, D0num As Double
        Dim sumsq2 As Double
        Dim sumQ, Qnum As Double
        sumQ = 0
        std2 = 0
        sumD0 = 0
        sumD0t = 0
        D0num = 0
        Qnum = 0
        ReDim ff(2)
        ndfnolo = 0
        idf = 0
        ' iu and ju mark the first fitted indices past xstattrm and past xstattrp; iu = LowIndex -
        ' 1 and ju = LowIndex mean "not found yet".
        iu = LowIndex - 1
        ju = LowIndex
        For j = 0 To 2
            rrms(j) = 0
        Next
        For i = LowIndex To HighIndex
            XVAL = XData(i)
            DERIV(0)
            If infit(i) = 1 Then
                Ch2Pt(i) = (YData(i) - YCalculated) * (YData(i) - YCalculated) * Weights(i)
                sumD0t = sumD0t + Ch2Pt(i)
                ndfnolo = ndfnolo + 1
                ' Points flagged ifout = 0 are left out of std2 and idf only while
                ' MenuViewOutliers is checked.
                If (ifout(i) = 1) Or Not MenuViewOutliers.Checked Then
                    idf = idf + 1
                    std2 = std2 + Ch2Pt(i)
                End If
                ' Segment 0 ends at the first fitted point with X >= xstattrm and always contains
                ' at least one point. Its degrees of freedom subtract the fit flags of parameters
                ' 0, 5 and 7, which form the 1/E1p term in DERIV.
                If (XData(i) >= xstattrm) Then
                    If iu < LowIndex Then
                        iu = i
                        If iu = LowIndex Then iu = LowIndex + 1
                        For nn = LowIndex To iu - 1
                            rrms(0) = rrms(0) + Ch2Pt(nn)
                        Next
                        ' Example: LowIndex = 0, the first X >= xstattrm at i = 3, and only IFC(0)
                        ' set among 0, 5 and 7 give rrms(0) = (Ch2Pt(0) + Ch2Pt(1) + Ch2Pt(2)) /
                        ' 2.
                        ff(0) = iu - LowIndex - IFC(0) - IFC(5) - IFC(7)
                        If ff(0) > 0 Then
                            rrms(0) = rrms(0) / ff(0)
                        Else
                            rrms(0) = Ch2Pt(LowIndex)
                        End If
                    End If
                End If
                ' Segment 1 runs from iu up to the first fitted point with X > xstattrp and
                ' subtracts the transition parameters 2, 3 and 4. If xstattrm was never reached,
                ' it starts at LowIndex.
                If XData(i) > xstattrp Then
                    If ju = LowIndex Then
                        If iu < LowIndex Then iu = LowIndex
                        ju = i
                        If ju = iu Then ju = iu + 1
                        For nn = iu To ju - 1
                            rrms(1) = rrms(1) + Ch2Pt(nn)
                        Next
                        ff(1) = ju - iu - IFC(2) - IFC(3) - IFC(4)
                        If ff(1) > 0 Then
                            rrms(1) = rrms(1) / ff(1)
                        Else
                            rrms(1) = 0
                        End If
                    End If
                End If
                ' Segment 2 runs from ju to HighIndex and subtracts parameters 1, 6 and 8 of the
                ' 1/E1m term. It is computed only when HighIndex itself is in the fit, and it
                ' spans the whole range when no X exceeded xstattrp.
                If (i = HighIndex) Then
                    For nn = ju To HighIndex
                        rrms(2) = rrms(2) + Ch2Pt(nn)
                    Next
                    ff(2) = HighIndex - ju + 1 - IFC(1) - IFC(6) - IFC(8)
                    If ff(2) > 0 Then
                        rrms(2) = rrms(2) / ff(2)
                    Else
                        rrms(2) = 0
                    End If
                End If
                ' These sums give weighted least-squares steps for Coefficients(3) and
                ' Coefficients(4), each taken alone: increment = Σ r·g·w / Σ g²·w, using
                ' Gradients(3) and Gradients(4).
                D0num = D0num + (YData(i) - YCalculated) * Gradients(3) * Weights(i)
                sumD0 = sumD0 + Gradients(3) * Gradients(3) * Weights(i)
                Qnum = Qnum + (YData(i) - YCalculated) * Gradients(4) * Weights(i)
                sumQ = sumQ + Gradients(4) * Gradients(4) * Weights(i)
            End If
        Next i
        Dim D0incr, Qincr As Double
        D0incr = D0num / sumD0
        D0est = Coefficients(3) + D0incr
        Qincr = Qnum / sumQ
        Qest = Coefficients(4) + Qincr
        ' Degrees of freedom subtract nparfit from the count of fitted points, with and without
        ' the outlier exclusion; a count that is not positive yields 0 instead of a division.
        ndfall = ndfnolo - nparfit
        ndfout = idf - nparfit
        If (sumD0t > 0) And (ndfall > 0) Then
            sumsq2 = System.Math.Sqrt(sumD0t / ndfall)
        Else
            sumsq2 = 0
        End If
        If (std2 > 0) And (ndfout > 0) Then
            std2 = System.Math.Sqrt(std2 / ndfout)
        Else
            std2 = 0
        End If
        ' Standard error of each one-parameter estimate: take the chi-square left after its step
        ' (incr²·Σg²w removed), divide by ndfnolo - 1, take the root, then divide by the square
        ' root of Σg²w.
        sD0est = System.Math.Sqrt((sumD0t - D0incr * D0incr * sumD0) / (ndfnolo - 1)) / System.Math.Sqrt(sumD0)
        sQest = System.Math.Sqrt((sumD0t - Qincr * Qincr * sumQ) / (ndfnolo - 1)) / System.Math.Sqrt(sumQ)
        ' Both F ratios put the transition segment's mean square over that of the segment before
        ' or after it. They are compared with Fcalc at the confidence level typed in CIVal, using
        ' the segments' degrees of freedom.
        If (ff(0) > 0) And (ff(1) > 0) Then
            FtestX(0) = rrms(1) / rrms(0)
            FtestF(0) = Fcalc(ff(1), ff(0), Val(CIVal.Text))
        Else
            FtestX(0) = 0
        End If
        If (ff(1) > 0) And (ff(2) > 0) Then
            FtestX(1) = rrms(1) / rrms(2)
            FtestF(1) = Fcalc(ff(1), ff(2), Val(CIVal.Text))
        End If
        Return sumsq2
    End Function
    ''' <summary>
    ''' Flags outliers by the standardized residual r / sqrt(s²/w ∓ uyc²), taking the fitted value
    ''' and its standard error uyc from DERIV(1). A point whose magnitude exceeds NValBox gets ifout
    ''' = 0 and is counted in noutl.
    ''' </summary>
    Private Sub idoutliers()
        Dim i, itempn As Integer
        Dim rr, sv As Single
        itempn = nfit - nparfit + 1
        sv = Val(NValBox.Text)
        noutl = 0
        For i = LowIndex To HighIndex
            XVAL = XData(i)
            DERIV(1)
            ' itempn is -1 for points in the fit, which helped set the curve, and +1 for excluded
            ' points, where uyc² adds to the prediction error. Example: s = 2, w = 1, uyc = 1 and
            ' residual 5 give 5/√3 ≈ 2.89 inside the fit but 5/√5 ≈ 2.24 outside it; with NValBox
            ' = 2.5 only the first is flagged.
            itempn = 1 - 2 * infit(i)
            ' A negative radicand gives NaN, which fails the comparison below, so such a point
            ' keeps ifout = 1.
            rr = (YData(i) - YCalculated) / System.Math.Sqrt(StandardDeviation * StandardDeviation / Weights(i) + itempn * uyc * uyc)
            If Math.Abs(rr) > sv Then
                ifout(i) = 0
                noutl = noutl + 1
            Else
                ifout(i) = 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' Updates ParListView for the phase given by icon: 0 builds the rows and columns, 1 shows
    ''' current values, 2 shows fitted values with confidence limits. Afterwards the statistics
    ''' boxes and inputs are moved right of the list, because its width changes with each phase.
    ''' </summary>
    Private Sub parreport(ByVal icon As Integer)
        Dim i As Integer
        Dim tempop As String
        Select Case icon
            Case 0
                ParListView.Clear()
                ParListView.CheckBoxes = True
                ' Adds one row per parameter 0..npar, each with four blank subitems for operator,
                ' value, ± and limit.
                For i = 0 To npar
                    ParListView.Items.Add(parname(i))
                    ParListView.Items(i).Checked = False
                    ParListView.Items(i).SubItems.Add("")
                    ParListView.Items(i).SubItems.Add("")
                    ParListView.Items(i).SubItems.Add("")
                    ParListView.Items(i).SubItems.Add("")
                    ParListView.Items(i).SubItems(0).Text = parname(i)
                Next
                ParListView.Columns.Add("C(i)", 40, HorizontalAlignment.Left)
                ParListView.Columns.Add("=", 40, HorizontalAlignment.Center)
                ParListView.Columns.Add("Value", 40, HorizontalAlignment.Right)
                ParListView.Columns.Add("±", 40, HorizontalAlignment.Center)
                ParListView.Columns.Add("Conf. Limit", 240, HorizontalAlignment.Right)
                ' The height fits about ten rows of the current font plus the header.
                ParListView.Height = 10 * ParListView.Font.Height + 36
                ParListView.Columns(0).Width = -2
                ' The list is narrowed to column 0, so only names and check boxes show until icon
                ' 1 widens it.
                ParListView.Width = ParListView.Columns(0).Width + 2
            Case 1
                tempop = "="
                For i = 0 To npar
                    ' Parameters above index 3 that are exactly 0 are shown blank instead of "=
                    ' 0".
                    If Coefficients(i) = 0 And i > 3 Then
                        tempop = ""
                        parval = ""
                    Else
                        tempop = "="
                        parval = FormatParameter(Coefficients(i), 0, 4, npexp(i))
                    End If
                    ParListView.Items(i).SubItems(1).Text = tempop
                    ParListView.Items(i).SubItems(2).Text = parval
                Next
                ' A width of -2 sizes a column to its header and content. parlvwidth keeps the
                ' width of columns 0 and 1 for use in icon 2.
                ParListView.Columns(1).Width = -2
                ParListView.Columns(2).Width = -2
                parlvwidth = ParListView.Columns(0).Width + ParListView.Columns(1).Width
                ParListView.Width = parlvwidth + ParListView.Columns(2).Width
            Case 2
                ' Must follow icon 1, which sets parlvwidth. Fitted parameters show value ±
                ' tval·U(i). Because that call has nsf0 = 0, FormatParameter also fills clval with
                ' the formatted half-width shown in the last column.
                For i = 0 To npar
                    tempop = "="
                    Dim op2 As String
                    If IFC(i) = 1 Then
                        parval = FormatParameter(Coefficients(i), tval * U(i), 0, npexp(i))
                        op2 = "±"
                        ParListView.Items(i).Checked = True
                    Else
                        op2 = ""
                        clval = ""

                        ' A parameter requested in IFCHK but not in IFC is shown with an
                        ' inequality: parameter 3 as "< D0max", and parameter 4 as "<" or ">" its
                        ' value, depending on its sign.
                        If i = 3 And IFCHK(i) = 1 Then
                            parval = FormatParameter(D0max, 0, 3, npexp(i))
                            tempop = "<"
                        ElseIf i = 4 And IFCHK(i) = 1 Then
                            If Coefficients(4) < 0 Then
                                tempop = "<"
                            Else
                                tempop = ">"
                            End If
                            parval = FormatParameter(Coefficients(4), 0, 3, npexp(4))
                        ElseIf Coefficients(i) = 0 Then
                            If i > 3 Then
                                tempop = ""
                                parval = ""
                            Else
                                parval = "0"
                            End If
                        Else
                            parval = FormatParameter(Coefficients(i), 0, 6, npexp(i))
                        End If
                        ' Unchecking the row means the next Continue or Step copies "not fitted"
                        ' into IFCHK and IFC for this parameter.
                        ParListView.Items(i).Checked = False
                    End If
                    ParListView.Items(i).SubItems(1).Text = tempop
                    ParListView.Items(i).SubItems(2).Text = Trim(parval)
                    ParListView.Items(i).SubItems(3).Text = op2
                    ParListView.Items(i).SubItems(4).Text = Trim(clval)
                Next
                ParListView.Width = parlvwidth
                For i = 2 To 4
                    ParListView.Columns(i).Width = -2
                    ParListView.Width = ParListView.Width + ParListView.Columns(i).Width
                Next
                ParListView.Refresh()
        End Select

        ' The statistics panel is left-aligned to EstSTDBox, 12 pixels right of the list.
        ' TrendTextBox fills the rest of the form width iformw, less a 24-pixel margin, and
        ' TRtbLbl is centered over it.
        EstSTDBox.Left = ParListView.Left + ParListView.Width + 12
        StdDevBox.Left = EstSTDBox.Left
        ChiSqBox.Left = EstSTDBox.Left
        StdDev2Box.Left = EstSTDBox.Left
        OutRptBox.Left = EstSTDBox.Left
        CILbl.Left = EstSTDBox.Left
        CIVal.Left = CILbl.Left + CILbl.Width
        TValLbl.Left = EstSTDBox.Left
        TVALBox.Left = TValLbl.Left + TValLbl.Width
        NValLbl.Left = EstSTDBox.Left
        NValBox.Left = NValLbl.Left + NValLbl.Width
        TrendTextBox.Left = EstSTDBox.Left + EstSTDBox.Width + 12
        TrendTextBox.Width = iformw - TrendTextBox.Left - 24
        TRtbLbl.Left = TrendTextBox.Left + (TrendTextBox.Width - TRtbLbl.Width) / 2

    End Sub

    ''' <summary>
    ''' Uses scientific notation when z2 is more than 100 times z1 in magnitude, and FormatParameter
    ''' with ndd digits otherwise. With z1 = 0, a nonzero z2 gives an infinite ratio and scientific
    ''' notation, while z2 = 0 gives NaN and goes to FormatParameter.
    ''' </summary>
    Private Function FormatValue(ByVal z1 As Single, ByVal z2 As Single, ByVal ndd As Integer, ByVal nexp As Integer) As String
        Dim a As Single
        Dim b As String
        a = Math.Abs(z2 / z1)
        If a > 100 Then
            b = Format(z2, "Scientific")
        Else
            b = FormatParameter(z2, 0, ndd, nexp)
        End If
        FormatValue = b
        Exit Function
    End Function
    ''' <summary>
    ''' Formats a value in units of 10^(3·nexp), optionally with its uncertainty. Returns the value
    ''' text and also stores it in parval; clval receives the uncertainty text when nsf0 = 0. With
    ''' nsf0 &gt; 0 the value gets about nsf0 significant digits; with nsf0 = 0 the decimals follow
    ''' the uncertainty, shown to three significant digits.
    ''' </summary>
    Private Function FormatParameter(ByVal pvalin As Single, ByVal svalin As Single, ByVal nsf0 As Integer, ByVal nexp As Integer) As String
        Dim pval, sval As Single
        Dim sfact As String
        Dim neps As Long
        Dim pout, sout As String
        Dim jexp, ndec As Integer
        pval = pvalin
        sval = svalin
        If pval = 0 And sval = 0 Then
            parval = "0"
            clval = ""
            FormatParameter = parval
            Exit Function
        End If
        If sval < 0 Then sval = -sval
        If Math.Abs(pval) > 1.0E+38 Then
            parval = Format(pval, "E")
            clval = ""
            FormatParameter = parval
            Exit Function
        End If
        ndec = nsf0
        ' Eight digits are used when there is no uncertainty, or when it is below 10^-8 of the
        ' value; this sends the call to the significant-digit branch.
        If nsf0 = 0 AndAlso (sval = 0 Or Math.Log10(Math.Abs(pval) / sval) > 8) Then ndec = 8
        pval = pval / 10 ^ (3 * nexp)
        jexp = 0
        ' Uncertainty branch: sval and pval shift by the same powers of ten until sval lies in
        ' [0.1, 1], and jexp counts the shifts. Example: 12.345 ± 0.0234 normalizes to 0.234 with
        ' jexp = -1, so neps = 4, giving "12.3450" and clval "0.0234".
        If ndec = 0 Then
            sval = sval / 10 ^ (3 * nexp)
            While sval > 1.0# '...this loop normalizes sval
                sval = sval / 10.0#
                pval = pval / 10.0#
                jexp = jexp + 1
            End While
            ' The bound on jexp limits how many shifts very small uncertainties can take.
            While (sval < 0.1 And (2 - jexp) < 15)
                sval = sval * 10.0#
                pval = pval * 10.0#
                jexp = jexp - 1
            End While
            ndec = 3
        Else
            '...normalize pval
            sval = 0
            ' Significant-digit branch: pval alone is shifted to a magnitude in [0.1, 1], and the
            ' cap also ends the loop when pval = 0. Examples with nsf0 = 4: 1234.5678 gives jexp =
            ' 4, neps = 0 and "1,235.0"; 0.0123456 gives jexp = -1, neps = 5 and "0.01235".
            While Math.Abs(pval) > 1.0#
                pval = pval / 10.0#
                jexp = jexp + 1
            End While
            While (Math.Abs(pval) < 0.1 And (ndec - jexp) < 15)
                pval = pval * 10.0#
                jexp = jexp - 1
            End While
        End If
        ' Raising ndec to jexp keeps neps from going negative. The pattern always shows at least
        ' one decimal and gains one zero for each neps above 1.
        If ndec < jexp Then ndec = jexp
        neps = ndec - jexp
        sfact = "#,##0.0"
        While neps > 1
            sfact = sfact & "0"
            neps = neps - 1
        End While
        ' Math.Round rejects a decimal count that is negative or above 15; the Catch then rounds
        ' the normalized value to ndec places and scales it back.
        Try
            pval = Math.Round(pval * System.Math.Pow(10.0#, jexp), ndec - jexp)
            sval = Math.Round(sval * System.Math.Pow(10.0#, jexp), ndec - jexp)
        Catch exc As Exception
            pval = Math.Round(pval, ndec)
            sval = Math.Round(sval, ndec)
            pval = pval * System.Math.Pow(10.0#, jexp)
            sval = sval * System.Math.Pow(10.0#, jexp)
        End Try
        pout = Format(pval, sfact)
        sout = Format(sval, sfact)
        ' The exponent is appended as text; nexp = 1 gives "E+03" and nexp = -2 gives "E-06".
        If nexp > 0 Then
            pout = pout & "E+0" & Trim(Str(3 * nexp))
            sout = sout & "E+0" & Trim(Str(3 * nexp))
        ElseIf nexp < 0 Then
            pout = pout & "E-0" & Trim(Str(-3 * nexp))
            sout = sout & "E-0" & Trim(Str(-3 * nexp))
        End If
        parval = pout
        If nsf0 > 0 Then
            clval = ""
        Else
            clval = sout
        End If
        Return pout
    End Function
    Private Sub DERIV(ByVal icon As Integer)
        'This function calculates the current value of YCalculated along
        'with its derivatives, as well as the standard error in
        'the value of YCalculated....saved in uyc

        Dim dd, B1, B2, DT, EXPnTC, E1p, E1m, dRatio As Double
        Dim TC, S2nTC, Q2, Z2, ZK, uycsq As Double
        Dim jk, k, ku, jt As Integer

        ' The model is Y = (C0 + C5·d + C7·d²)/(1 + e^r) + (C1 + C6·d + C8·d²)/(1 + e^-r), with d
        ' = XVAL - C2 and r = d/DT. Far below C2 the first baseline dominates, and far above it
        ' the second.
        dd = XVAL - Coefficients(2)
        TC = Coefficients(4) * dd
        ' TC is clamped to ±30 so that Exp cannot overflow; e^30 is about 1.1E+13.
        Const tcMax As Double = 30.0#
        If TC > tcMax Then TC = tcMax
        If TC < -tcMax Then TC = -tcMax
        EXPnTC = System.Math.Exp(TC)

        '...Add C(7)*d and C(8)*d*d to A and B parameters...####
        DT = 2 * Coefficients(3) / (1 + EXPnTC)
        ' Because DT = 2·C3/(1 + e^TC), C4 makes the width vary with d; with C4 = 0, DT = C3. At d
        ' = 0, r = 0 and each baseline enters with weight 1/2.
        dRatio = dd / DT
        E1p = 1 + System.Math.Exp(dRatio)
        E1m = 1 + System.Math.Exp(-dRatio)
        B1 = (Coefficients(0) + Coefficients(5) * dd + Coefficients(7) * dd * dd) / E1p
        B2 = (Coefficients(1) + Coefficients(6) * dd + Coefficients(8) * dd * dd) / E1m
        YCalculated = B1 + B2
        ' icon < 0 returns only YCalculated; icon 0 also fills Gradients; icon > 0 also computes
        ' uyc.
        If icon < 0 Then Exit Sub
        ' Q2 equals dY/dr, since d(1/E1p)/dr = -1/(E1p·E1m) and d(1/E1m)/dr = 1/(E1p·E1m). S2nTC,
        ' Z2 and ZK are dr/dC2, dr/dC3 and dr/dC4, and each multiplies Q2.
        Q2 = ((B2 / E1p) - (B1 / E1m)) 'partial with respect to E1!####
        S2nTC = -(1 + EXPnTC + TC * EXPnTC) / (2 * Coefficients(3))
        Z2 = -dRatio / Coefficients(3)
        ZK = (dd * dd * EXPnTC) / (2 * Coefficients(3))
        Gradients(0) = 1 / E1p 'partial with respect to A!###
        Gradients(1) = 1 / E1m 'partial with respect to B!###
        ' The gradient for C2 also carries the change in the baseline numerators, whose slopes in
        ' d are C5 + 2·C7·d and C6 + 2·C8·d. The term is negated because d falls as C2 rises.
        Gradients(2) = (Q2 * S2nTC) - (Coefficients(5) + 2 * Coefficients(7) * dd) / E1p - (Coefficients(6) + 2 * Coefficients(8) * dd) / E1m 'partial with respect to d!###
        Gradients(3) = Q2 * Z2
        '###...additional derivative partials....dC(7)### = d^2/e1p;....etc.
        Gradients(5) = dd / E1p
        Gradients(6) = dd / E1m
        Gradients(7) = (dd * dd) / E1p
        Gradients(8) = (dd * dd) / E1m
        Gradients(4) = Q2 * ZK
        ' uyc = sqrt(gᵀ·VCV·g) taken over fitted parameters only. VCV is indexed by position among
        ' the IFC = 1 parameters, which jt and k count in the same order. Without a valid fit, uyc
        ' is 0.
        If icon > 0 And fitvalid Then
            jt = -1
            uycsq = 0
            For jk = 0 To npar
                If IFC(jk) = 1 Then
                    jt = jt + 1
                    k = -1
                    For ku = 0 To npar
                        If IFC(ku) = 1 Then
                            k = k + 1
                            uycsq = uycsq + (Gradients(ku) * Gradients(jk) * VCV(k, jt))
                        End If
                    Next
                End If
            Next
            uyc = System.Math.Sqrt(uycsq)
        Else
            uyc = 0
        End If
    End Sub
    Public Sub Ortho(ByRef eflag As Integer)
        ' ***CALCULATES ORTHOGONAL MATRIX ELEMENTS AND FITTED
        ' ***PARAMETERS, AND VARIANCE-COVARIANCE MATRIX
        Dim m, IC, IR, IP As Integer
        Dim j, IG, I, XMAG, XC As Integer
        Dim ss, g1 As Double, oss(10) As Double
        Dim vs As Double
        'Specify Work Parameters: NFIT, NPARFIT
        IP = nfit
        m = nparfit
        'BEGIN CALCULATION BY ZEROING OUT VECTORS OF Z MATRIX
        GMDT = 1
        For IC = 0 To m
            For IR = IP + 1 To IP + m
                DesignMatrix(IC, IR) = 0
            Next
        Next
        '***PLACING M BY NFIT IDENTITY MATRIX IN COLUMNS NFIT+1 TO NFIT+M
        '***OF Z-MATRIX
        For j = 0 To m - 1
            DesignMatrix(j, IP + j + 1) = 1
        Next
        ' Each column is orthogonalized twice, with IG = 1 and 2; only the first pass normalizes.
        ' Vector m is projected once and not normalized, because setting IG = 2 on its first pass
        ' ends the loop, leaving ss as its weighted residual sum of squares.
        For I = 0 To m
            '***GENERATE NEXT VECTOR OF Z TO ORTHOGONALIZE
            For IG = 1 To 2
                For IC = 0 To I
                    oss(IC) = 0
                    '***INNER PRODUCT OF VECTORS TO SUBTRACT
                    For IR = 0 To IP
                        oss(IC) = oss(IC) + DesignMatrix(I, IR) * DesignMatrix(m + 1, IR) * DesignMatrix(IC, IR)
                    Next
                Next
                '***PERFORM ORTHOGONALIZING OPERATION ON COL I,
                '***SUBTRACT PROJECTION OF COLUMN I ON LINEAR COEFF VECTOR
                If I > 0 Then
                    For IC = 0 To I - 1
                        For IR = 0 To IP + m
                            DesignMatrix(I, IR) = DesignMatrix(I, IR) - oss(IC) * DesignMatrix(IC, IR)
                        Next
                    Next
                End If
                '***NORMALIZATION STEP FOR ORTHOGONAL VECTOR
                If IG = 1 Then
                    ss = 0
                    For IR = 0 To IP
                        ss = ss + DesignMatrix(I, IR) * DesignMatrix(m + 1, IR) * DesignMatrix(I, IR)
                    Next
                    If I < m Then
                        '%%%...Added check for non-positive SS, which was experienced
                        '   previously...###
                        If ss <= 0 Then
                            '%%%...Return error flag. ###
                            eflag = 1
                            Exit Sub
                        End If
                        g1 = System.Math.Sqrt(ss)
                        ' GMDT multiplies in each column's squared norm after orthogonalization
                        ' divided by its norm before; the product falls toward 0 as the columns
                        ' become collinear.
                        GMDT = GMDT * ss / oss(I)
                        '***DIVIDE COLUMN VECTOR IN Z MATRIX BY EUCLIDEAN NORM
                        For IR = 0 To IP + m
                            DesignMatrix(I, IR) = DesignMatrix(I, IR) / g1
                        Next
                    Else
                        IG = 2
                    End If
                End If
            Next
        Next I
        ' The residual variance divides by the nfit + 1 rows less m parameters; values below 1E-38
        ' are set to 0.
        vs = ss / (IP + 1 - m)
        If vs < 1E-38 Then vs = 0
        orthostd = System.Math.Sqrt(vs)
        '***CALCULATION OF FITTED PARAMETERS, COVAR MATRIX ELEMENTS,
        '***ELEMENTS AND CORRELATION COEFF
        IG = 0
        For I = 0 To m - 1
            XC = IP + I + 1
            For j = 0 To m - 1
                XMAG = IP + j + 1
                VCV(I, j) = 0
                ' The recorded rows of the orthonormal columns form the inverse of the triangular
                ' factor, so these sums give the inverse weighted normal matrix, which vs scales
                ' into VCV.
                For IR = 0 To m - 1
                    VCV(I, j) = VCV(I, j) + DesignMatrix(IR, XC) * DesignMatrix(IR, XMAG)
                Next
                '***(M,J)-ELEMENTS OF VARIANCE-COVARIANCE MATRIX
                VCV(I, j) = VCV(I, j) * vs
                '***STORE SYMMETRICAL VCV MATRIX ELEMENTS
                VCV(j, I) = VCV(I, j)
            Next
            '***VECTOR OF FITTED LINEAR COEFFICIENTS
            Corrections(I) = -DesignMatrix(m, XC)
            '***STANDARD ERRORS OF C(I)
            StandardErrors(I) = System.Math.Sqrt(VCV(I, I))
            IG = IG + 1
        Next
        ' corrcoef sums products of successive orthogonalized residuals, each weighted by the mean
        ' weight of the pair. It keeps the sign of that sum and takes the square root of its
        ' magnitude per degree of freedom.
        ss = 0
        For IR = 1 To IP
            ss = ss + (DesignMatrix(m, IR) * DesignMatrix(m, IR - 1) * ((DesignMatrix(m + 1, IR) + DesignMatrix(m + 1, IR - 1)) / 2))
        Next
        corrcoef = (ss / System.Math.Abs(ss)) * System.Math.Sqrt(System.Math.Abs(ss) / (IP + 1 - m))
        ' A NaN or infinite orthostd is logged to the console with the dataset number and sets
        ' eflag.
        If Single.IsNaN(orthostd) Then
            System.Console.WriteLine("orthostd is not a number.  isetno = " & Str(isetno))
            eflag = 1
        End If
        If Single.IsNegativeInfinity(orthostd) Then
            System.Console.WriteLine("orthostd is negative infinity.  isetno = " & Str(isetno))
            eflag = 1
        End If
        If Single.IsPositiveInfinity(orthostd) Then
            System.Console.WriteLine("orthostd is positive infinity.  isetno = " & Str(isetno))
            eflag = 1
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Fits an unweighted least-squares line through XInput/YInput over N1..N2, swapping a reversed
    ''' range and clamping it to 0..nxyin. x is measured from X0, so C0 is the line's value at X0
    ''' and C1 is its slope. Example: (1,2), (2,4), (3,6) with X0 = 0 give determinant 3·14 - 6² =
    ''' 6, C0 = 0 and C1 = 2.
    ''' </summary>
    Private Sub xyline(ByVal N1 As Integer, ByVal N2 As Integer, ByVal X0 As Single, ByRef C0 As Single, ByRef C1 As Single)
        Dim j, Nt As Integer
        Dim d, F, sx, sy, sxy, sx2 As Double
        Dim xt As Double
        ' ****CALCULATES LEAST-SQUARES LINE THROUGH DATA
        xt = X0
        F = 0
        sx = 0
        sx2 = 0
        sy = 0
        sxy = 0
        If N1 > N2 Then
            Nt = N1
            N1 = N2
            N2 = Nt
        End If
        If N1 < 0 Then N1 = 0
        If N2 > nxyin Then N2 = nxyin
        Try
            For j = N1 To N2
                d = XInput(j) - xt
                F = F + 1
                sx = sx + d
                sx2 = sx2 + d * d
                sy = sy + YInput(j)
                sxy = sxy + d * YInput(j)
            Next
            d = F * sx2 - sx * sx
            C0 = (sx2 * sy - sx * sxy) / d
            C1 = (F * sxy - sx * sy) / d
        Catch exc As Exception
            ' On an exception, C0 and C1 are never assigned, so they keep the values the caller
            ' passed in.
            MsgBox("Error in XYLINE for N1 = " & Str(N1) & " and N2 =  " & Str(N2) & vbCrLf & _
                   "on dataset " & Str(isetno))
        End Try
    End Sub
    ''' <summary>
    ''' Returns the mean of YInput over i1..i2 inclusive, in either order, so at least one value is
    ''' averaged; (5, 3) averages indices 3, 4 and 5.
    ''' </summary>
    Function AverageY(ByVal i1 As Integer, ByVal i2 As Integer) As Single
        Dim i, nn As Integer
        Dim yv As Single

        If i1 > i2 Then
            nn = i1
            i1 = i2
            i2 = nn
        End If
        yv = 0
        nn = 0
        For i = i1 To i2
            nn = nn + 1
            yv = yv + YInput(i)
        Next
        AverageY = yv / nn
        Exit Function
    End Function
    ''' <summary>
    ''' Toggles the outlier view. noutl is zeroed first and recounted only when the view is turned
    ''' on with a valid fit, so turning the view off hides the outlier boxes. Invalidate then
    ''' repaints the form.
    ''' </summary>
    Private Sub MenuViewOutliers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewOutliers.Click
        MenuViewScatter.Checked = False
        MenuViewOutliers.Checked = Not MenuViewOutliers.Checked
        noutl = 0
        If MenuViewOutliers.Checked And fitvalid Then idoutliers()
        If noutl = 0 Then
            StdDev2Box.Visible = False
            OutRptBox.Visible = False
        Else
            outrpt()
        End If
        StatusMessage = "from MenuViewOutliers_Click"
        Invalidate()
    End Sub
    Private Sub outrpt()
        Dim sv, c, f0 As Single
        Dim nout As Integer
        ' nout adds noutl to nfit less the width of LowIndex..HighIndex, and the report appears
        ' only when nout is positive.
        nout = noutl + nfit - HighIndex + LowIndex
        If nout > 0 Then
            ' ComputeStatistics returns s over all fitted points and refreshes std2 without the
            ' outliers. Their squared ratio is compared with Fcalc(ndfall, ndfout) at the CIVal
            ' level; for example, s = 1.2 and std2 = 1.0 show "F > 1.44".
            sv = ComputeStatistics()
            StdDev2Box.Text = "Excluding" & Str(nout) & " possible outlier"
            If nout > 1 Then StdDev2Box.Text = StdDev2Box.Text & "s"
            StdDev2Box.Text = StdDev2Box.Text & ", s < " & FormatParameter(std2, 0, 4, ney)
            f0 = Fcalc(ndfall, ndfout, Val(CIVal.Text))
            c = (sv * sv) / (std2 * std2)
            OutRptBox.Text = "F > " & Format(c, "#.00") & " compared to F(" & Trim(CIVal.Text) & ") = " & Format(f0, "#.000")
            StdDev2Box.Visible = True
            OutRptBox.Visible = True
        Else
            StdDev2Box.Visible = False
            OutRptBox.Visible = False
        End If
    End Sub

    Private Sub MenuViewResiduals_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewResiduals.Click
        Dim tidptn As Boolean
        ' idpton is saved at entry, so the highlight decision uses its value from before the
        ' redraw calls.
        tidptn = idpton
        MenuViewInterval.Checked = False
        MenuViewMSI.Checked = False
        MenuViewTrends.Checked = False
        MenuViewResiduals.Checked = Not MenuViewResiduals.Checked
        ' Trends can be chosen only while residuals are shown and Estimon is off; the other
        ' display modes are turned off.
        MenuViewTrends.Enabled = MenuViewResiduals.Checked And Not Estimon
        MenuViewBaseline.Checked = False
        MenuViewScatter.Checked = False
        MenuViewDrawD.Checked = False
        MenuViewDrawDYDC.Checked = False
        MenuToolsXYLine.Checked = False
        ' With a valid fit the graph is redrawn with each overlay that is still checked; otherwise
        ' resetfit is called.
        If fitvalid = True Then
            setyaxis()
            Grafit()
            drawcalc()
            If MenuViewSelectBox.Checked = True Then selboxdraw()
            If MenuViewMemC.Checked = True Then DrawMemCalc()
            If MenuViewMemD.Checked = True Then DrawMemData()
            If tidptn = True Then HighlightPoint(isel)
        Else
            resetfit()
        End If
    End Sub
End Class
