Imports System.Reflection

Public Class InterfaceTests
    ' UI.Sigmoid's d0 is half the model's Do, so these data have A = 1, B = 11, Xo = 5, Do = 1, Q = 0.
    Private ReadOnly Data As String = UI.Sigmoid(101, 1, 11, 5, 0.5, 0.02)

    ''' <summary>
    ''' The tests write coefficients into this array and read results from it, so they rely on it
    ''' being the form's own array.
    ''' </summary>
    Private Shared Function C(f As Form1) As Double()
        Return CType(UI.GetField(f, "Coefficients"), Double())
    End Function

    <Fact>
    Public Sub EstimateThenConvergeReturnsTheKnownSigmoid()
        Dim f = UI.Start()
        Try
            UI.Enter(f, Data)
            UI.Answering(Sub() f.StartBtn.PerformClick())
            Assert.NotEqual("", f.ParListView.Items(3).SubItems(2).Text)
            ' The estimate alone puts Xo between 4.5 and 5.5.
            Assert.InRange(C(f)(2), 4.5, 5.5)
            UI.Answering(Sub() f.ContinueBtn.PerformClick())
            Dim tval = CSng(UI.GetField(f, "tval"))
            Dim u = CType(UI.GetField(f, "U"), Single())
            Dim known() As Double = {1, 11, 5, 1, 0}
            For i = 0 To 4
                ' Each converged coefficient must lie within tval times its uncertainty of the
                ' value the data were made with.
                Assert.InRange(C(f)(i), known(i) - tval * u(i), known(i) + tval * u(i))
            Next
            Assert.Contains("±", f.ParListView.Items(2).SubItems(3).Text)
            Assert.Contains("Width = 3.31", f.TrendTextBox.Text)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Theory>
    <InlineData(0.0)>
    <InlineData(0.8)>
    Public Sub DelxBoundsAreTolAndOneMinusTolComplete(q As Double)
        Dim f = UI.Start()
        Try
            Dim c0 = C(f)
            c0(0) = 0 : c0(1) = 10 : c0(2) = 5 : c0(3) = 1 : c0(4) = q
            ' With tolerance 0.1, the transition bounds are where fraccom gives 10 and 90 percent
            ' complete. This is checked to one decimal place for both a zero and a nonzero Q.
            UI.Run(f, "DELX", 0.1F, 0)
            UI.SetField(f, "XVAL", CDbl(UI.GetField(f, "XTransitionMin")))
            Assert.Equal(10, CSng(UI.Run(f, "fraccom")), 1)
            UI.SetField(f, "XVAL", CDbl(UI.GetField(f, "XTransitionMax")))
            Assert.Equal(90, CSng(UI.Run(f, "fraccom")), 1)
            Assert.Equal(CSng(q), CSng(UI.GetField(f, "QD0")), 5)
            ' QD0 takes Q. ETA is 0 for Q = 0 and negative for Q = 0.8.
            If q = 0 Then Assert.Equal(0, CSng(UI.GetField(f, "ETA")), 5) Else Assert.True(CSng(UI.GetField(f, "ETA")) < 0)
            ' Odd tolerances and a zero Do return without an error.
            For Each t In {0.0F, 0.7F, Single.NaN, -1.0F}
                UI.Run(f, "DELX", t, 0)
            Next
            c0(3) = 0
            UI.Run(f, "DELX", 0.1F, 0)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub StepThenRightClickRestoresEveryParameter()
        Dim f = UI.Start()
        Try
            UI.Enter(f, Data)
            UI.Answering(Sub() f.StartBtn.PerformClick())
            Dim before = CType(C(f).Clone(), Double())
            UI.Answering(Sub() f.StepBtn.PerformClick())
            Assert.NotEqual(before(0), C(f)(0))
            ' OnMouseDown is protected, so reflection sends a right button press to the Step
            ' button. Afterwards every coefficient equals its value before the step.
            GetType(Control).GetMethod("OnMouseDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f.StepBtn, {New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)})
            Assert.Equal(before, C(f))
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub C2MidpointInterpolatesTheCrossingOfTheMidLevel()
        Dim f = UI.Start()
        Try
            UI.Enter(f, "1 0" & vbCrLf & "2 0" & vbCrLf & "3 2" & vbCrLf & "4 10" & vbCrLf & "5 10" & vbCrLf & "6 10" & vbCrLf)
            Dim c0 = C(f)
            c0(0) = 0 : c0(1) = 10
            ' With A = 0 and B = 10 the mid level is 5. Between points 2 (3, 2) and 3 (4, 10) it
            ' is crossed at 3 + (5 - 2)/(10 - 2) = 3.375.
            UI.Run(f, "C2Midpoint", 2, 3)
            Assert.Equal(3.375, c0(2), 6)
            ' A pair that does not straddle the mid level gives its average.
            UI.Run(f, "C2Midpoint", 0, 1)
            ' Points 0 and 1 both have Y = 0, so Xo is (1 + 2)/2.
            Assert.Equal(1.5, c0(2), 6)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub EstimateFromTheSelectionBoxAfterZoomingIn()
        Dim f = UI.Start()
        Try
            UI.Enter(f, Data)
            ' Zoom in on points 10 to 100, then a box from the first to the last of them.
            UI.SetField(f, "isbxlo", 10) : UI.SetField(f, "isbxhi", 100)
            UI.SetField(f, "xsbx1", 2.99F) : UI.SetField(f, "xsbx2", 7.51F)
            UI.Run(f, "zoominsetup")
            f.MenuViewSelectBox.Checked = True
            UI.Answering(Sub() f.StartBtn.PerformClick())
            Dim y = CType(UI.GetField(f, "YData"), Double())
            ' With the box on, the estimates of A and B are the Y values of points 10 and 100,
            ' compared as Single.
            Assert.Equal(CSng(y(10)), CSng(C(f)(0)))
            Assert.Equal(CSng(y(100)), CSng(C(f)(1)))
            Assert.InRange(C(f)(2), 4.5, 5.5)
        Finally
            f.Dispose()
        End Try
    End Sub
End Class
