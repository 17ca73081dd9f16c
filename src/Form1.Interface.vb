Option Strict Off
Option Explicit On
Imports System.Math

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Finds the transition interval of the model: XTransitionMin where the step is tol complete and
    ''' XTransitionMax where it is 1 - tol complete. It sets DXTRI, ETA, QD0 and their uncertainties
    ''' UDXTRI, UETA, UQD0 (tval times the standard errors from VCV for Do and Q). icon 2 also appends
    ''' the interval to TrendTextBox.
    ''' </summary>
    Private Sub DELX(ByVal tol As Single, ByVal icon As Integer)
        Dim r(1), d(1), gdo(1), gq(1) As Double
        Dim lo, hi, tc, ex, fd, w, v33, v34, v44, a3, a4 As Double
        Dim k, it, i3, i4 As Integer
        ' The completed fraction is 1/(1 + e^-r) with r = d/D(d), so it is tol at r = -ln((1 - tol)/tol)
        ' (k = 0) and 1 - tol at r = +ln((1 - tol)/tol) (k = 1). tol = 0.16 gives r = ∓1.658.
        r(1) = Log((1 - tol) / tol)
        r(0) = -r(1)
        For k = 0 To 1
            ' r(d) = d·(1 + e^(Q·d))/(2·Do) rises with d for Do > 0, and |r| >= |d|/(2·Do), so the
            ' root lies within ±2·|r|·Do. Sixty halvings close the bracket in Double.
            lo = -2 * Abs(r(k)) * Coefficients(3)
            hi = -lo
            For it = 1 To 60
                d(k) = (lo + hi) / 2
                tc = Coefficients(4) * d(k)
                If tc > 30 Then tc = 30
                If tc < -30 Then tc = -30
                If d(k) * (1 + Exp(tc)) / (2 * Coefficients(3)) < r(k) Then lo = d(k) Else hi = d(k)
            Next
            ' Derivatives of the bound from d·(1 + e^(Q·d)) - 2·Do·r = 0: dd/dDo = 2r/F and dd/dQ =
            ' -d²·e^(Q·d)/F with F = 1 + e^(Q·d)·(1 + Q·d).
            ex = Exp(tc)
            fd = 1 + ex * (1 + tc)
            gdo(k) = 2 * r(k) / fd
            gq(k) = -d(k) * d(k) * ex / fd
        Next
        XTransitionMin = Coefficients(2) + d(0)
        XTransitionMax = Coefficients(2) + d(1)
        w = d(1) - d(0)
        DXTRI = w
        ' η is the offset of the interval's centre from Xo as a fraction of its width,
        ' (Xmin + Xmax - 2·Xo)/(Xmax - Xmin): 0 for Q = 0, negative when the interval reaches
        ' further below Xo than above it (Q > 0).
        ETA = (d(1) + d(0)) / w
        QD0 = Coefficients(3) * Coefficients(4)

        ' VCV rows and columns follow IPINDX, the fitted parameters of the last Ortho call. Do (3)
        ' and Q (4) count only while still fitted.
        i3 = -1
        i4 = -1
        If fitvalid Then
            For k = 0 To nparfit - 1
                If IPINDX(k) = 3 And IFC(3) = 1 Then i3 = k
                If IPINDX(k) = 4 And IFC(4) = 1 Then i4 = k
            Next
        End If
        If i3 >= 0 Then v33 = VCV(i3, i3)
        If i4 >= 0 Then v44 = VCV(i4, i4)
        If i3 >= 0 And i4 >= 0 Then v34 = VCV(i3, i4)
        a3 = gdo(1) - gdo(0)
        a4 = gq(1) - gq(0)
        UDXTRI = tval * Sqrt(a3 * a3 * v33 + 2 * a3 * a4 * v34 + a4 * a4 * v44)
        a3 = ((gdo(1) + gdo(0)) * w - (d(1) + d(0)) * a3) / (w * w)
        a4 = ((gq(1) + gq(0)) * w - (d(1) + d(0)) * a4) / (w * w)
        UETA = tval * Sqrt(a3 * a3 * v33 + 2 * a3 * a4 * v34 + a4 * a4 * v44)
        a3 = Coefficients(4)
        a4 = Coefficients(3)
        UQD0 = tval * Sqrt(a3 * a3 * v33 + 2 * a3 * a4 * v34 + a4 * a4 * v44)

        If icon = 2 Then
            TrendTextBox.Text = TrendTextBox.Text & "The interface is " & Format(tol, "0.##%") & " complete at X = " & FormatParameter(XTransitionMin, 0, 4, nex) & _
                " and " & Format(1 - tol, "0.##%") & " complete at X = " & FormatParameter(XTransitionMax, 0, 4, nex) & vbCrLf
            If UDXTRI > 0 Then
                TrendTextBox.Text = TrendTextBox.Text & "Width = " & FormatParameter(DXTRI, UDXTRI, 0, nex) & " ± " & clval & vbCrLf
            Else
                TrendTextBox.Text = TrendTextBox.Text & "Width = " & FormatParameter(DXTRI, 0, 4, nex) & vbCrLf
            End If
            If Coefficients(4) <> 0 Then
                If UETA > 0 Then
                    TrendTextBox.Text = TrendTextBox.Text & "η = " & FormatParameter(ETA, UETA, 0, 0) & " ± " & clval
                    TrendTextBox.Text = TrendTextBox.Text & "   QDo = " & FormatParameter(QD0, UQD0, 0, 0) & " ± " & clval & vbCrLf
                Else
                    TrendTextBox.Text = TrendTextBox.Text & "η = " & FormatParameter(ETA, 0, 4, 0) & "   QDo = " & FormatParameter(QD0, 0, 4, 0) & vbCrLf
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets Xo where the straight line through the pair ilo, ihi crosses Y = (A + B)/2, or halfway
    ''' between them when the pair does not straddle that level.
    ''' </summary>
    Private Sub C2Midpoint(ByVal ilo As Integer, ByVal ihi As Integer)
        Dim f As Double
        f = ((Coefficients(0) + Coefficients(1)) / 2 - YData(ilo)) / (YData(ihi) - YData(ilo))
        If Not (f >= 0 And f <= 1) Then f = 0.5
        Coefficients(2) = XData(ilo) + f * (XData(ihi) - XData(ilo))
    End Sub

    Private Sub C3Max()
        Coefficients(3) = D0max
    End Sub

    ''' <summary>
    ''' Draws the interval XTransitionMin to XTransitionMax as a box whose corners lie on the model
    ''' curve at its two ends, clipped to the plot, and labels it with the estimate method. Values
    ''' that cannot be drawn leave the graph as it is.
    ''' </summary>
    Private Sub estimdraw()
        Dim x1, x2, y1, y2 As Single
        Try
            XVAL = XTransitionMin
            DERIV(-1)
            y1 = PlotOriginY - (YCalculated - ymin) * YScale
            XVAL = XTransitionMax
            DERIV(-1)
            y2 = PlotOriginY - (YCalculated - ymin) * YScale
            x1 = CSng(PlotOriginX + (XTransitionMin - xmin) * XScale)
            x2 = CSng(PlotOriginX + (XTransitionMax - xmin) * XScale)
            grph.SetClip(xyarea)
            grph.DrawRectangle(New Pen(colordr, 1), Min(x1, x2), Min(y1, y2), Abs(x2 - x1), Abs(y2 - y1))
            grph.SetClip(g_area)
            grph.FillRectangle(Brushes.White, Titlerec)
            grph.DrawString("Initial estimate from the " & estype(indestype), xyfont, Brushes.Black, PlotOriginX, LbltextY)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Draws the interval between the TPBox percentage and its complement, with its bounds and width.
    ''' </summary>
    Private Sub drawtr()
        DELX(Val(TPBox.Text) / 100, 0)
        estimdraw()
        Try
            grph.FillRectangle(Brushes.White, Titlerec)
            grph.DrawString("Interface from " & Trim(TPBox.Text) & "% to " & Trim(Str(100 - Val(TPBox.Text))) & "% complete:  X = " & FormatParameter(XTransitionMin, 0, 4, nex) & _
                " to " & FormatParameter(XTransitionMax, 0, 4, nex) & ", width = " & FormatParameter(DXTRI, 0, 4, nex), xyfont, Brushes.Black, PlotOriginX, LbltextY)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Draws the statistically significant interface found by IterFit, xstattrm to xstattrp, and
    ''' makes it the interval that DrawDvalue and rmsSel describe.
    ''' </summary>
    Private Sub drawstr()
        XTransitionMin = xstattrm
        XTransitionMax = xstattrp
        estimdraw()
        Try
            grph.FillRectangle(Brushes.White, Titlerec)
            grph.DrawString("Statistically significant interface:  X = " & FormatParameter(xstattrm, 0, 4, nex) & " to " & FormatParameter(xstattrp, 0, 4, nex) & _
                ", width = " & FormatParameter(statwdth, 0, 4, nex), xyfont, Brushes.Black, PlotOriginX, LbltextY)
        Catch
        End Try
    End Sub
End Class
