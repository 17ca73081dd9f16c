''' <summary>The parameter value dialog and the statistics options dialog, opened as a user opens them.</summary>
Public Class DialogTests
    <Fact>
    Public Sub DoubleClickingARowSetsTheTypedValue()
        Dim f = UI.Start()
        Try
            UI.Enter(f, UI.Sigmoid(30, 10, 2, 5, 0.5, 0.01))
            Dim at As Point
            Dim fits As Boolean
            ' Opens the value dialog by calling the protected OnDoubleClick on row 0. The answer
            ' records where the dialog stands and whether its OK button lies inside the client
            ' area, then types 7.25 and clicks OK.
            UI.Answering(Sub() UI.ClickRow(f.ParListView, 0, "OnDoubleClick"), New Action(Of Form)(Sub(w)
                                                                            at = w.Location
                                                                            fits = CType(w, ValueInputDialog).OK_Button.Bottom <= w.ClientSize.Height
                                                                            CType(w, ValueInputDialog).TextBox1.Text = "7.25"
                                                                            UI.Click(w, "OK")
                                                                        End Sub))
            ' The only window seen has the title A once trimmed, the first parameter's name.
            Assert.Equal("A", Trim(UI.Seen.Single()))
            Assert.Equal(Form1.pdlgloc, at)
            Assert.True(fits)
            ' The typed value reaches the first coefficient and column 2 of the row, and setting
            ' it unchecks the row.
            Assert.Equal(7.25, CDbl(CType(UI.GetField(f, "Coefficients"), Array).GetValue(0)), 5)
            Assert.Equal(7.25, Val(f.ParListView.Items(0).SubItems(2).Text))
            Assert.False(f.ParListView.Items(0).Checked)
        Finally
            UI.Close(f)
        End Try
    End Sub

    <Fact>
    Public Sub CancelKeepsTheValue()
        Dim f = UI.Start()
        Try
            UI.Enter(f, UI.Sigmoid(30, 10, 2, 5, 0.5, 0.01))
            Dim before = f.ParListView.Items(1).SubItems(2).Text
            ' Cancelling the dialog must leave column 2 of row 1 as it was.
            UI.Answering(Sub() UI.ClickRow(f.ParListView, 1, "OnDoubleClick"), "Cancel")
            Assert.Equal(before, f.ParListView.Items(1).SubItems(2).Text)
        Finally
            UI.Close(f)
        End Try
    End Sub

    <Fact>
    Public Sub StatisticsRunsTheSetsToItsSummary()
        Dim f = UI.Fitted(UI.Sigmoid(30, 10, 2, 5, 0.5, 0.05))
        Try
            ' UI.Options fills the statistics options with these strings and clicks Run. The 5 is
            ' the set count the summary then reports.
            UI.Answering(Sub() f.MenuToolsStatistics.PerformClick(), UI.Options("5", "0.05", "0", "Run"))
            Assert.Contains("Summary of the analysis of 5 sets", f.TrendTextBox.Text)
        Finally
            UI.Close(f)
        End Try
    End Sub

    <Fact>
    Public Sub StatisticsCancelLeavesAllAsItWas()
        Dim f = UI.Start()
        Try
            UI.Enter(f, UI.Sigmoid(30, 10, 2, 5, 0.5, 0.05))
            Dim notes = f.TrendTextBox.Text
            ' Clone keeps a separate copy, so the comparison also catches changes made in place to
            ' YData.
            Dim y = CType(CType(UI.GetField(f, "YData"), Array).Clone(), Array)
            ' Set beforehand, so the check shows that Cancel did not store the 5 typed into the
            ' dialog.
            Form1.nsetstr = "7"
            UI.Answering(Sub() f.MenuToolsStatistics.PerformClick(), UI.Options("5", "0.05", "0", "Cancel"))
            Assert.Equal(notes, f.TrendTextBox.Text)
            Assert.Equal(y, CType(UI.GetField(f, "YData"), Array))
            Assert.Equal("7", Form1.nsetstr)
        Finally
            UI.Close(f)
        End Try
    End Sub

    <Fact>
    Public Sub StatisticsRefusesFewerThanOneSet()
        Dim f = UI.Start()
        Try
            UI.Enter(f, UI.Sigmoid(30, 10, 2, 5, 0.5, 0.05))
            Dim stillOpen As Boolean
            ' Clicked after the timer's tick, so that the tick can answer the message box.
            Dim answer As Action(Of Form) = Sub(w) w.BeginInvoke(New MethodInvoker(Sub()
                                                                            UI.Options("0", "0.05", "0", "Run")(w)
                                                                            ' This is True only while the dialog is still
                                                                            ' visible with no result after Run with 0 sets, that
                                                                            ' is, when it refused to close.
                                                                            stillOpen = w.Visible And w.DialogResult = DialogResult.None
                                                                            UI.Click(w, "Cancel")
                                                                        End Sub))
            ' OK answers the message box that the refusal shows.
            UI.Answering(Sub() f.MenuToolsStatistics.PerformClick(), answer, "OK")
            Assert.True(stillOpen)
            ' The options window and that message box are the only windows seen.
            Assert.Equal(2, UI.Seen.Count)
        Finally
            UI.Close(f)
        End Try
    End Sub
End Class
