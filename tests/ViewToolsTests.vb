Public Class ViewToolsTests
    Private Shared ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
    Private Shared ReadOnly Black As Func(Of Color, Boolean) = Function(p) p.GetBrightness() < 0.3

    ''' <summary>Clicks a menu item, answers the windows that open, and lets the form repaint.</summary>
    Private Shared Sub Click(m As MenuItem, ParamArray answers() As Object)
        UI.Answering(Sub() m.PerformClick(), answers)
        For i = 1 To 3 : Application.DoEvents() : Next
    End Sub

    ''' <summary>The pixels of the plot area, or of r, that match the test, as the screen shows them.</summary>
    Private Shared Function Count(f As Form1, test As Func(Of Color, Boolean), Optional r As Rectangle = Nothing) As Integer
        Application.DoEvents()
        If r.IsEmpty Then r = UI.GetField(f, "xyarea")
        Dim n = 0
        Using b As New Bitmap(r.Width, r.Height), g = Graphics.FromImage(b)
            g.CopyFromScreen(f.PointToScreen(r.Location), Point.Empty, r.Size)
            For x = 0 To r.Width - 1
                For y = 0 To r.Height - 1
                    If test(b.GetPixel(x, y)) Then n += 1
                Next
            Next
        End Using
        Return n
    End Function

    Private Shared Function Rgb(c As Color) As Func(Of Color, Boolean)
        Return Function(p) p.ToArgb() = c.ToArgb()
    End Function

    ''' <summary>A sigmoid from 1 to 5 at X = 5 to 15, centred at 10 with Do = 2, plus a wave of the given size.</summary>
    Private Shared Function Data(n As Integer, wave As Double) As String
        Dim sb As New Text.StringBuilder
        For i = 0 To n - 1
            Dim x = 5 + 10 * i / (n - 1)
            Dim y = 1 + 4 / (1 + Math.Exp(-(x - 10) / 2)) + wave * Math.Sin(2 * Math.PI * (x - 10) / 2.5) + 0.02 * Math.Sin(7.3 * i)
            sb.AppendLine(x.ToString("0.0###", Inv) & " " & y.ToString("0.0####", Inv))
        Next
        Return sb.ToString()
    End Function

    <Fact>
    Public Sub ResidualsAndTrendsShowTheWaveLeftByTheFit()
        Dim f = UI.Fitted(Data(50, 0.15))
        Try
            Dim notes = f.TrendTextBox.Text
            Click(f.MenuViewResiduals)
            ' The axis now spans the residuals around 0, not the data from 1 to 5.
            Assert.InRange(CSng(UI.GetField(f, "ymin")), -0.5, 0)
            Assert.InRange(CSng(UI.GetField(f, "ymax")), 0, 0.5)
            Click(f.MenuViewTrends)
            Assert.Contains("were significant", f.TrendTextBox.Text)
            Assert.True(Count(f, Rgb(Color.FromArgb(0, 0, 224))) > 100)
            ' Unchecking Trends fits again and brings the notes back.
            Click(f.MenuViewTrends)
            Assert.Equal(notes.Substring(0, 30), f.TrendTextBox.Text.Substring(0, 30))
        Finally
            f.Dispose()
        End Try
        ' Eleven points less twice the five parameters leave no degree of freedom for the σ range.
        Dim g = UI.Fitted(Data(11, 0.15))
        Try
            Click(g.MenuViewResiduals)
            Click(g.MenuViewTrends)
            Assert.Contains("This analysis suggests", g.TrendTextBox.Text)
        Finally
            g.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ConnectErrorBarsAndConfidenceLimitsDrawOnTheGraph()
        Dim f = UI.Fitted(UI.Sigmoid(40, 1, 5, 10, 1, 0.1))
        Try
            Dim dots = Count(f, Black)
            Click(f.MenuViewConnect)
            Assert.True(Count(f, Black) > dots + 200)
            Click(f.MenuViewConnect)
            Assert.Equal(0, Count(f, Rgb(Color.DarkGray)))
            Click(f.MenuViewErrorBars)
            Assert.True(Count(f, Rgb(Color.DarkGray)) > 40)
            Click(f.MenuViewErrorBars)
            Click(f.MenuViewCLimits)
            Assert.True(Count(f, Rgb(Color.FromArgb(240, 224, 224))) > 100)
            For Each l In {f.CILbl, f.TValLbl, f.NValLbl}
                Assert.True(Count(f, Black, l.Bounds) > 20, l.Text)
            Next
            ' The σ range is two-sided: with 35 degrees of freedom the chi-square values are 20.569
            ' and 53.203 at 95%, and 22.465 and 49.802 at 90%.
            Dim ratio = Function()
                            Dim v = f.ChiSqBox.Text.Split("<"c)
                            Return Double.Parse(v(2), Inv) / Double.Parse(v(0), Inv)
                        End Function
            Assert.Equal(Math.Sqrt(53.203 / 20.569), ratio(), 2)
            f.CIVal.Text = "0.9"
            Assert.Equal(Math.Sqrt(49.802 / 22.465), ratio(), 2)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub IdentifyOutliersFindsTheOnePointMovedAway()
        Dim lines = Data(40, 0).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim xy = lines(20).Split(" "c)
        lines(20) = xy(0) & " " & (Double.Parse(xy(1), Inv) + 1).ToString(Inv)
        Dim f = UI.Fitted(String.Join(vbLf, lines))
        Try
            Click(f.MenuViewOutliers)
            Assert.Equal(0, CType(UI.GetField(f, "ifout"), Integer())(20))
            Assert.StartsWith("Excluding 1 possible outlier,", f.StdDev2Box.Text)
            Assert.True(f.OutRptBox.Visible)
            Click(f.MenuViewOutliers)
            Assert.False(f.OutRptBox.Visible)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AsymptotesDerivativeAndDDrawTheirCurves()
        Dim f = UI.Fitted(UI.Sigmoid(40, 1, 5, 10, 1, 0.1))
        Try
            Click(f.MenuViewBaseline)
            Assert.True(Count(f, Rgb(Color.DarkGray)) > 300)
            Click(f.MenuViewBaseline)
            ' The parameter picked in the list names the derivative; Do offers D when Q is not 0.
            UI.ClickRow(f.ParListView, 0)
            Assert.Equal("Draw dY/dA", f.MenuViewDrawDYDC.Text)
            Click(f.MenuViewDrawDYDC)
            Assert.True(Count(f, Rgb(Color.DarkRed)) > 300)
            ' Deselecting the row takes the curve away, and the next paint goes on without it.
            UI.ClickRow(f.ParListView, -1)
            Click(f.MenuViewConnect)
            Assert.Equal(0, Count(f, Rgb(Color.DarkRed)))
            UI.ClickRow(f.ParListView, 3)
            Assert.True(f.MenuViewDrawD.Visible)
            Click(f.MenuViewDrawD)
            Assert.True(Count(f, Rgb(Color.Blue)) > 300)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub DoubleClickedPointIsIgnoredAndDrawnDimAsAnXOrAPixel()
        Dim f = UI.Fitted(Data(40, 0))
        Try
            ' The summary of a fit, put on the clipboard, lists excluded data only when there are some.
            Assert.DoesNotContain("EXCLUDED", Clipboard.GetText())
            UI.ClickRow(f.DataLV, 5, "OnDoubleClick")
            Assert.Equal(0, CType(UI.GetField(f, "infit"), Integer())(5))
            UI.Answering(Sub() f.ContinueBtn.PerformClick())
            Assert.Contains("EXCLUDED from the fit." & vbCrLf & vbTab & "X = " & UI.GetField(f, "XStrings")(5) & "  Y", Clipboard.GetText())
            Assert.Equal(Color.LightGray, f.DataLV.Items(5).ForeColor)
            ' The point alone, in a box as wide as the X drawn over it.
            Dim p As Point = CType(UI.GetField(f, "dpt"), Point())(5)
            Dim w As Integer = UI.GetField(f, "idw")
            Dim box As New Rectangle(p.X - w, p.Y - w, 2 * w + 1, 2 * w + 1)
            For i = 1 To 3 : Application.DoEvents() : Next
            Assert.True(Count(f, Rgb(Color.LightGray), box) > 4)
            Click(f.MenuViewIgX)
            Assert.True(Count(f, Black, box) > 2 * w)
            Click(f.MenuViewIgPixel)
            Assert.InRange(Count(f, Black, box), 1, 4)
            Click(f.MenuViewIgDim)
            Assert.True(Count(f, Rgb(Color.LightGray), box) > 4)
        Finally
            f.Dispose()
        End Try
    End Sub
    <Fact>
    Public Sub AnalysisNotesShowTheNotesAndCopyThem()
        Dim f = UI.Fitted(Data(40, 0))
        Try
            Click(f.MenuViewANotes, "OK")
            Assert.Equal({"Analysis Notes"}, UI.Seen)
            Dim notes = f.TrendTextBox.Text
            Assert.Equal(notes.Substring(0, notes.IndexOf("Parameter values")), Clipboard.GetText())
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub RememberedDataAndCurveAreDrawnOverTheNextData()
        Dim f = UI.Fitted(UI.Sigmoid(40, 1, 5, 10, 1, 0.1))
        Try
            Click(f.MenuToolsRmbr)
            Assert.True(f.MenuViewMemD.Visible And f.MenuViewMemC.Visible)
            Click(f.MenuFileNew)
            UI.Enter(f, UI.Sigmoid(40, 1, 6, 11, 1.5, 0.1))
            UI.Answering(Sub() f.StartBtn.PerformClick())
            UI.Answering(Sub() f.ContinueBtn.PerformClick())
            Dim red = Count(f, Rgb(Color.Red))
            Click(f.MenuViewMemD)
            Assert.True(Count(f, Rgb(Color.Red)) > red + 200)
            Click(f.MenuViewMemC)
            Assert.True(Count(f, Rgb(Color.Blue)) > 300)
            Assert.Empty(UI.Seen)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub LogResultsKeepsEachFitAndClosesWhenUnchecked()
        Dim f = UI.Start()
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "log" & Guid.NewGuid().ToString("N")) & "/"
        IO.Directory.CreateDirectory(dir)
        Try
            UI.Enter(f, UI.Sigmoid(40, 1, 5, 10, 1, 0.1))
            UI.SetField(f, "outpath", dir)
            Click(f.MenuToolsLog)
            Dim log = dir & UI.GetField(f, "curdf") & "log"
            Assert.True(IO.File.Exists(log))
            UI.Answering(Sub() f.StartBtn.PerformClick())
            ' With A' and B' the fit finds them not significant and restarts without them.
            f.ABStartbox.Checked = True
            UI.Answering(Sub() f.ContinueBtn.PerformClick())
            Assert.Empty(UI.Seen)
            Dim size = New IO.FileInfo(log).Length
            UI.Answering(Sub() f.ContinueBtn.PerformClick())
            Assert.True(New IO.FileInfo(log).Length > size)
            Click(f.MenuToolsLog)
            Dim text = IO.File.ReadAllText(log)
            Assert.Contains("Restarting the fit holding A', B' or Q = 0", text)
            Assert.Equal(3, text.Split({"Analysis notes follow"}, StringSplitOptions.None).Length)
            ' Nothing holds the file open any more.
            Using New IO.FileStream(log, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)
            End Using
        Finally
            f.Dispose()
            IO.Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub SmoothedDataCanBeFittedAndRestored()
        Dim f = UI.Fitted(UI.Sigmoid(40, 1, 5, 10, 1, 0.1))
        Try
            Dim y0 = CType(CType(UI.GetField(f, "YData"), Double()).Clone(), Double())
            Click(f.MenuToolsSmooth, "Yes")
            ' Each point is the centre of a quadratic fitted to 9 points, 4 being dropped at each end.
            Assert.Equal(31, UI.GetField(f, "nval"))
            Dim c() As Integer = {-21, 14, 39, 54, 59, 54, 39, 14, -21}
            For i = 0 To 31
                Dim sg = 0.0
                For k = 0 To 8
                    sg += c(k) * y0(i + k) / 231
                Next
                Assert.Equal(sg, CType(UI.GetField(f, "YData"), Double())(i), 3)
            Next
            UI.Answering(Sub() f.ContinueBtn.PerformClick())
            Assert.StartsWith("Smoothed data being analyzed", f.TrendTextBox.Text)
            Click(f.MenuToolsRestore)
            Assert.Equal(39, UI.GetField(f, "nval"))
            Assert.Equal(y0, UI.GetField(f, "YData"))
            Assert.Equal(40, f.DataLV.Items.Count)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub StraightLineFitsTheDataAndShowsItsEquation()
        Dim f = UI.Start()
        Try
            UI.Enter(f, "1 2" & vbLf & "2 2.5" & vbLf & "3 3" & vbLf & "4 3.5" & vbLf & "5 4" & vbLf & "6 4.5")
            Click(f.MenuToolsXYLine)
            Assert.Equal("Y =  2 +  .5 (X -  1)", UI.GetField(f, "XYL_lbl"))
            Assert.True(Count(f, Rgb(Color.DarkGray)) > 100)
            Click(f.MenuToolsXYLine)
            Assert.Equal(0, Count(f, Rgb(Color.DarkGray)))
            ' New data do not show the line drawn over the old.
            Click(f.MenuToolsXYLine)
            UI.Answering(Sub() f.MenuFileNew.PerformClick(), "No")
            UI.Enter(f, "1 6" & vbLf & "2 5" & vbLf & "3 3" & vbLf & "4 2")
            Assert.Equal(0, Count(f, Rgb(Color.DarkGray)))
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub FitOfAStepEndingAtTheLastPointCompletes()
        ' Only the last point lies inside the step, so the interface found by the fit ends there.
        Dim sb As New Text.StringBuilder
        For i = 0 To 29
            sb.AppendLine(i + 1 & " " & (10 / (1 + Math.Exp(-(i - 28.98) / 0.15)) + 0.02 * Math.Sin(7.3 * i)).ToString("0.0###", Inv))
        Next
        Dim f = UI.Fitted(sb.ToString())
        Try
            Assert.Contains("converged", f.TrendTextBox.Text)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub StatisticsOfWeightedDataInAZoomedRangeWithXScatter()
        Dim f = UI.Start()
        Try
            ' X runs from -15 to -5, each point with weight 4; the range is zoomed to points 5 to 39.
            UI.Answering(Sub()
                             f.TextBox1.Text = UI.Sigmoid(40, 1, 5, -10, 1, 0.05).Replace(vbLf, " 4" & vbLf)
                             f.DataOKBtn.PerformClick()
                             f.RBtnW3.PerformClick()
                             f.DataOKBtn.PerformClick()
                         End Sub)
            f.MenuViewSelectBox.PerformClick()
            UI.Mouse(f, "OnMouseDown", UI.Pixel(f, -15.05))
            UI.Mouse(f, "OnMouseUp", UI.Pixel(f, -13.85))
            f.MenuViewZoomin.PerformClick()
            Assert.Equal(5, UI.GetField(f, "LowIndex"))
            UI.Answering(Sub() f.StartBtn.PerformClick())
            UI.Answering(Sub() f.ContinueBtn.PerformClick())
            UI.Answering(Sub() f.MenuToolsStatistics.PerformClick(), UI.Options("5", "0.05", "0.3", "Run"), "No")
            ' At the 80% level about a fifth of the residuals lie outside, as of the added errors.
            Dim line = f.TrendTextBox.Lines.First(Function(l) l.StartsWith(vbTab & "Outliers"))
            Assert.InRange(Double.Parse(line.Split(CChar(vbTab)).First(Function(c) c.EndsWith("%")).TrimEnd("%"c), Inv), 10, 30)
            ' No keeps the last data set, the 35 points of the range with their scattered X.
            Assert.Equal(34, UI.GetField(f, "nval"))
            Assert.Equal(35, CType(UI.GetField(f, "XData"), Double()).Take(35).Distinct().Count())
        Finally
            UI.Close(f)
        End Try
    End Sub
End Class
