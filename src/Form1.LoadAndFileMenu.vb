Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.FileIO.FileSystem

Imports System.IO
Imports System.Drawing.Rectangle
Imports System.Drawing.Graphics
Imports System.Drawing.Point
Imports System.Drawing.Pen
Imports System.Threading.Thread
Imports System.Math

Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    'set up and draws form1 after form load and erases form when untucked
    'Text files are opened and closed and lists and parameters are displayed in list box
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Save data file if tabular data have been entered
        'does not trigger new file save if program is closed after data have been fitted.
        If (dftype And -1) Then savedata(0)
    End Sub

    Private Sub Form1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim I As Integer
        Dim myfile1 As FileStream
        FBpath = My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\PELSALIO\TALDEMEX"
        My.Computer.FileSystem.CreateDirectory(FBpath)
        ' The trailing backslash is added after CreateDirectory so that file names can be appended
        ' to FBpath directly.
        FBpath = FBpath + "\"
        ofmc(0) = MenuLastOpen1
        ofmc(1) = MenuLastOpen2
        ofmc(2) = MenuLastOpen3
        ofmc(3) = MenuLastOpen4
        ofmc(4) = MenuLastOpen5
        ' Recent-file items stay hidden and disabled until lastfiles fills them.
        For I = 0 To 4
            ofmc(I).Text = ""
            ofmc(I).Visible = False
            ofmc(I).Enabled = False
        Next
        ' Rows 0, 1 and 2 are the X, Y and W buttons. Columns 0–4 match the at most five parsed
        ' data columns.
        IdRadioButtons(0, 0) = RBtnX1
        IdRadioButtons(0, 1) = RBtnX2
        IdRadioButtons(0, 2) = RBtnX3
        IdRadioButtons(0, 3) = RbtnX4
        IdRadioButtons(0, 4) = RbtnX5
        IdRadioButtons(1, 0) = RBtnY1
        IdRadioButtons(1, 1) = RBtnY2
        IdRadioButtons(1, 2) = RBtnY3
        IdRadioButtons(1, 3) = RBtnY4
        IdRadioButtons(1, 4) = RbtnY5
        IdRadioButtons(2, 0) = RBtnW1
        IdRadioButtons(2, 1) = RBtnW2
        IdRadioButtons(2, 2) = RBtnW3
        IdRadioButtons(2, 3) = RBtnW4
        IdRadioButtons(2, 4) = RbtnW5
        IdGroupBoxes(0) = XGroupBox
        IdGroupBoxes(1) = YGroupBox
        IdGroupBoxes(2) = WGroupBox
        lfstatus = 0
        Location = New Point(50, 50)
        ' For example, a 1080-pixel screen gives 0.67 × 1080 ≈ 724.
        iformh = Max(0.67 * Screen.PrimaryScreen.Bounds.Height, 600) 'default form height 67% of screen height but not smaller than 600
        ' The width is the height times the golden ratio (√5+1)/2 ≈ 1.618. For example, 724 gives
        ' about 1171.
        iformw = (Sqrt(5) + 1) / 2 * iformh
        Width = iformw
        Height = iformh
        lgrph = False
        lcalc = False
        derivon = False ' dy/dx not drawn now
        drawDon = False 'Confidence limits not drawn
        isel = -1  'no select box
        parname(0) = "A " 'Set  up parameter labels
        parname(1) = "B "
        parname(2) = "Xo"
        parname(3) = "Do"
        parname(4) = "Q "
        parname(5) = "A'"
        parname(6) = "B'"
        parname(7) = "A"""
        parname(8) = "B"""
        ' The loop below runs 0 to npar, so this makes nine rows, one for each parname entry 0–8.
        npar = 8 'til (LST tr & error) replaces it
        For I = 0 To npar
            'Set up parameter list box and interval estimates as copied
            'from (LST) tr & err and from selectbox method
            ParListView.Items.Add(parname(I))
            ' Items(I) must be the row just added, so the list has to start with no rows.
            ParListView.Items(I).Checked = False
            ' The four subitems and the name fill the five columns added below.
            ParListView.Items(I).SubItems.Add("")
            ParListView.Items(I).SubItems.Add("")
            ParListView.Items(I).SubItems.Add("")
            ParListView.Items(I).SubItems.Add("")
        Next
        'lines in ListViews: C([1,2,3,4,5,6,7]) = value PM conflim
        'lines in ListViews : 'C(8,9,10) = value PM stderr [SlopeName]'
        'sublines in ListViews: A'=value/sderr of A: B'=value/sderr of B: A" = x PM stdr

        'Set up type of estimate box
        estype(0) = "Trial & error method" 'estimate box on screen by (LST) tr & err
        estype(1) = "Maximum slope method for incomplete data"
        estype(2) = "Maximum slope method for noisy data"
        estype(3) = "Maximum jump in Y method for narrow interfaces"
        estype(4) = "Selection Box for identifying interface method"
        ParListView.Columns.Add("C(i)", 40, HorizontalAlignment.Left)
        ParListView.Columns.Add("=", 40, HorizontalAlignment.Center)
        ParListView.Columns.Add("Value", 40, HorizontalAlignment.Left)
        ParListView.Columns.Add("±", 40, HorizontalAlignment.Center)
        ParListView.Columns.Add("Conf Limit", 160, HorizontalAlignment.Left)
        ' This leaves room for ten font-height rows plus 36 pixels.
        ParListView.Height = ((10 * ParListView.Font.Height) + 36)
        TextBox2.Text = "Data can be entered in the text box on the left by typing directly or copying and pasting from another application. " +
           "When finished, click the OK button that will appear once text has been entered." + vbCrLf + vbCrLf +
           "Data can also be entered by reading a text file.  Clicking the 'File' menu item and selecting 'open...' " +
           "results in the usual Windows open file diologue box." + vbCrLf + vbCrLf +
           "Data entered are first read as lines of text and parsed as numerical values, up to 5 per line, resulting in a matrix " +
           "of up to 5 columns with a nearly unlimited number " +
           "of rows.  Only spaces, commas, semicolons, and tabs are interpreted as separators between numerical values.  Only E is " +
           "interpreted as an exponential indicator." + vbCrLf + vbCrLf +
           "The lines as read and the corresponding parsed numerical values are displayed in two side by side lists.  Lines " +
           "misinterpreted as data (such as title lines in a data file) can be deleted from the lists by double clicking the entry in " +
           "either list.  Columns of numbers beyond 5 will be ignored.  Columns can be assigned by the user to the independent variable X, " +
           "the dependent variable Y, and optionally, a weight W to be used in the least squares fit by clicking the appropriate " +
           "radio buttons that will appear when the parsed data list is displayed." + vbCrLf + vbCrLf +
           "Lines of text correctly identified as not a number ('NaN') in the list of parsed data can be ignored.  They will " +
           "not be included.  When satisfied, click the OK button that will appear after parsing." + vbCrLf + vbCrLf +
           "The Help menu describes the many and various utilities and displays available and first time users are encouraged " +
           "to browse through the help menu items lest something useful be missed."
        TextBox2.Top = TextBox1.Top
        TextBox2.Left = TextBox1.Left + TextBox1.Width + DataOKBtn.Width + 12
        TextBox2.Width = iformw - TextBox2.Left - 24
        TextBox2.Height = TextBox1.Height
        ' Each control starts at the right edge of the one before it, so the order of these lines
        ' matters.
        StepBtn.Left = ContinueBtn.Left + ContinueBtn.Width
        StartBtn.Left = StepBtn.Left + StepBtn.Width
        MaxItrLbl.Left = StartBtn.Left + StartBtn.Width
        MaxItrBx.Left = MaxItrLbl.Left + MaxItrLbl.Width
        TPLbl.Left = MaxItrBx.Left + MaxItrBx.Width
        TPBox.Left = TPLbl.Left + TPLbl.Width
        CILbl.Left = TPBox.Left + TPBox.Width
        CIVal.Left = CILbl.Left + CILbl.Width
        gcpy.RBCopy.Select()
        gcpy.RBBW.Select()
        colorr = Color.Red
        colorgr = Color.FromArgb(240, 224, 224)
        colordr = Color.DarkRed
        colorb = Color.Blue
        colordg = Color.DarkGray
        dpbrush = Brushes.Black
        dpbrushr = Brushes.Red
        idcount = 0
        CIVal.Text = "0.95"
        xylbl = ""
        Me.Text = "Logistic Function Profile Fit  Version 1.21"
        sbxp.DashStyle = Drawing.Drawing2D.DashStyle.Dash
        ' iformwl and iformhl are the minimum width and height enforced in form1_paint.
        iformwl = TVALBox.Left + TVALBox.Width
        iformhl = ContinueBtn.Height + ParListView.Height + ABStartbox.Height + 192
        ' The help file is looked for in the working directory at startup.
        LFPFpath = My.Computer.FileSystem.CurrentDirectory
        helpProvider1 = New HelpProvider
        helpProvider1.HelpNamespace = LFPFpath + "\lfpfhelp.chm"
        LDFpath = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData
        lflist = LDFpath + "\" + "LDfiles.txt"
        nowrite = False
        ' This checks whether lflist can be written. lfstatus becomes 1 if the file exists and
        ' opens for writing, and 2 if it had to be created (FileMode.Create leaves it empty).
        ' nowrite is set only when both attempts fail.
        Try
            myfile1 = New FileStream(lflist, FileMode.Open, FileAccess.Write)
            MenuToolsLog.Enabled = True
            myfile1.Close()
            lfstatus = 1
        Catch
            Try
                myfile1 = New FileStream(lflist, FileMode.Create, FileAccess.Write)
                myfile1.Close()
                lfstatus = 2
            Catch e As System.Exception
                MsgBox("Either the LDfiles.txt is open in another application" + vbCrLf +
                    "or the program cannot write to this disk." + vbCrLf +
                    "Therefore, Menu>tools>log is disabled" + vbCrLf +
                    "and the Recent files list is disabled in Menu>file" + vbCrLf + vbCrLf +
                    "All other features of TALDEMEX are unaffected.", MsgBoxStyle.Information, "TALDEMEX Runtime Notice")
                nowrite = True
                MenuToolsLog.Enabled = False
            End Try

        End Try

        ' When the list cannot be written, columns 1 and 2 are the defaults. Otherwise lastfiles
        ' sets the columns from the header of lflist.
        If nowrite Then
            idcolX = 1
            idcolY = 2 'sets columns corresponding to X and Y in data files
        Else
            lastfiles(0) 'read file of the 5 most recently used data files
        End If
        dftype = 0
        TextBox1.Tag = "N" 'new windowinput
        'Datafile open flag set to 0 =no file open, new window or empty
        gperase = New Pen(Color.White, igpnw)
        igpnw = 2
        Clrwndw() 'clear window
        FMTInput() 'load
        logctrl = 0
        Estimon = False
        StatusMessage = ""
        resized = False
    End Sub
    'draws form1 (Me) when resized
    Private Sub form1_paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        idcount = idcount + 1
        ' When gtype is 1, this handler draws nothing, not even the size checks.
        If gtype = 1 Then Exit Sub
        ' Setting Width or Height below raises another resize and paint.
        If Width < iformwl Then
            MsgBox("Window is too and will be resized to its minimum value")
            Width = iformwl
        End If
        If Height < iformhl Then
            MsgBox("Window is too short and will be resized to its minimum value")
            Height = iformhl
        End If
        If MenuViewScatter.Checked Then
            fmtwndw() : G3d()
            If MenuToolsXYLine.Checked Then drawxyline()
        Else
            ' dontpaint is reset on the paint that sees it, so it can hold back at most one paint.
            If (dontpaint) Then
                dontpaint = False

                If Not (grph.IsClipEmpty) Then Exit Sub
            End If
            If lgrph Then
                fmtwndw()
                ' The frame sits one pixel outside the plot area on every side, and it is drawn
                ' only for gtype 0.
                If gtype = 0 Then e.Graphics.DrawRectangle(Pens.Black, New Rectangle(gax - 1, gay - 1, gaw + 2, gah + 2))
                Grafit() 'window, plot axes, gridlines, & labels

                If MenuViewTrends.Checked Then
                    drawtrnd()
                ElseIf lcalc Then
                    drawcalc()
                End If
                If MenuViewSelectBox.Checked Then selboxdraw()
                If MenuViewInterval.Checked Then drawtr()
                If MenuViewMSI.Checked Then drawstr()
                If MenuViewBaseline.Checked Then BaselineDraw()
                If MenuViewMemD.Checked Then DrawMemData()
                If MenuViewMemC.Checked Then DrawMemCalc()
                ' Overlays are drawn only when no routine left a StatusMessage. Otherwise their
                ' flags and menu checks are switched off (ClearOverlays). Clrwndw, whose lgrph = False
                ' skips this branch, calls ClearOverlays itself.
                If Len(Trim(StatusMessage)) = 0 Then
                    ' In a one-line If, both statements before Else run together. drawDon
                    ' therefore records whether D was actually drawn on this paint.
                    If MenuViewDrawD.Checked Then DrawDvalue() : drawDon = True Else drawDon = False
                    If MenuViewDrawDYDC.Checked Then DerivDraw(iparsel) : derivon = True Else derivon = False
                    ' Estimates are not drawn while the residuals view is checked.
                    If Estimon And Not MenuViewResiduals.Checked Then estimdraw()
                    If MenuToolsXYLine.Checked Then drawxyline() : xylineon = True Else xylineon = False
                Else
                    ClearOverlays()

                End If
            End If
            xylbl = ""
            idpton = False
            ' Clearing the message here means only the one paint that follows the routine's
            ' Invalidate loses its overlays.
            StatusMessage = "" 'reset message associated with subroutine that caused Form1 to invalidate
        End If
    End Sub
    ''' <summary>Turns the D, dY/dX and XY-line overlays off, with their flags and menu checks.</summary>
    Private Sub ClearOverlays()
        drawDon = False : MenuViewDrawD.Checked = False : derivon = False : MenuViewDrawDYDC.Checked = False : xylineon = False : MenuToolsXYLine.Checked = False
    End Sub
    Private Sub FMTInput()
        'Formats X,Y,and W option boxes and the tabular data box window
        XGroupBox.Top = 0
        XGroupBox.Left = 0
        YGroupBox.Top = XGroupBox.Top + XGroupBox.Height
        YGroupBox.Left = 0
        WGroupBox.Top = YGroupBox.Top + YGroupBox.Height
        WGroupBox.Left = 0
        TextBox1.Top = WGroupBox.Top + WGroupBox.Height
        InputLabel.Top = TextBox1.Top - InputLabel.Height
        TextBox1.Width = Me.Width / 3
        TextBox1.Height = Me.Height - Me.Top - TextBox1.Top - 48
        UnparsedLV.Top = TextBox1.Top

        DataLV.Top = UnparsedLV.Top
        InputLabel.Text = "Input Data"
        TextBox2.Top = TextBox1.Top
        TextBox2.Left = TextBox1.Left + TextBox1.Width + DataOKBtn.Width + 12
        TextBox2.Width = iformw - TextBox2.Left - 24
        TextBox2.Height = TextBox1.Height
    End Sub
    Private Sub Clrwndw()
        'clears form1 of text list boxes and numerical data
        MenuEditPaste.Enabled = True
        MenuEditNormY.Enabled = False
        MenuViewScatter.Enabled = False
        MenuViewSelectBox.Enabled = False
        MenuViewRefresh.Enabled = False
        MenuViewZoomin.Enabled = False
        MenuViewZoomOut.Enabled = False
        MenuViewRestore.Enabled = False
        MenuViewSelectBox.Checked = False
        MenuViewZoomin.Checked = False
        MenuViewDrawD.Visible = False
        MenuViewDrawDYDC.Visible = False
        lcalc = False : lgrph = False
        TRtbLbl.Visible = False
        TrendTextBox.Visible = False
        TrendTextBox.Text = ""
        StartBtn.Visible = False
        ContinueBtn.Visible = False
        StepBtn.Visible = False
        MaxItrLbl.Visible = False
        MaxItrBx.Visible = False
        TPLbl.Visible = False
        TPBox.Visible = False
        MenuViewOutliers.Enabled = False
        MenuViewResiduals.Checked = False
        MenuViewErrorBars.Enabled = False
        MenuViewInterval.Enabled = False
        MenuViewInterval.Checked = False
        MenuViewMSI.Enabled = False
        MenuViewMSI.Checked = False
        MenuViewBaseline.Enabled = False
        MenuViewBaseline.Checked = False
        MenuViewCLimits.Enabled = False
        MenuToolsStatistics.Enabled = False
        MenuViewScatter.Checked = False
        CILbl.Visible = False
        CIVal.Visible = False
        TVALBox.Visible = False
        TValLbl.Visible = False
        NValBox.Visible = False
        NValLbl.Visible = False
        ParLVLbl.Visible = False
        ParListView.Visible = False
        ABStartbox.Visible = False
        EstSTDBox.Visible = False
        StdDevBox.Visible = False
        ChiSqBox.Visible = False
        StdDev2Box.Visible = False
        OutRptBox.Visible = False
        MenuCopyData.Enabled = False
        MenuCopyResults.Enabled = False
        MenuCopyGraph.Enabled = False
        DataLV.Visible = False
        UnparsedLV.Visible = False
        ToolTip1.SetToolTip(TPLbl, "Click this label for more information")
        ' lgrph is False, so the paint started by Invalidate skips the overlays: their flags are cleared here.
        ClearOverlays() : Estimon = False
        StatusMessage = "from clrwndw"
        Invalidate()
    End Sub
    ''' <summary>
    ''' lflist has one header line "X&lt;tab&gt;Y&lt;tab&gt;W" with the column numbers of the last
    ''' file, then up to five lines "X&lt;tab&gt;Y&lt;tab&gt;W&lt;tab&gt;path", newest first. Case 0
    ''' reads this layout and Case 1 writes it.
    ''' </summary>
    Private Sub lastfiles(ByVal icon As Integer)
        'Maintains last-files list of data files
        '     And the associated text file in My Documents
        'icon=0 initialization- form1 is loaded
        'icon-1 maintain existing list when new file is open and read
        'and put most recently used file at top = > at fmc(0) with it's path in FBpath
        Dim i As Integer, J As Integer, len1 As Integer, k As Integer
        Dim c1 As String   'oforder() stays constant-used to place a file of top of above list
        'c1= working string
        Dim myfile1 As FileStream, myfile2 As FileStream
        Dim sr1 As StreamReader, sw1 As StreamWriter
        Select Case icon
            Case 0 'open file = lflist into myfile1
                J = 0
                Try ' to open file= lflist
                    myfile1 = New FileStream(lflist, FileMode.Open, FileAccess.Read) 'read lflist from disk,  myfile1 pointer has 0 as length
                Catch e As System.IO.IOException
                    'Io.IOException is the most common= file does not exist
                    idcolX = 0 : idcolY = 0 : idcolW = 0 : special = False
                    MsgBox(e.Message)
                    Exit Sub
                End Try
                sr1 = New StreamReader(myfile1) 'sr1 is the steamreader pointer to lflist
                c1 = Trim(sr1.ReadLine()) 'read first string in lflist = formatted as 'idcolX,Y,W, path
                idcolY = 0 : idcolW = 0 : idcolX = 0
                i = InStr(c1, vbTab) 'find first tab
                If i > 0 Then 'found, there are 4 columns= idcolX, Y, W,and path
                    idcolX = Val(Microsoft.VisualBasic.Strings.Left(c1, i - 1)) 'extract idcolX from first column
                    len1 = Len(c1) 'truncate idcowW and put in c1 removing idcolX
                    c1 = Microsoft.VisualBasic.Strings.Right(c1, len1 - i)
                    i = InStr(c1, vbTab) 'find next tab
                    If i > 0 Then 'present second tab
                        len1 = Len(c1) 'locate next tab
                        idcolY = Val(Microsoft.VisualBasic.Strings.Left(c1, i - 1)) 'extract idcolY from column one (column 2)
                        'truncate, len1 = idcolW
                        idcolW = CInt(Microsoft.VisualBasic.Strings.Right(c1, len1 - i))
                    Else 'no second tab, only had X and Y columns
                        ' With only X and Y stored, Y is the other of columns 0 and 1. X=0 gives
                        ' Y=1, and X=1 gives Y=0.
                        idcolY = 1 - idcolX
                        idcolW = -1
                    End If
                Else 'CoL 1&2=X=Y of last file data
                    ' A first line with no tab, such as the empty file made at load, leaves all
                    ' three columns at 0 and every recent-file item hidden.
                    myfile1.Close() : Exit Sub 'idcolX or Y=0 modal window will open
                End If
                J = 0 'Working var; sequences thru stack oforder() which is equivalent to ofmc() pointer set up in form load
                ' Only five entries are read. Lines past the fifth are ignored, and the header
                ' line has already been used.
                While sr1.Peek() > -1 And J < 5 'read loop through lflist until end of file or 5 recent filenames have been extracted
                    '                sr1 = myfile1 stream reader
                    c1 = Trim(sr1.ReadLine()) 'get next line in lflist
                    ' oforder keeps the whole line with its column numbers. The menu text keeps
                    ' only the part after the last tab, which is the path.
                    oforder(J) = c1 'put line (path of data file J) into oforder(J)
                    len1 = Len(c1) 'delete leading columns from c1 buy shifting tab rightward in c1
                    'len = length of c1
                    i = InStr(c1, vbTab) 'tab is flag that is to be used for overifying filename
                    While i > 0 'there is a tab flag
                        c1 = Microsoft.VisualBasic.Strings.Right(c1, (len1 - i))
                        i = InStr(c1, vbTab)
                        len1 = Len(c1)
                    End While
                    'cols(i) can only give name of menu item in ofmc(i)
                    ofmc(J).Text = c1 'm1 of last five data files in order
                    ofmc(J).Visible = True
                    ofmc(J).Enabled = True
                    'daty file are shifted -c(i) to c(i+1) to keep last 5 files on the list
                    J = J + 1 'inc directory line by l
                End While
                sr1.Close() 'close lflist
            Case 1 'new file
                'new data file has been read and we need to maintain the
                'last file sequence in stack oforder() and the stream lflist in appdata
                'idcol(i) files with col(i) = a previously opened file are
                ' restacked, ofmc(i) are re-assigned at end of Msub and in code above
                ' name of order re-assigned when start-up and in below
                If Trim(dfname.ToUpper) = "DATA FROM TEXT BOX" Then Exit Sub
                c1 = UCase(Trim(dfname)) 'dfname= file name from FileDialog.Filename
                ' If the new file is already listed (compared without case), it is removed first
                ' by moving the later entries up. This keeps the same file from appearing twice.
                For J = 0 To 4  'reorder oforder() array to shift entry k to 5th position
                    If UCase(Trim(ofmc(J).Text)) = c1 Then 'found the column rnbr of the doubly selected list = J
                        For k = J To 3
                            oforder(k) = oforder(k + 1) 'sequence back thru stack from last becoming first file in stack
                            ofmc(k).Text = ofmc(k + 1).Text
                        Next
                        oforder(4) = "" : ofmc(4).Text = "" 'new column 5 will not be visible
                        Exit For
                    End If
                Next
                For J = 4 To 1 Step -1 'renumber sequentially, start with previously first file as most recent
                    If Len(Trim(ofmc(J - 1).Text)) > 0 Then
                        ofmc(J).Text = ofmc(J - 1).Text
                        oforder(J) = oforder(J - 1)
                        ofmc(J).Visible = True
                        ofmc(J).Enabled = ofmc(J).Visible
                    End If
                Next
                'Add new files to list,c(i)
                'idcolX=col # = idcolX; 'offset in columns of MSub file
                ' = 0-(ncols-1): see MSub
                'shift ofmc(i) to ofmc(i+1) to put latest at top
                'add new info to stacks assigning stack contributions
                '1) for oforder()
                oforder(0) = Trim(Str(idcolX)) & vbTab & Trim(Str(idcolY)) & vbTab & Trim(Str(idcolW)) & vbTab & dfname
                '2) for ofmc()))

                'add latest to stack (menu items) = ofmc()
                ofmc(0).Text = Trim(dfname) : ofmc(0).Visible = True : ofmc(0).Enabled = True 'add latest to stack (menu items) = ofmc()
                'dfname= path(Microsoft name of latest file, idcol(0), ol(0)
                Try
                    myfile2 = New FileStream(lflist, FileMode.Truncate, FileAccess.Write) 'existing file is emptied, then rewritten below
                Catch e As System.IO.IOException
                    Try
                        myfile2 = New FileStream(lflist, FileMode.Create, FileAccess.Write)
                    Catch ee As System.IO.IOException
                        MsgBox("Could not open " + Trim(lflist) + vbCrLf + _
                           "The following error message was generated:" + vbCrLf + vbCrLf + _
                           e.Message + vbCrLf + vbCrLf + _
                           "Could not create " + Trim(lflist) + vbCrLf + _
                           "The following error message was generated:" + vbCrLf + vbCrLf + _
                           ee.Message + vbCrLf + vbCrLf + _
                           "This message generated in subroutine lastfiles" + vbCrLf + vbCrLf + _
                           "You can continue working with TALDEMEX....")

                        ' The list is not written, but the menu order already changed above stays
                        ' for this session.
                        special = False : Exit Sub
                    End Try
                    'file overwritten-deletes file then follow along
                End Try
                sw1 = New StreamWriter(myfile2)
                'append newest (column 0 at top of stack) to lflist file and enqueue items
                sw1.WriteLine(Trim(Str(idcolX)) & vbTab & Trim(Str(idcolY)) & vbTab & Trim(Str(idcolW)))
                For J = 0 To 4
                    ' Writing stops at the first empty slot, so fewer than five files writes fewer
                    ' lines.
                    If Len(Trim(oforder(J))) = 0 Then Exit For
                    sw1.WriteLine(oforder(J)) 'only add first lines up to but not exceeding 5
                Next 'myfile2 should be current
                sw1.Close()
        End Select
    End Sub
    Private Sub MenuFileNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MenuFileNew.Click
        ' Any of the low four dftype bits prompts for a save. FormClosing instead tests every bit.
        If (dftype And 15) Then savedata(0) 'If a data file is open, prompt for save before opening new winodw
        newwndw()
        TextBox1.Tag = "N" 'Input window type = nil = no data entry in this window
        InputLabel.Text = "Input Data" 'Data entry have a label
    End Sub
    Private Sub newwndw()
        'Entry to form 'DataInputWindow' when file new window is selected
        If TextBox1.Visible Then Exit Sub
        Clrwndw() : Dim i As Integer
        ' dftype is saved here and restored after clearing the text. If clearing changes TextBox1,
        ' TextChanged sets bit 1, and restoring i undoes that so an empty window is not marked as
        ' typed data.
        i = dftype
        TextBox1.Text = "" : dftype = i : TextBox1.Tag = ""
        XGroupBox.Visible = False : YGroupBox.Visible = False : WGroupBox.Visible = False
        InputLabel.Visible = True : TextBox1.Visible = True 'Data input box
        DataOKBtn.Top = TextBox1.Top : DataOKBtn.Left = TextBox1.Left + TextBox1.Width : DataCancelBtn.Top = DataOKBtn.Top + DataOKBtn.Height : DataCancelBtn.Left = DataOKBtn.Left
        DataOKBtn.Visible = True : DataCancelBtn.Visible = True
        TextBox2.Top = TextBox1.Top
        TextBox2.Left = TextBox1.Left + TextBox1.Width + DataOKBtn.Width + 12
        TextBox2.Width = iformw - TextBox2.Left - 24
        TextBox2.Height = TextBox1.Height
        TextBox2.Visible = True
        MenuFileNew.Enabled = True : MenuEditIXY.Enabled = False : MenuEditPaste.Enabled = True
        TextBox1.Focus()
    End Sub
    Private Sub MenuEditPaste_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MenuEditPaste.Click
        TextBox1.SelectedText = Clipboard.GetText()
    End Sub
    Private Sub TextBox1_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TextBox1.TextChanged
        ' Bit 1 is set on the first edit, so the buttons are positioned only once.
        If (dftype And 1) Then Exit Sub  'Has been typed in, DataokButton is already showing
        DataOKBtn.Top = TextBox1.Top : DataOKBtn.Left = TextBox1.Left + TextBox1.Width + 6 : DataOKBtn.Visible = True
        DataCancelBtn.Top = DataOKBtn.Top + DataOKBtn.Height : DataCancelBtn.Left = DataOKBtn.Left : DataCancelBtn.Visible = True
        dftype = dftype Or 1
    End Sub
    Private Sub DataCancelBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DataCancelBtn.Click
        cnclinpt()
    End Sub
    Private Sub cnclinpt()
        TextBox1.Text = ""
        'input not cleared-beeps if changes not in first box
        DataOKBtn.Visible = False
        XGroupBox.Visible = False : YGroupBox.Visible = False : WGroupBox.Visible = False
        DataCancelBtn.Visible = False : dftype = dftype And Not 1
        ' Only when earlier data were parsed (nval > 0) does cancelling return to the data list.
        ' Otherwise the input box stays.
        If nval > 0 Then
            DataLV.Visible = True : TextBox1.Visible = False : TextBox2.Visible = False : InputLabel.Visible = False
            setup()
        End If
    End Sub
    Private Sub MenuFileOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MenuFileOpen.Click
        readdata(0)

    End Sub
    Private Sub MenuFileSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MenuFileSave.Click
        savedata(1)
    End Sub

    ''' <summary>
    ''' readdata counts recent entries from 1 while ofmc counts from 0. readdata(0) is File&gt;Open.
    ''' </summary>
    Private Sub MenuLastOpen1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MenuLastOpen1.Click
        readdata(1)
    End Sub

    Private Sub MenuLastOpen2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MenuLastOpen2.Click
        readdata(2)
    End Sub
    Private Sub MenuLastOpen3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MenuLastOpen3.Click
        readdata(3)
    End Sub

    Private Sub MenuLastOpen4_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MenuLastOpen4.Click
        readdata(4)
    End Sub

    Private Sub MenuLastOpen5_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MenuLastOpen5.Click
        readdata(5)
    End Sub

End Class
