''' <summary>
''' Drives Edit &gt; Save or Copy Graph on a form fitted to 40 sigmoid points and checks the result.
''' Copy points the form's file and output folders at a new temporary folder. It then passes
''' UI.Answering a list whose first entry fills in the copy options window and clicks its copy
''' button, and whose later entries answer the windows that follow, in order. Saved opens the one
''' PNG left in that folder. Each test checks UI.Seen and the image or the empty folder, then
''' deletes the folder and disposes the form in Finally.
''' </summary>
Public Class CopyGraphTests
    ''' <summary>
    ''' Enters the data, fits them and chooses Edit > Save or Copy Graph: answer sets the copy
    ''' options and clicks their button, the rest answers the windows that follow.
    ''' </summary>
    Private Function Copy(answer As Action(Of CopyOptionsForm), ParamArray more() As Object) As Form1
        Dim f = UI.Fitted(UI.Sigmoid(40, 1, 5, 10, 1, 0.05))
        ' The GUID in N format gives each run its own folder, so Saved and the cleanup never see
        ' files from another test.
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "copygraph" & Guid.NewGuid().ToString("N")) & "/"
        IO.Directory.CreateDirectory(dir)
        UI.SetField(f, "FBpath", dir)
        UI.SetField(f, "outpath", dir)
        ' Wraps the caller's settings so the options window is closed through CopyBtn with those
        ' settings in place.
        Dim answers As New List(Of Object) From {New Action(Of Form)(Sub(w)
                                                                         answer(CType(w, CopyOptionsForm))
                                                                         CType(w, CopyOptionsForm).CopyBtn.PerformClick()
                                                                     End Sub)}
        answers.AddRange(more)
        UI.Answering(Sub() f.MenuCopyGraph.PerformClick(), answers.ToArray())
        Return f
    End Function

    ''' <summary>The one PNG file saved in the folder the copy used.</summary>
    Private Function Saved(f As Form1) As Bitmap
        ' Assert.Single fails on no file and on more than one, so a stray second PNG fails the
        ' test just as a missing one does.
        Dim files = IO.Directory.GetFiles(UI.GetField(f, "outpath"), "*.png")
        Assert.Single(files)
        Return New Bitmap(files(0))
    End Function

    <Fact>
    Public Sub PngHoldsTheGraphWithItsDataAndColours()
        Dim f = Copy(Sub(c)
                         c.RBPNG.Checked = True : c.RBColor.Checked = True
                         c.XAXISLabelTB.Text = "Time (s)" : c.YAXISLabelTB.Text = "Signal" : c.TBFontSize.Text = "14"
                     End Sub, "Save", "OK")
        Try
            ' The options window comes first, then the file dialog answered with Save, then a
            ' CurveFitting window answered with OK.
            Assert.Equal({"Copy Options", "Save As", "CurveFitting"}, UI.Seen)
            Dim b = Saved(f)
            ' The frame of the graph area starts one label height from the left and at the top.
            Dim dx = b.Width - UI.GetField(f, "gaw") - 2 - UI.GetField(f, "gax")
            Dim dy = 1 - UI.GetField(f, "gay")
            Dim dpt As Point() = UI.GetField(f, "dpt")
            ' Each point is a black dot, which the red curve may cross.
            For i = 0 To 39
                ' Counts dark pixels in the 5 by 5 square around each point. Pure red has
                ' brightness 0.5, so where the curve crosses a dot those pixels are not counted,
                ' and more than 5 of the 25 must still be dark.
                Dim dark = 0
                For x = -2 To 2
                    For y = -2 To 2
                        If b.GetPixel(dpt(i).X + dx + x, dpt(i).Y + dy + y).GetBrightness() < 0.3 Then dark += 1
                    Next
                Next
                Assert.True(dark > 5, "point " & i)
            Next
            Dim red = 0
            For x = 0 To b.Width - 1
                For y = 0 To b.Height - 1
                    ' Only exact Color.Red pixels are counted, so the curve must be drawn in pure
                    ' red once the colour option is chosen.
                    If b.GetPixel(x, y).ToArgb() = Color.Red.ToArgb() Then red += 1
                Next
            Next
            Assert.True(red > 100)
            Assert.Equal(0, UI.GetField(f, "gtype"))
        Finally
            IO.Directory.Delete(UI.GetField(f, "outpath"), True)
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub NoColorSavesAGreyImage()
        Dim f = Copy(Sub(c)
                         c.RBPNG.Checked = True : c.RBBW.Checked = True
                     End Sub, "Save", "OK")
        Try
            Dim b = Saved(f)
            For x = 0 To b.Width - 1
                For y = 0 To b.Height - 1
                    Dim p = b.GetPixel(x, y)
                    Assert.True(p.R = p.G And p.G = p.B, x & "," & y)
                Next
            Next
        Finally
            IO.Directory.Delete(UI.GetField(f, "outpath"), True)
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ClipboardCopyAsksNoFileNameAndCancelInTheFileDialogSavesNothing()
        Dim f = Copy(Sub(c) c.RBCopy.Checked = True, "OK")
        Try
            ' With Copy chosen, no Save As window appears, and the one OK answers the CurveFitting
            ' window.
            Assert.Equal({"Copy Options", "CurveFitting"}, UI.Seen)
            Assert.Equal(0, UI.GetField(f, "gtype"))
            UI.Answering(Sub() f.MenuCopyGraph.PerformClick(),
                         New Action(Of Form)(Sub(w)
                                                 CType(w, CopyOptionsForm).RBPNG.Checked = True
                                                 CType(w, CopyOptionsForm).CopyBtn.PerformClick()
                                             End Sub), "Cancel")
            ' UI.Seen now holds only the windows of the second run. Cancel in the file dialog
            ' leaves the folder with no file at all.
            Assert.Equal({"Copy Options", "Save As"}, UI.Seen)
            Assert.Empty(IO.Directory.GetFiles(UI.GetField(f, "outpath")))
        Finally
            IO.Directory.Delete(UI.GetField(f, "outpath"), True)
            f.Dispose()
        End Try
    End Sub
End Class
