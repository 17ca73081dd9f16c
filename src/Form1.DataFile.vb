#Region "Imports"
Imports System.IO
Imports System.Math
#End Region

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Data parameters
    'Post-Autoparse data parameters

    Private Sub readdata(ByVal icon As Integer)
        'icon = 0 is first time startup read request (if file read fails we prompt the user and perform a
        '       cancel and an abort).  After successful data entry validate any desire field switched
        '       A return of no data validates
        'icon > 0 -->  Attempt to read data file specified and perform a cancel and newwdndw on an error
        'icon = 1 Modified to source the data file to be read from a menu item
        Dim cline As String, fname As String
        Dim tabpos As Integer, cstlen As Integer
        Dim OpenFileDlg As New OpenFileDialog
        Dim instrm As IO.Stream
        Dim errxcpt As Exception, strmrdr As StreamReader

        instrm = Nothing
        MenuFileNew.Enabled = True
        'Clean up possible leftovers from entering new data. Helpful for the paste new data option.
        InputLabel.Visible = False
        TextBox1.Visible = False
        DataOKBtn.Visible = False
        XGroupBox.Visible = False
        YGroupBox.Visible = False
        WGroupBox.Visible = False
        DataCancelBtn.Visible = False
        TextBox2.Visible = False
        'dfname from the declaration section of Form1.vb

        fname = dfname
        Select Case icon
            Case 0 'Get data from the user as the first event for the instance
                ' Any of bits 1, 2, 4 or 8 marks unsaved data, so the user is offered a save
                ' before it is replaced.
                If dftype And 15 Then
                    savedata(0)
                End If
                fname = "Logistic Function Profile Fit"
                OpenFileDlg.Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*"
                OpenFileDlg.FilterIndex = 1
                OpenFileDlg.RestoreDirectory = False
                ' On cancel, existing data stays on screen; with none, the blank text boxes are
                ' shown for entry.
                If Not (OpenFileDlg.ShowDialog() = DialogResult.OK) Then
                    If nval > 0 Then
                        DataLV.Visible = True
                        setup()
                    Else
                        TextBox1.Text = ""
                        InputLabel.Visible = True
                        TextBox1.Visible = True
                        TextBox2.Visible = True
                    End If
                    Exit Sub
                Else
                    Try
                        instrm = OpenFileDlg.OpenFile()
                        fname = OpenFileDlg.FileName
                    Catch 'Normally is using above code it shouldn't come to this
                        MsgBox("Requested file does not exist or may be open" + vbCr + "in another application")
                        Exit Sub
                    End Try
                End If
            Case Is > 0 'From the most recently used files menu list
                idcolY = 0 : idcolW = 0 : idcolX = 0
                ' Entry format is "X<tab>Y<tab>W<tab>path". Each leading number is read only if a
                ' tab follows it, so "1<tab>2<tab>C:\d.txt" sets X = 1, Y = 2, W = 0 and that
                ' path; an entry with no tab is taken whole as the path.
                cline = oforder(icon - 1)
                tabpos = InStr(cline, vbTab)
                If tabpos > 0 Then
                    idcolX = Val(Microsoft.VisualBasic.Left(cline, tabpos - 1))
                    cstlen = Len(cline)
                    cline = Microsoft.VisualBasic.Right(cline, cstlen - tabpos)
                    tabpos = InStr(cline, vbTab)
                    If tabpos > 0 Then
                        idcolY = Val(Microsoft.VisualBasic.Left(cline, tabpos - 1))
                        cstlen = Len(cline)
                        cline = Microsoft.VisualBasic.Right(cline, cstlen - tabpos)
                        tabpos = InStr(cline, vbTab)
                        If tabpos > 0 Then
                            idcolW = Val(Microsoft.VisualBasic.Left(cline, tabpos - 1))
                            cstlen = Len(cline)
                            cline = Microsoft.VisualBasic.Right(cline, cstlen - tabpos)
                        End If
                    End If
                End If
                fname = cline
                If dftype And 15 Then
                    savedata(0)
                End If
                Try
                    instrm = New FileStream(fname, FileMode.Open, FileAccess.Read)
                Catch errxcpt
                    MsgBox("Requested file does not exist or may be open" + vbCr + "in another application")
                    newwndw()
                    Exit Sub
                End Try
        End Select
        ' logctrl = 1 requests that the log be emptied when new data is read.
        If logctrl = 1 Then
            logctrl = 0
            'Close and reopen the log file to clear it
            logresults(99) 'Close it first
            If MenuToolsLog.Checked Then
                logresults(0) 'then reopen it
            End If
        End If
        dfname = fname
        Text = "TALDEMEX Version 1.21 data file:  " + dfname
        outpath = datapath()
        If (Not (instrm Is Nothing)) Then
            strmrdr = New StreamReader(instrm)
            ' Starting at -1 leaves nval as the index of the last non-blank line, since blank
            ' lines are dropped. An empty file leaves nval at -1, which parsexy reports as
            ' uninterpretable.
            nval = -1
            lstrxy = 0
            Do While (strmrdr.Peek() > -1)
                cline = Trim(strmrdr.ReadLine())
                cstlen = Len(cline)
                If cstlen > 0 Then
                    nval += 1
                    ReDim Preserve strxyin(nval)
                    strxyin(nval) = cline
                End If
            Loop
            ' Every per-line array runs 0 to nval. datacol holds five fields, so extra fields on a
            ' line are ignored.
            ReDim datacol(4, nval), XData(nval), YData(nval), Weights(nval), infit(nval), ifout(nval), XStrings(nval), stry(nval), WStrings(nval), XInput(nval), YInput(nval), Win(nval)
            ReDim DesignMatrix(10, nval + 9)
            instrm.Close()
            fitvalid = False
            MenuEditPaste.Enabled = False
            Clrwndw()
            parsexy()
            ' Freshly read data has nothing to save, so the next load won't prompt.
            dftype = 0
        Else
            MsgBox("Unknown problem reading the file " & dfname + vbCrLf + "Sorry I could not be more helpful.")
        End If
    End Sub

    ''' <summary>
    ''' Returns the directory of dfname up to and including the last backslash, and sets curdf,
    ''' dfcore and dfext. "C:\data\run.txt" gives "C:\data\", curdf "run.", dfcore "run" and dfext
    ''' "txt". The first period splits core from extension.
    ''' </summary>
    Public Function datapath() As String
        'For data files typically the directory is contained in the filename.
        'Return all defailt to the working direcory is not
        'Separate the data file full name into file path directory = datapath
        'and file corename = dfcore and extension = dfext
        Dim count As Integer, fspec As Integer, stpos As Integer
        stpos = 1
        fspec = InStr(stpos, dfname, "\")
        If fspec = 0 Then
            datapath = LDFpath
        Else
            While fspec > 0
                stpos = fspec + 1
                fspec = InStr(stpos, dfname, "\")
            End While
            datapath = Microsoft.VisualBasic.Left(dfname, stpos - 1)
            count = Len(dfname)
        End If
        curdf = Microsoft.VisualBasic.Right(dfname, count - stpos + 1)
        count = Len(Trim(curdf))
        fspec = InStr(1, curdf, ".")
        If fspec = 0 Then
            dfext = ""
            dfcore = curdf
        Else
            dfext = Microsoft.VisualBasic.Right(curdf, count - fspec)
            curdf = Microsoft.VisualBasic.Left(curdf, fspec)
            dfcore = Microsoft.VisualBasic.Left(curdf, fspec - 1)
        End If
    End Function

    ''' <summary>
    ''' icon = 0 describes the changes and asks before saving; other values go straight to the
    ''' dialog.
    ''' </summary>
    Private Sub savedata(ByVal icon As Integer)
        'icon = 0 is default in calls at other locations in the program.
        'Normally instruction to save the data set is received from a menu item (file, savedataset)
        'Check if already saved, if so dfname should be full path to file, path to dfpath and
        '  we query the user on whether to save the file.
        'The above conditions are also true for "save data as", but then we do not ask the user if
        '  they want to save the file since the click on the save as item is provided as validation
        'We then perform a save using the name provided by the user but
        '  when the user moves to a new data the variable dfname is reset and the program
        '  operates in the default directory
        Dim datanote As String, outstrm As FileStream
        Dim SaveDataDlg As New SaveFileDialog, oline As String, last As Integer
        Dim strmwrtr As StreamWriter
        datanote = ""
        SaveDataDlg.Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*"
        SaveDataDlg.FilterIndex = 1
        SaveDataDlg.RestoreDirectory = True
        SaveDataDlg.InitialDirectory = datapath()
        SaveDataDlg.FileName = dfname

        'Determine if this data has been generated by the pascal LFP program
        If icon = 0 Then
            ' Both bits 2 and 16 set.
            If (dftype And 18) = 18 Then
                dftype = 2
                datanote = "These data have been generated by TALDEMEX" + vbCrLf + vbCrLf
            ElseIf (dftype And 2) Then
                dftype = 2
            ElseIf (dftype And 13) > 0 Then
                datanote = "Data in the file " + dfcore + "." + dfext + " have been"
                If dftype And 1 Then
                    If dftype And 4 Then
                        If dftype And 8 Then
                            datanote = datanote + " reordered, normalized and edited"
                        Else
                            datanote = datanote + " normalized and edited"
                        End If
                    Else
                        If dftype And 8 Then
                            datanote = datanote + " reordered and edited"
                        Else
                            datanote = datanote + " edited"
                        End If
                    End If
                Else
                    If dftype And 4 Then
                        If dftype And 8 Then
                            datanote = datanote + " reordered and normalized"
                        Else
                            datanote = datanote + " normalized"
                        End If
                    Else
                        ' Reached only with bit 8 set, since one of 1, 4 or 8 is set and neither 1
                        ' nor 4 is.
                        datanote = datanote + " reordered"
                    End If
                End If
                datanote = datanote + vbCrLf + vbCrLf
                ' Changed data is offered under a new name, e.g. "C:\data\run(1).txt".
                SaveDataDlg.FileName = datapath() + dfcore + "(1)." + dfext
            End If
            If MsgBox(datanote + "Do you want to save these data?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Exit Sub
            End If
        End If
        Try
            If SaveDataDlg.ShowDialog() = DialogResult.OK Then
                dfname = SaveDataDlg.FileName
                datapath()
                outstrm = New FileStream(dfname, FileMode.Create, FileAccess.Write)
                If (Not (outstrm Is Nothing)) Then
                    strmwrtr = New StreamWriter(outstrm)
                    ' One line per point from LowIndex to HighIndex: X and Y text joined by a
                    ' space, with the weight appended only when weighted.
                    For last = LowIndex To HighIndex
                        oline = XStrings(last) + " " + stry(last)
                        If weighted Then
                            oline = oline + " " + WStrings(last)
                        End If
                        strmwrtr.WriteLine(oline)
                    Next last
                    strmwrtr.Close()
                    outstrm.Close()
                    lastfiles(1)
                    MsgBox("Data saved as " + dfname)
                    Text = dfname
                    ' Saved data no longer counts as modified.
                    dftype = 0
                End If
            End If
        Catch
            MsgBox("Can't do it")
            Exit Sub
        End Try
        Validate()
    End Sub

    Private Sub parsexy()
        'PROCEDURE to extract the data columns from a line of char
        'strxyin[0:nval] char, which are then converted into series datacap and datacol.

        Dim last As Integer, np As Integer, semipos As Integer, ichr As Integer
        'last is loops counter for lines of text. semipos and ichr are used to find begining and end of each data column
        Dim i As Integer, pos As Integer, perpos As Integer
        Dim colhead(4) As String, prefcode As Integer, biggest As Integer, posnumber As Integer
        Dim lastvld As Integer, frstvld As Integer, fsfcols As Integer
        Dim parse(4) As String, lptr As Integer, lenparse As Integer, lparse As Integer
        ' We will treat an imbedded letter "E" as a number start Else the program will not recognize standard
        '   scientific notation as data
        Dim strtext As String

        ' A new data set discards any previous fit coefficients.
        For i = 0 To npar
            Coefficients(i) = 0
        Next i
        UnparsedLV.Clear() 'New data added so reload UnparsedLV
        colhead(0) = "Item 1"
        colhead(1) = "Item 2"
        colhead(2) = "Item 3"
        colhead(3) = "Item 4"
        colhead(4) = "Item 5"
        biggest = 0
        For last = 0 To nval 'Loop lines of input data
            strtext = strxyin(last)
            semipos = InStr(strtext, vbTab) 'Position of end of first column data
            If semipos > 0 Then
                UnparsedLV.Items.Add(Microsoft.VisualBasic.Left(strtext, semipos - 1))
                lparse = Len(strtext)
                strtext = Microsoft.VisualBasic.Right(strtext, lparse - semipos)
                semipos = InStr(strtext, vbTab)
                posnumber = 1
                Do While (semipos > 0)
                    lparse = Len(strtext)
                    UnparsedLV.Items(last).SubItems.Add(Microsoft.VisualBasic.Left(strtext, semipos - 1))
                    strtext = Microsoft.VisualBasic.Right(strtext, lparse - semipos)
                    semipos = InStr(strtext, vbTab)
                    posnumber += 1
                Loop
                UnparsedLV.Items(last).SubItems.Add(strtext)
            Else
                UnparsedLV.Items.Add(strxyin(last))
            End If
            biggest = Max(posnumber, biggest)
        Next last
        ' colhead has five headers, so at most five display columns are built.
        If biggest > 4 Then
            biggest = 4
        End If
        UnparsedLV.Width = 0
        ' posnumber isn't reset per line, so it stays 0 only when no line contains a tab.
        If posnumber = 0 Then
            colhead(0) = "Input Text" 'No more than one column of data
        End If
        For i = 0 To biggest
            UnparsedLV.Columns.Add(colhead(i), 10, HorizontalAlignment.Center)
            UnparsedLV.Columns(i).Width = -2  'Big enough for the column header
            UnparsedLV.Width = UnparsedLV.Width + UnparsedLV.Columns(i).Width
        Next i
        UnparsedLV.Refresh()
        ndisp = nval + 1
        ' Example: 10 lines with a 13-pixel font give 10 * 15 + 36 = 186 pixels. If that runs past
        ' the form less a 76-pixel margin, the list is clamped and widened 20 pixels for the
        ' scroll bar.
        UnparsedLV.Height = ndisp * (UnparsedLV.Font.Height + 2) + 36
        DataListScrollVisible = False
        If (UnparsedLV.Height + DataLV.Top) > Me.Height - 76 Then
            UnparsedLV.Height = Me.Height - DataLV.Top - 76
            UnparsedLV.Width = UnparsedLV.Width + 20
            DataListScrollVisible = True
        End If
        UnparsedLV.Visible = True
        For i = 0 To 4
            nsfcol(i) = 0 : nprec(i) = 0 : HasDecimalPoint(i) = False
        Next i
        ' Defaults X = 1, Y = 2 unless a recent-files entry already set the Y column.
        If idcolY = 0 Then
            idcolY = 2
            idcolX = 1
        End If
        biggest = 0
        For last = 0 To nval 'Loop lines of input data
            lparse = Len(strxyin(last))
            np = 0
            If (lparse > 0) Then
                For lptr = 1 To lparse
                    ichr = Microsoft.VisualBasic.Asc(Microsoft.VisualBasic.Mid(strxyin(last), lptr, 1))
                    ' A single character of code 65 or above, or a control character, rejects the
                    ' whole line. Uppercase E (exponent) and tab are the exceptions; lowercase e
                    ' still rejects. A kept line must also hold at least one digit.
                    If (((ichr >= 65) Or (ichr < 32)) And (ichr <> 69) And (ichr <> 9)) Then
                        np = 0
                        Exit For
                    ElseIf ((ichr >= 48) And (ichr <= 57)) Then
                        np += 1
                    End If
                Next lptr
            End If
            ' Rejected lines get "NaN" as X text and zeros in columns 1 to 4.
            If np = 0 Then
                XStrings(last) = "NaN"
                For i = 1 To 4
                    datacol(i, last) = 0
                Next i
            Else
                infit(last) = 1
                strtext = Trim(strxyin(last))
                For i = 0 To 4
                    datacol(i, last) = 0
                    lenparse = Len(strtext)
                    ' Only the first "E" is checked. When a space sits right before it, that space
                    ' is removed, so "1.5 E-02" becomes "1.5E-02" and Val can read the exponent.
                    semipos = InStr(strtext, "E") 'Documented as "English Format" for scientific notation in TP5
                    If (semipos > 1) Then

                    'Fixup for an occasional problem with the TP5 ouput data file containing "3.14349158E -02" as the sequence
                    'exponent letter space and minus sign.  There is no documentation relative to this occurance
                        If (Mid(strtext, semipos - 1, 1) = " ") Then
                            strtext = Microsoft.VisualBasic.Left(strtext, semipos - 2) + Microsoft.VisualBasic.Right(strtext, lenparse - semipos + 1)
                            lenparse -= 1
                        End If
                    End If
                    ' A comma is dropped only when a period appears after it and the comma isn't
                    ' followed by a space, so "1,234.5" becomes "1234.5". With no period, "1,234"
                    ' keeps its comma and is split below into fields 1 and 234.
                    semipos = InStr(strtext, ",")
                    Do While semipos > 0
                        pos = InStr(strtext, ".")
                        If pos < semipos Then
                            Exit Do
                        ElseIf Mid(strtext, semipos + 1, 1) <> " " Then
                            strtext = Microsoft.VisualBasic.Left(strtext, semipos - 1) + Microsoft.VisualBasic.Right(strtext, lenparse - semipos)
                            lenparse -= 1
                        Else
                            Exit Do
                        End If
                        semipos = InStr(strtext, ",")
                    Loop
                    parse(i) = strtext
                    If lenparse > 0 Then
                        ' biggest isn't reset per line, so it ends as the highest field index seen
                        ' on any numeric line.
                        biggest = Max(i, biggest)
                        lptr = 0
                        ' Leading characters other than digits, E, period, minus and plus are
                        ' stripped. The field then ends at the next such character, which is
                        ' removed along with it, so "1.5E-02 3" yields "1.5E-02" and then "3".
                        Do While (lptr < lenparse)
                            lptr += 1
                            ichr = Microsoft.VisualBasic.Asc(Microsoft.VisualBasic.Mid(strtext, lptr, 1))
                            If (((ichr < 48) Or (ichr > 57)) And (ichr <> 69) And (ichr <> 46) And (ichr <> 45) And (ichr <> 43)) Then
                                If lptr <> 1 Then
                                    Exit Do
                                End If
                                strtext = Microsoft.VisualBasic.Right(strtext, lenparse - 1)
                                lenparse -= 1
                                lptr = 0
                                If (lenparse = 0) Then
                                    Exit Do
                                End If
                            End If
                        Loop
                        If lptr = lenparse Then
                            parse(i) = strtext
                            strtext = ""
                        Else
                            parse(i) = Microsoft.VisualBasic.Left(strtext, lptr - 1)
                            strtext = Microsoft.VisualBasic.Right(strtext, lenparse - lptr)
                        End If
                    End If
                Next i
                ' Counts significant figures per field. Leading zeros are skipped because prefcode
                ' 48 excludes "0" until a nonzero digit appears. Scanning stops at a space or "E",
                ' so exponent digits don't count. The period isn't counted when it lies between
                ' the first and last significant digit: "12.50" gives 4 and "0.00420" gives 3.
                For i = 0 To biggest
                    lenparse = Len(parse(i))
                    If lenparse > 0 Then
                        prefcode = 48
                        frstvld = 0
                        lastvld = 0 : perpos = 0
                        For lptr = 1 To lenparse
                            ichr = Microsoft.VisualBasic.Asc(Microsoft.VisualBasic.Mid(parse(i), lptr, 1))
                            If ichr > prefcode And ichr < 58 Then
                                If frstvld = 0 Then frstvld = lptr : prefcode = 47
                                lastvld = lptr
                            ElseIf ichr = 46 Then
                                perpos = 1 : pos = lptr
                                HasDecimalPoint(i) = True
                            End If
                            If ichr = 32 Or ichr = 69 Then Exit For
                        Next lptr
                        'Handle a column of data in the file with entries of up to seven digits but only up
                        ' to two prior to the decimal point.
                        If perpos = 0 Then
                            ' With no decimal point the precision below is zero.
                            fsfcols = lastvld - frstvld + 1 : pos = lastvld
                        ElseIf pos < frstvld Then
                            fsfcols = lastvld - frstvld + 1
                        Else
                            fsfcols = lastvld - frstvld
                        End If
                        If fsfcols > nsfcol(i) Then nsfcol(i) = fsfcols
                        If nprec(i) > 0 Then
                            If lastvld - pos < nprec(i) Then nprec(i) = lastvld - pos
                        Else
                            nprec(i) = lastvld - pos
                        End If
                    End If
                    If nprec(i) < 0 Then nprec(i) = 0
                    ' A field such as "0.0" has no nonzero digit; it still counts as one figure so
                    ' the column isn't treated as empty.
                    If nsfcol(i) = 0 And lenparse > 0 Then nsfcol(i) = 1
                    ' Val reads the leading number with a period decimal and an E exponent
                    ' regardless of regional settings; "1.5E-02" gives 0.015.
                    datacol(i, last) = Val(parse(i))
                Next i
            End If 'Line np <> 0
        Next last
        ' ncol becomes the index of the last column before the first one with no figures on any
        ' line. Columns after such a gap are ignored, and an empty first column gives -1.
        For i = 0 To 4
            If nsfcol(i) = 0 Then
                ncol = i - 1
                GoTo gofigr
            Else
                ncol = i
            End If
        Next i
gofigr:
        Select Case ncol
            Case Is < 0
                MsgBox("Unable to interpret data (if any)")
                Exit Sub
            ' A single column becomes Y and the line index becomes X. nsfcol(0) is the digit count
            ' of the largest index, e.g. nval = 150 gives Int(2.176 + 1) = 3.
            Case 0
                For last = 0 To nval
                    datacol(1, last) = datacol(0, last)
                    datacol(0, last) = last
                Next last
                nsfcol(1) = nsfcol(0)
                nsfcol(0) = Int(Log10(Max(nval, 1)) + 1)
                idcolX = 1 : idcolY = 2
                ncol = 1
            ' Here ncol is 1, so only X and Y exist and any weight choice is cleared.
            Case Is < 2
                idcolW = 0
        End Select
        MenuEditReassign.Visible = ncol > 1
        ' Column choices are 1-based (radio index is id - 1) and ncol is 0-based. Ones carried in
        ' from a recent-files entry that exceed the columns found fall back to X = 1, Y = 2.
        If idcolX > ncol + 1 Or idcolY > ncol + 1 Then
            idcolX = 1 : idcolY = 2
        End If
        IdRadioButtons(0, idcolX - 1).Checked = True
        IdRadioButtons(1, idcolY - 1).Checked = True
        For i = 0 To 4
            ' idcolW = 0 leaves every weight button unchecked.
            IdRadioButtons(2, i).Checked = (i = idcolW - 1)
        Next
        ' Each box is XLabel wide plus one button per column 0 to ncol, plus 12 pixels.
        For np = 0 To 2
            IdGroupBoxes(np).Width = XLabel.Width
            For last = 0 To 4
                If last <= ncol Then
                    IdGroupBoxes(np).Width = IdGroupBoxes(np).Width + IdRadioButtons(np, last).Width
                    IdRadioButtons(np, last).Visible = True
                Else
                    IdRadioButtons(np, last).Visible = False
                End If
            Next
            IdGroupBoxes(np).Width = IdGroupBoxes(np).Width + 12
        Next
        If posnumber = 0 Then
            If ncol > 1 Then
                colhead(0) = "Items 1 through" & Str(ncol - 1)
            End If
            colhead(0) = "Input Text" 'No more than one column of data
        End If
        ' Y and W boxes appear only for three or more columns. Each box overlaps the one above by
        ' 5 pixels, and TextBox1 sits 5 pixels below the lowest box shown.
        If ncol > 0 Then
            XGroupBox.Top = 0 : XGroupBox.Left = 0
            XGroupBox.Visible = True
            IdRadioButtons(0, idcolX - 1).Checked = True
            TextBox1.Top = XGroupBox.Top + XGroupBox.Height + 5
            If ncol > 1 Then
                YGroupBox.Left = 0 : YGroupBox.Top = XGroupBox.Top + XGroupBox.Height - 5
                WGroupBox.Left = 0 : WGroupBox.Top = YGroupBox.Top + YGroupBox.Height - 5
                TextBox1.Top = WGroupBox.Top + WGroupBox.Height + 5
                IdRadioButtons(1, idcolY - 1).Checked = True
                If idcolW > 0 Then IdRadioButtons(2, idcolW - 1).Checked = True
                YGroupBox.Visible = True
                WGroupBox.Visible = True
            End If
        End If
        RebuildDataColumns(0)
        MenuEditNormY.Enabled = True
    End Sub

End Class 'Form1
