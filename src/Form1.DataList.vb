' Turns parsed numeric columns into X, Y and optional weight arrays. It formats each column for
' the data list with one shared power-of-1000 exponent, and handles the radio buttons that choose
' which column is X, Y or weight. Every reassignment and the X/Y interchange go through
' RebuildDataColumns, which reloads XData, YData, Weights and their display strings from datacol.
' setup then drops rows whose X string is "NaN", offers to sort by X, refills the list and
' switches the form to the fitting controls. Clicks in the lists highlight a point on the graph,
' and double-clicks toggle whether the point is used, as tracked in infit.
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.IO
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the columns named by idcolX, idcolY and idcolW out of datacol, picks a display
    ''' exponent and format string for each, then refills DataLV and sizes it to its columns. When
    ''' icon = 1, as SwapXY passes, it stops once the list is rebuilt. Any other value also
    ''' repositions the input controls and clears fit, outlier and selection state.
    ''' </summary>
    Private Sub RebuildDataColumns(ByVal icon As Integer)
        Dim i As Integer
        Dim max As Single
        Dim May As Single
        Dim mxw As Single
        Dim Zi As Double
        For i = 0 To nval
            ' Column ids are 1-based. An idcolW of 0, or the -1 kept for a list of two columns,
            ' means no weight column, and every weight is then 1.
            XData(i) = datacol(idcolX - 1, i) : YData(i) = datacol(idcolY - 1, i)
            If idcolW > 0 Then
                Weights(i) = datacol(idcolW - 1, i)
            Else
                Weights(i) = 1
            End If
        Next i

        ' Significant-figure counts and decimal-point flags are looked up per source column. An
        ' unweighted list gets nsfW = 2 and no decimal point, so the weight settings still hold
        ' defined values.
        nsfX = nsfcol(idcolX - 1) : nsfY = nsfcol(idcolY - 1)
        xdp = HasDecimalPoint(idcolX - 1) : ydp = HasDecimalPoint(idcolY - 1)
        If idcolW <= 0 Then
            nsfW = 2 : weighted = False : wdp = False
        Else
            nsfW = nsfcol(idcolW - 1) : wdp = HasDecimalPoint(idcolW - 1)
            weighted = True
        End If
        ' A column with a decimal point starts from a thousands-separated fixed format, which
        ' later gains one required 0 per figure. An integer column starts from "#" and gains only
        ' optional digits.
        If xdp Then
            fstrx = "#,##0."
        Else
            fstrx = "#"
        End If

        If ydp Then
            fstry = "#,##0."
        Else
            fstry = "#"
        End If
        If weighted Then
            If wdp Then
                fstrw = "#,##0."
            Else
                fstrw = "#"
            End If
        End If

        ' power of 1000 exponents are set here:
        ' the maximum absolute value for x and y in each variable determines the exponent
        ' set exponents so that numbers lie between 0.1 and 1000. Do not use exponent for 0.1 to 1
        ' Program will accept, but handle poorly numbers outside range 1e-18 to 1e18

        For i = 0 To nval
            ' The starting maxima come from the first row whose X string is not "NaN". Rows marked
            ' "NaN" are left out of the scaling in both loops.
            If XStrings(i) = "NaN" Then Continue For
            max = Math.Abs(XData(i)) : May = Math.Abs(YData(i)) : mxw = Math.Abs(Weights(i))
            Exit For
        Next
        For i = 0 To nval
            If XStrings(i) = "NaN" Then Continue For
            If Math.Abs(XData(i)) > max Then max = Math.Abs(XData(i))
            If Math.Abs(YData(i)) > May Then May = Math.Abs(YData(i))
            If Math.Abs(Weights(i)) > mxw Then mxw = Math.Abs(Weights(i))
        Next i
        ' Exponents count powers of 1000 and are taken from each column's largest absolute value.
        ' Example: 45000 gives Int(4.65 / 3) = 1, so values are divided by 1000 and shown with
        ' E+03. 0.002 gives Int(-0.9) = -1, shown as 2 with E-03. Here ney holds the Y
        ' exponent.
        ney = Int(Math.Log10(May) / 3)
        nex = Int(Math.Log10(max) / 3)
        newt = Int(Math.Log10(mxw) / 3)
        ' Int rounds down, so a maximum of 0.5 would give Int(-0.1) = -1 and show as 500E-03.
        ' Maxima between 0.1 and 1 are forced to exponent 0 so they print as written. Columns
        ' without a decimal point never get an exponent.
        If max < 1 And max > 0.1 Then nex = 0
        If May < 1 And May > 0.1 Then ney = 0
        If mxw < 1 And mxw > 0.1 Then newt = 0
        If Not xdp Then nex = 0
        If Not ydp Then ney = 0
        If Not wdp Then newt = 0

        ' Each entry of npexp follows the Y exponent or the X exponent. Entry 4 takes the negative
        ' of the X exponent.
        npexp(0) = ney : npexp(1) = ney
        npexp(2) = nex : npexp(3) = nex : npexp(4) = -nex
        npexp(5) = ney : npexp(6) = ney : npexp(7) = ney : npexp(8) = ney
        DataLV.Clear()

        ' Complete the format strings with one digit for each significant figure
        i = nsfX
        ' For example, nsfX = 3 turns a decimal column's format into "#,##0.000" and an integer
        ' column's into "####".
        If xdp Then
            Do While i > 0
                fstrx += "0"
                i -= 1
            Loop
        Else
            Do While i > 0
                fstrx += "#"
                i -= 1
            Loop
        End If

        i = nsfY
        If ydp Then
            Do While i > 0
                fstry += "0"
                i -= 1
            Loop
        Else
            Do While i > 0
                fstry += "#"
                i -= 1
            Loop
        End If

        If weighted Then
            i = nsfW
            If wdp Then
                Do While i > 0
                    fstrw += "0"
                    i -= 1
                Loop
            Else
                Do While i > 0
                    fstrw += "#"
                    i -= 1
                Loop
            End If
        End If

        ' =================================================================================
        For i = 0 To nval
            ' Rows already marked "NaN" skip formatting. Their row in the list shows whatever
            ' XStrings, stry and WStrings already hold.
            If XStrings(i) <> "NaN" Then
                ' Worked example: XData = 1234.5678 gives nex = 1 and Zi = 1.2345678. Rounding to
                ' nsfX = 3 places gives 1.235, which formats as "1.235" and then becomes
                ' "1.235E+03".
                Zi = XData(i) * 10 ^ (-3 * nex)
                ' An exact zero is written as plain "0" rather than through the format string. The
                ' exponent suffix below is still added when nex is not 0.
                If Zi = 0 Then
                    XStrings(i) = "0"
                Else
                    XStrings(i) = Format(Math.Round(Zi, nsfX), fstrx)
                End If
                If nex <> 0 Then
                    If nex > 0 Then
                        XStrings(i) = XStrings(i) + "E+0" + Trim(Str(3 * nex))
                    Else
                        XStrings(i) = XStrings(i) + "E-0" + Trim(Str(-3 * nex))
                    End If
                End If

                Zi = YData(i) * 10 ^ (-3 * ney)
                If Zi = 0 Then
                    stry(i) = "0"
                Else
                    stry(i) = Format(Math.Round(Zi, nsfY), fstry)
                End If
                If ney <> 0 Then
                    If ney > 0 Then
                        stry(i) = stry(i) + "E+0" + Trim(Str(3 * ney))
                    Else
                        stry(i) = stry(i) + "E-0" + Trim(Str(-3 * ney))
                    End If
                End If

                If weighted Then
                    Zi = Weights(i) * 10 ^ (-3 * newt)
                    ' Weights have no zero special case; the format string alone decides how 0
                    ' appears.
                    WStrings(i) = Format(Math.Round(Zi, nsfW), fstrw)
                    If newt <> 0 Then
                        If newt > 0 Then
                            WStrings(i) = WStrings(i) + "E+0" + Trim(Str(3 * newt))
                        Else
                            WStrings(i) = WStrings(i) + "E-0" + Trim(Str(-3 * newt))
                        End If
                    End If
                Else
                    ' Unweighted rows show "1", matching the weight of 1 stored in Weights.
                    WStrings(i) = "1"
                End If
            End If

            ' Row i lines up with data index i because DataLV.Clear emptied the list earlier. The
            ' third subitem is added only when weighted, matching the weight column added below.
            DataLV.Items.Add("")
            DataLV.Items(i).SubItems.Add("")
            DataLV.Items(i).SubItems.Add("")
            DataLV.Items(i).SubItems(1).Text = XStrings(i)
            DataLV.Items(i).SubItems(2).Text = stry(i)
            If weighted Then
                DataLV.Items(i).SubItems.Add("")
                DataLV.Items(i).SubItems(3).Text = WStrings(i)
            End If
        Next i

        ' The width is rebuilt as the sum of the column widths so the list is just wide enough for
        ' what it shows.
        DataLV.Width = 10

        ' column width now is just the width of the list marker column
        DataLV.Columns.Add("", 0, HorizontalAlignment.Left)
        DataLV.Width = DataLV.Columns(0).Width

        ' Add an x-column and note the total width of both columns
        DataLV.Columns.Add("  X    ", 40, HorizontalAlignment.Right)
        ' Setting Width to -2 makes the ListView size the column automatically. Reading Width back
        ' returns the resulting pixel width, and 6 pixels of padding are added to it.
        DataLV.Columns(1).Width = -2
        DataLV.Columns(1).Width = DataLV.Columns(1).Width + 6
        DataLV.Width = DataLV.Width + DataLV.Columns(1).Width

        ' Add a y-column
        DataLV.Columns.Add("  Y    ", 40, HorizontalAlignment.Right)
        DataLV.Columns(2).Width = -2
        DataLV.Columns(2).Width = DataLV.Columns(2).Width + 6
        DataLV.Width = DataLV.Width + DataLV.Columns(2).Width

        ' Add a weight column, if weighting is on
        If weighted Then
            DataLV.Columns.Add("Weight", 40, HorizontalAlignment.Right)
            DataLV.Columns(3).Width = -2
            DataLV.Columns(3).Width = DataLV.Columns(3).Width + 6
            DataLV.Width = DataLV.Width + DataLV.Columns(3).Width
        End If
        If DataListScrollVisible Then DataLV.Width = DataLV.Width + 20 ' 20 is the vertical scrollbar width

        ' =================================================================================

        If icon = 1 Then Exit Sub

        ' Adjust textbox1 and textbox2 and datalv position and size
        InputLabel.Top = TextBox1.Top - InputLabel.Height
        ' The rest lays the input area out left to right at one top edge: TextBox1, the unparsed
        ' list, DataLV, the OK button, then TextBox2.
        TextBox1.Width = Me.Width / 3
        TextBox1.Height = Me.Height - Me.Top - TextBox1.Top - 48

        UnparsedLV.Top = TextBox1.Top : DataLV.Top = UnparsedLV.Top

        InputLabel.Text = "Input Data"

        TextBox2.Top = TextBox1.Top
        TextBox2.Left = TextBox1.Left + TextBox1.Width + DataOKBtn.Width + 12
        TextBox2.Width = iformw - TextBox2.Left - 24
        TextBox2.Height = TextBox1.Height

        ' Position datalistview
        DataLV.Left = UnparsedLV.Left + UnparsedLV.Width + 24
        DataLV.Height = UnparsedLV.Height
        XGroupBox.Visible = True

        ' The OK button can only be placed now, since it depends on DataLV's final width.
        ' TextBox2's position and size, set a few steps earlier, are then recomputed from the
        ' button.
        DataOKBtn.Top = UnparsedLV.Top : DataOKBtn.Left = DataLV.Left + DataLV.Width + 12
        DataLV.Visible = True : DataOKBtn.Visible = True
        TextBox2.Left = DataOKBtn.Left + DataOKBtn.Width + 12
        TextBox2.Width = Me.Width - TextBox2.Left - 24 : TextBox2.Top = DataOKBtn.Top
        TextBox2.Height = Me.Height - TextBox2.Top

        ' Paste is disabled while re-edit and X/Y interchange become available. The fit, outlier
        ' count, selection-box edges and selected point are cleared because they referred to the
        ' previous column choice.
        MenuEditPaste.Enabled = False
        MenuEditReedit.Enabled = True : MenuEditIXY.Enabled = True
        fitvalid = False : MenuViewOutliers.Checked = False
        noutl = 0 : sbx1.X = 0 : sbx2.X = 0
        isel = -1


    End Sub

    ' Reassignment of X, Y, and W

    Private Sub MenuEditIXY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditIXY.Click
        ' SwapXY continues straight into setup, so confirming also leaves the column-assignment
        ' screen.
        If MsgBox("Do you want to interchange X and Y?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
        SwapXY()
    End Sub

    ' Reassignment of x
    Private Sub RBtnX1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBtnX1.Click
        ' All five X buttons share reassignX, which finds the checked button itself, so the
        ' handlers ignore their arguments.
        reassignX()
    End Sub
    Private Sub RBtnX2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBtnX2.Click
        reassignX()
    End Sub
    Private Sub RBtnX3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBtnX3.Click
        reassignX()
    End Sub
    Private Sub RbtnX4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnX4.Click
        reassignX()
    End Sub
    Private Sub RbtnX5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnX5.Click
        reassignX()
    End Sub
    ''' <summary>
    ''' Makes the column of the checked X button the new X. If that column was Y, the old X column
    ''' becomes Y, so the two swap. If it was the weight column, weighting is switched off. idcolX
    ''' must still hold the old column while the swap runs, so it changes last. Example: X in column
    ''' 1, Y in column 2, user picks X = 2. The Y button for column 1 gets checked, idcolY becomes 1
    ''' and idcolX becomes 2.
    ''' </summary>
    Private Sub reassignX()
        Dim i As Integer
        For i = 0 To ncol
            If IdRadioButtons(0, i).Checked Then
                If IdRadioButtons(1, i).Checked Then
                    IdRadioButtons(1, idcolX - 1).Checked = True
                    idcolY = idcolX
                End If
                If IdRadioButtons(2, i).Checked Then
                    IdRadioButtons(2, i).Checked = False
                    idcolW = 0
                    weighted = False
                End If
                idcolX = i + 1
                Exit For
            End If
        Next i
        RebuildDataColumns(0)
    End Sub

    ' Reassignment of y
    Private Sub RBtnY1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBtnY1.Click
        reassignY()
    End Sub
    Private Sub RBtnY2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBtnY2.Click
        reassignY()
    End Sub
    Private Sub RBtnY3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBtnY3.Click
        reassignY()
    End Sub
    Private Sub RBtnY4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBtnY4.Click
        reassignY()
    End Sub
    Private Sub RBtnY5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnY5.Click
        reassignY()
    End Sub
    ''' <summary>
    ''' Mirror of reassignX for Y. Picking the X column swaps X and Y, picking the weight column
    ''' drops weighting, and idcolY is updated only after the old value has been used.
    ''' </summary>
    Private Sub reassignY()
        Dim i As Integer
        For i = 0 To ncol
            If IdRadioButtons(1, i).Checked Then
                If IdRadioButtons(0, i).Checked Then
                    IdRadioButtons(0, idcolY - 1).Checked = True
                    idcolX = idcolY
                End If
                If IdRadioButtons(2, i).Checked Then
                    IdRadioButtons(2, i).Checked = False
                    idcolW = 0
                    weighted = False
                End If
                idcolY = i + 1
                Exit For
            End If
        Next i
        RebuildDataColumns(0)
    End Sub

    ' Reassignment of w
    Private Sub RBtnW1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBtnW1.Click
        reassignw()
    End Sub
    Private Sub RBtnW2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBtnW2.Click
        reassignw()
    End Sub
    Private Sub RBtnW3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBtnW3.Click
        reassignw()
    End Sub
    Private Sub RBtnW4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBtnW4.Click
        reassignw()
    End Sub
    Private Sub RBtnW5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnW5.Click
        reassignw()
    End Sub

    ''' <summary>
    ''' Toggles the weight column. If the checked column is already X, Y or the current weight, the
    ''' button is cleared and idcolW set to 0. Clicking the active weight button a second time
    ''' therefore removes weighting. Otherwise that column becomes the weight.
    ''' </summary>
    Private Sub reassignw()
        Dim i As Integer
        For i = 0 To ncol
            If IdRadioButtons(2, i).Checked Then
                If IdRadioButtons(0, i).Checked = True Or IdRadioButtons(1, i).Checked Or idcolW = i + 1 Then
                    IdRadioButtons(2, i).Checked = False : idcolW = 0
                    Exit For
                Else
                    idcolW = i + 1
                    Exit For
                End If
            End If
        Next i
        ' weighted is derived from idcolW. If no weight button is checked, the loop leaves idcolW
        ' unchanged.
        weighted = idcolW > 0
        RebuildDataColumns(0)
    End Sub

    ''' <summary>
    ''' lcalc and fitvalid are cleared because any computed curve belongs to the old orientation.
    ''' RebuildDataColumns(1) reformats the arrays without touching the input layout, and setup then
    ''' finishes the switch.
    ''' </summary>
    Public Sub SwapXY()
        ' Subroutine to switch the values of X and Y
        lcalc = False : fitvalid = False
        Dim ix As Integer
        ix = idcolX : idcolX = idcolY : idcolY = ix
        RebuildDataColumns(1)
        setup()
    End Sub

    ''' <summary>
    ''' Commits the assigned columns. It compacts out "NaN" rows, lets SortByX reorder the data, and
    ''' refills DataLV. It then hides the column-assignment controls, shows the fitting controls,
    ''' resets menus and parameter checks, and finally calls fmtwndw and Grafit once all of that
    ''' state is set.
    ''' </summary>
    Public Sub setup()
        ' Unloads all parameters not related to the data, copies control information into class variables,
        ' and performs initializations.
        Dim k As Integer
        Dim lk As Integer = -1
        Dim m As Integer
        ' In-place compaction where lk is the next slot to write. lk never runs ahead of k, so
        ' each copy reads a row that has not been overwritten yet. Example: rows 0 to 3 with row 1
        ' "NaN" end as rows 0 to 2 holding the old rows 0, 2 and 3, and nval becomes 2.
        For k = 0 To nval
            If XStrings(k) <> "NaN" Then
                lk += 1
                For m = 0 To ncol
                    datacol(m, lk) = datacol(m, k)
                Next m
                XStrings(lk) = XStrings(k) : stry(lk) = stry(k) : WStrings(lk) = WStrings(k) : strxyin(lk) = strxyin(k) : XData(lk) = XData(k) : YData(lk) = YData(k) : Weights(lk) = Weights(k) : infit(lk) = infit(k)
            Else
                ' Only the first "NaN" row changes the title, because after that Me.Text no longer
                ' equals "Data from text box". Its raw input line goes into the title.
                If Me.Text = "Data from text box" Then Me.Text = "TALDEMEX Version 1.21  " + strxyin(k)
            End If
        Next k
        If Me.Text = "Data from text box" Then Me.Text = "TALDEMEX Version 1.21  " + "Untitled Data"
        ' SortByX may return with nothing moved if the user declines to sort.
        nval = lk : SortByX()

        DataLV.Items.Clear()
        For k = 0 To nval
            DataLV.Items.Add("")
            DataLV.Items(k).SubItems.Add(XStrings(k))
            DataLV.Items(k).SubItems.Add(stry(k))
            If weighted Then DataLV.Items(k).SubItems.Add(WStrings(k))
        Next k
        ' The visible range is reset to every remaining row, undoing any earlier zoom.
        LowIndex = 0 : HighIndex = nval
        UnparsedLV.Visible = False
        DataLV.Left = UnparsedLV.Left
        XGroupBox.Visible = False : YGroupBox.Visible = False : WGroupBox.Visible = False
        DataOKBtn.Visible = False
        parreport(0)
        ABStartbox.Visible = True
        ParListView.Visible = True
        MaxItrLbl.Visible = True : MaxItrBx.Visible = True
        TPLbl.Visible = True : TPBox.Visible = True
        CILbl.Visible = False : CIVal.Visible = False


        TrendTextBox.Text = "" : TRtbtxt = "" : iformw = 0
        MenuViewRefresh.Enabled = True : MenuViewScatter.Enabled = True
        MenuViewSelectBox.Enabled = True : MenuViewSelectBox.Checked = False
        MenuViewZoomOut.Enabled = True : fitvalid = False : MenuViewResiduals.Enabled = False
        MenuViewTrends.Checked = False
        MenuViewTrends.Enabled = False
        MenuViewZoomOut.Enabled = True : MenuViewRestore.Enabled = False
        MenuViewOutliers.Enabled = False : MenuViewCLimits.Enabled = False : MenuViewErrorBars.Enabled = False
        MenuViewInterval.Enabled = False
        MenuViewBaseline.Enabled = False
        MenuViewDrawDYDC.Visible = False : MenuViewDrawD.Visible = False
        MenuCopyData.Enabled = True : MenuCopyGraph.Enabled = True
        MenuEditPaste.Enabled = False
        MenuEditNormY.Enabled = True
        MenuToolsSmooth.Enabled = True

        StartBtn.Visible = True : ContinueBtn.Visible = True : StepBtn.Visible = True
        StandardDeviation = 0
        started = False

        sbx1.X = 0 : sbx2.X = 0
        ' The first five parameters start checked. Entries 5 and 6 follow ABStartbox, and 7 and 8
        ' start unchecked, so ParListView needs at least nine items.
        For k = 0 To npar
            If k < 5 Then ParListView.Items(k).Checked = True
        Next k
        ParListView.Items(5).Checked = ABStartbox.Checked
        ParListView.Items(6).Checked = ABStartbox.Checked
        ParListView.Items(7).Checked = False : ParListView.Items(8).Checked = False

        fmtwndw()
        Grafit()


    End Sub

    ''' <summary>
    ''' Builds lookup by insertion sort on XData. Each new index k moves left past entries with a
    ''' larger X, so lookup(j) becomes the original index of the j-th smallest X. The scan stops on
    ''' &gt;=, so equal X values keep their input order. Example: X = 3, 1, 2 gives lookup = 1, 2,
    ''' 0.
    ''' </summary>
    Private Sub SortByX()
        Dim lookup(nval) As Integer
        Dim k As Integer
        Dim reply As Boolean
        Dim k1 As Integer
        Dim nw As String
        Dim dev(nval) As Double
        Dim dew(nval) As Double
        Dim dex(nval) As Double
        Dim strv(nval) As String
        Dim strq(nval) As String
        Dim strd(nval) As String


        ' Build a look-up table of the new order of the data pairs
        Dim res As MsgBoxResult
        nw = "The data are not in order of increasing X." + vbCrLf + vbCrLf
        nw += "Some features, such as selection boxes, may behave strangely and" + vbCrLf
        nw += "the calculation of the initial estimates may not function properly" + vbCrLf
        nw += "if the data are not in order of increasing X." + vbCrLf + vbCrLf
        nw += "In some instances, the program may hang." + vbCrLf + vbCrLf
        nw += "If you allow TALDEMEX to sort the data for you, the operation" + vbCrLf
        nw += "cannot be undone without reloading the data into the program." + vbCrLf + vbCrLf
        nw += "Do you wish to sort the data in order of increasing values of X?"

        reply = True
        lookup(0) = 0
        For k = 1 To nval
            k1 = k
            Do While k1 > 0
                If XData(k) >= XData(lookup(k1 - 1)) Then Exit Do
                ' The user is asked only once, at the first out-of-order pair. Declining exits
                ' with no array changed, and accepting sets the 8 bit in dftype. dontpaint is
                ' raised only while the message box is open.
                If reply Then
                    dontpaint = True
                    res = MsgBox(nw, MsgBoxStyle.YesNo, "Sort Data?")
                    reply = False
                    dontpaint = False
                    If res = MsgBoxResult.No Then Exit Sub
                    dftype = dftype Or 8
                End If
                lookup(k1) = lookup(k1 - 1)
                k1 -= 1
            Loop
            lookup(k1) = k
        Next

        ' Rearrange x, y
        For k = 0 To nval
            ' The rows are gathered into temporary arrays first. Writing straight back through
            ' lookup would overwrite rows that have not been read yet.
            dex(k) = XData(lookup(k))
            dev(k) = YData(lookup(k))
            dew(k) = Weights(lookup(k))
            strv(k) = XStrings(lookup(k))
            strq(k) = stry(lookup(k))
            strd(k) = WStrings(lookup(k))
        Next k

        ' Put rearranged X and Y pairs into X, Y, datacol
        For k = 0 To nval
            XData(k) = dex(k) : YData(k) = dev(k) : Weights(k) = dew(k)
            XStrings(k) = strv(k) : stry(k) = strq(k) : WStrings(k) = strd(k)
            ' datacol is refilled by parsing the display strings with CDbl, so it takes the value
            ' as shown. For example, "1.235E+03" becomes 1235.
            datacol(idcolX - 1, k) = CDbl(XStrings(k))
            datacol(idcolY - 1, k) = CDbl(stry(k))
            If idcolW > 0 Then datacol(idcolW - 1, k) = CDbl(WStrings(k))
        Next k

    End Sub

    ''' <summary>
    ''' Any trimmed text shorter than 3 characters cancels the input instead of parsing it. For new
    ''' text, nval first holds the raw line count and is then cut down to the lines actually kept.
    ''' </summary>
    Private Sub DataOKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataOKBtn.Click
        ' Handles the clicking of the OK button on the data input.

        ' control reaches here EITHER after clicking the ok button following the input of
        ' data in the text box OR after reassigning x, y, and w after input through data file

        MenuFileNew.Enabled = True ' allow setup (to clear screen)

        MenuToolsSmooth.Checked = False

        If DataLV.Visible Then
            ' lastfiles(1) is called only when the 2 bit of dftype is clear. The text-box path
            ' sets dftype to exactly 2.
            If (dftype And 2) = 0 Then lastfiles(1)
            TextBox2.Visible = False
            TextBox1.Top = ContinueBtn.Top + ContinueBtn.Height + 24
            setup() : idcount = 0
            Exit Sub ' =========== end of ok button following parsing
        End If

        ' come here after inputting in text box data which have not yet been parsed

        If Len(Trim(TextBox1.Text)) < 3 Then
            cnclinpt()
            Exit Sub
        End If

        ' When logctrl is 1, it is cleared and logresults(99) runs before the new data replace the
        ' old.
        If logctrl = 1 Then
            logctrl = 0 : logresults(99)
        End If

        ' Tag "N" marks freshly typed data. It gets a default name under FBpath and dftype 2, and
        ' the tag is then cleared, so a later OK on the same data is titled as an edit of dfname.
        If TextBox1.Tag = "N" Then
            dftype = 2
            Me.Text = "Data from text box"
            outpath = FBpath
            curdf = "TALDEMEX Data."
            dfname = FBpath + curdf + "txt"
            dfcore = "TALDEMEX Data"
            dfext = "txt" : TextBox1.Tag = ""
        Else
            Me.Text = dfname + " (Edited) "
        End If

        DataCancelBtn.Visible = False
        Dim i As Integer
        Dim k As Integer
        Dim k1 As Integer
        Dim dum() As String = TextBox1.Lines
        ' The upper bound of Lines is one less than the number of raw lines. The arrays sized
        ' here, including datacol with five columns 0 to 4, are sized for every raw line.
        nval = dum.GetUpperBound(0)
        ReDim XStrings(nval), stry(nval), WStrings(nval), datacol(4, nval)
        ReDim DesignMatrix(10, nval + 9)
        k = -1 : lstrxy = 0
        ' Go through the lines in the text box.  Count the number of x-y pairs, and
        ' skip over lines which contain nothing but spaces
        For i = 0 To nval
            k1 = Len(Trim(dum(i)))
            ' Lines shorter than 3 characters after trimming are skipped. strxyin grows one entry
            ' per kept line.
            If k1 >= 3 Then
                k = k + 1 : ReDim Preserve strxyin(k)
                strxyin(k) = Trim(dum(i))
                lstrxy = Math.Max(lstrxy, Len(strxyin(k)))
            End If
        Next i
        ' Use the actual number of x-y pairs to set up the dimensions of the x-y arrays
        nval = k
        ' nval now equals the last kept index, and the per-row arrays are sized to the kept lines
        ' only.
        ReDim XData(nval), YData(nval), Weights(nval), infit(nval), ifout(nval), XStrings(nval), stry(nval), WStrings(nval), XInput(nval), YInput(nval), Win(nval)
        LowIndex = 0 : HighIndex = nval

        MenuFileNew.Enabled = True
        InputLabel.Visible = False : TextBox1.Visible = False : DataOKBtn.Visible = False
        XGroupBox.Visible = False : YGroupBox.Visible = False : WGroupBox.Visible = False
        DataCancelBtn.Visible = False : TextBox2.Visible = False
        parsexy()

    End Sub

    Private Sub MenuEditReassign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditReassign.Click
        Clrwndw()
        parsexy()
    End Sub

    ''' <summary>
    ''' Rebuilds TextBox1 from datacol with one line per row and tab-separated values. Column ncol
    ''' ends each line, so all ncol + 1 columns can be edited and submitted with OK again.
    ''' </summary>
    Private Sub MenuEditReedit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditReedit.Click
        Dim idfsav As Integer
        ' reinitialize the text box, textbox1
        newwndw()
        InputLabel.Text = "Edit data in text box below"
        TextBox1.Text = ""
        idfsav = dftype
        Dim i As Integer
        Dim j As Integer
        For i = 0 To nval
            For j = 0 To ncol - 1
                TextBox1.Text = TextBox1.Text & datacol(j, i) & vbTab
            Next j
            TextBox1.Text = TextBox1.Text & datacol(ncol, i) & vbCrLf
        Next i
        ' Keeps only the dftype bits that were set both before newwndw ran and now.
        dftype = idfsav And dftype
        isel = 0
    End Sub

    ''' <summary>
    ''' Setting Selected on the DataLV row raises DataLV's selection handler, which highlights the
    ''' point.
    ''' </summary>
    Private Sub UnparsedLV_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnparsedLV.Click
        DataLV.Items(UnparsedLV.SelectedIndices(0)).Selected = True
    End Sub

    ''' <summary>
    ''' A right-button release on a different row from the previous selection draws a selection box
    ''' over that range. The box edges sit idw pixels beyond the two end points and are converted
    ''' back to data X. Example: an edge 50 pixels right of PlotOriginX with XScale 10 maps to xmin
    ''' + 5.
    ''' </summary>
    Private Sub DataLV_Mouseup(ByVal sender As Object, ByVal e As MouseEventArgs) Handles DataLV.MouseUp

        ' A negative isel2 means there is no earlier selection to form a range with;
        ' RebuildDataColumns sets isel to -1.
        If isel2 < 0 Then Exit Sub
        If e.Button = MouseButtons.Right And Not (isel = isel2) Then
            MenuViewInterval.Checked = False : MenuViewMSI.Checked = False
            isbxlo = Math.Min(isel, isel2) : isbxhi = Math.Max(isel, isel2)
            sbx1.X = dpt(isbxlo).X - idw : sbx2.X = dpt(isbxhi).X + idw
            xsbx1 = xmin + (sbx1.X - PlotOriginX) / XScale
            xsbx2 = xmin + (sbx2.X - PlotOriginX) / XScale
            MenuViewSelectBox.Checked = True
            If idpton Then idpt_erase()
            selectbox()
        End If

    End Sub


    Private Sub DataLV_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataLV.SelectedIndexChanged
        ' Handles response to index changes in the data list
        isel2 = isel
        If MenuViewScatter.Checked Then MenuViewScatter.Checked = False : Invalidate() : Exit Sub

        If DataLV.SelectedIndices.Count > 0 Then
            Dim k As Integer = DataLV.SelectedIndices(0)
            dsel = True
            HighlightPoint(k)
        End If
    End Sub

    Private Sub DataLV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataLV.Click
        ' Handles the input of a point selected by means of the data list
        If MenuViewScatter.Checked Then MenuViewScatter.Checked = False : Invalidate() : Exit Sub

        Dim lv As Integer = DataLV.SelectedIndices(0)
        ' A row outside the zoomed range LowIndex to HighIndex first restores the full range and
        ' zooms out, so the point is on screen before it is highlighted.
        If lv < LowIndex Or lv > HighIndex Then
            LowIndex = 0 : HighIndex = nval : setxaxis()
            MenuViewRestore.Enabled = False : MenuViewInterval.Checked = False
            MenuViewMSI.Checked = False
            zoom()
        End If
        dsel = True
        HighlightPoint(lv)
    End Sub

    Private Sub DataLV_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataLV.DoubleClick
        igdatum(DataLV.SelectedIndices(0))
    End Sub

    ''' <summary>
    ''' Erases any previous cross-hair, circles the plotted point of row listval with an ellipse idw
    ''' across, and draws cross-hair lines through it. Rows below LowIndex get no circle, and the
    ''' cross-hair goes through clickpt instead. isel and idpton record the mark for idpt_erase and
    ''' the right-click range.
    ''' </summary>
    Private Sub HighlightPoint(ByVal listval As Integer)
        Dim f As System.Drawing.Rectangle
        Dim redpen As New Pen(colorr, gdp.Width)
        Dim drkpn As New Pen(colordg, 1.0F)
        Dim p As Integer

        ' p centres the ellipse on the point. With idw = 7, p = 3, so the bounding box spans X - 3
        ' to X + 3.
        p = (idw - 1) / 2
        If lgrph Then

            If idpton Then idpt_erase()
            If drawDon Or derivon Or xylineon Then
                grph.SetClip(g_area)
                grph.FillRectangle(Brushes.White, Titlerec)
            End If

            If listval >= LowIndex Then
                f = New Rectangle(dpt(listval).X - p, dpt(listval).Y - p, idw, idw)
                grph.DrawEllipse(redpen, f) : idpt = dpt(listval)
            Else
                idpt = clickpt
            End If
            ' Draw vertical and horizontal diameters
            grph.DrawLine(drkpn, idpt.X, xyarea.Top, idpt.X, xyarea.Bottom - 1)
            grph.DrawLine(drkpn, xyarea.Left + 1, idpt.Y, xyarea.Right - 1, idpt.Y)

            isel = listval : idpton = True
            Toplabel(listval)
        End If
        ' The unparsed list is kept in step with the highlight while it is shown.
        If UnparsedLV.Visible Then
            UnparsedLV.Items(listval).Selected = True : UnparsedLV.Select()
        End If
        redpen.Dispose() : drkpn.Dispose()
    End Sub

    ''' <summary>
    ''' Draws white over both cross-hair lines, then redraws the data, any calculated curve, the
    ''' derivative and the ticks, since the white lines also covered them. The title area is blanked
    ''' even when no cross-hair is on.
    ''' </summary>
    Private Sub idpt_erase()
        Dim clrpen As Pen = New Pen(Color.White, 1)

        grph.FillRectangle(Brushes.White, Titlerec)

        If idpton Then
            grph.DrawLine(clrpen, idpt.X, xyarea.Top + 1, idpt.X, xyarea.Bottom - 1)
            grph.DrawLine(clrpen, xyarea.Left + 1, idpt.Y, xyarea.Right - 1, idpt.Y)
            ' Replace points, calculations and labels
            drawdata()
            If lcalc Then drawcalc()
            If derivon Then DerivDraw(idderiv)
            ReTick()
        End If
        idpton = False

    End Sub

    Private Sub UnparsedLV_DoubleClick1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnparsedLV.DoubleClick
        igdatum(UnparsedLV.SelectedIndices(0))
    End Sub

    Private Sub Form1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        ' A double-click on the form acts on the last point picked from the lists, and only if
        ' dsel was set by a list selection.
        If dsel Then igdatum(isel)
    End Sub

    Private Sub igdatum(ByVal ic As Integer)
        Dim i As Integer
        Dim m0 As Integer
        Dim m1 As Integer
        If UnparsedLV.Visible Then
            If ic < nval Then
                For i = ic To nval - 1
                    strxyin(i) = strxyin(i + 1) : XStrings(i) = XStrings(i + 1)
                Next i

            End If
            nval = nval - 1 : HighIndex = HighIndex - 1
            parsexy()
            Exit Sub
        End If
        ' Toggle ignore status
        If infit(ic) = 1 Then
            infit(ic) = 0 : DataLV.Items(ic).ForeColor = Color.LightGray : DataLV.Items(ic).Selected = True
        Else
            infit(ic) = 1 : DataLV.Items(ic).ForeColor = Color.Black
        End If

        ' Recalculate and post new standard deviation value if that option is selected
        If EstSTDBox.Visible Then
            xinyin(m0, m1)
            thirddif()
            isbxlo = m0 : isbxhi = m1
            EstSTDBox.Text = "Data Scatter = " + FormatParameter(s3diff, 0, 4, ney)
        End If
        ' StatusMessage records where the repaint came from, and Invalidate redraws the graph with
        ' the new ignore state.
        If lgrph Then StatusMessage = "from igdatum" : Invalidate()
        ' Refresh the lists with markers for ignored data
        If UnparsedLV.Visible Then parsexy()

    End Sub

End Class
