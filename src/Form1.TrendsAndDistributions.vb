' Checks the residuals of the current fit for periodic trends, draws derivative and D curves, and
' supplies the t, F and chi-square values that turn a confidence level into limits.
' MenuViewTrends_Click gets residuals by evaluating DERIV at each in-fit point and fits one
' sine/cosine harmonic at a time through Ortho. It adds every harmonic into ytrend, which drawtrnd
' then paints. Unchecking the menu calls resetfit, which refits the data and re-enables the menus
' the trend view disabled. CIVal_TextChanged turns the confidence level into tval through tvalcalc
' (betai, BETACF, LogGamma) and into σ limits through CHISQ (GAMMP, GSER, GammaContinuedFraction).
' All of them share form state such as XVAL, YCalculated, Coefficients, nfit and grph.
Option Strict Off
Option Explicit On
Imports System.Math
Partial Public Class Form1
	Inherits System.Windows.Forms.Form
    'values to convert data to pixels
#Region " Windows Form Designer generated code "
#End Region
	''' <summary>
	''' The same click toggles the view: it runs the residual analysis when the menu becomes checked
	''' and restores the normal fit when it becomes unchecked.
	''' </summary>
	Private Sub MenuViewTrends_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles MenuViewTrends.Click
		Dim sintrnd As String, sintrnddeg As String
		Dim sig2L As Single, sig2H As Single, nlim As Integer
		Dim tlim As String
		Dim nparfittot, I, n1, n2, n As Integer
		Dim sin2L, sin2H, cilabel As String
		Dim varrg, xvar, xmid As Single
		Dim sig2 As Single
		Dim xsin() As Single
		Dim ysin() As Single
		Dim ys1() As Single
		' The arrays are sized to nval so they can hold one entry for each in-fit point between
		' LowIndex and HighIndex.
		ReDim xsin(nval)
		ReDim ysin(nval)
		ReDim ys1(nval)
		MenuViewTrends.Checked = Not (MenuViewTrends.Checked)
		If Not MenuViewTrends.Checked Then
			resetfit()
			Exit Sub
		End If
		'The global variables used here are:
        'nval   total number of data values
        'XData()    array of x values
        'YData(I)   array of y values
        'nfit   number of observations to be used in the fit
		'perform a sine-cosine fit on the residuals of the fit
        'To handle possible periodicity in the residuals, sin(m*w*(x-Xo)) and cos(m*w*(x-Xo))
        'terms are fit to the residuals, where m=1,2,3.. and Xo = Coefficients(2).
        'Terms whose t value exceeds tval are listed in the trend box.
		xmid = Coefficients(2)
		' The larger distance from xmid to either end of the x range is mapped to π. For xmin=0,
		' xmax=10 and xmid=4, varrg=π/6, so x=10 maps to π and x=0 to -2π/3.
		varrg = System.Math.Max(xmid - xmin, xmax - xmid)
		varrg = PI / varrg
		' nparfit is saved and temporarily set to 2 while the harmonic fits run, and it is
		' restored before drawing. The number of harmonics equals the number of fit parameters,
		' but never fewer than 5.
		nparfittot = nparfit
		n = nparfit
		If n < 5 Then n = 5
		nparfit = 2
		I = -1
		For n1 = LowIndex To HighIndex
			If infit(n1) = 1 Then
				I = I + 1
				XVAL = XData(n1)
				' With XVAL set, DERIV(0) leaves the model value in YCalculated, so ysin gets the
				' residual at that point. ys1 starts as a copy that later has each fitted harmonic
				' removed.
				DERIV(0)
				xsin(I) = XVAL
				ysin(I) = YData(n1) - YCalculated
				ys1(I) = ysin(I)
			End If
		Next n1
		nfit = I
		' The trend curve has one sample per pixel column: column n1 sits at xmin + n1/XScale, so
		' with XScale=50 pixels per unit, column 100 is xmin+2.
		ReDim xtrend(PlotWidth)
		ReDim ytrend(PlotWidth)
		For n1 = 0 To PlotWidth
			xtrend(n1) = xmin + n1 / XScale
			ytrend(n1) = 0.0#
		Next n1
		sintrnd = ""
		' Each harmonic is fitted to the original residuals in ysin, not to what earlier harmonics
		' left. Row 2 of DesignMatrix carries those residuals and rows 0 and 1 the sine and cosine
		' of the harmonic.
		For n2 = 1 To n
			For n1 = 0 To nfit
				XVAL = xsin(n1)
				xvar = varrg * (XVAL - xmid)
				DesignMatrix(0, n1) = Sin(n2 * xvar)
				DesignMatrix(1, n1) = Cos(n2 * xvar)
				DesignMatrix(2, n1) = ysin(n1)
				DesignMatrix(3, n1) = 1.0
			Next n1
			Ortho(0)
			If n2 = 1 Then
				' The first harmonic gets no multiplier, so the labels read sin(x), cos(x),
				' sin(2x) and so on.
				sintrnddeg = ""
			Else
                sintrnddeg = Trim(Str(n2))
			End If
			' T is the fitted coefficient divided by its standard error. For example, 0.3/0.1
			' gives T=3.000, which is listed when tval is 2.
			xvar = Corrections(0) / StandardErrors(0)
			If Abs(xvar) > tval Then
				sintrnd = sintrnd & "T(sin(" & sintrnddeg & "x) term) = " & Format(xvar, "0.000") & vbCrLf
			End If
			xvar = Corrections(1) / StandardErrors(1)
			If Abs(xvar) > tval Then
				sintrnd = sintrnd & "T(cos(" & sintrnddeg & "x) term) = " & Format(xvar, "0.000") & vbCrLf
			End If
			' ys1 ends up holding the residuals with every fitted harmonic removed, significant or
			' not. Its RMS below estimates the random scatter.
			For n1 = 0 To nfit
				sig2 = varrg * (xsin(n1) - xmid)
				ys1(n1) = ys1(n1) - Corrections(0) * Sin(n2 * sig2)
				ys1(n1) = ys1(n1) - Corrections(1) * Cos(n2 * sig2)
			Next n1
			' ytrend is the sum of all harmonics, so the drawn curve includes terms that were not
			' listed as significant.
			For n1 = 0 To PlotWidth
				sig2 = varrg * (xtrend(n1) - xmid)
				ytrend(n1) = ytrend(n1) + Corrections(0) * Sin(n2 * sig2)
				ytrend(n1) = ytrend(n1) + Corrections(1) * Cos(n2 * sig2)
			Next n1
		Next n2
		' With fitvalid false, CIVal_TextChanged skips outlier identification while the trend is
		' shown.
		fitvalid = False
		sig2 = 0.0#
		For n1 = 0 To nfit
			sig2 = CSng(sig2 + ys1(n1) * ys1(n1))
		Next n1
		' The sum of squares is divided by nfit, the last index, which is one less than the point
		' count.
		sig2 = Sqrt(sig2 / nfit)
		tlim = Format(tval, "0.###")
        cilabel = Format(100.0# * Val(CIVal.Text), "0.####") & "% confidence level"
		If Len(Trim(sintrnd)) > 0 Then
            ' Each harmonic contributes a sine and a cosine term, hence 2*n terms.
            TrendTextBox.Text = "In a" & Str(2 * n) & " term Fourier series analysis of the residuals the following terms were significant" & vbCrLf
			TrendTextBox.Text = TrendTextBox.Text & sintrnd
			TrendTextBox.Text += "where T = " & tlim & " at the " & cilabel & vbCrLf
			' The degrees of freedom subtract two for each of the original fit parameters.
			nlim = nfit - 2 * nparfittot
			' A degree-of-freedom count below 1 is replaced by 1 before it reaches CHISQ.
			If nlim < 1 Then nlim = 1
			' CHISQ's third argument receives the lower chi-square value, so sig2H gets the lower
			' and sig2L the upper. Dividing by the upper value gives the lower σ bound. With
			' sig2=1, nlim=10 and 95%, the chi-square values 3.25 and 20.48 give 0.699 < σ <
			' 1.754.
			CHISQ(nlim, 0.5# + Val(CIVal.Text) / 2.0#, sig2H, sig2L)
			sin2H = FormatParameter(sig2 * Sqrt(nlim / sig2L), 0.0#, 4, 0)
			sin2L = FormatParameter(sig2 * Sqrt(nlim / sig2H), 0.0#, 4, 0)
            TrendTextBox.Text = TrendTextBox.Text & "This analysis suggests " & sin2H & " < σ < " & sin2L & " due to random error at the " & cilabel & vbCrLf
		Else
            TrendTextBox.Text = "A Fourier series analysis of the residuals showed no significant trend at the " & cilabel
		End If
		nparfit = nparfittot
		' These menus stay disabled while the trend view is on, and resetfit enables them again.
		MenuViewCLimits.Enabled = False
		MenuViewErrorBars.Enabled = False
		MenuViewOutliers.Enabled = False
		drawtrnd()
	End Sub
	''' <summary>
	''' Plots ytrend as a polyline, one point per pixel column. y is measured upward from
	''' PlotOriginY using ymin and YScale, because screen y grows downward. It returns at once when
	''' the trend view is off, so callers need not check.
	''' </summary>
	Private Sub drawtrnd()
		Dim n As Integer
		Dim psin As System.Drawing.Pen
		Dim ptrend() As System.Drawing.Point
		If Not MenuViewTrends.Checked Then Exit Sub
		psin = New Pen(System.Drawing.Color.FromArgb(0, 0, 224), 1)
		ReDim ptrend(PlotWidth)
		For n = 0 To PlotWidth
			ptrend(n).X = PlotOriginX + n
            ptrend(n).Y = PlotOriginY - (ytrend(n) - ymin) * YScale
        Next n
		grph.DrawLines(psin, ptrend)
		psin.Dispose()
	End Sub
	Private Sub resetfit()
		Dim lowsave, highsave As Single
		' The iteration count steps back by one, but never below 1.
		If nitr > 1 Then nitr = nitr - 1
		' When the current index range differs from the stored fit range, the fit is redone over
		' nlofit..nhifit. The user's LowIndex and HighIndex are then restored, so the displayed
		' range is unchanged.
		If HighIndex <> nhifit Or LowIndex <> nlofit Then
			lowsave = LowIndex
			highsave = HighIndex
			LowIndex = nlofit
			HighIndex = nhifit
			IterFit(0)
			LowIndex = lowsave
			HighIndex = highsave
		Else
			setyaxis()
			IterFit(0)
		End If
        MenuViewErrorBars.Enabled = True
		MenuViewCLimits.Enabled = True
		MenuViewOutliers.Enabled = True
		MenuViewMSI.Enabled = True
		MenuViewInterval.Enabled = True
    End Sub
    ''' <summary>
    ''' The caller must set XVAL first. The result gives, as a percentage rounded to two decimals,
    ''' where the model value lies between the lower baseline
    ''' Coefficients(0)+Coefficients(5)·(x−Coefficients(2)) and the upper baseline
    ''' Coefficients(1)+Coefficients(6)·(x−Coefficients(2)). With baselines 0 and 10 and YCalculated
    ''' 2.5, the result is 25.00.
    ''' </summary>
    Private Function fraccom() As Single
        DERIV(1)
        fraccom = Abs((YCalculated - Coefficients(0) - Coefficients(5) * (XVAL - Coefficients(2))) / (Coefficients(1) + Coefficients(6) * (XVAL - Coefficients(2)) - Coefficients(0) - Coefficients(5) * (XVAL - Coefficients(2))))
        fraccom = Round(100.0# * fraccom, 2)
    End Function
    ''' <summary>
    ''' A secant search on t starting from 0 with step 1. flo is the probability that |T| &lt; t,
    ''' namely 1 − I_f(ndf/2, 1/2) with f = ndf/(ndf+t²). The search stops when the step falls below
    ''' 0.0005 or after 31 passes. For ndf=10 and target 0.95 it ends near 2.228.
    ''' </summary>
    Public Function tvalcalc(ByVal ndf As Integer, ByVal target As Single) As Single
        'Finds the value of t for ndf degrees of freedom at the confidence level target,
        'using the incomplete Beta function.
        Dim A, X, tt, floold, flo, fstep As Single
        Dim f As Double
        Dim m As Integer
        A = ndf / 2.0#
        X = 0.5!
        flo = 0.0!
        tt = 0.0!
        fstep = 1.0!
        m = 0
        Do While Math.Abs(fstep) > 0.0005
            floold = flo
            tt = tt + fstep
            f = ndf / (ndf + tt * tt)
            flo = 1.0! - betai(A, X, f)
            ' betai takes its last argument by reference and sets it to 0 when the continued
            ' fraction fails, which is why f is tested after the call.
            If f = 0.0# Then MsgBox("Continued Fraction evaluation of the incomplete" & vbCrLf & "Beta function did not converge when calculating the" & vbCrLf & "value of t for the selected confidence limit")
            fstep = fstep * (target - flo) / (flo - floold)
            m = m + 1
            If m > 30 Then
                MsgBox("Calculation of t value did not converge") : Exit Do
            End If
        Loop
        tvalcalc = tt
    End Function
    ''' <summary>
    ''' Newton iteration on X, starting at 1: each pass compares betai(ndf2/2, ndf1/2, 1/(1+f1·X))
    ''' with 1−ci. It divides the difference by the derivative, built from the beta density with log
    ''' normaliser lndf1. It stops when the correction falls below 1e-6 or after 21 passes.
    ''' </summary>
    Private Function Fcalc(ByVal ndf1 As Integer, ByVal ndf2 As Integer, ByVal ci As Single) As Single
        'could be used in finding the correct value for F for different ndf's.
        'ci is the confidence level necessary to disprove the null hypothesis and accept the alternative
        'note  tval = Sqrt(Fcalc(1,n,ci))
        Dim X, X1, X2, f1, f2 As Single
        Dim df1, lndf1 As Single
        Dim n As Integer
        Dim coutl As Single
        Dim fx As Double
        coutl = 1.0! - ci
        X1 = ndf1 / 2.0#
        X2 = ndf2 / 2.0#
        X = 1.0!
        lndf1 = LogGamma(X1 + X2) - LogGamma(X1) - LogGamma(X2)
        f1 = X1 / X2
        n = 0
        Do
            fx = 1.0! / (1.0! + f1 * X)
            df1 = betai(X2, X1, CSng(fx))
            Dim exponet As Single
            exponet = lndf1 + (X2 - 1.0!) * Log(fx) + (X1 - 1.0!) * Log(1.0# - fx)
            f2 = -f1 * fx * fx * Exp(exponet)
            df1 = (coutl - df1) / f2
            X = X + df1
            If Abs(df1) < 0.000001 Then Exit Do
            n = n + 1
        Loop While n <= 20
        Fcalc = X
    End Function
    ''' <summary>
    ''' Returns ln Γ(x) for x &gt; 0 from a fixed six-term rational series and a Stirling-like front
    ''' term. For example, LogGamma(1) is about 0 and LogGamma(0.5) about 0.5724.
    ''' </summary>
    Public Function LogGamma(ByVal XX As Single) As Single
        Dim cof(5) As Double
        Dim stp, fpf, X, t, ser As Double
        Dim j As Integer
        cof(0) = 76.18009172947146
        cof(1) = -86.50532032941678
        cof(2) = 24.01409824083091
        cof(3) = -1.231739572450155
        cof(4) = 0.001208650973866179
        cof(5) = -0.000005395239384953
        stp = 2.5066282746310007
        X = XX
        t = X
        fpf = X + 5.5
        fpf = (X + 0.5) * Math.Log(fpf) - fpf
        ser = 1.000000000190015
        For j = 0 To 5
            t = t + 1
            ser = ser + cof(j) / t
        Next j
        LogGamma = fpf + Math.Log(stp * ser / X)
    End Function
    ''' <summary>
    ''' Evaluates the continued fraction for the incomplete beta function two terms per pass. Each
    ''' denominator below FPMIN is replaced by FPMIN to avoid dividing by zero, and it stops once a
    ''' pass changes the product by less than EPS.
    ''' </summary>
    Public Function BETACF(ByVal A As Single, ByVal B As Single, ByRef XX As Single) As Single
        'continued fraction approximation to incomplete beta function
        Dim AM, AZ, QAB, QAP, QAM, BP, APP, AP As Single
        Const ITMAX As Integer = 100
        Const EPS As Single = 0.0000003
        Const FPMIN As Single = 1.0E-30!
        Dim m, m2 As Integer
        QAB = A + B
        QAP = A + 1.0!
        QAM = A - 1.0!
        AM = 1.0!
        BP = 1.0# - QAB * XX / QAP
        If Abs(BP) < FPMIN Then BP = FPMIN
        BP = 1.0# / BP
        APP = BP
        For m = 1 To ITMAX
            m2 = 2 * m
            AP = m * (B - m) * XX / ((QAM + m2) * (A + m2))
            BP = 1.0# + AP * BP
            If Abs(BP) < FPMIN Then BP = FPMIN
            AM = 1.0# + AP / AM
            If Abs(AM) < FPMIN Then AM = FPMIN
            BP = 1.0# / BP
            APP = APP * BP * AM
            AP = -(A + m) * (QAB + m) * XX / ((A + m2) * (QAP + m2))
            BP = 1.0# + AP * BP
            If Abs(BP) < FPMIN Then BP = FPMIN
            AM = 1.0# + AP / AM
            If Abs(AM) < FPMIN Then AM = FPMIN
            BP = 1.0# / BP
            AZ = BP * AM
            APP = APP * AZ
            If Abs(AZ - 1.0#) < EPS Then Exit For
        Next m
        ' Reaching ITMAX is reported to the caller by zeroing the by-reference XX; the returned
        ' fraction is still the last value.
        If m >= ITMAX Then
            'no convergence
            XX = 0.0!
        End If
        BETACF = APP
    End Function
    ''' <summary>
    ''' Returns the regularised incomplete beta I_x(a,b). BT is the common front factor, and it is
    ''' zero at x=0 and x=1, so those give 0 and 1.
    ''' </summary>
    Public Function betai(ByVal a As Single, ByVal b As Single, ByRef xx As Single) As Single
        Dim BT, BI As Single
        'Note:  it is an error to call betai with xx > 1 or xx < 0.
        If xx = 0.0! Or xx = 1.0! Then 'check for special cases
            BT = 0.0!
        Else
            BT = Exp(LogGamma(a + b) - LogGamma(a) - LogGamma(b) + a * Math.Log(xx) + b * Math.Log(1.0! - xx))
        End If 'Using the front factor BT, the continued fraction evaluation
        ' Below (a+1)/(a+b+2) the fraction converges quickly as is. Above it, the symmetry
        ' I_x(a,b) = 1 − I_{1−x}(b,a) is used instead.
        If xx < (a + 1.0!) / (a + b + 2.0!) Then 'calculates the incomplete beta function
            BI = BT * BETACF(a, b, xx) / a
        Else
            Dim xc As Single = 1.0! - xx
            BI = 1.0! - BT * Me.BETACF(b, a, xc) / b
            ' BETACF sets xc to 0 when the fraction does not converge; the caller sees it in xx.
            If xc = 0.0! And xx < 1.0! Then xx = 0.0!
        End If
        betai = BI
    End Function
    ''' <summary>
    ''' Finds the chi-square value whose lower-tail probability GAMMP(ndf/2, χ²/2) equals cilim,
    ''' returned as chisqhi, and the one for 1−cilim, returned as chisqlo.
    ''' </summary>
    Private Sub CHISQ(ByVal ndf As Integer, ByVal cilim As Single, ByRef chisqlo As Single, ByRef chisqhi As Single)
        'Find Chi-squared given the degrees of freedom, ndf, and the confidence interval, cilim
       Dim ci, ATRIAL, [step], OLDTRIAL, TRIAL As Single
       Dim nloop As Integer
        Dim dummy As Single
        'first check for very large values of degrees of freedom and use the normal approximation
        If ndf > 1000 Then
            dummy = CINORM(cilim)
            chisqhi = (dummy + Sqrt(2 * ndf - 1)) ^ 2 / 2.0#
            chisqlo = (-dummy + Sqrt(2 * ndf - 1)) ^ 2 / 2.0#
            Exit Sub
        End If
        'Find the upper chisq value
        ci = cilim
        dummy = ndf / 2
        ' The secant search starts at χ²=ndf with step 2√ndf. Halving the step while it exceeds
        ' the current trial keeps the trial positive.
        ATRIAL = ndf
        TRIAL = GAMMP(dummy, ATRIAL / 2)
        [step] = 2 * Sqrt(ATRIAL)
        nloop = 0
        Do While Math.Abs([step]) > 0.0001
            OLDTRIAL = TRIAL
            Do While Math.Abs([step]) > ATRIAL
                [step] = [step] / 2
            Loop
            ATRIAL = ATRIAL + [step]
            TRIAL = GAMMP(dummy, ATRIAL / 2)
            ' An unchanged probability would make the secant step divide by zero, so the search
            ' stops there.
            If TRIAL = OLDTRIAL Then Exit Do
            [step] = [step] * (ci - TRIAL) / (TRIAL - OLDTRIAL)
            nloop = nloop + 1
            If nloop > 50 Then
                MsgBox("Maximum iterations in subroutine chisq" & vbCrLf & "Chisqhi = " & Str(ATRIAL) & vbCrLf & "Correction to Chisqhi = " & Str([step]) & vbCrLf & "OLDTRIAL = " & Str(OLDTRIAL) & vbCrLf & "TRIAL = " & Str(TRIAL) & vbCrLf & "target = " & Str(ci))
                Exit Do
            End If
        Loop
        chisqhi = ATRIAL
        'Now repeat the process for the lower value with the target 1-ci
        ci = 1 - ci
        ATRIAL = ndf
        [step] = 2 * Sqrt(ATRIAL)
        Do While [step] >= ATRIAL
            [step] = [step] / 2 'Make step<ATRIAL on the first pass through the loop in case ndf is small
        Loop
        ' The lower search starts below ndf, and the step is kept smaller than the trial so χ²
        ' stays positive.
        [step] = -[step] 'change step sign so that on the first pass it starts out negative.
        TRIAL = GAMMP(dummy, ATRIAL / 2)
        nloop = 0
        Do While Math.Abs([step]) > 0.0001
            OLDTRIAL = TRIAL
            Do While Math.Abs([step]) >= ATRIAL
                [step] = [step] / 2
            Loop
            ATRIAL = ATRIAL + [step]
            TRIAL = GAMMP(dummy, ATRIAL / 2)
            If TRIAL = OLDTRIAL Then Exit Do
            [step] = [step] * (ci - TRIAL) / (TRIAL - OLDTRIAL)
            nloop = nloop + 1
            If nloop > 50 Then
                MsgBox("Maximum iterations in subroutine chisq" & vbCrLf & "Chisqlo = " & Str(ATRIAL) & vbCrLf & "Correction to Chisqhi = " & Str([step]) & vbCrLf & "OLDTRIAL = " & Str(OLDTRIAL) & vbCrLf & "TRIAL = " & Str(TRIAL) & vbCrLf & "target = " & Str(ci))
                Exit Do
            End If
        Loop
        chisqlo = ATRIAL
        ' For cilim below 0.5 the two searches land on swapped sides, so they are exchanged to
        ' keep chisqhi the larger.
        If cilim < 0.5 Then
            dummy = chisqhi
            chisqhi = chisqlo
            chisqlo = dummy
        End If
        'plausibility check of the output
        If chisqhi < ndf Then
            chisqhi = ndf
            chisqlo = ndf
        End If
    End Sub
    Private Function GAMMP(ByVal A As Single, ByVal Z As Single) As Single
        'Returns the incomplete gamma function P(a,x)
        '   Z< A+1 -use series expansion GSER
        '   Z>=A+1 -use continued fraction expansion GammaContinuedFraction
        Dim GAMSER As Single 'used in the ser subroutine
        Dim GLN As Single 'natural log of the gamma function
        Dim GAMMCF As Single 'used in the continued fraction subroutine
        If Z < (A + 1.0!) Then
            GSER(GAMSER, A, Z, GLN)
            GAMMP = GAMSER
        Else
            GammaContinuedFraction(GAMMCF, A, Z, GLN)
            GAMMP = 1.0! - GAMMCF
        End If
    End Function
    ''' <summary>
    ''' Series for P(a,z): sum of zⁿ/(a(a+1)…(a+n)), stopped when a term falls below EPS of the sum,
    ''' then scaled by exp(−z + a·ln z − ln Γ(a)). z=0 gives 0. A negative z only shows a message
    ''' and leaves GAMSER unchanged.
    ''' </summary>
    Private Sub GSER(ByRef GAMSER As Single, ByVal A As Single, ByVal Z As Single, ByVal GLN As Single)
        Dim SUM, DEL, AP As Single
        Dim m As Integer
        'Constants
        Const ITMAX As Integer = 200
        Const EPS As Single = 0.0000003
        GLN = LogGamma(A)
        If Z <= 0 Then
            If Z < 0 Then
                MsgBox("X^2 is less than 0 in GSER")
                Exit Sub
            End If
            GAMSER = 0.0!
            Exit Sub
        Else
            AP = A
            SUM = 1.0! / A
            DEL = SUM
            For m = 1 To ITMAX
                AP = AP + 1.0!
                DEL = DEL * Z / AP
                SUM = SUM + DEL
                If Math.Abs(DEL) < Math.Abs(SUM) * EPS Then Exit For
            Next m
            If m >= ITMAX Then MsgBox("Iterative procedure did not converge in GSER while calculating t" & "In general this occurs for very large degrees of freedom and can be ignored")
            GAMSER = SUM * Exp(-Z + A * Log(Z) - GLN)
        End If
    End Sub
    ''' <summary>
    ''' Continued fraction for Q(a,z) = 1 − P(a,z). FAC rescales by 1/A1 each pass to keep A and B
    ''' from overflowing, and convergence is judged by the relative change in G.
    ''' </summary>
    Private Sub GammaContinuedFraction(ByRef GAMMCF As Single, ByVal A As Single, ByVal Z As Single, ByVal GLN As Single)
        Dim GOLD, A0, A1, B0, B1, FAC, AN, ANA, ANF, G As Single
        Dim m As Integer
        'Constants
        Const EPS As Single = 0.0000003
        Const ITMAX As Integer = 100
        GLN = LogGamma(A)
        GOLD = 0.0! 'begin with an initial guess
        A0 = 1.0!
        A1 = Z
        B0 = 0.0!
        B1 = 1.0!
        FAC = 1.0!
        For m = 1 To ITMAX
            AN = m
            ANA = AN - A
            A0 = (A1 + A0 * ANA) * FAC
            B0 = (B1 + B0 * ANA) * FAC
            ANF = AN * FAC
            A1 = Z * A0 + ANF * A1
            B1 = Z * B0 + ANF * B1
            'set up for next Iteration by normalizing A1
            If A1 <> 0.0! Then
                FAC = 1.0! / A1
                G = B1 * FAC
                If Abs((G - GOLD) / G) < EPS Then Exit For
                GOLD = G
            End If
            If G = 0.0# Then MsgBox("G=0")
        Next m
        If m >= ITMAX Then Console.WriteLine("Iterative procedure did not converge in GCF for isetno =" & Str(isetno))
        GAMMCF = Exp(-Z + A * Log(Z) - GLN) * G
    End Sub
    Private Sub CIVal_TextChanged(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles CIVal.TextChanged
        Dim CI, sl2, sh2 As Single
        ' Values outside (0,1), such as partly typed text, are ignored until a usable number is
        ' entered.
        CI = Val(CIVal.Text)
        If CI <= 0.0 Or CI >= 1.0 Then Exit Sub
        'constrain the maximum value for the confidence level
        If CI > 0.999999 Then
            MsgBox("The maximum value for the confidence level is 0.999 999")
            CIVal.Text = "0.999999" : CI = 0.999999!
        End If
        Dim ndf As Integer
        Dim slow, shi As Single
        ' nfit is the last index, so nfit+1 is the point count, and subtracting the parameter
        ' count gives the degrees of freedom.
        ndf = nfit + 1 - nparkeep
        tval = tvalcalc(ndf, CI)
        TVALBox.Text = Format(tval, "0.00##")
        ConfidenceLimitFactor = CINORM(CI)
        NValBox.Text = Format(ConfidenceLimitFactor, "0.00##")
        ' parreport is called after tval and ConfidenceLimitFactor are updated, so it uses the new
        ' confidence level.
        parreport(2)
        ' sh2 receives the lower chi-square value and sl2 the upper, so slow, which divides by
        ' sl2, is the lower σ limit. 0.5 + CI/2 makes the limits two-sided.
        CHISQ(ndf, 0.5# + Val(CIVal.Text) / 2.0#, sh2, sl2)
        slow = CType(FormatParameter(StandardDeviation * Sqrt(ndf / sl2), 0.0!, 4, ney), Single)
        shi = CType(FormatParameter(StandardDeviation * Sqrt(ndf / sh2), 0.0!, 4, ney), Single)
        ChiSqBox.Text = slow & " < σ < " & shi
        ' Outliers are re-identified only while the fit is valid; a trend analysis clears
        ' fitvalid.
        If MenuViewOutliers.Checked And fitvalid Then
            idoutliers()
            If noutl = 0 Then
                StdDev2Box.Visible = False : OutRptBox.Visible = False
            Else
                outrpt()
            End If
            StatusMessage = "from CIVal_TextChanged, MenuViewOutliers.Checked"
        End If
        If MenuViewErrorBars.Checked Or MenuViewCLimits.Checked Then
            setyaxis()
            StatusMessage = "CIVal_TextChanged, Grafit() and drawcalc() but no me.invalidate"
        End If
    End Sub
    Private Sub TPLbl_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles TPLbl.Click
        MsgBox("The profile interface region can be defined as the percentage points X%" & vbCrLf & "and (100-X)% where the composition changes from X% of one substance to" & vbCrLf & "X% of the second substance.  Note that the interface region is infinite for X=0 or X=100" & vbCrLf & vbCrLf & "Enter the value of X in the box on the right.  The default value is 16")
    End Sub

    Private Sub MenuViewDrawDYDC_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles MenuViewDrawDYDC.Click
        MenuViewDrawDYDC.Checked = Not MenuViewDrawDYDC.Checked
        If MenuViewDrawDYDC.Checked Then
            ' The selected parameter is recorded in idderiv when the derivative curve is drawn.
            idderiv = iparsel
            DerivDraw(iparsel)
        Else
            StatusMessage = "from MenuViewDrawDYDC_Click"
            ' The curve is painted straight onto grph, so only a full repaint removes it.
            Me.Invalidate()
        End If
    End Sub
    ''' <summary>
    ''' The first pass evaluates the gradient for parameter ibtn at every pixel column to find its
    ''' range. The second pass scales that range to PlotHeight so the curve fills the plot. With
    ''' dymin=−2, dymax=6 and PlotHeight=400, dys=50, and a gradient of 2 is drawn 200 pixels above
    ''' the origin.
    ''' </summary>
    Sub DerivDraw(ByVal ibtn As Integer)
        Dim ix, isel As Integer
        Dim pt() As Point
        Dim title As String
        Dim pen As System.Drawing.Pen
        pen = New Pen(colordr, 1)
        Dim stringformat As StringFormat
        ReDim pt(PlotWidth)
        XVAL = xmin
        DERIV(0)
        Dim dydc As Single
        dydc = Gradients(ibtn)
        Dim dymin, dymax, dys As Single
        dymin = dydc
        dymax = dydc
        For ix = 1 To PlotWidth
            XVAL = xmin + ix / XScale
            DERIV(0)
            dydc = Gradients(ibtn)
            If dydc < dymin Then dymin = dydc
            If dydc > dymax Then dymax = dydc
        Next ix
        dys = CSng(PlotHeight / (dymax - dymin))
        ' A constant gradient would make the scale divide by zero, so a scale of 1 is used
        ' instead.
        If dymax <= dymin Then dys = 1.0# 'To prevent a drawing error in a rare case
        For ix = 0 To PlotWidth
            ScratchPoint.X = PlotOriginX + ix
            XVAL = xmin + ix / XScale
            Call DERIV(0)
            ScratchPoint.Y = PlotOriginY - (Gradients(ibtn) - dymin) * dys
            pt(ix) = ScratchPoint
        Next ix
        Try
            grph.DrawLines(pen, pt)
        Catch
            TrendTextBox.Text = "Calculated curve drawing bombed on ix = " & Str(ix)
        End Try
        pen.Dispose()
        If Not idpton Then
            ' The title uses the first selected row of ParListView, so a selection must exist
            ' whenever idpton is false.
            isel = ParListView.SelectedIndices.Item(0)
            title = "dY/d" & Trim(parname(isel)) & " (rescaled to fit the graph)"
            stringformat = New StringFormat
            stringformat.Alignment = StringAlignment.Far
            grph.FillRectangle(Brushes.White, Titlerec)
            grph.DrawString(title, xyfont, Brushes.Black, PlotOriginX + PlotWidth, LbltextY, stringformat)
        End If
        derivon = True
    End Sub

    Private Sub MenuViewDrawD_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles MenuViewDrawD.Click
        MenuViewDrawD.Checked = Not MenuViewDrawD.Checked
        If MenuViewDrawD.Checked Then
            DrawDvalue()
        Else
            StatusMessage = "from MenuViewDrawD_Click"
            Me.Invalidate()
        End If
    End Sub
    ''' <summary>
    ''' Plots D/Do = 2/(1+exp(Coefficients(4)·(x−Coefficients(2)))), which runs from 0 to 2. Half
    ''' the plot height is one Do, so x=Coefficients(2) gives 1, in the middle of the plot.
    ''' </summary>
    Sub DrawDvalue()
        Dim pt(PlotWidth) As Point
        Dim dh, dstart, dd, ydy As Single
        Dim Ioldy, ix As Integer
        Dim titlefinal As String
        Dim pn As System.Drawing.Pen
        pn = New Pen(colorb, 1)
        Ioldy = PlotOriginY
        dh = PlotHeight / 2
        For ix = 0 To PlotWidth
            ScratchPoint.X = PlotOriginX + ix
            XVAL = xmin + ix / XScale
            ydy = Coefficients(4) * (XVAL - Coefficients(2))
            ' Clamping the exponent to ±12 keeps Exp within Single range; D/Do then sits within
            ' about 1e-5 of 0 or 2.
            If ydy > 12.0! Then ydy = 12.0!
            If ydy < -12.0! Then ydy = -12.0!
            dd = 2.0# / (1.0# + Exp(ydy))
            ScratchPoint.Y = Ioldy - dd * dh
            pt(ix) = ScratchPoint
        Next ix
        Try
            grph.DrawLines(pn, pt)
        Catch
            TrendTextBox.Text = "Calculated curve drawing bombed on ix = " & Str(ix)
        End Try
        pn.Dispose()
        grph.FillRectangle(Brushes.White, Titlerec)
        titlefinal = "In the graph below, D ranges from "
        ' With a transition interval shown, the title gives D/Do at its two ends. Otherwise it
        ' recovers the values at the plot edges from the pixel positions already computed.
        If MenuViewInterval.Checked Or MenuViewMSI.Checked Then
            ydy = Coefficients(4) * (XTransitionMin - Coefficients(2))
            dd = 2.0# / (1.0# + Exp(ydy))
            titlefinal = titlefinal & Format(dd, "0.000")
            ydy = Coefficients(4) * (XTransitionMax - Coefficients(2))
            dd = 2.0# / (1.0# + Exp(ydy))
            titlefinal = titlefinal & "Do to " & Format(dd, "0.000") & "Do in the displayed transition interval"
        Else
            dstart = (Ioldy - pt(0).Y) / dh
            dd = (Ioldy - pt(PlotWidth).Y) / dh
            titlefinal = titlefinal & Format(dstart, "0.000") & "Do to " & Format(dd, "0.000") & "Do"
        End If
        grph.DrawString(titlefinal & " (Display scale = 0 to 2Do)", xyfont, Brushes.Black, PlotOriginX, LbltextY)
        drawDon = True
    End Sub

    Private Sub MenuViewBaseline_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles MenuViewBaseline.Click
        MenuViewBaseline.Checked = Not MenuViewBaseline.Checked
        MenuViewScatter.Checked = False
        ' The y axis is rescaled unless residuals are displayed, and the invalidate repaints
        ' everything with the new baseline setting.
        If Not MenuViewResiduals.Checked Then setyaxis()
        StatusMessage = "from MenuViewBaseline_Click"
        Me.Invalidate()
    End Sub

End Class
