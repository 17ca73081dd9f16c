' Fits the data to the extended logistic function, as the clipboard summary calls it, by repeated
' weighted linearized least squares, and then writes diagnostic notes, a correlation table and a
' clipboard summary. Each pass of the loop locates the data nearest the midpoint between the two
' asymptotes and finds the points that lie clearly inside the interface. It then builds a design
' matrix from the gradients DERIV leaves in Gradients and hands it to Ortho for corrections and
' standard errors. It accepts the corrections, or rejects them after the divergence tests and
' drops an ill-behaved parameter (Q, Xo, Do or a slope) from the fit. Some of these cases end the
' call so that the fit can be restarted. State is shared through form fields such as Coefficients,
' IFC, iitr, nitr, maxitr and restarted, while three static histories persist between calls so
' that a negative argument can step back.
Option Strict Off
Option Explicit On
Imports System.Math

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' nrepeat selects the mode. A negative value steps back through the saved parameter sets and
    ''' returns. Zero is a fresh start that clears qmsg and slopemsg and records nparfit0. A
    ''' positive value runs the fit but keeps the Q and slope notes from earlier calls.
    ''' </summary>
    Private Sub IterFit(ByVal nrepeat As Int32)
        'Performs an iterative least squares fit by linearizing the fit function
        'by a first order Taylor expansion in the neighborhood of the initial estimate of the parameters.

        'Parameter values from the previous iterations, kept between calls to restart iterations
        Static cprev1(8) As Double
        Static cprev2(8) As Double
        Static cprev3(8) As Double

        Dim chisqlo, chisqhi As Single
        Dim ilo1, ihi1, jlo, jhi, ibst As Int32
        Dim wtest, cc As Boolean
        Dim Umax As Single
        Dim msgtxt, error5 As String
        Dim pdelta(8) As Double
        Dim doEstMsg As String
        Dim doAdjusted As Boolean
        Dim xoff As Single
        Dim errmsg1, error6, domsg, xomsg As String
        Dim fval, pctFinal, pctInitial, ftest, fx As Single
        Dim rpttxt As String
        ' gram takes GMDT before each Ortho call, and oldgram holds the value from the iteration
        ' before. Both start at 1, so the first ratio Gmdtcor is taken against 1. A ratio below
        ' 0.5 after the second iteration adds the instability note.
        Dim gram, oldgram, Gmdtcor As Single
        Dim ii, ihi, ilo, ip As Int32
        ' adjflag(ip) becomes 1 for a fitted parameter whose standard error grew by more than the
        ' NValBox factor since the previous iteration. Every entry is cleared at the top of each
        ' iteration.
        Dim adjflag(8) As Int32
        Dim nstep, idat, il, ip1, jp, ndf As Int32
        Dim rangetxt As String
        Dim nabove, nadj, npfsav, ndig As Int32
        Dim ntrvl As Single
        Dim partifstr, varnames As String
        Dim ptest As Boolean
        Dim QDtst, yclo, ychi As Single
        Dim sddvrg As Boolean
        Dim sddvrgval, ScatCL1, ScatCL2 As String
        Dim distsd, sdio As Single
        Dim drlo, sdef, drhi As String
        Dim distmean, clfit, pcrit, aval, bval As Single
        ' sdprev holds the U values of the last accepted step, and the Q test compares the new
        ' U(4) with it. stdvstore receives the older sdprev when a step is accepted.
        Dim stdvstore(8), sdprev(8) As Single
        Dim yinc As Single
        Dim dodvrgstop As Boolean
        Dim halfwidth, ctr As Single
        Dim bltest, nre, k As Int32
        Dim PVal2 As Single

        ' Each negative call shifts the history one level, so a second call goes back a
        ' further iteration. cprev3 is copied down but not cleared, so repeated calls
        ' settle on it.
        If nrepeat < 0 Then
            'Step the parameters back to the values of the previous iteration
            For ii = 0 To npar
                Coefficients(ii) = cprev1(ii)
                cprev1(ii) = cprev2(ii)
                cprev2(ii) = cprev3(ii)
            Next
            ' Only the stepped-back values are reported. The call returns before any flag or
            ' message below is reset.
            parreport(1)
            Exit Sub
        End If
        ' When unstable is already set, the call only raises dvrgtest and leaves the coefficients
        ' untouched.
        If unstable Then
            dvrgtest = True
            Exit Sub
        End If
        dontpaint = False 'Make sure dontpaint is inactive
        lcalc = False
        ' iitr restarts at 0 on every call, but nitr is not reset here. Messages that quote nitr
        ' therefore give a running count across restarts and repeated calls.
        iitr = 0

        'Initialize message strings
        errmsg1 = ""
        sddvrg = False
        dvrgtest = False
        Dodivrg = False
        doAdjusted = False
        dodvrgstop = False
        sddvrgval = ""
        xomsg = ""
        domsg = ""
        rpttxt = ""
        rangetxt = ""
        ' On positive calls qmsg and slopemsg are kept, so notes about Q and the slopes from an
        ' earlier call still appear in the final report.
        If nrepeat = 0 Then
            qmsg = ""
            slopemsg = ""
        End If
        error6 = ""
        partifstr = ""

        ' Counts the parameters with IFC = 1. npfsav keeps this count so that the
        ' standard-deviation divergence test below fires only when the fitted set has not changed
        ' since the previous pass.
        nparfit = 0
        For ii = 0 To npar
            If IFC(ii) = 1 Then
                nparfit += 1
            End If
        Next
        npfsav = nparfit
        ' nparfit0 keeps the parameter count from the first call, so the closing note about
        ' problems evaluating parameters compares against it.
        If nrepeat = 0 Then nparfit0 = nparfit
        ' The degrees of freedom are first taken from the whole window. For example, LowIndex 10,
        ' HighIndex 49 and 4 fitted parameters give 40 - 4 = 36. Later they are recomputed from
        ' the points that are actually included.
        ndf = HighIndex - LowIndex + 1 - nparfit

        If ndf < 1 Then
            TrendTextBox.Text = "Insufficient data displayed to conduct analysis"
            Exit Sub
        End If
        ' A zero Do is seeded with the mean X step across the window. With X running from 0 to 39
        ' over 40 points, that is 39/40 = 0.975. When Do is not being fitted, the seed is divided
        ' by 1000, giving 0.000975.
        If Coefficients(3) = 0 Then
            Coefficients(3) = (XData(HighIndex) - XData(LowIndex)) / (HighIndex - LowIndex + 1)
            If IFC(3) = 0 Then Coefficients(3) = Coefficients(3) / 1000
        End If

        ' The entry must lie strictly between 0 and 1. Or is not short-circuiting, so both Val
        ' calls run. The CINORM argument 1 - 2(1 - c) equals 2c - 1, so 0.95 gives 0.9.
        If Val(CIVal.Text) <= 0 Or Val(CIVal.Text) >= 1 Then
            MsgBox(CIVal.Text & " is not a valid entry for the confidence limit." & vbCrLf & "Enter a number greater than 0.0 and less than 1.0" & vbCrLf & "(Suggestion:  you might not have entered a decimal point" & vbCrLf & " or entered a comma or added an extra decimal point.)")
            Exit Sub
        Else
            ConfidenceLimitFactor = CINORM(1 - 2 * (1 - Val(CIVal.Text)))
        End If

        ' Opens the log for this run only when logging is on and the call does not follow a
        ' restart. restarted is cleared again further down, before the loop.
        If MenuToolsLog.Checked AndAlso Not restarted Then logresults(2)

        ' The starting bounds of the statistical interface are two points in from each end of the
        ' window, for use by ComputeStatistics. Every iteration replaces them with the points
        ' inside jlo and jhi.
        istrlo = LowIndex + 2
        istrhi = HighIndex - 2
        xstattrp = XData(istrhi)
        xstattrm = XData(istrlo)

        ' sdio starts at the initial standard deviation and later only decreases, so it tracks the
        ' smallest value seen. ibst records the iteration at which that value occurred, and it
        ' stays 0 if no iteration does better.
        sdio = ComputeStatistics()
        StandardDeviation = sdio
        ' All three histories start at the initial coefficients. A negative call made right after
        ' a short run therefore still restores sensible values.
        For ii = 0 To npar
            cprev1(ii) = Coefficients(ii)
            cprev2(ii) = Coefficients(ii)
            cprev3(ii) = Coefficients(ii)
            sdprev(ii) = 0
            stdvstore(ii) = 0
        Next
        gram = 1
        oldgram = 1
        nstart = 0
        nstep = 0
        restarted = False

        ' The loop ends when iitr reaches maxitr, when both convergence tests pass, or through an
        ' Exit While on a failure. The restart paths instead leave the whole routine.
        While iitr < maxitr
            'Save the parameter values of the previous two iterations
            For ii = 0 To npar
                ' cprev3 never moves inside the loop, so on divergence the restorable set is
                ' cprev2, the coefficients from two steps back.
                cprev2(ii) = cprev1(ii)
                cprev1(ii) = Coefficients(ii)
            Next
            nstep += 1
            nin = 0
            rangetxt = ""
            nabove = 0
            nctr = LowIndex
            ihi = HighIndex
            ilo = LowIndex
            ntested = 0
            ' ctr is the level midway between the two asymptote constants. For example, 2 and 10
            ' give 6.
            ctr = (Coefficients(0) + Coefficients(1)) / 2

            'Find the data bracketing the midpoint of the interface
            If Coefficients(0) < Coefficients(1) Then
                ' For a rising curve the loop finds the first Y above ctr. If no Y qualifies, ii
                ' ends at HighIndex + 1 and is pulled back to HighIndex. If the first point
                ' already qualifies, ii moves to LowIndex + 1. Either way, ilo and ihi are two
                ' neighbouring points inside the window.
                For ii = LowIndex To HighIndex
                    If YData(ii) > ctr Then Exit For
                Next
                If ii > HighIndex Then ii = HighIndex
                If ii = LowIndex Then ii = LowIndex + 1
                ihi = ii
                ilo = ii - 1
            Else
                For ii = LowIndex To HighIndex
                    If YData(ii) < ctr Then Exit For
                Next
                If ii > HighIndex Then ii = HighIndex
                If ii = LowIndex Then ii = LowIndex + 1
                ihi = ii
                ilo = ii - 1
            End If
            ' nctr is the point of the bracketing pair whose Y lies closer to ctr, and a tie goes
            ' to ilo. For example, Y(ilo) = 5, Y(ihi) = 8 and ctr = 6 give distances 1 and 2, so
            ' nctr = ilo.
            If Abs(YData(ihi) - ctr) >= Abs(YData(ilo) - ctr) Then
                nctr = ilo
            Else
                nctr = ihi
            End If

            'Test for change in STD since previous iteration
            If StandardDeviation < sdio Then
                sdio = StandardDeviation
                ' ibst is later reported as ibst + 1, the one-based iteration at which the minimum
                ' standard deviation appeared.
                ibst = iitr
            End If

            ' fval is the scatter relative to the step height. For example, s = 0.2 with
            ' asymptotes 2 and 10 gives 0.025. The code reads XTransitionMax and XTransitionMin
            ' immediately after DELX.
            fval = Abs(StandardDeviation / (Coefficients(1) - Coefficients(0)))
            DELX(fval, 0)
            xstattrp = XTransitionMax
            xstattrm = XTransitionMin

            'Preliminary estimate of width of interface region
            ntrvl = xstattrp - xstattrm
            ' The search half-width is at least twice the X gap of the bracketing pair. A gap of
            ' 0.5 makes it at least 1.0. Points farther than this from Coefficients(2) are not
            ' tested.
            ntrvl = Max(ntrvl, 2 * Abs(XData(ihi) - XData(ilo)))
            ' chisqlo and chisqhi are read after this call and used as its results. The factor is
            ' recomputed from 2c - 1 because, later in each pass, it is overwritten with CINORM of
            ' the raw confidence level.
            CHISQ(ndf, Val(CIVal.Text), chisqlo, chisqhi)
            ConfidenceLimitFactor = CINORM(1 - 2 * (1 - Val(CIVal.Text)))
            ' Umax scales the minimum standard deviation up to its chi-squared upper bound. A
            ' factor of 2 with sdio = 0.1, ndf = 20 and chisqlo = 10 gives 2 × 0.1 × √2 ≈ 0.28.
            Umax = ConfidenceLimitFactor * sdio * Sqrt(ndf / chisqlo)
            'Prevent the limit from exceeding a quarter of the asymptote difference
            If Umax > Abs((Coefficients(1) - Coefficients(0)) / 4) Then Umax = Abs((Coefficients(1) - Coefficients(0)) / 4)

            'Search for the first and last data in the interface
            ilo1 = 0
            ihi1 = HighIndex
            jlo = LowIndex - 1
            jhi = LowIndex
            For ii = LowIndex To HighIndex
                ' Only points that are included in the fit and lie within ntrvl of Coefficients(2)
                ' are counted in ntested and checked.
                If infit(ii) = 1 Then
                    If Abs(XData(ii) - Coefficients(2)) < ntrvl Then
                        ntested += 1
                        If ilo1 = 0 Then
                            ilo1 = ii
                        End If
                        'Test for significance of data
                        yinc = Umax / Sqrt(Weights(ii))

                        ' Each asymptote is evaluated as a quadratic in the offset from
                        ' Coefficients(2). Coefficients 5 and 7 bend the Coefficients(0) line, and
                        ' coefficients 6 and 8 bend the Coefficients(1) line.
                        xoff = XData(ii) - Coefficients(2)
                        aval = Coefficients(0) + Coefficients(5) * xoff + Coefficients(7) * xoff * xoff
                        bval = Coefficients(1) + Coefficients(6) * xoff + Coefficients(8) * xoff * xoff

                        ' And binds tighter than Or, so the condition reads as two cases, one for
                        ' each orientation. In both, Y must lie at least yinc inside both
                        ' asymptotes. With aval = 2, bval = 10 and yinc = 0.5, only Y between 2.5
                        ' and 9.5 qualifies.
                        If aval > bval And YData(ii) < aval - yinc And YData(ii) > bval + yinc _
                        Or bval > aval And YData(ii) > aval + yinc And YData(ii) < bval - yinc Then
                            'Calculate deriv
                            XVAL = XData(ii)
                            DERIV(1)
                            nin += 1
                            If XData(ii) > Coefficients(2) Then
                                nabove += 1
                            End If
                            If jlo < LowIndex Then jlo = ii
                            jhi = ii
                        End If
                        ' ihi1 moves for every tested point, significant or not, so it ends as the
                        ' last X that was tested.
                        ihi1 = ii
                    End If
                End If
            Next

            ' With no significant points, the bracketing pair sets the span. With one point, the
            ' span is the three points centred on nctr. Otherwise the span is widened by one point
            ' on each side; for example, significant points 20 to 25 give jlo 19 and jhi 26.
            If nin = 0 Then
                jlo = ilo
                jhi = ihi
            ElseIf nin = 1 Then
                jhi = nctr + 1
                jlo = nctr - 1
            Else
                'Back up by 1 data point on either side to insure slopes over entire interface
                If jlo > LowIndex Then jlo = jlo - 1
                If jhi < HighIndex Then jhi = jhi + 1
            End If

            ' nctr - 1 falls below the window when nctr is the first point, nctr + 1 above it
            ' when nctr is the last.
            If jlo < LowIndex Then jlo = LowIndex
            If jhi > HighIndex Then jhi = HighIndex

            'Take statistically significant interface = 1 data before and after range where slopes changed
            istrlo = jlo + 1
            istrhi = jhi - 1

            ' The trap for zero width uses the mean spacing. X from 0 to 39 over 39 intervals
            ' gives a width of 1.
            statwdth = XData(jhi) - XData(jlo)

            'Trap for statwdth = 0
            If statwdth = 0 Then statwdth = (XData(HighIndex) - XData(LowIndex)) / (HighIndex - LowIndex)

            'Change statwdth if incomplete interface and interface is to one side
            If partialif And nin > 1 Then
                'Adjust for incomplete interface
                If iasymp = 1 Then
                    statwdth = 2 * (XData(nctr) - XData(jlo))
                ElseIf iasymp = 2 Then
                    statwdth = 2 * (XData(jhi) - XData(nctr))
                End If
            End If

            'Calculate D0max based on the statistics of the fit
            yinc = ConfidenceLimitFactor * sdio / Sqrt(Weights(nctr))
            ' fval measures the step in units of the confidence margin at nctr. Values below 2 are
            ' replaced by 1 + e, which makes the log equal 1 and fx equal 1. For example, a step
            ' of 8 with yinc = 0.5 gives ftest = 16, log 15 ≈ 2.708, fx ≈ 0.369, so D0max ≈ 0.185
            ' × statwdth.
            fval = (Coefficients(0) - Coefficients(1)) / yinc
            ftest = fval
            If ftest < 0 Then ftest = -ftest
            If ftest < 2 Then ftest = 1 + Exp(1)
            fx = 1 / Log(ftest - 1)
            D0max = 0.5 * fx * statwdth

            If MenuToolsLog.Checked Then
                'Print information to log file as requested
                LFW.WriteLine()
                LFW.WriteLine("maxitr =" & Str(maxitr) & " iitr =" & Str(iitr) & " nitr =" & Str(nitr))
                LFW.WriteLine("For the statistical interface (SI) calculation, X = " & Trim(Str(XData(ilo1))) & " was the first point tested and X = " & Trim(Str(XData(ihi1))) & " was the last")
                LFW.WriteLine("The deviation from asymptote defining the SI region was " & Trim(Str(CSng(Umax / Sqrt(Weights(nctr))))) & " based on a minimum standard deviation of " & Str(sdio))
                LFW.WriteLine("chisqlo = " & Str(chisqlo) & " and chisqhi = " & Str(chisqhi))
                LFW.WriteLine("statwdth = " & Str(statwdth) & " (" & Trim(Str(XData(jlo))) & " to " & Trim(Str(XData(jhi))) & ")  ntrvl = " & Str(ntrvl) & "  f = " & Format(fval, "0.000") & "  fx = " & Format(fx, "0.000") & "  D0max = " & Str(D0max))
                LFW.WriteLine("For iteration No." & Str(nitr) & ", " & Trim(Str(nin)) & " data fell in the statistically significant interface region.")
                LFW.WriteLine(Str(nin - nabove) & " fell below Xo and" & Str(nabove) & " fell above")
            End If
            ntrvl = statwdth
            ntrvl += ntrvl / (HighIndex - LowIndex + 1)
            ' rangetxt is shown in the report only when fewer than five points fell in the
            ' interface.
            rangetxt = " between " & FormatParameter(XData(jlo), 0, 3, nex) & " and " & FormatParameter(XData(jhi), 0, 3, nex)

            'Choose only those parameters that are currently being fit
            nparfit = 0
            il = -1
            For ip = 0 To npar
                If IFC(ip) = 1 Then
                    il += 1
                    IPINDX(il) = ip
                    nparfit += 1
                End If
                For ii = 0 To npar
                    VCV(ip, ii) = 0
                Next
                adjflag(ip) = 0
                StandardErrors(ip) = 0
                Corrections(ip) = 0
                pdelta(ip) = 0
            Next

            ' The fit stops when nothing is being fitted or when there are more fitted parameters
            ' than points in the window.
            If nparfit < 1 Then
                Exit While
            ElseIf nparfit > HighIndex - LowIndex + 1 Then
                MsgBox("Insufficient data to perform analysis")
                Exit While
            End If

            nparkeep = nparfit

            'Calculate partial derivatives for current values of the parameters
            idat = -1
            For ii = LowIndex To HighIndex
                ifout(ii) = 1
                If infit(ii) = 1 Then
                    idat += 1
                    XVAL = XData(ii)
                    DERIV(iitr)
                    For il = 0 To nparfit - 1
                        ip1 = IPINDX(il)
                        DesignMatrix(il, idat) = Gradients(ip1)
                    Next
                    DesignMatrix(nparfit, idat) = YData(ii) - YCalculated
                    DesignMatrix(nparfit + 1, idat) = Weights(ii)
                End If
            Next
            nfit = idat
            nlofit = LowIndex
            nhifit = HighIndex

            ' These degrees of freedom count only the included points. For example, 38 included
            ' points give nfit = 37, and 4 parameters leave 34.
            ndf = nfit + 1 - nparfit 'Number of degrees of freedom

            'Calculate tvalue at clfit confidence level
            clfit = Val(CIVal.Text)
            ' Here ConfidenceLimitFactor comes from CINORM of the confidence level itself, not
            ' from 2c - 1. The report shows this value in NValBox, and the next call reads NValBox
            ' back as the growth threshold for standard errors.
            tval = tvalcalc(ndf, clfit)
            ConfidenceLimitFactor = CINORM(clfit)
            residfit = False
            dvrgtest = False

            'Do the fit
            bltest = 0
            oldgram = gram
            ' GMDT is read before Ortho runs, so gram holds the value left by the previous pass.
            ' The ratio therefore compares the two iterations before this one, as the message
            ' wording reflects. If GMDT is not positive, gram keeps its old value and the ratio is
            ' 1.
            If GMDT > 0 Then gram = GMDT
            Ortho(bltest)
            Gmdtcor = gram / oldgram

            If Gmdtcor < 0.5 And iitr > 1 Then
                rpttxt = "The ratio of the Gram Determinant from iteration" & Str(iitr - 1) & " to the Gram Determinant from iteration" & Str(iitr - 2) & ", " & Format(Gmdtcor, "0.####") & ", indicates that the iterative approach to linearization is unstable." & vbCrLf & "The Gram Determinant is the determinant of the covariance matrix" & vbCrLf
            End If

            ' bltest is checked after Ortho. On 1, the log is opened if needed and the failure is
            ' written. In special mode the loop ends and the report still follows; otherwise
            ' everything is reset and the call returns.
            If bltest = 1 Then
                If logctrl = 0 Then logresults(0)
                If Not MenuToolsLog.Checked Then logresults(2)
                LFW.WriteLine("Subroutine ORTHO inidicated an overflow or underflow on iteration" & Str(iitr))
                LFW.WriteLine("The Log file has been opened automatically")
                logresults(3)
                logresults(99)
                dvrgtest = True
                fitvalid = False
                If special Then Exit While
                resetall(1)
                TrendTextBox.Text = "A numerical overflow or underflow occurred on iteration" & Str(iitr) & vbCrLf
                TrendTextBox.Text = TrendTextBox.Text & rpttxt & LogMsg
                MenuViewANotes.Enabled = True
                TRtbLbl.Visible = True
                Exit Sub
            Else
                fitvalid = True
                MenuViewANotes.Enabled = True
                If unstable Then
                    'Irrational results
                    dvrgtest = True
                    Exit While
                End If
            End If

            wtest = True
            If MenuToolsLog.Checked Then
                LFW.WriteLine("New intrvl =" & Str(ntrvl))
                logresults(3)
            End If
            partifstr = ""
            varnames = ""
            nadj = 0
            ' The growth test compares the new standard error with U before U is overwritten, so
            ' the order of these steps matters. It runs only after iteration 1 and when s/s3diff
            ' exceeds 0.01. For example, an old U of 0.1, a new error of 0.35 and a threshold of 3
            ' give 3.5, so the parameter is flagged.
            For il = 0 To nparfit - 1
                ip1 = IPINDX(il)
                If iitr > 1 And StandardDeviation / s3diff > 0.01 Then
                    If StandardErrors(il) / U(ip1) > Val(NValBox.Text) Then
                        adjflag(ip1) = 1
                        varnames = varnames & ", " & parname(ip1)
                        nadj += 1
                    End If
                End If
                U(ip1) = StandardErrors(il)
                pdelta(ip1) = Corrections(il)
                'Convergence test number 6
                If Abs(Corrections(il)) > StandardErrors(il) / 100 And Abs(Corrections(il) / Coefficients(ip1)) > 0.0000001 Then
                    wtest = False
                    If iitr = (maxitr - 1) Then
                        partifstr = partifstr & ", " & parname(ip1)
                    End If
                    If MenuToolsLog.Checked Then
                        LFW.WriteLine("For " & parname(ip1) & vbTab & "Correction/StdDev = " & Format(Corrections(il) / StandardErrors(il), "0.####") & vbTab & _
                                      "Correction/value = " & Format(Corrections(il) / Coefficients(ip1), "0.#######"))
                    End If
                End If
            Next il
            ' Mid drops the leading comma of the list but keeps the space after it.
            If Len(Trim(varnames)) > 0 Then varnames = "The standard deviation(s) for " & Mid(varnames, 2) & " increased by more than a factor of " & NValBox.Text & " on iteration number" & Str(nitr) & vbCrLf

            'Make sure outliers not in the fit from here on
            If MenuViewOutliers.Checked Then idoutliers()

            'Convergence test number 4
            cc = orthostd = 0 Or Abs(StandardDeviation - orthostd) / StandardDeviation < 0.001

            'Weak test for divergence: sd increases from one iteration to next
            If npfsav = nparfit And orthostd > 1.1 * StandardDeviation And orthostd > s3diff / 10 Then
                ' For example, s = 0.2 and orthostd = 0.23 exceed the 1.1 factor, and the note
                ' reports an increase of 15%.
                dvrgtest = True
                sddvrg = True
                sddvrgval = "In iteration" & Str(nitr + 1) & ", the standard deviation increased by " & Format(100 * (orthostd - StandardDeviation) / StandardDeviation, "0.#") & "% of its value" & vbCrLf
            End If

            'Deals with problems that occur in fitting Q & Do simultaneously
            ptest = False
            ' The check applies only while Q is fitted and nonzero, and it uses the proposed
            ' values. For example, Q = 2 with correction 3 and Do = 2.5 give |5 × 2.5| = 12.5 >
            ' 10, with |3| > |2|.
            If IFC(4) = 1 And Abs(Coefficients(4)) > 0 Then
                QDtst = Abs((Coefficients(4) + pdelta(4)) * (Coefficients(3) + pdelta(3)))
                If QDtst > 10 And iitr > 0 And Abs(pdelta(4)) > Abs(Coefficients(4)) Then
                    qmsg = "The new value of | QDo | would be " & Format(QDtst, "#.##") & " following iteration" & Str(nitr)
                    If nabove = 0 Then
                        qmsg = qmsg & ", at which time there were no data in the statistical interface region above Xo, making Q questionable beyond being positive.  "
                    ElseIf nabove = nin Then
                        qmsg = qmsg & ", at which time there were no data in the statistical interface region below Xo, making Q questionable beyond being negative.  "
                    Else
                        qmsg = qmsg & ".  "
                    End If
                    ' From the second iteration on, Q counts as diverging if its error grew past
                    ' the last accepted value, or if the correction would flip its sign. For
                    ' example, Q = 2 with correction -2.5 gives -1.25 < -1.
                    If iitr > 1 Then
                        If U(4) > sdprev(4) Then
                            ptest = True
                            dvrgtest = True
                            qmsg = qmsg & "In addition, the standard deviation of Q increased in this iteration.  "
                        ElseIf pdelta(4) / Coefficients(4) < -1 Then
                            'Change in Q will be bigger than Q
                            ptest = True
                            dvrgtest = True
                            qmsg = qmsg & "In addition, the Correction to Q would have caused Q to change sign.  "
                        End If
                    End If
                    If Not ptest Then qmsg = qmsg & "Values of | QDo | > 10 raise the possibility of a runaway value for Q.  " & vbCrLf
                ElseIf pdelta(4) / Coefficients(4) < -1 And iitr > 2 Then
                    qmsg = "The magnitude of the correction to Q, " & FormatValue(Coefficients(4), pdelta(4), 3, -nex) & ", will change the sign of Q (=" & FormatParameter(Coefficients(4), 0, 3, -nex) & ") on iteration" & Str(nitr) & ". "
                    qmsg = qmsg & vbCrLf
                    dvrgtest = True
                End If
            ElseIf adjflag(4) = 1 And nadj = 1 Then
                dvrgtest = False
            End If

            'Test to see if Do is ill-determined
            Dodivrg = False
            ' The proposed Do must stay above one tenth of its confidence half-width. For example,
            ' U(3) = 0.5 with tval = 2 sets a limit of 0.1, so Do = 1 with a correction of -0.95
            ' fails.
            If IFC(3) = 1 Then
                If Coefficients(3) + pdelta(3) < U(3) * tval / 10 Then
                    domsg = "The magnitude of the correction to Do, " & FormatValue(Coefficients(3), pdelta(3), 3, nex) & ", rendered Do (=" & FormatParameter(Coefficients(3), 0, 3, nex) & ") too close to or less than 0 on iteration " & Str(nitr) & ".  " & vbCrLf
                    dvrgtest = True
                    Dodivrg = True
                ElseIf U(3) * tval > Coefficients(3) Then
                    'Do not significantly different from 0
                    domsg = "The confidence Limits for Do, " & FormatValue(Coefficients(3), tval * U(3), 3, nex) & ", were greater than Do (=" & FormatParameter(Coefficients(3), 0, 3, nex) & ") on iteration" & Str(nitr) & "  " & vbCrLf
                    dvrgtest = True
                    Dodivrg = True
                ElseIf adjflag(3) = 1 Then
                    Dodivrg = True
                End If
            End If

            'Test to see if Xo is not well determined
            If IFC(2) = 1 Then
                ' Xodivrg is cleared only in the final branch. halfwidth is at least the X gap of
                ' the bracketing pair. For example, DXTRI = 4 and a gap of 0.5 give 2, so a shift
                ' in Xo of 2.5 fails.
                Xodivrg = True
                DELX(Val(TPBox.Text) / 100, 0)
                halfwidth = Max(DXTRI / 2, XData(ihi) - XData(ilo))
                If Abs(pdelta(2)) > halfwidth Then
                    xomsg = "The change in Xo, " & FormatValue(Coefficients(2), pdelta(2), 3, nex) & ", was greater than the interface halfwidth, " & FormatParameter(halfwidth, 0, 3, nex) & ", on iteration" & Str(nitr) & vbCrLf
                    dvrgtest = True
                ElseIf U(2) * tval > halfwidth Then
                    xomsg = "The confidence Limits for Xo, " & FormatValue(Coefficients(2), tval * U(2), 3, nex) & ", were greater than the interface halfwidth, " & FormatParameter(halfwidth, 0, 3, nex) & ", on iteration" & Str(nitr) & vbCrLf
                    dvrgtest = True
                ElseIf adjflag(2) = 1 Then
                    xomsg = varnames & vbCrLf
                Else
                    Xodivrg = False
                End If
            End If

            ' The branches are tried in order: a partial-interface asymptote, then Q, then Xo with
            ' a partial interface, then Xo, then Do, and otherwise the fit stops. On these paths
            ' the corrections are not applied, so the next pass starts from the current values.
            If dvrgtest Then
                If MenuToolsLog.Checked Then
                    LFW.WriteLine("Divergence test failed.  The following are the error messages")
                End If
                ' Clearing cc forces at least one more pass, because leaving the loop needs both
                ' tests to pass.
                cc = False
                ' 2 - iasymp picks parameter 1 when iasymp is 1 and parameter 0 when iasymp is 2.
                ' That parameter returns to cprev2 and is unchecked in the list, so the screen
                ' matches the fit.
                If partialif And IFC(2 - iasymp) = 1 Then
                    For ii = 0 To npar
                        Coefficients(ii) = cprev2(ii)
                    Next
                    IFC(2 - iasymp) = 0
                    ParListView.Items(2 - iasymp).Checked = False

                    error6 = "The iterative procedure began to diverge on iteration" & Str(nitr) & ".  "

                    If adjflag(2 - iasymp) = 1 Then error6 = error6 & varnames & "  "
                    error6 = error6 & "Because " & parname(2 - iasymp) & " appears to be ill determined (confidence limits = ± " & FormatParameter(tval * U(2 - iasymp), 0, 3, 0) & "), it has been held fixed at its most recent stable value of " & Str(CSng(cprev2(2 - iasymp)))
                    ' Before the third step, cprev2 still holds the starting values, hence the
                    ' initial-estimate wording.
                    If nstep < 3 Then
                        error6 = error6 & ", its initial estimate."
                    Else
                        error6 = error6 & " from iteration " & Str(nstep - 2) & ".  "
                    End If
                ElseIf IFC(4) = 1 Then
                    'Iterations unstable
                    If Not ptest Then
                        qmsg = "The iterative procedure began to diverge on iteration " & Str(iitr) & "." & vbCrLf & _
                                 "Assume Xo, Do, and Q could not be determined simultaneously.  " & vbCrLf & qmsg
                    End If
                    If adjflag(4) = 1 Then qmsg = qmsg & varnames
                    If sddvrg Then qmsg = qmsg & sddvrgval
                    If Dodivrg Then
                        qmsg = qmsg & domsg
                        domsg = ""
                    End If
                    If Xodivrg Then
                        If Trim(xomsg) <> Trim(varnames) Then qmsg = qmsg & xomsg
                        xomsg = ""
                    End If

                    ' Q leaves the fit. It is held only when ptest is set and at least three
                    ' interface points exist. Its value passes through FormatParameter and Val, so
                    ' the held value is the formatted one.
                    IFCHK(4) = 0
                    IFC(4) = 0
                    If ptest And nin >= 3 Then
                        Qest = Coefficients(4)
                        Qest = Val(FormatParameter(Qest, 0, 1, npexp(4)))
                        Coefficients(4) = Qest
                        IFCHK(4) = 1
                        qmsg = qmsg & "As a consequence, the magnitude of Q has been held fixed at " & FormatParameter(Qest, 0, 3, npexp(4)) & ", it's value from the previous iteration. The confidence limits of Do are most likely underestimated."
                    Else
                        ' For example, Q = 1 with a correction of -3 gives a ratio of 3 > 2, which
                        ' restarts the fit when maxitr > 1. A smaller ratio, or a zero Q, sets Q
                        ' to 0 and keeps iterating.
                        If Abs(Coefficients(4)) > 0 And Abs(pdelta(4) / Coefficients(4)) > 2 Then
                            ' On the restart path Q is set to 0 and maxitr to 0, and the call
                            ' ends here, skipping the report. restarted stays True, so the
                            ' next call skips logresults(2) at its start.
                            If maxitr > 1 Then
                                qmsg = qmsg & vbCrLf & "The iterative procedure was RESTARTED with Q held fixed at 0 but the remaining parameters at their current value."
                                rptest = False
                                nitr += 1
                                nstart += 1
                                restarted = True
                                If unstable Then
                                    If special Then Exit Sub
                                    MsgBox("Least Squares Fit is unstable while attempting to evaluate Q")
                                    Exit Sub
                                End If
                                IFC(4) = 0
                                Coefficients(4) = 0
                                maxitr = 0
                                If MenuToolsLog.Checked Then
                                    If Len(Trim(sddvrgval)) > 0 Then LFW.WriteLine(sddvrgval)
                                    If Len(Trim(qmsg)) > 0 Then LFW.WriteLine(qmsg)
                                    If Len(Trim(errmsg1)) > 0 Then LFW.WriteLine(errmsg1)
                                    If Len(Trim(error6)) > 0 Then LFW.WriteLine(error6)
                                    If Len(Trim(xomsg)) > 0 Then LFW.WriteLine(xomsg)
                                    If Len(Trim(domsg)) > 0 Then LFW.WriteLine(domsg)
                                End If
                                Exit Sub
                            Else
                                qmsg = qmsg & "  Correction to Q is greater in magnitude than Q and procedure may be diverging."
                            End If
                        Else
                            Coefficients(4) = 0
                            IFC(4) = 0
                            qmsg = qmsg & "The iterative procedure was continued with Q fixed at 0. "
                        End If
                    End If
                ElseIf IFC(2) = 1 And Xodivrg And partialif Then
                    ' Xo leaves the fit, and Do's fit state is restored from IFCHK(3). A Do
                    ' message is dropped when Do is fitted again.
                    C2Midpoint(ilo, ihi)
                    IFC(2) = 0
                    IFC(3) = IFCHK(3)
                    If IFC(3) = 1 Then domsg = ""
                    error6 = error6 & "Moreover, it was also necessary to set Xo at its apparent midpoint on iteration" & Str(nitr)
                ElseIf IFC(2) = 1 And (Xodivrg And Not Dodivrg Or adjflag(2) = 1 And Not Dodivrg Or IFC(3) = 0) Then
                    If nin > 1 Then
                        xomsg = xomsg & "Xo held fixed at its value at the end of iteration" & Str(nitr - 1)
                    Else
                        Coefficients(2) = (XData(ilo) + XData(ihi)) / 2
                        xomsg = xomsg & "Xo held fixed at the average of X =" & Str(XData(ilo)) & " and X =" & Str(XData(ihi)) & ", the estimated midpoint of the interface."
                    End If
                    IFC(2) = 0
                    ' dodvrgstop puts the Do note ahead of the Xo note when the messages are
                    ' assembled for the report.
                    If Len(Trim(domsg)) = 0 Then dodvrgstop = True
                    If adjflag(2) = 1 Then domsg = domsg & varnames
                ElseIf IFC(3) = 1 Then
                    If adjflag(3) = 1 Then
                        domsg = domsg & varnames & "  "
                        Dodivrg = True
                    End If
                    If sddvrg Then domsg = domsg & sddvrgval & "  "
                    ' The sentence ends at "held fixed at". The program-held Do block below
                    ' appends the value when IFCHK(3) is 1.
                    domsg = domsg & "Consequently, Do was held fixed at "
                    IFC(3) = 0
                Else
                    errmsg1 = "Cannot save diverging procedure.  " & varnames & "  " & sddvrgval & vbCrLf
                    Exit While
                End If
            Else
                ' An accepted step adds every pdelta, then shifts the error history by one:
                ' stdvstore takes sdprev, and sdprev takes U.
                For ii = 0 To npar
                    Coefficients(ii) = Coefficients(ii) + pdelta(ii)
                    stdvstore(ii) = sdprev(ii)
                    sdprev(ii) = U(ii)
                Next
            End If

            If MenuToolsLog.Checked Then
                If Len(Trim(sddvrgval)) > 0 Then LFW.WriteLine(sddvrgval)
                If Len(Trim(qmsg)) > 0 Then LFW.WriteLine(qmsg)
                If Len(Trim(errmsg1)) > 0 Then LFW.WriteLine(errmsg1)
                If Len(Trim(error6)) > 0 Then LFW.WriteLine(error6)
                If Len(Trim(xomsg)) > 0 Then LFW.WriteLine(xomsg)
                If Len(Trim(domsg)) > 0 Then LFW.WriteLine(domsg)
                LFW.WriteLine("Number of data in the interface =" & Str(nin))

                If partialif Then
                    LFW.WriteLine("Interface appears to be incomplete")
                Else
                    LFW.WriteLine("Interface appears to be complete")
                End If
            End If
            If restarted Then Exit While

            'Change Do if it is held fixed by the program
            If IFCHK(3) = 1 And IFC(3) = 0 Then
                doEstMsg = vbCrLf & "The value of Do, determined from the data by varying only Do and holding the remaining parameters fixed at their final, converged values, = " & FormatParameter(D0est, sD0est * tval, 0, 0) & " ± " & clval
                If Not doAdjusted Then
                    Coefficients(3) = D0est
                    If Coefficients(3) > D0max / 2 And Coefficients(3) < D0max Then
                        domsg = domsg & FormatParameter(Coefficients(3), 0, 3, 0) & ", its value determined by varying Do alone at iteration" & Str(iitr) & "."
                    ElseIf Coefficients(3) >= D0max Then
                        If D0est > tval * sD0est Then
                            IFC(3) = 1
                            domsg = ""
                        Else
                            C3Max()
                            domsg = domsg & "its maximum value of " & FormatParameter(D0max, 0, 3, 0) & " at iteration" & Str(iitr) & ".  "
                        End If
                    ElseIf Coefficients(3) <= D0max / 2 Then
                        Coefficients(3) = D0max / 2
                        domsg = domsg & FormatParameter(D0max / 2, 0, 3, 0) & ", half its maximum value, at iteration" & Str(iitr) & ".  "
                    End If
                    doAdjusted = True
                End If
                If MenuToolsLog.Checked Then
                    LFW.WriteLine("The value of Do has been held fixed by the program.")
                    ' fval still holds the step in margin units, so 1/fval appears as a
                    ' percentage. For example, 16 prints as 6.3%.
                    LFW.WriteLine("Statistically significant interface = " & Format(1 / fval, "0.#%"))
                    LFW.WriteLine("The number of data in the interface =" & Str(nin))
                    LFW.WriteLine("The data defining Do are X(ilo) = " & Str(XData(ilo)) & " and X(ihi) = " & Str(XData(ihi)))
                    If Xodivrg Then
                        LFW.WriteLine(xomsg)
                    Else
                        LFW.WriteLine("The Xo tests were successful")
                    End If
                    If Dodivrg Then
                        LFW.WriteLine(domsg)
                    Else
                        LFW.WriteLine("The Do tests were successful")
                    End If
                    If Len(Trim(varnames)) > 0 Then LFW.WriteLine(varnames)
                    If Len(Trim(sddvrgval)) > 0 Then LFW.WriteLine(sddvrgval)
                End If
            End If

            If MenuToolsLog.Checked Then
                LFW.WriteLine("Standard deviation converge test is " & cc & " and parameter value change converge test is " & wtest)
                LFW.WriteLine("dvrgtest is " & dvrgtest & " and sddvrg is " & sddvrg)
                If Len(Trim(errmsg1)) > 0 Then LFW.WriteLine("Errmsg1 reads: " & errmsg1)
                If Len(Trim(sddvrgval)) > 0 Then LFW.WriteLine("sddvrgmsg reads: " & sddvrgval)
            End If
            iitr += 1
            nitr += 1
            ' Statistics are recomputed from the updated coefficients before the exit test. npfsav
            ' is updated only when the loop continues.
            StandardDeviation = ComputeStatistics()
            If cc And wtest Then
                Exit While
            End If
            npfsav = nparfit
        End While

        If restarted Then start()

        ' incomplete is set whenever the loop ended without both tests passing, whether it ran out
        ' of iterations, stopped early or diverged.
        incomplete = Not (cc And wtest)

        If nrepeat = 0 Then slopemsg = ""
        error5 = ""
        ' Each fitted slope that may be zero is tested against the scatter of its own asymptotic
        ' region. Slopes 5 and 7 use the points before jlo, and the others use the points after
        ' jhi. The sum is divided by count - 1 only when that is above 1. For example, jlo 6
        ' points past LowIndex divide by 5.
        If maxitr > 1 Then
            'Test whether the slopes of the asymptotes differ significantly from 0
            For il = 5 To npar
                If IFC(il) = 1 Then
                    pcrit = tval * U(il)
                    yclo = 0
                    For ii = LowIndex To jlo - 1
                        XVAL = XData(ii)
                        DERIV(0)
                        yclo = yclo + (YData(ii) - YCalculated) * (YData(ii) - YCalculated)
                    Next
                    If jlo - LowIndex - 1 > 1 Then yclo = yclo / (jlo - LowIndex - 1)
                    yclo = Sqrt(yclo)
                    drlo = Str(jlo - LowIndex)
                    ychi = 0
                    For ii = jhi + 1 To HighIndex
                        XVAL = XData(ii)
                        DERIV(0)
                        ychi = ychi + (YData(ii) - YCalculated) * (YData(ii) - YCalculated)
                    Next
                    If HighIndex - jhi - 1 > 1 Then ychi = ychi / (HighIndex - jhi - 1)
                    ychi = Sqrt(ychi)
                    drhi = Str(HighIndex - jhi)
                    If Abs(Coefficients(il)) < pcrit Then
                        'Parameter could be 0
                        If il = 5 Or il = 7 Then
                            ' pcrit is rescaled by the regional scatter over s. For example, tval
                            ' × U = 0.02 with a regional scatter of 0.1 and s = 0.2 gives 0.01. A
                            ' slope of 0.015 with at least two points is then kept.
                            pcrit = pcrit * yclo / StandardDeviation
                            sdef = drlo
                            nre = jlo - LowIndex
                        Else
                            pcrit = pcrit * ychi / StandardDeviation
                            sdef = drhi
                            nre = HighIndex - jhi
                        End If
                        If Abs(Coefficients(il)) < pcrit Or nre < 2 Then
                            'Could be zero
                            slopemsg = slopemsg & "The value of " & Trim(parname(il)) & ", " & FormatParameter(Coefficients(il), tval * U(il), 0, npexp(il)) & " ± " & clval & ", was initially varied and found not to be significantly different from 0." & vbCrLf & _
                                "Consequently, " & Trim(parname(il)) & " was set = 0 and the iterations restarted.  To avoid this and to force inclusion of " & Trim(parname(il)) & " in the fit," & vbCrLf & _
                                "check the box for " & Trim(parname(il)) & " and repeatedly click the [FIT (Step)] button until convergence is reached." & vbCrLf
                            ' The slope is zeroed and maxitr set to 0, which skips the full report
                            ' below.
                            Coefficients(il) = 0
                            IFC(il) = 0
                            maxitr = 0
                        Else
                            error5 = error5 & "The confidence limits of " & Trim(parname(il)) & " based only on the" & sdef & " data in the asymptotic region was " & FormatParameter(pcrit, 0, 3, npexp(il)) & vbCrLf & _
                            "Therefore " & Trim(parname(il)) & " continued to be included in the fit." & vbCrLf
                        End If
                    End If
                End If
            Next
        End If

        ' With maxitr = 0 the report below is skipped whether or not logging is on. The log
        ' stays open for the restart, and restarted, as on the Q restart path, keeps the next
        ' call from opening it again.
        If maxitr = 0 Then
            If MenuToolsLog.Checked Then
                LFW.WriteLine("Restarting the fit holding A', B' or Q = 0")
                restarted = True
                Exit Sub
            End If
        Else
            'xtrp, xtrm and statwdth are recalculated for the last iteration values of the parameters
            DELX(Abs(Umax / (Coefficients(1) - Coefficients(0))), 0)
            xstattrm = XTransitionMin
            xstattrp = XTransitionMax
            statwdth = xstattrp - xstattrm

            slopemsg = slopemsg & error5

            ' The precedence reads as Not special Or (special And isetno = nsets), so in special
            ' mode only the last set writes the notes.
            If Not special Or special And isetno = nsets Then
                TrendTextBox.Text = ""
                If MenuToolsSmooth.Checked Then
                    TrendTextBox.Text = "Smoothed data being analyzed.  Associated statistics are not reliable!  View Residuals" & vbCrLf
                    TrendTextBox.Text = TrendTextBox.Text & vbCrLf
                End If
                If incomplete Then
                    ' Divergence or non-convergence is reported only when s is above 1% of s3diff;
                    ' for example, s3diff = 0.2 gives a threshold of 0.002. Below that, the
                    ' nearly-exact-data note is used.
                    If StandardDeviation > s3diff / 100 Then
                        If dvrgtest Then
                            TrendTextBox.Text = TrendTextBox.Text & "ITERATIVE PROCEDURE MAY BE DIVERGING"
                            If iitr < maxitr Then TrendTextBox.Text = TrendTextBox.Text & " AND HAS BEEN HALTED ON ITERATION" & Str(iitr)
                            TrendTextBox.Text = TrendTextBox.Text & vbCrLf
                            If sddvrg Then TrendTextBox.Text = TrendTextBox.Text & sddvrgval
                            If unstable Then TrendTextBox.Text = TrendTextBox.Text & "The initial estimate calculation using the " & estype(indestype) & " gave irrational results" & vbCrLf
                            TrendTextBox.Text = TrendTextBox.Text & errmsg1
                            TrendTextBox.Text = TrendTextBox.Text & rpttxt
                        Else
                            TrendTextBox.Text = TrendTextBox.Text & "Iterative procedure did not converge after" & Str(nitr) & " iterations!!" & vbCrLf
                        End If

                        If Not wtest Then
                            TrendTextBox.Text = TrendTextBox.Text & "   The parameter convergence test failed for" & Mid(partifstr, 2) & " on the last iteration" & vbCrLf
                        End If

                        If Not cc Then
                            TrendTextBox.Text = TrendTextBox.Text & "   The standard deviation convergence test failed" & vbCrLf
                        End If
                        TrendTextBox.Text = TrendTextBox.Text & vbCrLf
                        Beep()
                    Else
                        TrendTextBox.Text = TrendTextBox.Text & "Nearly exact data being fit.  Roundoff errors preventing complete convergence by iteration" & Str(nitr) & vbCrLf
                    End If
                ElseIf cc And wtest Then
                    TrendTextBox.Text = TrendTextBox.Text & "The iterative procedure converged after" & Str(nitr) & " iteration(s)"
                    ' nparfit0 holds the fitted count from the first call, so this catches
                    ' parameters dropped during the run.
                    If nparfit < nparfit0 Then
                        TrendTextBox.Text = TrendTextBox.Text & " but only after problems with evaluating all the parameters"
                        TrendTextBox.Text = TrendTextBox.Text & "." & vbCrLf
                    End If
                    TrendTextBox.Text = TrendTextBox.Text & vbCrLf
                End If

                ' The first fitted nonzero slope turns on the asymptote view and adds the note
                ' once.
                For ii = 5 To npar
                    If IFC(ii) = 1 And Abs(Coefficients(ii)) > 0 And Not MenuViewResiduals.Checked Then
                        MenuViewBaseline.Checked = True
                        TrendTextBox.Text = TrendTextBox.Text & "Because the slopes of the asymptotes have been varied in the fit, the asymptotes have been drawn on the graph.  They can be erased by unchecking the 'asymptotes' item in the view menu" & vbCrLf
                        Exit For
                    End If
                Next

                XVAL = XInput(0)
                pctInitial = fraccom()
                XVAL = XInput(nfit)
                pctFinal = fraccom()
                ' The completeness values are in percent. For example, 3% at the start and 97% at
                ' the end raise no note.
                If pctInitial > 5 Or pctFinal < 95 Then
                    TrendTextBox.Text = TrendTextBox.Text & vbCrLf
                    If pctInitial > 5 Then
                        TrendTextBox.Text = TrendTextBox.Text & "At the initial point, X = " & Str(CSng(XInput(0))) & ", the interface is already " & Format(pctInitial / 100, "0.00%") & " complete.  The initial asymptote is not reached and the confidence limits for Xo, Do,"
                        If IFC(4) = 1 Then TrendTextBox.Text = TrendTextBox.Text & " Q,"
                        TrendTextBox.Text = TrendTextBox.Text & " and A may be underestimated." & vbCrLf
                        TrendTextBox.Text = TrendTextBox.Text & vbCrLf
                    End If
                    If pctFinal < 95 Then
                        TrendTextBox.Text = TrendTextBox.Text & "At the final point, X = " & Str(CSng(XInput(nfit))) & ", the interface is only " & Format(pctFinal / 100, "0.00%") & " complete.  The final asymptote is not reached and the confidence limits for Xo, Do,"
                        If IFC(4) = 1 Then TrendTextBox.Text = TrendTextBox.Text & " Q,"
                        TrendTextBox.Text = TrendTextBox.Text & " and B may be underestimated." & vbCrLf
                        TrendTextBox.Text = TrendTextBox.Text & vbCrLf
                    End If
                End If

                If Len(Trim(error6)) > 0 Then TrendTextBox.Text = TrendTextBox.Text & error6 & vbCrLf
                ' These bounds come from the final-coefficient interface width and are checked
                ' against the data ends for slopes 5 and 6.
                If xstattrm < XInput(0) And IFC(5) = 1 Then
                    'Beyond start of data
                    TrendTextBox.Text = TrendTextBox.Text & "The statistically significant interface region extends beyond the initial data point to " & FormatParameter(xstattrm, 0, 3, nex) & " and the value of A' may be suspect" & vbCrLf
                End If

                If xstattrp > XInput(nfit) And IFC(6) = 1 Then
                    'Beyond end of data
                    TrendTextBox.Text = TrendTextBox.Text & "The statistically significant interface region extends beyond the final data point to " & FormatParameter(xstattrp, 0, 3, nex) & " and the value of B' may be suspect" & vbCrLf
                End If

                ' This is the chi-squared upper bound of s over the step height. s = 0.5, ndf
                ' = 20, chisqlo = 10 and |B - A| = 5 give 14%, above the 10% limit.
                fval = StandardDeviation * Sqrt(ndf / chisqlo) / Abs(Coefficients(1) - Coefficients(0))
                If fval > 0.1 Then
                    TrendTextBox.Text = TrendTextBox.Text & vbCrLf
                    TrendTextBox.Text = TrendTextBox.Text & "The ratio of the upper limit of the standard deviation from the chi squared distribution to the value of A-B, " & Format(fval, "0.0%") & ", may make the determination of Xo, Do, and Q problematic and possibly result in false, local minima." & vbCrLf
                End If

                If ParListView.Items(4).Checked And Len(Trim(qmsg)) > 0 Then
                    TrendTextBox.Text = TrendTextBox.Text & qmsg & vbCrLf & _
                        "The value of Q, determined from the data by varying only Q and holding the remaining parameters fixed at their final, converged values = " & FormatParameter(Qest, sQest * tval, 0, 0) & " ± " & clval & vbCrLf & vbCrLf
                End If
                ' The Xo and Do notes are blanked while those parameters are still fitted. They
                ' print only when Xo is fixed although checked, or when Do is fixed by the
                ' program.
                If IFC(2) = 1 Then xomsg = ""
                If IFC(3) = 1 Then domsg = ""
                If Not dodvrgstop Then
                    xomsg = xomsg & vbCrLf & domsg & vbCrLf
                Else
                    xomsg = domsg & vbCrLf & xomsg & vbCrLf
                End If
                If IFC(2) = 0 And ParListView.Items(2).Checked Or IFC(3) = 0 And IFCHK(3) = 1 Then
                    TrendTextBox.Text = TrendTextBox.Text & xomsg & vbCrLf
                End If
                If Len(Trim(slopemsg)) > 0 Then TrendTextBox.Text = TrendTextBox.Text & slopemsg & vbCrLf
                ' AndAlso evaluates the right side only when s ended above its minimum. The note
                ' needs a relative gap above 1e-4 and a minimum at least two passes back. For
                ' example, ibst = 2 prints iteration 3.
                If sdio < StandardDeviation And maxitr > 1 AndAlso (Abs(StandardDeviation - sdio) / StandardDeviation > 0.0001 And ibst < iitr - 1) Then
                    'A minimum in sd has occured
                    TrendTextBox.Text = TrendTextBox.Text & "The minimum standard deviation, " & Str(sdio) & ", occured at interation number " & Str(ibst + 1) & vbCrLf
                End If
                fval = Fcalc(ndf, ndf3d, Val(CIVal.Text))
                'F value for sd relative to 3 point scatter
                ftest = StandardDeviation * StandardDeviation / (s3diff * s3diff)
                msgtxt = "F(std/scatter) = " & Format(ftest, "#.00") & " compared to F(" & Trim(CIVal.Text) & ", ndf1 =" & Str(ndf) & ", ndf2 =" & Str(ndf3d) & ") = " & Format(fval, "#.000")
                If MenuToolsLog.Checked Then LFW.WriteLine(msgtxt)
                If ftest > fval Then
                    TrendTextBox.Text = TrendTextBox.Text & vbCrLf & msgtxt & vbCrLf
                End If

                'Print value of x spacing
                distmean = 0
                distsd = 0
                For ii = 1 To nxyin
                    ' The gaps' spread is computed as the square root of the mean squared gap
                    ' minus the squared mean gap. It is then divided by the mean gap, so pcrit is
                    ' relative. For example, X = 0, 1, 2, 4 gives gaps 1, 1, 2, a mean of 1.333
                    ' and a ratio of about 0.354, which triggers the note.
                    distsd = distsd + (XInput(ii) - XInput(ii - 1)) ^ 2
                Next
                distmean = (XInput(nxyin) - XInput(0)) / nxyin
                distsd = distsd / nxyin - distmean * distmean
                distsd = Sqrt(distsd)
                pcrit = distsd / distmean
                distsd = distsd / distmean

                If pcrit > 0.01 Then
                    TrendTextBox.Text = TrendTextBox.Text & vbCrLf
                    TrendTextBox.Text = TrendTextBox.Text & "NOTE!!! The values of X are not uniformly spaced." & vbCrLf & "  The average spacing is " & FormatParameter(distmean, distsd, 0, 0) & _
                        " with a standard deviation of " & Format(pcrit, "0.00%") & vbCrLf & _
                        "   If the values of X are not error free the parameter confidence limits may be underestimated." & vbCrLf
                End If

                'Check if significant systematic error exists
                If FtestX(0) > FtestF(0) And FtestX(1) > FtestF(1) Then
                    TrendTextBox.Text = TrendTextBox.Text & "The F test for the ratios of the interface/asymptote variances suggests the possibility of systematic error" & vbCrLf
                    If FtestX(0) > 0 Then
                        TrendTextBox.Text = TrendTextBox.Text & "   F(interface/pre-interface) = " & Format(FtestX(0), "0.000") & " compared to F(" & CIVal.Text & ") = " & Format(FtestF(0), "0.000") & vbCrLf
                    End If
                    If FtestX(1) > 0 Then
                        TrendTextBox.Text = TrendTextBox.Text & "   F(interface/post-interface) = " & Format(FtestX(1), "0.000") & " compared to F(" & CIVal.Text & ") = " & Format(FtestF(1), "0.000") & vbCrLf
                    End If
                End If

                If nin < 5 Then
                    TrendTextBox.Text = TrendTextBox.Text & Trim(Str(nin)) & " data "
                    If nin > 0 Then
                        TrendTextBox.Text = TrendTextBox.Text & rangetxt
                    End If
                    TrendTextBox.Text = TrendTextBox.Text & " with | Y-Asymptote | > " & FormatParameter(Umax / Sqrt(Weights(nctr)), 0, 3, 0) & " appeared to fall in the statistically significant interface region" & vbCrLf
                    TrendTextBox.Text = TrendTextBox.Text & Trim(Str(ntested)) & " possible interface values from X = " & FormatParameter(XData(ilo1), 0, 3, nex) & " to X = " & FormatParameter(XData(ihi1), 0, 3, nex) & ", were tested" & vbCrLf
                    TrendTextBox.Text = TrendTextBox.Text & "Based on the statistics of the fit, the upper limit for Do was " & FormatParameter(D0max, 0, 3, 0) & vbCrLf & vbCrLf
                End If
                parreport(2)
                StdDevBox.Text = "Residual Standard Deviation, s = " & FormatParameter(StandardDeviation, 0, 4, ney)
                StdDevBox.Visible = True
                'Recalculate Chi squared boundaries
                CHISQ(ndf, 0.5# + Val(CIVal.Text) / 2.0#, chisqlo, chisqhi)
                ScatCL2 = FormatParameter(StandardDeviation * Sqrt(ndf / chisqhi), 0, 4, ney)
                ScatCL1 = FormatParameter(StandardDeviation * Sqrt(ndf / chisqlo), 0, 4, ney)
                ChiSqBox.Text = ScatCL2 & " < σ < " & ScatCL1
                ChiSqBox.Visible = True
                If noutl = 0 Then
                    StdDev2Box.Visible = False
                    OutRptBox.Visible = False
                Else
                    outrpt()
                End If
            End If

            fval = Val(TPBox.Text) / 100
            ' A percentage outside 0 to 100 resets to 16. For example, 250 gives 2.5 and is reset.
            If fval >= 1 Or fval <= 0 Then
                TPBox.Text = "16"
                fval = 0.16
            End If

            ' In special mode, sets before the last stop here after DELX, without the report.
            If special And isetno < nsets Then
                DELX(fval, 0)
                Exit Sub
            End If
            TrendTextBox.Text = TrendTextBox.Text & vbCrLf
            DELX(fval, 2)
            TrendTextBox.Text = TrendTextBox.Text & "The number of data included in the fit was" & Str(nfit + 1) & vbCrLf
            ' The restriction note appears when the window starts after index 0 or ends before
            ' nval.
            If LowIndex > 0 Or HighIndex < nval Then TrendTextBox.Text = TrendTextBox.Text & "Only the data in the data selection box from X = " & Trim(Str(XData(LowIndex))) & " to X = " & Trim(Str(XData(HighIndex))) & " were included in the analysis!" & vbCrLf
            TrendTextBox.Text = TrendTextBox.Text & "The number of parameters varied in the fit was" & Str(nparfit) & " giving" & Str(nfit - nparfit + 1) & " degrees of freedom" & vbCrLf
            TrendTextBox.Text = TrendTextBox.Text & vbCrLf & "Corr Coef"

            For ip = 0 To npar
                If IFC(ip) = 1 Then
                    TrendTextBox.Text = TrendTextBox.Text & vbTab & "    " & parname(ip)
                End If
            Next
            TrendTextBox.Text = TrendTextBox.Text & vbCrLf
            k = 0
            For ip = 0 To npar
                If IFC(ip) = 1 Then
                    TrendTextBox.Text = TrendTextBox.Text & parname(ip)
                    il = 0
                    ' k and il are compact indices, matching StandardErrors as it is filled in
                    ' this routine. Each entry is a covariance over the product of two errors. For
                    ' example, 0.006 / (0.1 × 0.2) = 0.3.
                    For jp = 0 To npar
                        If IFC(jp) = 1 Then
                            TrendTextBox.Text = TrendTextBox.Text & vbTab & Format(VCV(k, il) / (StandardErrors(k) * StandardErrors(il)), " 0.0000;-0.0000")
                            il += 1
                        End If
                    Next
                    k += 1
                    TrendTextBox.Text = TrendTextBox.Text & vbCrLf
                End If
            Next

            TrendTextBox.Text = TrendTextBox.Text & vbCrLf
            ' nex and ney are exponents in steps of 3, so nex = 2 appends "E+06".
            TrendTextBox.Text = TrendTextBox.Text & "Minimum precision of X = " & Format(10 ^ (-nprec(0)), "0.###############")
            If nex > 0 Then
                TrendTextBox.Text = TrendTextBox.Text & "E+0" & Trim(Str(3 * nex))
            ElseIf nex < 0 Then
                TrendTextBox.Text = TrendTextBox.Text & "E-0" & Trim(Str(-3 * nex))
            End If
            TrendTextBox.Text = TrendTextBox.Text & " and of Y = " & Format(10 ^ (-nprec(1)), "0.###############")
            If ney > 0 Then
                TrendTextBox.Text = TrendTextBox.Text & "E+0" & Trim(Str(3 * ney))
            ElseIf ney < 0 Then
                TrendTextBox.Text = TrendTextBox.Text & "E-0" & Trim(Str(-3 * ney))
            End If
            TrendTextBox.Text = TrendTextBox.Text & vbCrLf

            ' This is the ratio of s to the Y resolution: s = 0.05, nprec(1) = 2 and
            ' ney = 0 give 0.05/0.01 = 5.
            PVal2 = StandardDeviation / 10 ^ (-nprec(1) + 3 * ney)
            TrendTextBox.Text = TrendTextBox.Text & "(Standard Deviation)/(Minimum precision of Y) = "
            ' Values between 0.01 and 99 print with two decimals; anything else prints in
            ' scientific form.
            If PVal2 < 99 And PVal2 > 0.01 Then
                TrendTextBox.Text = TrendTextBox.Text & Format(PVal2, "#0.00")
            Else
                TrendTextBox.Text = TrendTextBox.Text & Format(PVal2, "Scientific")
            End If
            TrendTextBox.Text = TrendTextBox.Text & vbCrLf

            XVAL = XInput(0)
            fval = fraccom()
            TrendTextBox.Text = TrendTextBox.Text & "At the initial point, X = " & Str(XVAL) & ", the interface is " & Format(fval / 100, "0.00%") & " complete." & vbCrLf
            XVAL = XInput(nfit)
            fval = fraccom()
            TrendTextBox.Text = TrendTextBox.Text & "At the final point, X = " & Str(XVAL) & ", the interface is " & Format(fval / 100, "0.00%") & " complete." & vbCrLf
            ' TRtbtxt keeps the notes before the clipboard line is added.
            TRtbtxt = TrendTextBox.Text
            If MenuToolsLog.Checked Then
                logresults(4)
            End If
            MenuViewResiduals.Enabled = True
            MenuViewErrorBars.Enabled = True
            MenuViewInterval.Enabled = True
            MenuViewMSI.Enabled = True
            MenuViewBaseline.Enabled = True
            MenuViewOutliers.Enabled = True
            MenuToolsStatistics.Enabled = True
            CILbl.Visible = True
            CIVal.Visible = True
            TValLbl.Visible = True
            TVALBox.Visible = True
            NValLbl.Visible = True
            NValBox.Visible = True

            ' lcalc is set only here, after a complete report, and it was cleared at the start of
            ' the call.
            lcalc = True
            TVALBox.Text = Format(tval, "0.000")
            NValBox.Text = Format(ConfidenceLimitFactor, "0.000")

            MenuViewCLimits.Enabled = True
            If MenuViewResiduals.Checked Then
                MenuViewTrends.Enabled = True
            Else
                MenuViewTrends.Enabled = False
            End If

            'Build the summary copied to the clipboard
            msgtxt = Now & vbCrLf & vbLf
            msgtxt = msgtxt & "For the analysis of " & vbCrLf & vbTab & dfname & vbCrLf & " a fit of the data"
            If MenuViewRestore.Enabled Then msgtxt = msgtxt & " from X = " & XStrings(LowIndex) & " to X = " & XStrings(HighIndex)
            msgtxt = msgtxt & " to the extended logistic function gave the following parameter values:" & vbCrLf
            For ii = 0 To npar
                For il = 0 To 4
                    msgtxt = msgtxt & ParListView.Items(ii).SubItems(il).Text & vbTab
                Next
                msgtxt = msgtxt & vbCrLf
            Next
            msgtxt &= "Width "
            ' If the program fixed Do, the width is given as an upper bound of 2 × DXTRI. If the
            ' user fixed Do, the width copies the digit count of the list entry. A fitted Do gives
            ' the width with UDXTRI.
            If IFC(3) = 0 Then
                If IFCHK(3) = 1 Then
                    msgtxt = msgtxt & "< " & FormatParameter(CSng(2 * DXTRI), 0, 3, nex)
                Else
                    ndig = Len(Trim(ParListView.Items(3).SubItems(2).Text))
                    msgtxt = msgtxt & "= " & FormatParameter(DXTRI, 0, ndig, nex)
                End If
            Else
                parval = FormatParameter(DXTRI, UDXTRI, 0, nex)
                msgtxt = msgtxt & vbTab & "=" & vbTab & parval & vbTab & "±" & vbTab & clval
            End If
            msgtxt = msgtxt & vbCrLf
            If Coefficients(4) <> 0 Then
                ' A positive UETA selects automatic digits and adds the ± confidence text.
                ' Otherwise the digit count of the Q list entry is used.
                If UETA > 0 Then
                    ndig = 0
                Else
                    ndig = Len(Trim(ParListView.Items(4).SubItems(2).Text))
                End If
                parval = FormatParameter(ETA, UETA, ndig, 0)
                msgtxt = msgtxt & "η" & vbTab & "=" & vbTab & parval
                If ndig = 0 Then msgtxt = msgtxt & vbTab & "±" & vbTab & clval
                msgtxt = msgtxt & vbCrLf
                parval = FormatParameter(QD0, UQD0, ndig, 0)
                msgtxt = msgtxt & "QDo" & vbTab & "=" & vbTab & parval
                If ndig = 0 Then msgtxt = msgtxt & vbTab & "±" & vbTab & clval
            Else
                msgtxt = msgtxt & "η = 0" & vbCrLf
                msgtxt = msgtxt & "QDo = 0"
            End If
            msgtxt = msgtxt & vbCrLf
            msgtxt = msgtxt & StdDevBox.Text & vbCrLf
            msgtxt = msgtxt & ChiSqBox.Text & vbCrLf
            msgtxt = msgtxt & EstSTDBox.Text & vbCrLf

            ' Excluded points are listed only when fewer points were fitted than the window holds.
            If nfit + 1 < HighIndex - LowIndex + 1 Then
                msgtxt = msgtxt & "NOTE:  The following data were EXCLUDED from the fit." & vbCrLf
                For ii = LowIndex To HighIndex
                    If infit(ii) = 0 Then
                        msgtxt = msgtxt & vbTab & "X = " & XStrings(ii) & "  Y = " & stry(ii) & vbCrLf
                    End If
                Next
            End If
            msgtxt = msgtxt & vbCrLf & "Analysis Notes follow" & vbCrLf

            ' The clipboard receives the summary followed by the notes. The clipboard line is
            ' appended after copying, so the copy does not contain it.
            Clipboard.SetDataObject(msgtxt & vbCrLf & TrendTextBox.Text)
            TrendTextBox.Text = TrendTextBox.Text & vbCrLf & "Parameter values & analysis notes copied to clipboard"

            StatusMessage = "from continue"

            setyaxis()

            Invalidate()
        End If
    End Sub
End Class
