Option Explicit On
Option Strict On
Imports System.Math

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    'Graphic output variables
    'flag log to indicate that the prevous fit results & what follows are not comparable
    Private DefaultLabel As String
    Private MemDataShift As Single
    Private MemShift As Single

    Private Sub DrawMemCalc()
        Dim msg As String, mempts() As Point, dt, x1, ex1, a, b, yhigh As Double
        Dim evy, y1 As Double, i, ns As Integer, offset As Single, nfny As Integer
        Dim denHigh, denLow, dtRatio As Double
        'Do not draw memcalc when xresids are drawn
        If MenuViewResiduals.Checked Then Exit Sub
        Dim memPen As New Pen(colorb, 1)
        msg = "X scale of remembered function has been shifted to match"
        offset = MemShift
        ' The remembered curve is shifted only when its midpoint Cmem(2) lies outside the
        ' displayed X range; inside the range it is drawn unshifted.
        If Cmem(2) < xmin Or Cmem(2) > xmax Then 'get offset to match inflection points
            'prefer to center inflection point of current fcn with inflection point of remembered fcn BUT
            If fitvalid And (Cmem(2) <> Coefficients(2)) Then
                offset = CSng(Cmem(2) - Coefficients(2))
                msg = msg & ControlChars.CrLf & "the interface midpoint of the remembered function" _
                    & ControlChars.CrLf & "to the interface midpoint of the current function"
            Else 'it the graph starts beyond the inflection point better to match graph edges
                offset = CSng(Xr(0) - XData(LowIndex))
                msg = msg & ControlChars.CrLf & "the X origin of the displayed graph"
            End If
        Else
            offset = 0
        End If
        x1 = Cmem(2) - offset
        'lowest index in pixels
        nfny = 1
        ns = 0
        ' mempts holds PlotWidth-1 points, one per pixel column from 1 to PlotWidth-1, stored
        ' at i-1.
        ReDim mempts(PlotWidth - 1 - nfny)
        For i = nfny To (PlotWidth - 1)
            ScratchPoint.X = i + PlotOriginX
            ' Pixel column to data X. With XScale = 50 pixels per unit and xmin = 2, column 100
            ' gives X = 4.
            XVAL = (i / XScale) + xmin
            dt = XVAL - x1
            ex1 = Cmem(4) * dt
            evy = Exp(ex1)
            b = 1 + evy
            ' The width term varies with dt through Cmem(4); when Cmem(4) is 0 it is the constant
            ' Cmem(3).
            a = 2 * Cmem(3) / b
            dtRatio = ((dt) / (a))
            denLow = 1 + Exp(dtRatio)
            denHigh = 1 + Exp(-dtRatio)
            ' Low-side quadratic baseline weighted by 1/(1+exp(dt/a)); the high-side weight on the
            ' next line is 1/(1+exp(-dt/a)), and the two weights sum to 1. At dt = 0 both are 1/2,
            ' so Y = (Cmem(0)+Cmem(1))/2.
            y1 = (Cmem(0) + (Cmem(5) * dt) + (Cmem(7) * dt * dt)) / denLow
            yhigh = (Cmem(1) + (Cmem(6) * dt) + (Cmem(8) * dt * dt)) / denHigh
            YCalculated = y1 + yhigh
            ' ns becomes 1 once any point lies strictly between ymin and ymax; if it stays 0, the
            ' whole curve is off the graph.
            If ns = 0 AndAlso (YCalculated > ymin And YCalculated < ymax) Then ns = ns + 1
            ' Screen Y grows downward, so the scaled height is subtracted from the origin.
            ScratchPoint.Y = CInt(PlotOriginY - ((YCalculated - ymin) * YScale) - mCoffset)
            mempts(i - nfny) = ScratchPoint
        Next i
        'Test to ensure that the values from mempts are within scale of current graph
        If ns = 0 Then
            MsgBox("The memorized calculated line is beyond" _
                & ControlChars.CrLf & "the range of the current values of X and Y", MsgBoxStyle.OkOnly)
            ' The menu is unchecked, but the curve is still drawn on this call.
            Me.MenuViewMemC.Checked = False
        End If
        grph.SetClip(xyarea)
        grph.DrawLines(memPen, mempts)
        grph.SetClip(g_area)
        memPen.Dispose()

        'There may be a problem with the X scaling. Alert user.
        If offset <> MemShift And Math.Abs(offset) > 0 Then
            msg = msg & ControlChars.CrLf & ControlChars.CrLf _
                & "See View Menu in Help for more details"
            MsgBox(msg, MsgBoxStyle.OkOnly)
            MemShift = offset
        End If
    End Sub

    Private Sub MenuViewMemC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewMemC.Click
        MenuViewMemC.Checked = Not MenuViewMemC.Checked
        If MenuViewMemC.Checked Then
            DrawMemCalc()
        End If
        ' Drawing has already happened, so the pixel offset is reset only for later repaints.
        mCoffset = 0
        Invalidate()
    End Sub

    Private Sub MenuToolsXYLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuToolsXYLine.Click
        MenuToolsXYLine.Checked = Not MenuToolsXYLine.Checked
        Dim i As Integer, Ynl, Ynh, y3s As Single, ima, imb As Integer, A, B As Single
        'determine which set of values will be used: scatter or 3 cursors
        If MenuViewScatter.Checked Then
            Ynl = y3dmin
            Ynh = y3dmax
            y3s = y3ds
        Else
            Ynl = ymin
            Ynh = ymax
            y3s = YScale
        End If

        If MenuToolsXYLine.Checked Then
            'ima and imb are the the indicies that delineate a 
            'rectangular box selected by the user.
            Dim nxyin, nyln As Integer
            Dim xOrigin As Single
            ' Starts at -1 so the first kept point lands at index 0; nxyin ends as the last index,
            ' not the count.
            nxyin = -1
            nyln = HighIndex
            If MenuViewScatter.Checked Then
                nyln = HighIndex - 3
            End If

            ' In scatter mode the last three indices are left out, and points map one-to-one
            ' (nxyin = i - LowIndex). Otherwise only points with infit(i) = 1 are packed into
            ' XInput.
            For i = LowIndex To nyln
                If MenuViewScatter.Checked Then
                    'no blank spaces have been filled in i.e. nxyin = HighIndex - LowIndex
                    nxyin = i - LowIndex
                    XInput(nxyin) = X3d(nxyin)
                    YInput(nxyin) = Y3d(nxyin)
                    'See if values are to be used with their original value or deviation
                ElseIf infit(i) = 1 Then
                    nxyin = nxyin + 1
                    XInput(nxyin) = XData(i)
                    If MenuViewResiduals.Checked Then
                        XVAL = XInput(nxyin)
                        ' YCalculated is read right after DERIV(0), with XVAL set to this point,
                        ' so the residual is data minus the current fit.
                        DERIV(0)
                        YInput(nxyin) = YData(i) - YCalculated
                    Else
                        YInput(nxyin) = YData(i)
                    End If
                End If
                ' ima and imb are positions in XInput, not in XData, so they follow the packing
                ' above.
                If MenuViewSelectBox.Checked And isbxlo = i Then ima = nxyin
                If MenuViewSelectBox.Checked And isbxhi = i Then imb = nxyin
            Next
            ' The line is fitted relative to the first X. The label shows it as Y = A ± |B| (X ∓
            ' |xOrigin|).
            xOrigin = CSng(XInput(0))
            Me.nxyin = nxyin
            If Not MenuViewSelectBox.Checked Then
                ima = 0
                imb = nyln - LowIndex
            End If
            xyline(ima, imb, xOrigin, A, B)
            XYL_lbl = "Y = " & Str(A)
            If B > 0 Then XYL_lbl = XYL_lbl & " + " Else XYL_lbl = XYL_lbl & " - "
            XYL_lbl = XYL_lbl & Str(Math.Abs(B)) & " (X "
            If xOrigin < 0 Then XYL_lbl = XYL_lbl & "+ " Else XYL_lbl = XYL_lbl & "- "
            XYL_lbl = XYL_lbl & Str(Math.Abs(xOrigin)) & ")"
            'FYI: PlotOriginX & PlotOriginY is the pt. X = xmin & Y = ymin, ymin is the lowest Y for the xyarea
            'ymax is the highest Y, y3ds is pixels per unit Y, XScale is pixels per unit X
            If B = 0 Then
                XYLpt1.Y = CInt(PlotOriginY - ((A - Ynl) * y3s))
                XYLpt1.X = PlotOriginX
                XYLpt2.Y = XYLpt1.Y
                XYLpt2.X = PlotOriginX + PlotWidth
            ElseIf Single.IsInfinity(B) Or Trim(Str(B)) = "NaN" Then
                XYLpt1.X = CInt(PlotOriginX + ((xOrigin - xmin) * XScale))
                XYLpt1.Y = PlotOriginY
                XYLpt2.X = XYLpt1.X
                XYLpt2.Y = PlotOriginY - PlotHeight
                XYL_lbl = "Slope is infinite"
            Else
                'first ensure that pts fall into Xy-area
                XYLpt1.Y = PlotOriginY
                ' X where the line meets the bottom edge Ynl: xOrigin + (Ynl - A)/B. If that falls
                ' outside the plot, X is clamped to the edge and Y is evaluated there.
                XYLpt1.X = CInt(PlotOriginX + ((xOrigin - xmin + ((Ynl - A) / B)) * XScale))
                If XYLpt1.X < PlotOriginX Then
                    XYLpt1.X = PlotOriginX
                    XYLpt1.Y = CInt(PlotOriginY - ((A + (B * (xmin - xOrigin))) - Ynl) * y3s)
                ElseIf XYLpt1.X > PlotOriginX + PlotWidth Then
                    XYLpt1.X = PlotOriginX + PlotWidth
                    XYLpt1.Y = CInt(PlotOriginY - ((A + (B * (xmax - xOrigin))) - Ynl) * y3s)
                End If
                XYLpt2.Y = PlotOriginY - PlotHeight
                ' The same is done for the top edge Ynh.
                XYLpt2.X = CInt(PlotOriginX + ((xOrigin - xmin + ((Ynh - A) / B)) * XScale))
                If XYLpt2.X < PlotOriginX Then
                    XYLpt2.X = PlotOriginX
                    XYLpt2.Y = CInt(PlotOriginY - ((A + (B * (xmin - xOrigin))) - Ynl) * y3s)
                ElseIf XYLpt2.X > PlotOriginX + PlotWidth Then
                    XYLpt2.X = PlotOriginX + PlotWidth
                    XYLpt2.Y = CInt(PlotOriginY - ((A + (B * (xmax - xOrigin))) - Ynl) * y3s)
                End If
            End If
            drawxyline()
            xylineon = True
        Else
            xylineon = False
            StatusMessage = "From menutoolsline_click"
            Invalidate()
        End If
    End Sub

    Private Sub drawxyline()
        Dim clipWasPlotArea As Boolean 'used to set clip region back to normal
        ' The clip is taken to be xyarea when its top matches. It is restored afterwards, because
        ' the label is drawn with the full-window clip.
        clipWasPlotArea = grph.ClipBounds.Top = xyarea.Top
        If Not clipWasPlotArea Then
            grph.SetClip(xyarea)
        End If
        grph.DrawLine(Pens.DarkGray, XYLpt2, XYLpt1)
        grph.SetClip(g_area)
        grph.FillRectangle(Brushes.White, Titlerec)
        grph.DrawString(XYL_lbl, xyfont, Brushes.Black, PlotOriginX, LbltextY)
        If clipWasPlotArea Then
            grph.SetClip(xyarea)
        End If
    End Sub

    Private Sub MenuEditNormY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditNormY.Click
        NormalizeY()
    End Sub

    Private Sub NormalizeY()
        'Column Y is to be normalized to its maximum value
        Dim i As Integer, ymax, ymin, range As Double
        ymax = YData(0)
        ymin = YData(0)
        For i = 1 To nval
            ymax = Math.Max(ymax, YData(i))
            ymin = Math.Min(ymin, YData(i))
        Next
        range = ymax - ymin
        ' Equal values have no range to scale, so Y is left as it is.
        If range = 0 Then Exit Sub
        For i = 0 To nval
            ' This maps Y to 0..1. For Y from 2 to 6, a value of 5 becomes 0.75.
            YData(i) = (YData(i) - ymin) / range
            ' idcolY is 1-based, so the active Y column in datacol is idcolY - 1.
            datacol(idcolY - 1, i) = YData(i)
        Next
        nsfcol(idcolY - 1) = 8 : HasDecimalPoint(idcolY - 1) = True
        fitvalid = False 'Y is new, therefore previous fits are invalid
        lcalc = False 'changed normalization of active array, come in with linecalculated = F
        ' Sets bit 4 and keeps the other dftype flags.
        dftype = dftype Or &H4 'flag that smoothed data is new
        Clrwndw()
        RebuildDataColumns(0) 'find the x-y limits of active arrays
        setup()
    End Sub
    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'program is about to be closed
        If logctrl = 1 Then 'this flag gets reset in Logresults
            TrendTextBox.Text = "Goodbye"
            ' The flag is cleared before logging, so results are written once at close.
            logctrl = 0
            logresults(99)
        End If
    End Sub

    Private Sub StepBtn_Mouseup(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles StepBtn.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' A right click passes -1 to IterFit, which reverts the last iteration.
            IterFit(-1)
            TrendTextBox.Text = "Last iteration has been cancelled and parameters returned to their values on the previous iteration."
        End If
    End Sub
End Class
