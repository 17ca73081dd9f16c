' Runs a Monte Carlo study of the curve fit: it builds a baseline data set, adds fresh normal
' deviates to Y (and optionally to X) many times, refits each copy and tallies how the fitted
' results scatter about the known true values. The single routine below reads its settings from
' the tdlg1 dialog, snapshots the current parameters as the true values in tpar, then loops over
' set 0 (the unperturbed baseline) and sets 1 to nsets (perturbed). Each set restores the fit
' flags, gets starting values from start() or from tpar, and calls IterFit. Its results feed
' running sums, minimums, maximums and failure counts at four confidence levels, and can be
' written as one row of results.txt. After the loop the user either restores the original data or
' keeps the last synthetic set, and a text summary is built in TrendTextBox and copied to the
' clipboard.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form
#Region "Statistics"
    Private Sub statistics()
        ' Keeps its value between calls to statistics. It is handed to GASDEV on every draw,
        ' CheckBox1 is shown only when it is above zero, and it is put back to -1 when
        ' errorrestart is set.
        Static _errorSeed As Integer = -1
        Dim dblaps As TimeSpan
        Dim dbltime As Double
        Dim ienter As Boolean
        ' The four confidence levels. Index 0 to 3 of every four-element tally array below refers
        ' to these levels in this order.
        Dim Confidence() As Single = {0.8, 0.9, 0.95, 0.99}
        ' Critical values for each confidence level. TCrit and AVOBS are filled only when the
        ' residual degrees of freedom change, and ZCrit is filled once before the loop.
        Dim TCrit(3), AVOBS(3), ZCrit(3) As Single
        ' One row per parameter and one column per confidence level. Each cell counts the sets in
        ' which a fitted parameter lay further from its true value than TCrit times its
        ' uncertainty.
        Dim XTri(8, 3) As Integer
        ' Per-level counters. TFails counts F-test failures, TFCS counts flagged residuals in the
        ' current set, FAILSD is the running total of TFCS, FAILSTD counts true outliers, Fails
        ' counts fitted standard deviations outside their interval and OUTL counts added rms
        ' values outside theirs.
        Dim TFails(3), TFCS(3), FAILSTD(3), FAILSD(3), Fails(3), OUTL(3) As Integer
        Dim WidthFails(3), EtaFails(3), Tsetfailpar(3) As Integer
        ' Indexed by indestype, so it counts how many sets took their initial estimates from each
        ' estimate type. Element 4 is zeroed separately from the first four.
        Dim XOCINT(4) As Integer
        Dim Fderivsfail(2) As Integer
        ' FTLO/FTHI bound the rms of the deviates actually added, using the point count.
        ' CiYvalLo/CiYvalHi bound the fitted standard deviation, using the residual degrees of
        ' freedom.
        Dim FTLO(3), FTHI(3), CiYvalLo(3), CiYvalHi(3) As Single
        ' These arrays are sized from nval as it stands on entry. nval is only reassigned near the
        ' end, after every use of these arrays.
        Dim FRANF(nval), YBAR(nval), FRANFSQ(nval), dbstat(nval) As Single
        Dim dataX(nval), dataY(nval), dataf(nval), FRANFP(nval) As Double
        Dim istrid(nval) As Integer
        ' nISUa keeps the fit flags chosen by the user so they can be put back before each set and
        ' again at the end. NTOT counts the sets in which each parameter was actually fitted.
        Dim nISUa(8), NTOT(8) As Integer
        Dim ParSum(8), ParSdevSum(8), ParMin(8), ParMax(8) As Single
        ' Snapshot of Coefficients taken before any set runs. These are the true values that every
        ' fit is compared against and restored to.
        Dim tpar(8) As Double
        ' Sums of the correlation coefficients, derived from VCV, for every pair of fitted
        ' parameters. Sets in which the program held a parameter fixed add nothing.
        Dim CorrSum(npar, npar) As Single
        Dim Ttemp2, xspacing, YBAR1, TEMP, YERR, XAVE, AutoCorr, RmsAdded As Single
        Dim AVEND, ATMAX, AVENDM, ATMAXM, SumCIval, SumCIvalM As Single
        Dim WidthMin, WidthMax, EtaMin, EtaMax, WidthSum, WidthSdevSum, EtaSum, EtaSdevSum As Single
        Dim SII, SAS, DFIST, DFAST, sd3d, sads3 As Single
        Dim xrel, ypre, ypost, pnom, pnomW As Single
        Dim CHISQLO, CHISQHI As Single
        Dim TEMPSTD, ds, fracTest, DTRIIFQ, ETAIFQ, suminterfsdev, thirdDiff, sumderiv As Single
        Dim sumDo2, sumdo2Sq, Ychiaverr2 As Single
        Dim SUMSTD, sumerror4, SUMCASQ, sumdifsq As Double
        Dim answer As MsgBoxResult
        Dim descript, descript2, iunst As String
        Dim JFI, JFB, JPAR, JPAR2, JTST As Integer
        Dim kj, iseed0, nlo1, nhi1, bintervallo, bintervalhi, setIndex, infitSign, n2, nits1 As Integer
        Dim iterend, nitrmax, nDvrg, NITRT, numin2, noTOUT, MINPT, NFIT4, nisuse As Integer
        Dim zwrite, nputs, noKsets, nStabError, noTDIF As Integer
        Dim starttime As Date
        Dim iseediter As Boolean

        tdlg1.Text = "Analysis of Stastics"
        tdlg1.TextBox1.Text = nsetsav
        tdlg1.TextBox1.SelectAll()
        tdlg1.TextBox1.Select()
        tdlg1.TextBox2.Text = stdtargetsav
        tdlg1.TextBox3.Text = xscatsav
        Dim text1 As String = "Analysis of the statistics:" & vbCrLf & vbCrLf
        text1 += "Use the current data as a baseline or construct a new baseline using the current values of the logistic function parameters and the current values of X. To this baseline add errors drawn from a random normal distribution with a standard deviation equal to the target standard deviation listed below.  This will be repeated N times with a new set of errors each time." & vbCrLf & vbCrLf
        text1 += "The results of each of the analyses can be saved and a summary of the analyses will be reported in the Analysis Notes on the screen and copied to the clipboard."

        tdlg1.Label1.Text = text1
        ' The seed checkbox appears only after a run has left _errorSeed positive.
        If _errorSeed > 0 Then
            tdlg1.CheckBox1.Checked = False
            tdlg1.CheckBox1.Visible = True
        Else
            tdlg1.CheckBox1.Visible = False
        End If
        tdlg1.RadioButton2.Checked = True
        tdlg1.ShowDialog()
        ' On Cancel, special is cleared and nothing else changes.
        If tdlg1.DialogResult = Windows.Forms.DialogResult.Cancel Then
            special = False
            Exit Sub
        End If
        ' The dialog text is saved back so it is offered again on the next call.
        nsetsav = tdlg1.TextBox1.Text
        stdtargetsav = tdlg1.TextBox2.Text
        xscatsav = tdlg1.TextBox3.Text
        special = True
        rptest = False
        TEMPSTD = Val(stdtargetstr)

        ' The user is asked for confirmation when the target deviation exceeds a fifth of the Y
        ' range. With ymin 0 and ymax 10, anything above 2 triggers the question.
        If TEMPSTD > (ymax - ymin) / 5 Then
            answer = MsgBox("The target standard deviation is more than 20% of the range in Y.  Do you want to continue?", MsgBoxStyle.YesNo)
            If answer = MsgBoxResult.No Then
                Exit Sub
            End If
        End If

        Dim saveresults As Boolean
        nsets = Val(nsetstr)
        ' Only a Yes result writes results.txt. Every use of DR is guarded by saveresults.
        saveresults = tdlg1.DialogResult = Windows.Forms.DialogResult.Yes

        ' Any open log is finished through logresults(99), and the menu item is unchecked before
        ' the per-set fits begin.
        If MenuToolsLog.Checked Then
            logresults(99)
            MenuToolsLog.Checked = False
        End If
        StatusMessage = "from MenuToolsStatistics_Click"
        Me.Invalidate()
        Me.Update()
        TrendTextBox.Text = "Please wait while" + Str(nsets) + " data sets are analyzed" + vbCrLf
        Me.Update()
        ' When checked, every set gets fresh initial estimates from start(). Otherwise each set
        ' starts from the true parameters.
        crestart = tdlg1.CheckBox2.Checked
        If errorrestart Then
            _errorSeed = -1
        End If
        ' Records the seed in effect before any deviates are drawn so the summary can report it.
        iseed0 = _errorSeed
        ' The list view checkboxes decide which parameters are fitted. The choice is copied into
        ' nISUa because the fits may change IFC and IFCHK.
        For JFI = 0 To npar
            IFCHK(JFI) = IIf(ParListView.Items(JFI).Checked, 1, 0)
            nISUa(JFI) = IFCHK(JFI)
        Next

        tdlg1.CheckBox1.Visible = True
        Dim DR As System.IO.StreamWriter = Nothing
        Dim Fname, tempdir As String
        Dim fstreamr As System.IO.FileStream = Nothing
        tempdir = outpath
        ' The file is tried in outpath first and then in FBpath. If neither opens, the routine
        ' exits before any set runs, and tempdir keeps whichever folder succeeded so it can be
        ' reported later.
        Fname = tempdir + "\results.txt"
        If saveresults Then
            Try
                fstreamr = New System.IO.FileStream(Fname, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            Catch ex As Exception
                tempdir = FBpath
                Fname = tempdir + "\results.txt"
                Try
                    fstreamr = New System.IO.FileStream(Fname, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                Catch ex2 As Exception
                    MsgBox("The target Results.txt file in the directory" & vbCrLf & vbCrLf & tempdir + vbCrLf & vbCrLf + "cannot be written to.  It may be write protected or open in another application!")
                    Console.WriteLine(ex2.Message)
                    MenuToolsLog.Checked = False
                    Exit Sub
                End Try
            End Try
            DR = New System.IO.StreamWriter(fstreamr)
            ' The column order of this header must match the order in which descript is built for
            ' each set further down.
            DR.WriteLine("Data Set" & vbTab + "nitr" + vbTab + "fi" + vbTab + "ff" + vbTab + "NIN" + vbTab + "n(80)" + vbTab + "n(90)" + vbTab + "n(95)" + vbTab + "n(99)" + vbTab + "A" + vbTab + "s(A)" + vbTab + "B" + vbTab + "s(B)" + vbTab + "Xo" + vbTab + "s(Xo)" + vbTab + "Do" + vbTab + "s(Do)" + vbTab + "Q" + vbTab + "s(Q)" + vbTab + "A'" + vbTab + "s(A')" + vbTab + "B'" + vbTab + "s(B')" + vbTab + "std" + vbTab + "CorrCoef" + vbTab + "True Std" + vbTab + "True CCoef" + vbTab + "Ave Dev" + vbTab + "s3diff" + vbTab + "True 3rddif std" + vbTab + "width" + vbTab + "s(width)" + vbTab + "eta" + vbTab + "s(eta)" + vbTab + "nval" + vbTab + "Only Do" + vbTab + "s(Only Do)" + vbTab + "DoLimit" + vbTab + "OnlyDo/Do" + vbTab + "DoLimit/Do")
        End If

        nputs = 0
        If ABStartbox.Checked Then IFC(5) = 1 : IFC(6) = 1

        ' For each parameter this records the true value, clears the sums, and seeds ParMin/ParMax
        ' with the true value. nputs ends as the number of parameters the user asked to fit.
        For JPAR = 0 To npar
            tpar(JPAR) = Coefficients(JPAR)
            ParSum(JPAR) = 0
            ParSdevSum(JPAR) = 0
            ParMin(JPAR) = Coefficients(JPAR)
            ParMax(JPAR) = Coefficients(JPAR)
            NTOT(JPAR) = 0
            For JFB = 0 To 3
                XTri(JPAR, JFB) = 0
            Next JFB
            nputs += IFCHK(JPAR)
        Next JPAR
        For JPAR = 0 To npar
            For JPAR2 = 0 To npar
                CorrSum(JPAR, JPAR2) = 0
            Next JPAR2
        Next JPAR
        zwrite = 0

        ' TPBox is a percentage, so 5 becomes 0.05 before DELX is called. The DXTRI and ETA that
        ' DELX leaves are then kept as the reference width and eta.
        fracTest = (Val(TPBox.Text) / 100)
        DELX(fracTest, 0)

        DTRIIFQ = DXTRI
        ETAIFQ = ETA
        WidthSum = 0
        WidthSdevSum = 0
        EtaSum = 0
        EtaSdevSum = 0
        sumDo2 = 0
        sumdo2Sq = 0
        SUMSTD = 0
        sumerror4 = 0
        SUMCASQ = 0
        sumdifsq = 0
        suminterfsdev = 0
        ' Starts at nfit and only goes down through Math.Min with nin, giving the smallest nin
        ' seen.
        MINPT = nfit
        numin2 = 0
        NFIT4 = 0
        ' Completeness values are on a 0 to 100 scale (the report divides them by 100). Starting
        ' the minimum at 100 and the maximum at 0 lets the first set replace both.
        AVEND = 100
        ATMAX = 0
        AVENDM = 100
        ATMAXM = 0
        ' Number of points in the fitted window. For example, LowIndex 0 and HighIndex 49 give 50.
        nits1 = HighIndex - LowIndex + 1
        For JFI = 0 To 3
            TFails(JFI) = 0
            TFCS(JFI) = 0
            FAILSTD(JFI) = 0
            FAILSD(JFI) = 0
            Fails(JFI) = 0
            OUTL(JFI) = 0
            WidthFails(JFI) = 0
            EtaFails(JFI) = 0
            XOCINT(JFI) = 0
            ' FTLO and FTHI scale TEMPSTD by sqrt(chi²/n) for each level. With TEMPSTD 0.1, n 50
            ' and a CHISQLO of 30 returned, FTLO = 0.1·sqrt(0.6) ≈ 0.0775.
            ZCrit(JFI) = CINORM(Confidence(JFI))
            CHISQ(nits1, (1 + Confidence(JFI)) / 2, CHISQLO, CHISQHI)
            FTLO(JFI) = TEMPSTD * Math.Sqrt(CHISQLO / nits1)
            FTHI(JFI) = TEMPSTD * Math.Sqrt(CHISQHI / nits1)
        Next JFI
        For JFI = 0 To 2
            Fderivsfail(JFI) = 0
        Next JFI
        XOCINT(4) = 0

        ' Mean X step across the window. X from 0 to 10 over indices 0 to 20 gives 0.5.
        xspacing = (XData(HighIndex) - XData(LowIndex)) / (HighIndex - LowIndex)

        ' RadioButton1 means use the current data as is, with no X shift. The other choices scale
        ' the TextBox3 factor by the mean spacing: 0.2 × 0.5 gives ds = 0.1.
        If tdlg1.RadioButton1.Checked Then
            ds = 0
        Else
            ds = Val(tdlg1.TextBox3.Text) * (xspacing)
        End If
        ' The original X and Y are saved so they can be put back if the user chooses to restore
        ' them at the end.
        For JFI = 0 To nval
            dataX(JFI) = XData(JFI)
            dataY(JFI) = YData(JFI)
            YBAR(JFI) = 0
            FRANFSQ(JFI) = 0
            dbstat(JFI) = 0
        Next JFI
        If Math.Abs(ds) > 0 Then
            ienter = True
        Else
            ienter = False
        End If
        ' FRANFP becomes the noise-free baseline. It is either the current Y, or the model value
        ' at each X from DERIV(0) via YCalculated, and in the second case YData is also replaced
        ' by the model.
        For JFI = 0 To nval
            If tdlg1.RadioButton1.Checked Then
                FRANFP(JFI) = YData(JFI)
            Else
                XVAL = XData(JFI)
                DERIV(0)
                FRANFP(JFI) = YCalculated
                YData(JFI) = YCalculated
            End If
        Next JFI
        ' Only used to choose a sentence in the summary.
        iseediter = MenuViewOutliers.Checked
        n2 = nits1
        nDvrg = 0
        nStabError = 0
        iunst = ""
        noTDIF = 0
        nisuse = 0
        noTOUT = 0
        NITRT = 0

        ' The current isbxlo/isbxhi window is passed to xinyin for every set when initial
        ' estimates are not rebuilt.
        bintervallo = isbxlo
        bintervalhi = isbxhi

        starttime = Now()
        ' Runs nsets + 1 times. Set 0 fits the unperturbed baseline, and sets 1 to nsets each get
        ' new deviates.
        For setIndex = 0 To nsets
            isetno = setIndex
            ' After 50 sets the total time is extrapolated. If 50 sets took 2000 ms and nsets is
            ' 500, then 2000 × 500 / 50000 = 20 seconds.
            If isetno = 50 Then
                dblaps = Now.Subtract(starttime)
                dbltime = dblaps.TotalMilliseconds * nsets / 50000
                TrendTextBox.Text += "This will take approximately " + Format(dbltime, "0") + " seconds"
                Me.Update()
            End If
            AutoCorr = 0
            ' Set 0 skips all perturbation, so it fits the baseline. FRANF then still holds the
            ' zeros of a fresh array, and its third-difference statistic below comes out 0.
            If isetno > 0 Then
                If ienter Then
                    For JFI = LowIndex To HighIndex
                        ' Insertion sort of point indices by jittered X. istrid(k) ends up holding
                        ' the index of the k-th smallest dataf from LowIndex on, so X stays
                        ' ascending after the shift. When the inner loop runs out without Exit
                        ' For, JFB is left at LowIndex and the point goes to the front.
                        dataf(JFI) = dataX(JFI) + ds * GASDEV(_errorSeed)
                        For JFB = JFI To LowIndex + 1 Step -1
                            If dataf(JFI) <= dataf(istrid(JFB - 1)) Then
                                istrid(JFB) = istrid(JFB - 1)
                            Else
                                Exit For
                            End If
                        Next JFB
                        istrid(JFB) = JFI
                    Next JFI
                    ' X takes the sorted shifted values, and Y follows its original point through
                    ' istrid.
                    For JFI = LowIndex To HighIndex
                        XData(JFI) = dataf(istrid(JFI))
                        YData(JFI) = FRANFP(istrid(JFI))
                    Next JFI
                    ' With RadioButton2 the Y values are recomputed from the true parameters at
                    ' the shifted X, so the points stay on the curve and only their spacing
                    ' changes. Otherwise the shifted X keeps its old Y, which amounts to an error
                    ' in X.
                    If tdlg1.RadioButton2.Checked Then
                        For JPAR = 0 To npar
                            Coefficients(JPAR) = tpar(JPAR)
                        Next JPAR
                        For JFI = LowIndex To HighIndex
                            XVAL = XData(JFI)
                            DERIV(0)
                            YData(JFI) = YCalculated
                        Next JFI
                    End If
                Else
                    ' Without an X shift, each set starts again from the stored baseline.
                    For JFI = LowIndex To HighIndex
                        YData(JFI) = FRANFP(JFI)
                    Next JFI
                End If
                ' The first point is handled outside the loop so the lag-one product inside it can
                ' use JFI - 1. Dividing by sqrt(weight) gives each point a standard deviation of
                ' TEMPSTD/sqrt(w): a deviate of 0.2 at weight 4 adds 0.1.
                FRANF(LowIndex) = TEMPSTD * GASDEV(_errorSeed)
                YData(LowIndex) = YData(LowIndex) + FRANF(LowIndex) / Math.Sqrt(Weights(LowIndex))
                ' RmsAdded collects this set's squares. sumdifsq collects the squares over every
                ' perturbed set, and XAVE collects the plain deviates to give their mean.
                RmsAdded = FRANF(LowIndex) * FRANF(LowIndex)
                sumdifsq += RmsAdded
                XAVE = FRANF(LowIndex)

                ' Every point in the window is marked with ifout = 1 before fitting.
                ifout(LowIndex) = 1
                For JFI = LowIndex + 1 To HighIndex
                    FRANF(JFI) = TEMPSTD * GASDEV(_errorSeed)
                    YData(JFI) = YData(JFI) + FRANF(JFI) / Math.Sqrt(Weights(JFI))
                    ifout(JFI) = 1
                    RmsAdded += FRANF(JFI) * FRANF(JFI)
                    sumdifsq += FRANF(JFI) * FRANF(JFI)
                    XAVE += FRANF(JFI)
                    AutoCorr += FRANF(JFI) * FRANF(JFI - 1)
                Next JFI
                RmsAdded = Math.Sqrt(RmsAdded / (HighIndex - LowIndex + 1)) ' This is the rms of the error added
                XAVE = XAVE / (HighIndex - LowIndex + 1)
                ' Signed square root of the mean lag-one product. A sum of -0.02 over 50 points
                ' gives -sqrt(0.0004) = -0.02.
                AutoCorr = (AutoCorr / Math.Abs(AutoCorr)) * Math.Sqrt(Math.Abs(AutoCorr) / (HighIndex - LowIndex + 1)) ' This is the auto-correlation
            End If 'endif isetno > 0
            sumderiv = 0
            ' Third differences of the added deviates. For independent deviates of standard
            ' deviation σ, each difference has variance (1 + 9 + 9 + 1)σ² = 20σ², so dividing the
            ' mean square by 20 makes sumderiv an estimate of σ. There are HighIndex - LowIndex -
            ' 2 terms.
            For JFI = LowIndex + 3 To HighIndex
                thirdDiff = Math.Abs(FRANF(JFI) - 3.0 * FRANF(JFI - 1) + 3.0 * FRANF(JFI - 2) - FRANF(JFI - 3))
                sumderiv += thirdDiff * thirdDiff
            Next JFI
            sumderiv = Math.Sqrt(sumderiv / (20 * (HighIndex - LowIndex - 2)))
            ' special stays true for every set except the last.
            special = isetno < nsets

            ' The user's fit flags are restored before each set, because a fit may leave a
            ' parameter held fixed. Coefficients of fitted parameters are zeroed for start(), and
            ' on the other path they are overwritten with tpar below.
            For JFI = 0 To npar
                ParListView.Items(JFI).Checked = nISUa(JFI) = 1
                IFCHK(JFI) = nISUa(JFI)
                If IFCHK(JFI) = 1 Then
                    Coefficients(JFI) = 0
                End If
                IFC(JFI) = IFCHK(JFI)
            Next JFI

            ' start() estimates the parameters from scratch. The other branch re-derives the
            ' window and third-difference scatter and then starts from the true parameters.
            If crestart Then
                start()
            Else
                xinyin(bintervallo, bintervalhi)
                thirddif()
                isbxlo = bintervallo
                isbxhi = bintervalhi
                started = True
                For JPAR = 0 To npar
                    Coefficients(JPAR) = tpar(JPAR)
                Next
                unstable = False
            End If
            ' Reloaded for each set, since the fitting code may change maxitr.
            maxitr = Val(MaxItrBx.Text)
            nitr = 0

            ' On an exception the failing set's points are written to LFW and the loop is left.
            ' setIndex then stays at most nsets, which the check after the loop relies on.
            Try
                IterFit(0)
            Catch ex As Exception
                ' logresults(0) and logresults(1) are called before LFW is written and closed.
                MsgBox("Encountered instability in fitting Data Set " + Str(setIndex) + vbCrLf + "Will attempt to open a Log file in " + outpath + vbCrLf + "to provide additional information.")
                logresults(0)
                logresults(1)
                For JFB = LowIndex To HighIndex
                    LFW.WriteLine(Str(XData(JFB)) + vbTab + Str(YData(JFB)))
                Next JFB
                LFW.Close()
                Exit For
            End Try
            ' iterend totals iitr over the first fit and any refits. While maxitr is below 1 after
            ' a fit, it is reloaded and IterFit runs again with arguments 1, 2, 3, for at most
            ' three extra fits.
            iterend = iitr
            nitrmax = 0
            Do While maxitr < 1 And nitrmax < 3
                maxitr = Val(MaxItrBx.Text)
                nitrmax += 1
                IterFit(nitrmax)
                iterend += iitr
            Loop

            ' The baseline set is never counted as incomplete, so noTOUT counts only perturbed
            ' sets.
            If (isetno = 0) Then incomplete = False
            If incomplete Then noTOUT += 1

            descript = Str(isetno)
            ' Sets whose fit did not diverge get a full row. Its columns come in header order:
            ' iterations, completeness at both ends, nin, outlier counts, then each parameter with
            ' its uncertainty.
            If dvrgtest = False Then
                descript += vbTab & Str(iterend)
                XVAL = XInput(0)
                ' XVAL is set to the first and then the last fitted X before each fraccom call.
                descript += vbTab & Str(fraccom())
                XVAL = XInput(nfit)
                descript += vbTab & Str(fraccom())
                descript += vbTab + Str(nin)
                ' Residual degrees of freedom. The t, F and chi-square critical values are
                ' recomputed only when this differs from the previous set's value held in n2.
                nits1 = nfit + 1 - nparfit
                If nits1 <> n2 Then
                    For JFB = 0 To 3
                        TCrit(JFB) = tvalcalc(nits1, Confidence(JFB))
                        AVOBS(JFB) = Fcalc(nits1, ndf3d, Confidence(JFB))
                        CHISQ(nits1, (1 + Confidence(JFB)) / 2, CHISQLO, CHISQHI)
                        CiYvalLo(JFB) = TEMPSTD * Math.Sqrt(CHISQLO / nits1)
                        CiYvalHi(JFB) = TEMPSTD * Math.Sqrt(CHISQHI / nits1)
                    Next JFB
                End If
                n2 = nits1
                ' TFCS counts flagged residuals for the current set only, so it is cleared every
                ' set.
                For JFI = 0 To 3
                    TFCS(JFI) = 0
                Next JFI

                ' Residual checks apply only to perturbed sets. Set 0 instead resets the
                ' coefficients and uncertainties to the truth.
                If isetno > 0 Then
                    For JFI = LowIndex To HighIndex
                        ' infitSign is +1 when infit is 0 and -1 when it is 1. The uncertainty of
                        ' the calculated Y is then added to, or removed from, s²/w, the variance
                        ' of the point, to give the residual variance.
                        infitSign = 1 - 2 * infit(JFI)
                        XVAL = XData(JFI)
                        DERIV(1)
                        ' Standardized residual. With s 0.1, w 1, uyc 0.05 and infit 1, the
                        ' variance is 0.01 - 0.0025 = 0.0075, so YERR 0.1 gives TEMP ≈ 1.155.
                        ' Ttemp2 = YERR²·s²/variance ≈ 0.0133, the "adjusted" squared residual.
                        YERR = YData(JFI) - YCalculated
                        Ttemp2 = StandardDeviation * StandardDeviation / Weights(JFI) + infitSign * uyc * uyc
                        If Ttemp2 > 0 Then
                            TEMP = YERR / Math.Sqrt(Ttemp2)
                            Ttemp2 = YERR * YERR * StandardDeviation * StandardDeviation / Ttemp2
                        Else
                            TEMP = 1000 * YERR / StandardDeviation
                            Ttemp2 = StandardDeviation * StandardDeviation
                        End If
                        ' Per level, counts the points whose standardized residual exceeds the
                        ' two-sided normal critical value.
                        For JFB = 0 To 3
                            If Math.Abs(TEMP) > ZCrit(JFB) Then
                                TFCS(JFB) += 1
                            End If
                        Next JFB
                        ' These three per-point sums of squares are divided by nsets and
                        ' square-rooted at the end to give the rms, adjusted and true columns of
                        ' the per-datum table.
                        YERR = YERR * YERR
                        YBAR(JFI) += YERR
                        dbstat(JFI) += Ttemp2
                        FRANFSQ(JFI) += FRANF(JFI) * FRANF(JFI)
                        ' True outliers are judged on the added deviate alone, against the same
                        ' normal critical values that ZCrit uses for the fitted residuals.
                        TEMP = FRANF(JFI) / TEMPSTD
                        For JFB = 0 To 3
                            If Math.Abs(TEMP) > ZCrit(JFB) Then
                                FAILSTD(JFB) += 1
                            End If
                        Next JFB
                    Next JFI
                    ' Adds this set's flagged residual counts to the running totals.
                    For JFB = 0 To 3
                        FAILSD(JFB) += TFCS(JFB)
                    Next JFB

                Else
                    ' For the baseline, parameters 0 to 6 are set back to tpar with zero
                    ' uncertainty, and width and eta go back to their references. The set 0 row
                    ' therefore records the true values.
                    For JFI = 0 To 6
                        Coefficients(JFI) = tpar(JFI)
                        U(JFI) = 0
                    Next JFI
                    DXTRI = DTRIIFQ
                    ETA = ETAIFQ
                    UDXTRI = 0
                    UETA = 0

                End If
                ' Four columns of flagged-residual counts, which are all zero for set 0.
                For JFB = 0 To 3
                    descript += vbTab + Str(TFCS(JFB))
                Next JFB
                ' Each of parameters 0 to 6 gets two columns. A zero coefficient leaves both
                ' blank, and a fixed one leaves its uncertainty blank.
                For JPAR = 0 To 6
                    If Math.Abs(Coefficients(JPAR)) > 0 Then
                        descript += vbTab + Str(Coefficients(JPAR))
                        If IFC(JPAR) = 1 Then
                            descript += vbTab + Str(U(JPAR))
                        Else
                            descript += vbTab
                        End If
                    Else
                        descript += vbTab + vbTab
                    End If
                Next JPAR
                ' Counts sets, set 0 included, in which both IFC(2) and IFC(3) ended unfitted.
                If IFC(2) = 0 And IFC(3) = 0 Then noTDIF += 1

                ' Variance ratio of the fitted standard deviation to the third-difference scatter.
                ' It is compared with the F critical value for each level.
                YBAR1 = StandardDeviation * StandardDeviation / (s3diff * s3diff)

                For JFI = 0 To 3
                    If YBAR1 > AVOBS(JFI) Then
                        TFails(JFI) += 1
                    End If
                Next JFI
                ' UDXTRI/tval and UETA/tval are written as the standard deviations of width and
                ' eta. The last two columns divide D0est and D0max by Coefficients(3).
                descript += vbTab + Str(StandardDeviation) + vbTab + Str(corrcoef) + vbTab + Str(RmsAdded) + vbTab + Str(AutoCorr) + vbTab + Str(XAVE) + vbTab + Str(s3diff) + vbTab + Str(sumderiv) + vbTab + Str(DXTRI) + vbTab + Str(UDXTRI / tval) + vbTab + Str(ETA) + vbTab + Str(UETA / tval) + vbTab + Str(HighIndex - LowIndex + 1) + vbTab + Str(D0est) + vbTab + Str(sD0est) + vbTab + Str(D0max) + vbTab + Format(D0est / Coefficients(3), "0.000") + vbTab + Format(D0max / Coefficients(3), "0.000")
                If saveresults Then DR.WriteLine(descript)

                ' Tracks the range of completeness at the lowest and highest fitted X over every
                ' non-diverged set, the baseline included.
                XVAL = XInput(0)
                fracTest = fraccom()
                AVEND = Math.Min(AVEND, fracTest)
                ATMAX = Math.Max(ATMAX, fracTest)
                XVAL = XInput(nfit)
                fracTest = fraccom()
                AVENDM = Math.Min(AVENDM, fracTest)
                ATMAXM = Math.Max(ATMAXM, fracTest)
                ' After set 0, AVEND and ATMAXM still hold the baseline's own values when those
                ' lie within 0 to 100. They become the "True" completeness shown in the summary.
                If isetno = 0 Then
                    SumCIval = AVEND
                    SumCIvalM = ATMAXM
                Else
                    ' From here on only perturbed, non-diverged sets count. nisuse is the divisor
                    ' for most averages and rates.
                    XOCINT(indestype) += 1
                    nisuse += 1
                    NITRT += iterend
                    ' The first perturbed set that did not diverge seeds every min and max so the
                    ' baseline set 0 is excluded from the ranges. This also replaces the seeds
                    ' taken from Coefficients before the loop.
                    If nisuse = 1 Then
                        For JPAR = 0 To npar
                            ParMin(JPAR) = Coefficients(JPAR)
                            ParMax(JPAR) = Coefficients(JPAR)
                        Next JPAR
                        SII = StandardDeviation
                        SAS = StandardDeviation
                        DFIST = RmsAdded
                        DFAST = RmsAdded
                        sd3d = s3diff
                        sads3 = s3diff
                        WidthMin = DXTRI
                        WidthMax = DXTRI
                        EtaMin = ETA
                        EtaMax = ETA
                    End If
                    ' noKsets equals nputs only when the fit kept every requested parameter free.
                    ' Only then is the correlation matrix added in.
                    noKsets = 0
                    For JPAR = 0 To npar
                        noKsets += IFC(JPAR)
                    Next JPAR
                    If noKsets = nputs Then
                        zwrite += 1
                        JFI = 0
                        ' VCV and StandardErrors are packed over fitted parameters only, so JFI
                        ' and JFB count fitted parameters while JPAR and JPAR2 walk all of them.
                        ' Each term is cov/(se·se).
                        For JPAR = 0 To npar
                            If IFC(JPAR) = 1 Then
                                JFB = 0
                                For JPAR2 = 0 To npar
                                    If IFC(JPAR2) = 1 Then
                                        CorrSum(JPAR, JPAR2) += VCV(JFI, JFB) / (StandardErrors(JFI) * StandardErrors(JFB))
                                        JFB += 1
                                    End If
                                Next JPAR2
                                JFI += 1
                            End If
                        Next JPAR
                    End If
                    ' Parameters with a zero coefficient are skipped. Fitted ones update min, max,
                    ' mean, mean uncertainty and the t-test counts, while held-fixed nonzero ones
                    ' add only to ParSum.
                    For JPAR = 0 To npar
                        If Math.Abs(Coefficients(JPAR)) > 0 Then
                            If IFC(JPAR) = 1 Then
                                ParMin(JPAR) = Math.Min(Coefficients(JPAR), ParMin(JPAR))
                                ParMax(JPAR) = Math.Max(Coefficients(JPAR), ParMax(JPAR))
                                ParSum(JPAR) += Coefficients(JPAR)
                                NTOT(JPAR) += 1
                                ParSdevSum(JPAR) += U(JPAR)

                                ' t statistic against the true value. Fitted 2.3, true 2.0 and U
                                ' 0.1 give 3, which exceeds TCrit at every level shown.
                                TEMP = (Coefficients(JPAR) - tpar(JPAR)) / U(JPAR)
                                For JFB = 0 To 3
                                    If Math.Abs(TEMP) > TCrit(JFB) Then
                                        XTri(JPAR, JFB) += 1
                                    End If
                                Next JFB
                            Else
                                ParSum(JPAR) += Coefficients(JPAR)
                            End If
                        End If
                    Next JPAR

                    ' Width statistics are gathered only when parameter 3 was fitted, and eta only
                    ' when parameter 4 was fitted.
                    If IFC(3) = 1 Then
                        WidthMin = Math.Min(DXTRI, WidthMin)
                        WidthMax = Math.Max(DXTRI, WidthMax)

                        ' UDXTRI/tval acts as the standard deviation here, the same value written
                        ' to descript and summed into WidthSdevSum. This gives a t statistic against the reference
                        ' width DTRIIFQ.
                        TEMP = tval * (DXTRI - DTRIIFQ) / UDXTRI
                        For JFB = 0 To 3
                            If Math.Abs(TEMP) > TCrit(JFB) Then
                                WidthFails(JFB) += 1
                            End If
                        Next JFB
                        WidthSum += DXTRI
                        WidthSdevSum += UDXTRI / tval
                    End If
                    If IFC(4) = 1 Then
                        EtaMin = Math.Min(ETA, EtaMin)
                        EtaMax = Math.Max(ETA, EtaMax)
                        ' Same t test as for width, against the reference eta ETAIFQ.
                        TEMP = tval * (ETA - ETAIFQ) / UETA
                        For JFB = 0 To 3
                            If Math.Abs(TEMP) > TCrit(JFB) Then
                                EtaFails(JFB) += 1
                            End If
                        Next JFB
                        EtaSum += ETA
                        EtaSdevSum += UETA / tval
                    End If

                    ' Running sums for the summary means. SII/SAS, DFIST/DFAST and sd3d/sads3 are
                    ' the min/max of the fitted sd, the added rms and the third-difference
                    ' scatter.
                    sumDo2 += D0max
                    sumdo2Sq += D0max * D0max
                    numin2 += nin
                    SUMSTD += StandardDeviation
                    sumerror4 += StandardDeviation * StandardDeviation
                    SUMCASQ += RmsAdded
                    suminterfsdev += s3diff
                    SII = Math.Min(StandardDeviation, SII)
                    SAS = Math.Max(StandardDeviation, SAS)
                    DFIST = Math.Min(RmsAdded, DFIST)
                    DFAST = Math.Max(RmsAdded, DFAST)
                    sd3d = Math.Min(sd3d, s3diff)
                    sads3 = Math.Max(sads3, s3diff)
                    MINPT = Math.Min(MINPT, nin)
                    ' Fails counts a fitted sd outside its chi-square interval on the residual
                    ' degrees of freedom. OUTL counts an added rms outside the interval on the
                    ' point count.
                    For JFB = 0 To 3
                        If StandardDeviation > CiYvalHi(JFB) Or StandardDeviation < CiYvalLo(JFB) Then
                            Fails(JFB) += 1
                        End If
                        If RmsAdded > FTHI(JFB) Or RmsAdded < FTLO(JFB) Then
                            OUTL(JFB) += 1
                        End If
                    Next JFB
                    ' Sets with fewer than four points in the interface are tallied by that count,
                    ' and the rest go to NFIT4.
                    If nin < 4 Then
                        Tsetfailpar(nin) += 1
                    Else
                        NFIT4 += 1
                    End If
                    ' Sets failing both F tests go to index 2 only, not to 0 or 1 as well.
                    If FtestX(0) > FtestF(0) And FtestX(1) > FtestF(1) Then
                        Fderivsfail(2) += 1
                    ElseIf FtestX(0) > FtestF(0) Then
                        Fderivsfail(0) += 1
                    ElseIf FtestX(1) > FtestF(1) Then
                        Fderivsfail(1) += 1
                    End If
                End If
            Else
                ' A diverged set writes its index followed by DVRG and adds to no statistics. Sets
                ' where the program also flagged unstable are listed by number in iunst.
                nDvrg += 1
                descript += "DVRG"
                If saveresults Then DR.WriteLine(descript)
                If unstable Then
                    nStabError += 1
                    iunst = iunst + ", " + Trim(Str(isetno))
                End If
            End If
        Next setIndex

        ' A normal finish leaves setIndex at nsets + 1. A smaller value means the loop was left by
        ' the exception path, with YData still holding the failing set.
        If (setIndex <= nsets) Then
            ' The results file is closed before the failure message is shown.
            If saveresults Then DR.Close()
            MsgBox("Analysis failed with data set" + Str(isetno) + vbCrLf + "Replacing data with failed data" + vbCrLf + "Failed data also stored in " + LogPath + "\LFPFlog.txt" + vbCrLf + "Progam very likely will now abort.")
            Exit Sub
        End If

        ' Footer of results.txt: source file, sizes, target sd, the number of sets used, then the
        ' critical values for each level.
        If saveresults = True Then
            DR.WriteLine("Data File used was " + dfname)
            DR.WriteLine("No. of Data values" & vbTab + Str(nfit + 1) + vbTab + "Target NPar" + vbTab + Str(nparfit) + vbTab + "Target STD" + vbTab + Str(TEMPSTD))
            DR.WriteLine("noksets" & vbTab & Str(nisuse))
            descript = "Confidence level"
            For JFB = 0 To 3
                descript += vbTab & Trim(Str(Confidence(JFB)))
            Next JFB
            DR.WriteLine(descript)
            descript = "T test"
            For JFB = 0 To 3
                descript += vbTab & Str(TCrit(JFB))
            Next JFB
            DR.WriteLine(descript)
            descript = "Sqrt(ChiSqLo/ndf)"
            descript2 = "Sqrt(ChiSqHi/ndf)"
            For JFB = 0 To 3
                ' The chi-square bounds are recomputed with the degrees of freedom of the last
                ' fitted set. The "True" rows use all nfit + 1 points.
                CHISQ(nits1, (1 + Confidence(JFB)) / 2, CHISQLO, CHISQHI)
                descript = descript + vbTab + FormatParameter(Math.Sqrt(CHISQLO / nits1), 0, 6, 0)
                descript2 = descript2 + vbTab + FormatParameter(Math.Sqrt(CHISQHI / nits1), 0, 6, 0)
            Next JFB
            DR.WriteLine(descript)
            DR.WriteLine(descript2)
            descript = "True Sqrt(ChiSqLo/ndf)"
            descript2 = "True Sqrt(ChiSqHi/ndf)"
            For JFB = 0 To 3
                CHISQ(nfit + 1, (1 + Confidence(JFB)) / 2, CHISQLO, CHISQHI)
                descript = descript + vbTab + FormatParameter(Math.Sqrt(CHISQLO / (nfit + 1)), 0, 6, 0)
                descript2 = descript2 + vbTab + FormatParameter(Math.Sqrt(CHISQHI / (nfit + 1)), 0, 6, 0)
            Next JFB
            DR.WriteLine(descript)
            DR.WriteLine(descript2)

            descript = "%age F test failures"
            For JFB = 0 To 3
                ' Fraction of used sets that failed the variance-ratio F test at each level.
                descript += vbTab + Format(TFails(JFB) / nisuse, "0.000%")
            Next JFB
            DR.WriteLine(descript)
            DR.Close()
        End If
        '
        ' Completed analysis
        '
        dblaps = Now.Subtract(starttime)
        ' Elapsed time in seconds for the whole run, which is also quoted at the end of the
        ' summary.
        dbltime = dblaps.TotalMilliseconds / 1000
        Dim buffer As String
        buffer = Str(nsets) + " sets of data have been analyzed in " + Str(Int(dbltime)) + " seconds based on "

        If tdlg1.RadioButton1.Checked Then
            buffer = buffer + "the data from "
        Else
            buffer = buffer + "parameters derived from "
        End If
        ' The name assigned when synthetic data replaced the original is reported as an unknown
        ' source.
        If curdf = "TALDEMEX Data." Then
            buffer = buffer + "an unknown source "
        Else
            buffer = buffer + vbCrLf & vbCrLf & "  " + dfname + vbCrLf & vbCrLf
        End If
        buffer = buffer + "with different random normal deviates added to the Y values" + vbCrLf
        If tdlg1.RadioButton3.Checked Then
            buffer = buffer + " and different random normal errors added to the X values" + vbCrLf
        End If
        buffer = buffer + vbCrLf
        If saveresults Then
            buffer = buffer + "The results of each of these analyses have been stored in the file named results.txt located in "
            buffer = buffer & vbCrLf & vbCrLf & "     " + tempdir + vbCrLf & vbCrLf
        End If
        buffer = buffer + "A summary of these analyses will appear in the Analysis Notes and will be copied "
        buffer = buffer + "to the clipboard to paste, if desired, in another application." + vbCrLf
        buffer = buffer + vbCrLf & "You can now restore the original data to keep working with it" & vbCrLf & "or you can replace the original data with the last synthetic data set analyzed." & vbCrLf & vbCrLf & "Do you wish to restore the original data?"

        answer = MsgBox(buffer, MsgBoxStyle.YesNo, "TALDEMEX Analysis of Statistics")

        ' Yes puts back the saved X and Y and the true parameters. The flags are cleared around
        ' parreport(2) and then restored from nISUa, and with RadioButton1 the original data are
        ' refitted.
        If answer = MsgBoxResult.Yes Then
            For JFI = 0 To nval
                XData(JFI) = dataX(JFI)
                YData(JFI) = dataY(JFI)
            Next JFI
            For JPAR = 0 To npar
                Coefficients(JPAR) = tpar(JPAR)
                IFC(JPAR) = 0
                IFCHK(JPAR) = 0
            Next JPAR

            parreport(2)
            For JPAR = 0 To npar
                IFCHK(JPAR) = nISUa(JPAR)
                IFC(JPAR) = IFCHK(JPAR)
                ParListView.Items(JPAR).Checked = nISUa(JPAR) = 1
            Next JPAR
            If tdlg1.RadioButton1.Checked Then
                IterFit(0)
            End If
        Else
            ' No makes the last synthetic set the working data. Its window is copied into datacol
            ' from row 0, so LowIndex 5 and HighIndex 54 become 0 and 49 with nval 49.
            dftype = 18
            Me.Text = "DATA GENERATED BY TALDEMEX"
            outpath = FBpath
            curdf = "TALDEMEX Data."
            dfname = FBpath + curdf + "txt"
            dfcore = "TALDEMEX Data"
            dfext = "txt"
            JFB = 0
            For JFI = LowIndex To HighIndex
                datacol(idcolX - 1, JFB) = XData(JFI)
                datacol(idcolY - 1, JFB) = YData(JFI)
                JFB += 1
            Next JFI
            HighIndex = HighIndex - LowIndex
            LowIndex = 0 : nval = HighIndex
            bintervallo = 0 : bintervalhi = HighIndex
            ' More significant figures are set for X only when X was shifted; Y always gets 8.
            If ienter Then nsfX = 8
            nsfY = 8
            RebuildDataColumns(1)
        End If
        ' Writes back the window, which is the rebased 0..HighIndex if the synthetic data were
        ' kept.
        isbxlo = bintervallo
        isbxhi = bintervalhi
        TrendTextBox.Text = "Summary of the analysis of" + Str(nsets) + " sets of data based on data in " + dfname + vbCrLf + CStr(Now) + "  TALDEMEX Version 1.21" + vbCrLf
        If saveresults Then
            TrendTextBox.Text += "Detailed results from each set are stored in " + Fname + vbCrLf
        End If
        TrendTextBox.Text += "Number of values" & vbTab + "Parameter" + vbTab + "True Value" + vbTab + "Average Value" + vbTab + "Average sdev" & vbTab & "Min Value" & vbTab & "Max Value" & vbTab & "80%" & vbTab & "90%" & vbTab & "95%" & vbTab & "99%" + vbCrLf
        JTST = -1
        ' One row per parameter. Fitted parameters are averaged over NTOT and show XTri as a
        ' fraction of NTOT, with width and eta rows after parameters 3 and 4.
        For JPAR = 0 To npar
            If NTOT(JPAR) > 0 Then
                JTST += 1
                ParSum(JPAR) = ParSum(JPAR) / NTOT(JPAR)
                ParSdevSum(JPAR) = ParSdevSum(JPAR) / NTOT(JPAR)
                TrendTextBox.Text = TrendTextBox.Text + Str(NTOT(JPAR)) + vbTab + parname(JPAR) + vbTab + FormatParameter(tpar(JPAR), 0, 7, npexp(JPAR)) + vbTab + FormatParameter(ParSum(JPAR), 0, 7, npexp(JPAR)) + vbTab + FormatParameter(ParSdevSum(JPAR), 0, 7, npexp(JPAR)) + vbTab + FormatParameter(ParMin(JPAR), 0, 7, npexp(JPAR)) + vbTab + FormatParameter(ParMax(JPAR), 0, 7, npexp(JPAR))
                For JFB = 0 To 3
                    TrendTextBox.Text += vbTab + Trim(Format(XTri(JPAR, JFB) / NTOT(JPAR), "##.00%"))
                Next JFB
                TrendTextBox.Text += vbCrLf
                If JPAR = 3 Then
                    WidthSum /= NTOT(JPAR)
                    WidthSdevSum /= NTOT(JPAR)
                    TrendTextBox.Text += Str(NTOT(JPAR)) + vbTab & "Width" & vbTab + FormatParameter(DTRIIFQ, 0, 7, npexp(JPAR)) + vbTab + FormatParameter(WidthSum, 0, 7, npexp(JPAR)) + vbTab + FormatParameter(WidthSdevSum, 0, 7, npexp(JPAR)) + vbTab + FormatParameter(WidthMin, 0, 7, npexp(JPAR)) + vbTab + Str(WidthMax)
                    For JFB = 0 To 3
                        TrendTextBox.Text = TrendTextBox.Text + vbTab + Trim(Format(WidthFails(JFB) / NTOT(JPAR), "##.00%"))
                    Next JFB
                    TrendTextBox.Text += vbCrLf
                End If
                If JPAR = 4 Then
                    EtaSum /= NTOT(JPAR)
                    EtaSdevSum /= NTOT(JPAR)
                    TrendTextBox.Text += Str(NTOT(JPAR)) + vbTab & "ETA" & vbTab + Str(ETAIFQ) + vbTab + Str(EtaSum) + vbTab + Str(EtaSdevSum) + vbTab + Str(EtaMin) + vbTab + Str(EtaMax)
                    For JFB = 0 To 3
                        TrendTextBox.Text = TrendTextBox.Text + vbTab + Trim(Format(EtaFails(JFB) / NTOT(JPAR), "##.00%"))
                    Next JFB
                    TrendTextBox.Text += vbCrLf
                End If
            ElseIf Math.Abs(Coefficients(JPAR)) > 0 Or JPAR < 4 Then
                ParSum(JPAR) = ParSum(JPAR) / nsets
                TrendTextBox.Text += Str(NTOT(JPAR)) + vbTab + parname(JPAR) + vbTab + FormatParameter(tpar(JPAR), 0, 7, npexp(JPAR)) + vbTab + FormatParameter(ParSum(JPAR), 0, 7, npexp(JPAR)) + vbCrLf
            End If

        Next JPAR
        ' Overall rms of every deviate added. For example, a sum of 5.0 over 100 sets of 50 points
        ' gives sqrt(0.001) ≈ 0.0316.
        ' sumdifsq holds the deviates of every perturbed set, diverged or not.
        sumdifsq = Math.Sqrt(sumdifsq / (nsets * (HighIndex - LowIndex + 1)))
        ' "True" is the overall rms of the deviates added. The other columns give the mean, min
        ' and max fitted sd, and per level the fraction of used sets whose sd fell outside its
        ' interval.
        TrendTextBox.Text = TrendTextBox.Text & vbTab & "Std. Dev." & vbTab + FormatParameter(sumdifsq, 0, 7, ney) + vbTab + FormatParameter(SUMSTD / nisuse, 0, 7, ney) + vbTab & vbTab + FormatParameter(SII, 0, 7, ney) + vbTab + FormatParameter(SAS, 0, 7, ney)
        For JFB = 0 To 3
            TrendTextBox.Text += vbTab + Trim(Format(Fails(JFB) / nisuse, "##.00%"))
        Next JFB
        TrendTextBox.Text += vbCrLf
        ' Same layout for the rms actually added per set, against the point-count chi-square
        ' interval.
        TrendTextBox.Text = TrendTextBox.Text & vbTab & "True SDev." & vbTab + FormatParameter(sumdifsq, 0, 7, ney) + vbTab + FormatParameter(SUMCASQ / nisuse, 0, 7, ney) + vbTab & vbTab + FormatParameter(DFIST, 0, 7, ney) + vbTab + FormatParameter(DFAST, 0, 7, ney)
        For JFB = 0 To 3
            TrendTextBox.Text += vbTab + Trim(Format(OUTL(JFB) / nisuse, "##.00%"))
        Next JFB
        ' Warns when, with over 100 sets, fewer than a tenth of them had an added rms outside the
        ' 80% interval.
        If nsets > 100 And OUTL(0) < nsets / 10 And TEMPSTD > 0 Then MsgBox("Something may be wrong with true standard deviation distribution.")
        TrendTextBox.Text += vbCrLf
        TrendTextBox.Text = TrendTextBox.Text & vbTab & "Scatter" & vbTab + Str(TEMPSTD) + vbTab + Str(suminterfsdev / nisuse) + vbTab & vbTab + Str(sd3d) + vbTab + Str(sads3) + vbCrLf
        TrendTextBox.Text += vbTab + "Ftest" & vbTab & vbTab & vbTab & vbTab & vbTab
        For JFB = 0 To 3
            TrendTextBox.Text = TrendTextBox.Text + vbTab & Format(TFails(JFB) / nisuse, "0.000%")
        Next JFB
        TrendTextBox.Text += vbCrLf
        TrendTextBox.Text += vbTab + "Outliers" & vbTab & vbTab & vbTab & vbTab & vbTab
        For JFB = 0 To 3
            ' Flagged residuals as a fraction of all points in all used sets. With 100 sets of 50
            ' points and 250 flags that is 5.000%.
            TrendTextBox.Text = TrendTextBox.Text + vbTab + Format(FAILSD(JFB) / (nisuse * (HighIndex - LowIndex + 1)), "0.000%")
        Next JFB
        TrendTextBox.Text += vbCrLf
        TrendTextBox.Text += vbTab + "True Outliers" & vbTab & vbTab & vbTab & vbTab & vbTab
        For JFB = 0 To 3
            ' Same fraction for deviates that were themselves beyond the normal critical values.
            TrendTextBox.Text = TrendTextBox.Text + vbTab + Format(FAILSTD(JFB) / (nisuse * (HighIndex - LowIndex + 1)), "0.000%")
        Next JFB
        TrendTextBox.Text += vbCrLf
        SUMSTD = SUMSTD / nisuse
        SUMCASQ = SUMCASQ / nisuse
        ' Averages the correlation matrix over the zwrite sets that fitted every requested
        ' parameter. IFC is restored from nISUa first so the labels match those parameters.
        If zwrite > 0 Then
            TrendTextBox.Text += "Corr Coef"
            For JPAR = 0 To npar
                IFC(JPAR) = nISUa(JPAR)
                If IFC(JPAR) = 1 Then TrendTextBox.Text = TrendTextBox.Text + vbTab + parname(JPAR)
            Next
            TrendTextBox.Text = TrendTextBox.Text + vbCrLf
            For JPAR = 0 To npar
                If IFC(JPAR) = 1 Then
                    TrendTextBox.Text = TrendTextBox.Text + parname(JPAR)
                    For JPAR2 = 0 To npar
                        If IFC(JPAR2) = 1 Then
                            CorrSum(JPAR, JPAR2) = CorrSum(JPAR, JPAR2) / zwrite
                            TrendTextBox.Text += vbTab & Format(CorrSum(JPAR, JPAR2), "#.0000")
                        End If
                    Next
                    TrendTextBox.Text = TrendTextBox.Text + vbCrLf
                End If
            Next
        Else
            ' Names only the first parameter that was never fitted in any set.
            TrendTextBox.Text = TrendTextBox.Text & "Covariance Matrix could not be evaluated because "
            For JPAR = 0 To npar
                If NTOT(JPAR) = 0 Then
                    TrendTextBox.Text = TrendTextBox.Text & parname(JPAR)
                    TrendTextBox.Text = TrendTextBox.Text & " was not evaluated for any of the datasets."
                    Exit For
                End If
            Next
        End If
        TrendTextBox.Text = TrendTextBox.Text + vbCrLf
        TrendTextBox.Text = TrendTextBox.Text + "Each data set contained" + Str(nfit + 1) + " data" + vbCrLf
        ' Mean iterations per used set.
        TrendTextBox.Text = TrendTextBox.Text + "The analyses required, on average, " + Format(NITRT / nisuse, "0.#") + " iterations to reach convergence." + vbCrLf
        TrendTextBox.Text = TrendTextBox.Text + "Tests for divergence were based on the " + Format(Val(CIVal.Text), "0.##%") + " confidence level" + vbCrLf
        If crestart Then
            TrendTextBox.Text = TrendTextBox.Text + "For each data set, the initial values of the parameters were estimated from scratch" + vbCrLf
            For JFI = 0 To 3
                If XOCINT(JFI) > 0 Then
                    TrendTextBox.Text += "   " + Str(XOCINT(JFI)) + " data sets used the " + estype(JFI) + " for initial estimates." & vbCrLf
                End If
            Next JFI
        Else
            TrendTextBox.Text = TrendTextBox.Text & "For each data set, the initial values of the parameters were the ""true"" parameters" + vbCrLf
        End If

        TrendTextBox.Text = TrendTextBox.Text + "In the parameter value statistics above:" & vbCrLf
        TrendTextBox.Text = TrendTextBox.Text + "   Only those parameters whose values could be evaluated in the least squares fit were included" + vbCrLf
        ' zwrite counts only the used sets with all requested parameters free. The remainder of
        ' nsets, including diverged sets, is reported as having a parameter held fixed.
        If zwrite < nsets Then
            TrendTextBox.Text = TrendTextBox.Text + "   If a parameter is held fixed, the confidence limits for correlated parameters are unreliable" + vbCrLf
            TrendTextBox.Text = TrendTextBox.Text + "   In the above table, this statement applies to" + Str(nsets - zwrite) + " data sets for which at least one parameter was held fixed by the program." + vbCrLf
        End If
        TrendTextBox.Text = TrendTextBox.Text + "   The confidence limits are based on the ""True"" values of the parameters" + vbCrLf

        If iseediter Then
            TrendTextBox.Text = TrendTextBox.Text + "Outliers were identified during approach to convergence"
        Else
            TrendTextBox.Text = TrendTextBox.Text + "Outliers were identified only after convergence was reached"
        End If
        TrendTextBox.Text = TrendTextBox.Text + " which can affect the count of data in the interface" + vbCrLf
        If noTDIF > 0 Then
            TrendTextBox.Text = TrendTextBox.Text + "For" + Str(noTDIF) + " data sets, neither Xo nor Do could not be determined by the least squares fit." + vbCrLf
        End If
        If nDvrg > 0 Then
            TrendTextBox.Text = TrendTextBox.Text + Trim(Str(nDvrg)) + " data sets resulted in a diverging iterative procedure"
            If nStabError > 0 Then
                TrendTextBox.Text = TrendTextBox.Text + " of which " + Trim(Str(nStabError)) + iunst + ", resulted from irrational initial estimates"
            End If
            TrendTextBox.Text = TrendTextBox.Text + "." + vbCrLf
        End If
        If noTOUT > 0 Then
            TrendTextBox.Text = TrendTextBox.Text + Trim(Str(noTOUT)) + " data sets failed to reach convergence (" + Trim(MaxItrBx.Text) + " iterations maximum) but were included in the ensemble statistics." + vbCrLf
        End If
        If tdlg1.RadioButton2.Checked And Val(tdlg1.TextBox3.Text) > 0 Then
            TrendTextBox.Text = TrendTextBox.Text + "For each data set, the values of X were randomly spaced with a standard deviation of " & Str(ds) & vbCrLf
            TrendTextBox.Text = TrendTextBox.Text + "    and an average spacing of " + Str(xspacing) + vbCrLf
        End If
        If tdlg1.RadioButton3.Checked And Val(tdlg1.TextBox3.Text) > 0 Then
            TrendTextBox.Text = TrendTextBox.Text + "For each data set, the values of X had random errors with a standard deviation of " & Str(ds) & vbCrLf
            TrendTextBox.Text = TrendTextBox.Text + "    in addition to the errors in Y" + vbCrLf
        End If
        TrendTextBox.Text = TrendTextBox.Text + "The minimum number of data in the statistically significant interface region was" + Str(MINPT) + vbCrLf
        ' Divided by nsets, although nin is summed only over used sets.
        TrendTextBox.Text = TrendTextBox.Text + "The average number of data in the statistically significant interface region was " + Format(numin2 / nsets, "0.##") + vbCrLf
        ' Finds the interface from the true curve. A point counts when the model lies between the
        ' quadratic pre- and post-baselines about Xo = tpar(2) by more than the noise margin, in
        ' whichever direction the step goes, since And binds tighter than Or here.
        nlo1 = LowIndex - 1
        nhi1 = LowIndex
        kj = 0

        ' Margin is TEMPSTD times the confidence factor, scaled per point by 1/sqrt(weight).
        pnom = TEMPSTD * ConfidenceLimitFactor
        For JFI = LowIndex To HighIndex
            XVAL = XData(JFI)
            DERIV(0)

            pnomW = pnom / Math.Sqrt(Weights(JFI))

            xrel = XData(JFI) - tpar(2)
            ypre = tpar(0) + tpar(5) * xrel + tpar(7) * xrel * xrel
            ypost = tpar(1) + tpar(6) * xrel + tpar(8) * xrel * xrel
            If ypre > ypost And YCalculated < ypre - pnomW And YCalculated > ypost + pnomW Or ypost > ypre And YCalculated > ypre + pnomW And YCalculated < ypost - pnomW Then
                If nlo1 < LowIndex Then
                    nlo1 = JFI
                End If
                nhi1 = JFI
            End If
            ' kj is the first point beyond Xo and serves as the fallback bracket when no point
            ' passes the test.
            If kj = 0 And XData(JFI) > tpar(2) Then
                kj = JFI
            End If
        Next JFI
        ' The first and last passing points are widened by one each way. With none found, the
        ' bracket is kj - 1 and kj, and both ends are then clamped to the window.
        If nlo1 < LowIndex Then
            nlo1 = kj - 1
            nhi1 = kj
        Else
            nlo1 -= 1
            nhi1 += 1
        End If
        If nlo1 < LowIndex Then nlo1 = LowIndex
        If nhi1 > HighIndex Then nhi1 = HighIndex
        TrendTextBox.Text = TrendTextBox.Text + "The statistically significant interface region, based on the target standard deviation, was between X = " + Str(XData(nlo1)) + " and X = " + Str(XData(nhi1)) + vbCrLf
        ' Only when some set had fewer than four interface points are the counts and the
        ' one-tailed ∆Y threshold shown.
        If MINPT < 4 Then
            For JFI = 0 To 3
                TrendTextBox.Text = TrendTextBox.Text + Str(Tsetfailpar(JFI)) + ", "
            Next JFI
            TrendTextBox.Text = TrendTextBox.Text + "and" + Str(NFIT4)
            TrendTextBox.Text = TrendTextBox.Text + " data sets had 0,1,2,3, or >3 data in the statistically defined interface" + vbCrLf
            CHISQ(nits1, Val(CIVal.Text), CHISQLO, CHISQHI)
            ' One-tailed normal value at CIVal (CIVal 0.95 passes 0.9) times TEMPSTD, inflated by
            ' sqrt(n/χ²lo).
            pnom = CINORM(1 - 2 * (1 - Val(CIVal.Text))) * TEMPSTD * Math.Sqrt(nits1 / CHISQLO)
            TrendTextBox.Text = TrendTextBox.Text + " where at the one-tailed " + Format(Val(CIVal.Text), "0.0%") + " confidence level:  ∆Y > " + FormatParameter(pnom, 0, 4, ney) + vbCrLf
        End If
        TrendTextBox.Text = TrendTextBox.Text + "The maximum interface width is " + FormatParameter(statwdth, 0, 4, nex) + " and the average data spacing is " + FormatParameter(xspacing, 0, 4, nex) + vbCrLf
        TrendTextBox.Text = TrendTextBox.Text + "The ratio is " + Str(statwdth / (xspacing)) + vbCrLf

        ' Mean and sample sd of D0max over nsets. Sums of 10 and 21 over 5 sets give a mean of 2
        ' and (21 - 20)/4 = 0.25, so sd 0.5.
        sumDo2 = sumDo2 / nsets
        If nsets > 1 Then
            sumdo2Sq = (sumdo2Sq - nsets * sumDo2 * sumDo2) / (nsets - 1)
        End If
        sumdo2Sq = Math.Sqrt(sumdo2Sq)
        TrendTextBox.Text = TrendTextBox.Text + "The maximum limit for Do averaged " + FormatParameter(sumDo2, 0, 4, npexp(3)) + " ± " + FormatParameter(sumdo2Sq, 0, 4, npexp(3)) + vbCrLf

        ' Completeness ranges on the 0 to 100 scale shown as percentages, with the baseline set's
        ' value as True.
        TrendTextBox.Text = TrendTextBox.Text + "At the minimum value of X, " + FormatParameter(XData(LowIndex), 0, nsfX, nex) + ", the fractional completeness ranged from " + Format(AVEND / 100, "0.0%") + " to " + Format(ATMAX / 100, "0.0%") + " complete (True = " + Format(SumCIval / 100, "0.0%") + ")" + vbCrLf
        TrendTextBox.Text = TrendTextBox.Text + "At the maximum value of X, " + FormatParameter(XData(HighIndex), 0, nsfX, nex) + ", the fractional completeness ranged from " + Format(AVENDM / 100, "0.0%") + " to " + Format(ATMAXM / 100, "0.0%") + " complete (True = " + Format(SumCIvalM / 100, "0.0%") + ")" + vbCrLf

        ' FRANF(HighIndex) is the deviate added to the last point of the last set.
        TrendTextBox.Text = TrendTextBox.Text + "Initial error seed = " + Str(iseed0) + " and last error value added = " + FormatParameter(FRANF(HighIndex), 0, nsfY, ney)
        If ienter Then
            TrendTextBox.Text = TrendTextBox.Text + " (using two deviations per point, one for the shift in X)"
        End If
        TrendTextBox.Text = TrendTextBox.Text + "  and the calculation took " + Format(dbltime, "0.#") + "  seconds."
        TrendTextBox.Text = TrendTextBox.Text + vbCrLf

        TrendTextBox.Text = TrendTextBox.Text + Trim(Str(Fderivsfail(0))) + " sets failed the pre-interface/interface F test" + vbCrLf
        TrendTextBox.Text = TrendTextBox.Text + Trim(Str(Fderivsfail(1))) + " sets failed the post-interface/interface F test" + vbCrLf
        TrendTextBox.Text = TrendTextBox.Text + Trim(Str(Fderivsfail(2))) + " sets failed both." + vbCrLf
        TrendTextBox.Text = TrendTextBox.Text & vbCrLf & "The following are the root mean square values of Y(obs)-Y(calc) for each datum averaged" & vbCrLf & "over all data sets. Note that they are all less than the root mean square of the errors" & vbCrLf & "added in the column labeled 'True' because the values of Y(calc) also contain errors that" & vbCrLf & "are correlated with the errors in Y(obs).  The 'adjusted' values are scaled by the square" & vbCrLf & "root of s²/(s²-s²(Ycalc)) and these should agree with the 'True' values.  If not, the data should" & vbCrLf & "be considered ill structured and the confidence limits of the affected parameters cannot" & vbCrLf & "be trusted.  The sums of the squares of the rms values of Y(obs)-Y(calc) divided by the" & vbCrLf & "square of the rms value of the standard deviation is given for the pre-interface region, the" & vbCrLf & "interface region, and the post interface region.  These should reflect the number of degrees" & vbCrLf & "of freedom for each of these regions." & vbCrLf
        TrendTextBox.Text += vbCrLf & "X" & vbTab & "rms(Yo-Yc)" & vbTab & "adjusted" & vbTab & "True"
        ' Mean fitted variance over nsets, used to scale each region's sum of squared rms
        ' residuals.
        sumerror4 = sumerror4 / nsets
        ' The regions are LowIndex..nlo1, nlo1+1..nhi1-1 and nhi1..HighIndex, the last shown only
        ' when nhi1 < HighIndex. For example, 10 points of rms 0.09 with a mean s² of 0.01 give 10
        ' × 0.0081 / 0.01 = 8.1.
        For JFI = LowIndex To HighIndex
            YBAR(JFI) = Math.Sqrt(YBAR(JFI) / nsets)
            FRANFSQ(JFI) = Math.Sqrt(FRANFSQ(JFI) / nsets)
            dbstat(JFI) = Math.Sqrt(dbstat(JFI) / nsets)
            TrendTextBox.Text = TrendTextBox.Text + vbCrLf + Str(XData(JFI)) + vbTab + FormatParameter(YBAR(JFI), 0, 6, ney) + vbTab + FormatParameter(dbstat(JFI), 0, 6, ney) + vbTab + FormatParameter(FRANFSQ(JFI), 0, 6, ney)
            If JFI = nlo1 Then
                Ychiaverr2 = 0
                For JFB = LowIndex To nlo1
                    Ychiaverr2 += YBAR(JFB) * YBAR(JFB)
                Next JFB
                TrendTextBox.Text = TrendTextBox.Text + vbTab + "Σ(Yo-Yc)²/s² = " + FormatParameter(Ychiaverr2 / sumerror4, 0, 3, 0) + ", n = " + Str(nlo1 - LowIndex + 1)
            End If
            If JFI = nhi1 - 1 Then
                Ychiaverr2 = 0
                For JFB = nlo1 + 1 To nhi1 - 1
                    Ychiaverr2 += YBAR(JFB) * YBAR(JFB)
                Next JFB
                TrendTextBox.Text = TrendTextBox.Text + vbTab + "Σ(Yo-Yc)²/s² = " + FormatParameter(Ychiaverr2 / sumerror4, 0, 3, 0) + ", n = " + Str(nhi1 - nlo1 - 1)
            End If

            If JFI = HighIndex And nhi1 < HighIndex Then
                Ychiaverr2 = 0
                For JFB = nhi1 To HighIndex
                    Ychiaverr2 += YBAR(JFB) * YBAR(JFB)
                Next JFB
                TrendTextBox.Text = TrendTextBox.Text + vbTab + "Σ(Yo-Yc)²/s² = " + FormatParameter(Ychiaverr2 / sumerror4, 0, 3, 0) + ", n = " + Str(HighIndex - nhi1 + 1)
            End If

        Next JFI
        ' Turns the mean variance into an rms standard deviation for the comparison lines below.
        sumerror4 = Math.Sqrt(sumerror4)
        TrendTextBox.Text += vbCrLf
        TrendTextBox.Text = TrendTextBox.Text + vbCrLf + "The rms deviations added was " + FormatParameter(sumdifsq, 0, 4, ney) + " and the rms deviations returned by the fits of the data was " + FormatParameter(sumerror4, 0, 4, ney) + vbCrLf
        ' Chi-square bounds on nsets × nfit degrees of freedom turn each overall rms into a range:
        ' rms·sqrt(N/χ²hi) < s < rms·sqrt(N/χ²lo).
        CHISQ(nsets * nfit, (1 + Val(CIVal.Text)) / 2, CHISQLO, CHISQHI)
        TrendTextBox.Text = TrendTextBox.Text + "The true standard deviation based on the rms of the deviations added should fall in the range " + FormatParameter(sumdifsq * Math.Sqrt(nsets * nfit / CHISQHI), 0, 3, ney) + " < s < " + FormatParameter(sumdifsq * Math.Sqrt(nsets * nfit / CHISQLO), 0, 3, ney)
        TrendTextBox.Text += vbCrLf
        TrendTextBox.Text = TrendTextBox.Text + "The true standard deviation based on the rms of the standard deviations from fits of all data sets should fall in the range " + FormatParameter(sumerror4 * Math.Sqrt(nsets * nfit / CHISQHI), 0, 3, ney) + " < s < " + FormatParameter(sumerror4 * Math.Sqrt(nsets * nfit / CHISQLO), 0, 3, ney)
        ' The finished summary text is what goes to the clipboard.
        Clipboard.SetDataObject(TrendTextBox.Text)
        ' isetno is reset so later code does not see the last set index.
        isetno = 0

    End Sub
#End Region
End Class
