Imports System.IO

''' <summary>The Data entry, File, Edit and Help jobs, driven as a user drives them.</summary>
Public Class FileEditTests
    ''' <summary>Answers a Mono file dialog: types the path into its file name box and clicks the button.</summary>
    Private Shared Function FileName(path As String, button As String) As Action(Of Form)
        Return Sub(w)
                   For Each c As ComboBox In Boxes(w)
                       If c.DropDownStyle = ComboBoxStyle.DropDown Then c.Text = path
                   Next
                   UI.Click(w, button)
               End Sub
    End Function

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
        Dim d = Path.Combine(Path.GetTempPath(), "cf-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Dim lines = UI.Sigmoid(40, 1, 5, 10, 1, 0.05).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        File.WriteAllText(Path.Combine(d, "sig.txt"), "Sigmoid run 7" & vbCrLf & String.Join(vbCrLf, lines.Take(20)) & vbCrLf & "NaN NaN" & vbCrLf & String.Join(vbCrLf, lines.Skip(20)) & vbCrLf)
        File.WriteAllText(Path.Combine(d, "sigw.txt"), String.Join(vbCrLf, lines.Select(Function(l, i) l.Replace(" ", vbTab) & vbTab & (1 + i Mod 3) & ".0")) & vbCrLf)
        Return d
    End Function

    ''' <summary>The recent-files list the program reads at start, written fresh.</summary>
    Private Shared Sub RecentList(text As String)
        File.WriteAllText(Path.Combine(Application.UserAppDataPath, "LDfiles.txt"), text)
    End Sub

    <Fact>
    Public Sub OpenReadsTheFileAndListsItFirstAmongTheRecentFiles()
        Dim d = Folder()
        RecentList("")
        Dim f = UI.Start()
        Try
            UI.Answering(Sub() f.MenuFileOpen.PerformClick(), FileName(Path.Combine(d, "sig.txt"), "Open"))
            Assert.Equal(42, f.UnparsedLV.Items.Count)
            f.DataOKBtn.PerformClick()
            Application.DoEvents()
            Assert.Equal(40, f.DataLV.Items.Count)
            Assert.True(f.MenuLastOpen1.Visible)
            Assert.Equal(Path.Combine(d, "sig.txt"), f.MenuLastOpen1.Text)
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
            Clipboard.SetText("Sigmoid run 7" & vbCrLf & UI.Sigmoid(30, 1, 5, 10, 1, 0.05) & "NaN NaN" & vbCrLf)
            f.MenuEditPaste.PerformClick()
            f.DataOKBtn.PerformClick()
            Application.DoEvents()
            Assert.Equal(32, f.DataLV.Items.Count)
            Assert.Equal("NaN", f.DataLV.Items(31).SubItems(1).Text)
            f.DataLV.Items(5).Selected = True
            GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f.DataLV, {EventArgs.Empty})
            Assert.Equal(31, f.UnparsedLV.Items.Count)
            f.DataOKBtn.PerformClick()
            Application.DoEvents()
            Assert.Equal(29, f.DataLV.Items.Count)
            Assert.Equal("TALDEMEX Version 1.21  Sigmoid run 7", f.Text)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TheWRadioButtonMakesTheThirdColumnTheWeights()
        Dim f = UI.Start()
        Try
            f.TextBox1.Text = "1 2 0.5" & vbCrLf & "2 4 1.5" & vbCrLf & "3 5 2.5" & vbCrLf & "4 7 3.5"
            f.DataOKBtn.PerformClick()
            Application.DoEvents()
            Assert.True(f.WGroupBox.Visible)
            f.RBtnW3.PerformClick()
            f.DataOKBtn.PerformClick()
            Application.DoEvents()
            Assert.Equal("1.50", f.DataLV.Items(1).SubItems(3).Text)
            Assert.Equal(New Double() {0.5, 1.5, 2.5, 3.5}, UI.GetField(f, "Weights"))
        Finally
            f.Dispose()
        End Try
    End Sub
End Class
