Imports System.IO

''' <summary>The Data entry, File, Edit and Help jobs, driven as a user drives them.</summary>
Public Class FileEditTests
    ''' <summary>Answers a Mono file dialog: types the path into its file name box and clicks the button.</summary>
    Private Shared Function FileName(path As String, button As String) As Action(Of Form)
        ' Sets every editable (DropDown style) combo box in the window to the path, which reaches
        ' the file name box however deeply it is nested. Drop-down lists are skipped. It then
        ' clicks the named button.
        Return Sub(w)
                   For Each c As ComboBox In Boxes(w)
                       If c.DropDownStyle = ComboBoxStyle.DropDown Then c.Text = path
                   Next
                   UI.Click(w, button)
               End Sub
    End Function

    ''' <summary>
    ''' A depth-first walk over all descendants. It recurses into every child, combo boxes included,
    ''' so a box at any depth is yielded.
    ''' </summary>
    Private Shared Iterator Function Boxes(w As Control) As IEnumerable(Of ComboBox)
        For Each c As Control In w.Controls
            If TypeOf c Is ComboBox Then Yield CType(c, ComboBox)
            For Each b In Boxes(c)
                Yield b
            Next
        Next
    End Function

    ''' <summary>A folder of its own with sig.txt (a title line and a NaN line) and sigw.txt (a weight column).</summary>
    Private Shared Function Folder() As String
        ' Each call makes a folder of its own, so tests never share data files. The callers delete
        ' it in Finally.
        Dim d = Path.Combine(Path.GetTempPath(), "cf-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        ' Mono's file dialog, reopened in a Desktop folder that does not exist, opens nothing.
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
        ' Splitting on CR and LF with empty entries removed turns each CRLF into one break,
        ' leaving the 40 data lines.
        Dim lines = UI.Sigmoid(40, 1, 5, 10, 1, 0.05).Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        ' The file holds the title, 20 lines, the NaN line and the other 20: 42 lines, the count
        ' the open test expects in the unparsed list.
        File.WriteAllText(Path.Combine(d, "sig.txt"), "Sigmoid run 7" & vbCrLf & String.Join(vbCrLf, lines.Take(20)) & vbCrLf & "NaN NaN" & vbCrLf & String.Join(vbCrLf, lines.Skip(20)) & vbCrLf)
        ' Tabs replace the spaces, and a third column of 1 + i Mod 3 is added: rows 0, 1 and 2 get
        ' 1.0, 2.0 and 3.0, and the cycle repeats.
        File.WriteAllText(Path.Combine(d, "sigw.txt"), String.Join(vbCrLf, lines.Select(Function(l, i) l.Replace(" ", vbTab) & vbTab & (1 + i Mod 3) & ".0")) & vbCrLf)
        Return d
    End Function

    ''' <summary>The recent-files list the program reads at start, written fresh.</summary>
    Private Shared Sub RecentList(text As String)
        ' Tests write this before UI.Start so the form reads it on starting. They write it empty
        ' in Finally so the next test starts with no entries.
        File.WriteAllText(Path.Combine(Application.UserAppDataPath, "LDfiles.txt"), text)
    End Sub

    <Fact>
    Public Sub OpenReadsTheFileAndListsItFirstAmongTheRecentFiles()
        Dim d = Folder()
        ' Five entries; the last, longer than the new one, drops off the list.
        RecentList("1" & vbTab & "2" & vbTab & "0" & vbCrLf & String.Concat(Enumerable.Range(1, 5).Select(Function(i) "1" & vbTab & "2" & vbTab & "0" & vbTab & Path.Combine(d, New String("x"c, 40 * i)) & vbCrLf)))
        Dim f = UI.Start()
        Try
            UI.Answering(Sub() f.MenuFileOpen.PerformClick(), FileName(Path.Combine(d, "sig.txt"), "Open"))
            ' The title, the 40 data lines and the NaN line all wait unparsed until DataOKBtn is
            ' clicked.
            Assert.Equal(42, f.UnparsedLV.Items.Count)
            f.DataOKBtn.PerformClick()
            ' Lets the window messages left queued by the OK click be handled before the checks.
            Application.DoEvents()
            Assert.Equal(40, f.DataLV.Items.Count)
            Assert.True(f.MenuLastOpen1.Visible)
            Assert.Equal(Path.Combine(d, "sig.txt"), f.MenuLastOpen1.Text)
            ' A first line plus five entries: the new file is added at the top and one old entry
            ' is gone.
            Assert.Equal(6, File.ReadAllLines(Path.Combine(Application.UserAppDataPath, "LDfiles.txt")).Length)
        Finally
            f.Dispose()
            RecentList("")
            Directory.Delete(d, True)
        End Try
    End Sub

    <Fact>
    Public Sub PastedTextWithATitleLineTakesTheTitleAndADoubleClickDropsALine()
        Dim f = UI.Start()
        Try
            ' Copied in another program, with LF line ends.
            Dim text = "Sigmoid run 7" & vbLf & UI.Sigmoid(30, 1, 5, 10, 1, 0.05).Replace(vbCrLf, vbLf) & "NaN NaN" & vbLf
            ' xclip puts the text on the X clipboard. Redirecting its standard input needs
            ' UseShellExecute off, and closing that input ends what xclip reads, so WaitForExit
            ' returns before the paste.
            Using xclip = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("xclip", "-selection clipboard") With {.UseShellExecute = False, .RedirectStandardInput = True})
                xclip.StandardInput.Write(text)
                xclip.StandardInput.Close()
                xclip.WaitForExit()
            End Using
            f.MenuEditPaste.PerformClick()
            UI.Answering(Sub() f.DataOKBtn.PerformClick())
            Assert.Equal(32, f.DataLV.Items.Count)
            ' The LF-only text is still read one line per row, and the NaN line is kept as the
            ' last row with NaN in its Y column.
            Assert.Equal("NaN", f.DataLV.Items(31).SubItems(1).Text)
            f.DataLV.Items(5).Selected = True
            ' OnDoubleClick is protected, so it is called through reflection with row 5 selected.
            ' The data go back to the unparsed list one line short.
            GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f.DataLV, {EventArgs.Empty})
            Assert.Equal(31, f.UnparsedLV.Items.Count)
            f.DataOKBtn.PerformClick()
            Application.DoEvents()
            Assert.Equal(29, f.DataLV.Items.Count)
            ' After parsing again, the caption ends with the version and the title line.
            Assert.EndsWith(" Version 1.21  Sigmoid run 7", f.Text)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TheWRadioButtonMakesTheThirdColumnTheWeights()
        ' The last list was written after data of two columns: no weight column.
        RecentList("1" & vbTab & "2" & vbTab & "-1" & vbCrLf)
        Dim f = UI.Start()
        Try
            ' Tabs, leading spaces and single spaces are mixed, and each separates the three
            ' columns, as the 0.5 read into column 2 shows.
            f.TextBox1.Text = "1" & vbTab & "   2" & vbTab & " 0.5" & vbCrLf & "2 4 1.5" & vbCrLf & "3 5 2.5" & vbCrLf & "4 7 3.5"
            f.DataOKBtn.PerformClick()
            Application.DoEvents()
            Assert.True(f.WGroupBox.Visible)
            Assert.Equal("0.5", f.UnparsedLV.Items(0).SubItems(2).Text.Trim())
            Assert.False(f.RBtnW1.Checked)
            f.RBtnW3.PerformClick()
            f.DataOKBtn.PerformClick()
            Application.DoEvents()
            ' Weights show as a fourth list column with two decimals, and the Weights field holds
            ' the third column's values.
            Assert.Equal("1.50", f.DataLV.Items(1).SubItems(3).Text)
            Assert.Equal(New Double() {0.5, 1.5, 2.5, 3.5}, UI.GetField(f, "Weights"))
        Finally
            f.Dispose()
            RecentList("")
        End Try
    End Sub

    <Fact>
    Public Sub ARecentFileOpensWithItsColumnChoice()
        Dim d = Folder()
        Dim sigw = Path.Combine(d, "sigw.txt")
        ' The first line has no path. The two entries after it hold three numbers and sigw.txt,
        ' and menu item 1 shows the first of those entries.
        RecentList("1" & vbTab & "2" & vbTab & "3" & vbCrLf & "1" & vbTab & "2" & vbTab & "3" & vbTab & sigw & vbCrLf & "1" & vbTab & "3" & vbTab & "0" & vbTab & sigw & vbCrLf)
        Dim f = UI.Start()
        Try
            Assert.Equal(sigw, f.MenuLastOpen1.Text)
            f.MenuLastOpen1.PerformClick()
            ' Opening the 1 2 3 entry checks W3, so the third column becomes the weights.
            Assert.True(f.RBtnW3.Checked)
            f.DataOKBtn.PerformClick()
            Application.DoEvents()
            Assert.Equal(40, f.DataLV.Items.Count)
            ' Row 2's weight is 1 + 2 Mod 3 = 3, shown with two decimals.
            Assert.Equal("3.00", f.DataLV.Items(2).SubItems(3).Text)
            ' The second entry takes the last of the three columns as Y.
            f.MenuLastOpen2.PerformClick()
            Assert.True(f.RBtnY3.Checked)
        Finally
            f.Dispose()
            RecentList("")
            Directory.Delete(d, True)
        End Try
    End Sub

    <Fact>
    Public Sub SaveWritesTheDataShown()
        Dim d = Folder()
        Dim f = UI.Start()
        Try
            UI.Enter(f, "1 2.5" & vbCrLf & "2 4.0" & vbCrLf & "3 5.5" & vbCrLf & "4 7.0")
            ' The save dialog gets out.txt and Save, then OK answers the message that follows.
            UI.Answering(Sub() f.MenuFileSave.PerformClick(), FileName(Path.Combine(d, "out.txt"), "Save"), "OK")
            ' Each line is X, a single space, and Y with two decimals.
            Assert.Equal({"1 2.50", "2 4.00", "3 5.50", "4 7.00"}, File.ReadAllLines(Path.Combine(d, "out.txt")))
            Assert.Equal(Path.Combine(d, "out.txt"), f.Text)
        Finally
            f.Dispose()
            RecentList("")
            Directory.Delete(d, True)
        End Try
    End Sub

    <Fact>
    Public Sub NewOffersToSaveTypedDataAndShowsAnEmptyInputBox()
        Dim f = UI.Start()
        Try
            UI.Enter(f, UI.Sigmoid(30, 1, 5, 10, 1, 0.05))
            ' No declines saving the typed data. That question is the only window, and the form
            ' returns to an empty, visible input box.
            UI.Answering(Sub() f.MenuFileNew.PerformClick(), "No")
            Assert.Equal(1, UI.Seen.Count)
            Assert.True(f.TextBox1.Visible)
            Assert.Equal("", f.TextBox1.Text)
            Assert.False(f.DataLV.Visible)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ClosingWithNormalizedDataOffersToSaveThem()
        Dim d = Folder()
        RecentList("1" & vbTab & "2" & vbTab & "0" & vbCrLf & "1" & vbTab & "2" & vbTab & "0" & vbTab & Path.Combine(d, "sig.txt") & vbCrLf)
        Dim f = UI.Start()
        Try
            f.MenuLastOpen1.PerformClick()
            f.DataOKBtn.PerformClick()
            Application.DoEvents()
            ' Normalizing changes the data, so closing asks whether to save them. No lets the form
            ' close after that one question.
            f.MenuEditNormY.PerformClick()
            UI.Answering(Sub() f.Close(), "No")
            Assert.Equal(1, UI.Seen.Count)
        Finally
            f.Dispose()
            RecentList("")
            Directory.Delete(d, True)
        End Try
    End Sub

    <Fact>
    Public Sub EditDataPutsTheDataBackInTheInputBox()
        Dim f = UI.Start()
        Try
            UI.Enter(f, "1 2" & vbCrLf & "2 4" & vbCrLf & "3 5" & vbCrLf & "4 7")
            f.MenuEditReedit.PerformClick()
            Assert.Equal("Edit data in text box below", f.InputLabel.Text)
            ' Re-editing writes the data back one point per line, tab separated.
            Assert.Equal("4" & vbTab & "7", f.TextBox1.Lines(3))
            ' Only the last line holds a 7, so this changes just the Y of point 3.
            UI.Enter(f, f.TextBox1.Text.Replace("7", "8"))
            Assert.Equal(8.0, UI.GetField(f, "YData")(3))
            Assert.Equal(4, f.DataLV.Items.Count)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub InterchangeMakesYTheX()
        Dim f = UI.Start()
        Try
            UI.Enter(f, "1 2" & vbCrLf & "2 4" & vbCrLf & "3 5" & vbCrLf & "4 7")
            ' Yes confirms the interchange, so the old Y values become X and the list's X column
            ' shows them.
            UI.Answering(Sub() f.MenuEditIXY.PerformClick(), "Yes")
            Assert.Equal(New Double() {2, 4, 5, 7}, UI.GetField(f, "XData"))
            Assert.Equal("2", f.DataLV.Items(0).SubItems(1).Text)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ReassignChoosesTheColumnsAgain()
        Dim f = UI.Start()
        Try
            UI.Enter(f, "1 2 0.5" & vbCrLf & "2 4 1.5" & vbCrLf & "3 5 2.5" & vbCrLf & "4 7 3.5")
            ' The reassign item is offered once the data have three columns.
            Assert.True(f.MenuEditReassign.Visible)
            f.MenuEditReassign.PerformClick()
            f.RBtnY3.PerformClick()
            f.DataOKBtn.PerformClick()
            Application.DoEvents()
            Assert.Equal(New Double() {0.5, 1.5, 2.5, 3.5}, UI.GetField(f, "YData"))
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub CancelEmptiesTheInputBoxAndDataTypedNextArePlotted()
        Dim f = UI.Start()
        Try
            f.TextBox1.Text = "1 2"
            f.DataCancelBtn.PerformClick()
            Assert.False(f.DataOKBtn.Visible)
            Assert.Equal("", f.TextBox1.Text)
            ' Typing data again brings the OK button back.
            f.TextBox1.Text = "1 2" & vbCrLf & "2 4" & vbCrLf & "3 5" & vbCrLf & "4 7"
            Assert.True(f.DataOKBtn.Visible)
            UI.Enter(f, f.TextBox1.Text)
            Assert.Equal(4, f.DataLV.Items.Count)
            Assert.True(UI.GetField(f, "lgrph"))
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub NormalizeYScalesYFromZeroToOne()
        Dim f = UI.Start()
        Try
            ' Whole-number counts, from 0 to 500.
            Dim counts = Enumerable.Range(0, 30).Select(Function(i) CInt(500 / (1 + Math.Exp((15 - i) / 2)) + i Mod 3)).ToArray()
            UI.Enter(f, String.Join(vbCrLf, counts.Select(Function(y, i) 100 + i & " " & y)))
            f.MenuEditNormY.PerformClick()
            ' Expected values are (y - min)/(max - min), so the smallest count maps to 0 and the
            ' largest to 1.
            Dim norm = counts.Select(Function(y) (y - counts.Min()) / (counts.Max() - counts.Min())).ToArray()
            Assert.Equal(norm, UI.GetField(f, "YData"))
            Assert.Equal(norm(10), CDbl(f.DataLV.Items(10).SubItems(2).Text), 6)
            UI.Answering(Sub() f.StartBtn.PerformClick())
            UI.Answering(Sub() f.ContinueBtn.PerformClick())
            ' Estimating and then continuing must converge on the normalized data.
            Assert.Contains("converged", f.TrendTextBox.Text)
            Assert.Contains("Minimum precision of X = 1 and", f.TrendTextBox.Text)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub CopyDataPutsTheDataShownOnTheClipboard()
        Dim f = UI.Start()
        Try
            UI.Enter(f, "1 2.5" & vbCrLf & "2 4.0" & vbCrLf & "3 5.5" & vbCrLf & "4 7.0")
            UI.Answering(Sub() f.MenuCopyData.PerformClick(), "OK")
            ' Tab-separated lines with Y to two decimals, each ended by CRLF, the last one
            ' included.
            Assert.Equal("1" & vbTab & "2.50" & vbCrLf & "2" & vbTab & "4.00" & vbCrLf & "3" & vbTab & "5.50" & vbCrLf & "4" & vbTab & "7.00" & vbCrLf, Clipboard.GetText())
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub HelpFindsItsFileInTheWorkingDirectory()
        Dim here = Environment.CurrentDirectory
        ' Four levels above the test assembly's folder lies the program's build output, which
        ' holds lfpfhelp.chm. The working directory is set there before UI.Start and restored in
        ' Finally.
        Environment.CurrentDirectory = Path.Combine(Path.GetDirectoryName(GetType(FileEditTests).Assembly.Location), "../../../../src/bin/Debug/net48")
        Dim f = UI.Start()
        Try
            Assert.True(File.Exists(Path.Combine(UI.GetField(f, "LFPFpath"), "lfpfhelp.chm")))
            UI.Answering(Sub() f.MenuHelp.PerformClick())
        Finally
            f.Dispose()
            Environment.CurrentDirectory = here
        End Try
    End Sub

    <Fact>
    Public Sub CopyResultsPutsTheFitOnTheClipboard()
        Dim f = UI.Fitted(UI.Sigmoid(40, 1, 5, 10, 1, 0.05))
        Try
            Assert.True(f.MenuCopyResults.Enabled)
            UI.Answering(Sub() f.MenuCopyResults.PerformClick(), "OK")
            Dim s = Clipboard.GetText()
            Assert.Contains(" Version 1.21  Untitled Data", s)
            ' 40 points less the 5 fitted parameters give 35 degrees of freedom.
            Assert.Contains("limits and  35 degrees of freedom", s)
            ' The Xo line repeats the value shown in row 2 of the parameter list.
            Assert.Contains("Xo" & vbTab & "=" & vbTab & f.ParListView.Items(2).SubItems(2).Text & vbTab & "±", s)
            Dim table = s.Substring(s.IndexOf("X" & vbTab & "Y(obs)" & vbTab & "Y(calc)")).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            ' The header line plus 40 rows, one per point.
            Assert.Equal(41, table.Length)
            Assert.StartsWith("15.000000" & vbTab & "4.742890" & vbTab & "4.71", table(40))
        Finally
            f.Dispose()
        End Try
    End Sub
End Class
