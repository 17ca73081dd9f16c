Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.DataOKBtn = New System.Windows.Forms.Button
        Me.StartBtn = New System.Windows.Forms.Button
        Me.StdDevBox = New System.Windows.Forms.TextBox
        Me.TextBox1 = New System.Windows.Forms.RichTextBox
        Me.InputLabel = New System.Windows.Forms.Label
        Me.ContinueBtn = New System.Windows.Forms.Button
        Me.CILbl = New System.Windows.Forms.Label
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.EstSTDBox = New System.Windows.Forms.TextBox
        Me.StdDev2Box = New System.Windows.Forms.TextBox
        Me.TrendTextBox = New System.Windows.Forms.TextBox
        Me.TVALBox = New System.Windows.Forms.TextBox
        Me.MaxItrLbl = New System.Windows.Forms.Label
        Me.MaxItrBx = New System.Windows.Forms.TextBox
        Me.StepBtn = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.TPLbl = New System.Windows.Forms.Label
        Me.TPBox = New System.Windows.Forms.TextBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ABStartbox = New System.Windows.Forms.CheckBox
        Me.TValLbl = New System.Windows.Forms.Label
        Me.ParListView = New System.Windows.Forms.ListView
        Me.TRtbLbl = New System.Windows.Forms.Label
        Me.CIVal = New System.Windows.Forms.TextBox
        Me.NValLbl = New System.Windows.Forms.Label
        Me.NValBox = New System.Windows.Forms.TextBox
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuFile = New System.Windows.Forms.MenuItem
        Me.MenuFileOpen = New System.Windows.Forms.MenuItem
        Me.MenuFileNew = New System.Windows.Forms.MenuItem
        Me.MenuFileSave = New System.Windows.Forms.MenuItem
        Me.MenuFileQuit = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuLastOpen1 = New System.Windows.Forms.MenuItem
        Me.MenuLastOpen2 = New System.Windows.Forms.MenuItem
        Me.MenuLastOpen3 = New System.Windows.Forms.MenuItem
        Me.MenuLastOpen4 = New System.Windows.Forms.MenuItem
        Me.MenuLastOpen5 = New System.Windows.Forms.MenuItem
        Me.MenuEdit = New System.Windows.Forms.MenuItem
        Me.MenuEditPaste = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuEditReedit = New System.Windows.Forms.MenuItem
        Me.MenuEditIXY = New System.Windows.Forms.MenuItem
        Me.MenuEditReassign = New System.Windows.Forms.MenuItem
        Me.MenuEditNormY = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuCopyData = New System.Windows.Forms.MenuItem
        Me.MenuCopyResults = New System.Windows.Forms.MenuItem
        Me.MenuCopyGraph = New System.Windows.Forms.MenuItem
        Me.MenuView = New System.Windows.Forms.MenuItem
        Me.MenuViewRefresh = New System.Windows.Forms.MenuItem
        Me.MenuViewResiduals = New System.Windows.Forms.MenuItem
        Me.MenuViewTrends = New System.Windows.Forms.MenuItem
        Me.MenuViewScatter = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuViewConnect = New System.Windows.Forms.MenuItem
        Me.MenuViewMemD = New System.Windows.Forms.MenuItem
        Me.MenuViewMemC = New System.Windows.Forms.MenuItem
        Me.MenuViewMemSep = New System.Windows.Forms.MenuItem
        Me.MenuViewOutliers = New System.Windows.Forms.MenuItem
        Me.MenuViewErrorBars = New System.Windows.Forms.MenuItem
        Me.MenuViewCLimits = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuViewSelectBox = New System.Windows.Forms.MenuItem
        Me.MenuViewZoomin = New System.Windows.Forms.MenuItem
        Me.MenuViewZoomOut = New System.Windows.Forms.MenuItem
        Me.MenuViewRestore = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuViewInterval = New System.Windows.Forms.MenuItem
        Me.MenuViewMSI = New System.Windows.Forms.MenuItem
        Me.MenuViewBaseline = New System.Windows.Forms.MenuItem
        Me.MenuViewDrawDYDC = New System.Windows.Forms.MenuItem
        Me.MenuViewDrawD = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuViewIgData = New System.Windows.Forms.MenuItem
        Me.MenuViewIgDim = New System.Windows.Forms.MenuItem
        Me.MenuViewIgX = New System.Windows.Forms.MenuItem
        Me.MenuViewIgPixel = New System.Windows.Forms.MenuItem
        Me.MenuViewANotes = New System.Windows.Forms.MenuItem
        Me.MenuTools = New System.Windows.Forms.MenuItem
        Me.MenuToolsLog = New System.Windows.Forms.MenuItem
        Me.MenuToolsStatistics = New System.Windows.Forms.MenuItem
        Me.MenuToolsSmooth = New System.Windows.Forms.MenuItem
        Me.MenuToolsRestore = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuToolsRmbr = New System.Windows.Forms.MenuItem
        Me.MenuToolsXYLine = New System.Windows.Forms.MenuItem
        Me.MenuHelp = New System.Windows.Forms.MenuItem
        Me.DataCancelBtn = New System.Windows.Forms.Button
        Me.ChiSqBox = New System.Windows.Forms.TextBox
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.XGroupBox = New System.Windows.Forms.GroupBox
        Me.RbtnX5 = New System.Windows.Forms.RadioButton
        Me.RbtnX4 = New System.Windows.Forms.RadioButton
        Me.RBtnX3 = New System.Windows.Forms.RadioButton
        Me.RBtnX2 = New System.Windows.Forms.RadioButton
        Me.XLabel = New System.Windows.Forms.Label
        Me.RBtnX1 = New System.Windows.Forms.RadioButton
        Me.OutRptBox = New System.Windows.Forms.TextBox
        Me.UnparsedLV = New System.Windows.Forms.ListView
        Me.DataLV = New System.Windows.Forms.ListView
        Me.ParLVLbl = New System.Windows.Forms.Label
        Me.YGroupBox = New System.Windows.Forms.GroupBox
        Me.RbtnY5 = New System.Windows.Forms.RadioButton
        Me.RBtnY4 = New System.Windows.Forms.RadioButton
        Me.RBtnY3 = New System.Windows.Forms.RadioButton
        Me.RBtnY2 = New System.Windows.Forms.RadioButton
        Me.RBtnY1 = New System.Windows.Forms.RadioButton
        Me.LblY = New System.Windows.Forms.Label
        Me.WGroupBox = New System.Windows.Forms.GroupBox
        Me.RbtnW5 = New System.Windows.Forms.RadioButton
        Me.RBtnW4 = New System.Windows.Forms.RadioButton
        Me.RBtnW3 = New System.Windows.Forms.RadioButton
        Me.RBtnW2 = New System.Windows.Forms.RadioButton
        Me.RBtnW1 = New System.Windows.Forms.RadioButton
        Me.LblW = New System.Windows.Forms.Label
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XGroupBox.SuspendLayout()
        Me.YGroupBox.SuspendLayout()
        Me.WGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataOKBtn
        '
        Me.DataOKBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.DataOKBtn.Location = New System.Drawing.Point(616, 88)
        Me.DataOKBtn.Name = "DataOKBtn"
        Me.DataOKBtn.Size = New System.Drawing.Size(60, 27)
        Me.DataOKBtn.TabIndex = 4
        Me.DataOKBtn.Text = "OK"
        Me.DataOKBtn.Visible = False
        '
        'StartBtn
        '
        Me.StartBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StartBtn.Location = New System.Drawing.Point(180, 0)
        Me.StartBtn.Name = "StartBtn"
        Me.StartBtn.Size = New System.Drawing.Size(107, 27)
        Me.StartBtn.TabIndex = 6
        Me.StartBtn.TabStop = False
        Me.StartBtn.Text = "Initial Estimate"
        Me.StartBtn.Visible = False
        '
        'StdDevBox
        '
        Me.StdDevBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.StdDevBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StdDevBox.Location = New System.Drawing.Point(272, 432)
        Me.StdDevBox.Name = "StdDevBox"
        Me.StdDevBox.ReadOnly = True
        Me.StdDevBox.Size = New System.Drawing.Size(280, 15)
        Me.StdDevBox.TabIndex = 22
        Me.StdDevBox.Text = "Standard Deviation from Fit, s = 0.1234567E+08"
        Me.StdDevBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.StdDevBox.Visible = False
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(0, 50)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(595, 71)
        Me.TextBox1.TabIndex = 1
        Me.TextBox1.Text = ""
        '
        'InputLabel
        '
        Me.InputLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InputLabel.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.InputLabel.Location = New System.Drawing.Point(0, 28)
        Me.InputLabel.Name = "InputLabel"
        Me.InputLabel.Size = New System.Drawing.Size(176, 18)
        Me.InputLabel.TabIndex = 25
        Me.InputLabel.Text = "Input Data"
        Me.InputLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ContinueBtn
        '
        Me.ContinueBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ContinueBtn.Location = New System.Drawing.Point(0, 0)
        Me.ContinueBtn.Name = "ContinueBtn"
        Me.ContinueBtn.Size = New System.Drawing.Size(108, 27)
        Me.ContinueBtn.TabIndex = 5
        Me.ContinueBtn.TabStop = False
        Me.ContinueBtn.Text = "FIT (Converge)"
        Me.ContinueBtn.Visible = False
        '
        'CILbl
        '
        Me.CILbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CILbl.Location = New System.Drawing.Point(272, 552)
        Me.CILbl.Name = "CILbl"
        Me.CILbl.Size = New System.Drawing.Size(230, 18)
        Me.CILbl.TabIndex = 29
        Me.CILbl.Text = "Confidence Level:  "
        Me.CILbl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CILbl.Visible = False
        '
        'TextBox2
        '
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox2.Location = New System.Drawing.Point(624, 192)
        Me.TextBox2.Multiline = True
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.Size = New System.Drawing.Size(304, 24)
        Me.TextBox2.TabIndex = 37
        Me.TextBox2.Text = "TextBox2"
        '
        'EstSTDBox
        '
        Me.EstSTDBox.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.EstSTDBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.EstSTDBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EstSTDBox.Location = New System.Drawing.Point(272, 400)
        Me.EstSTDBox.Name = "EstSTDBox"
        Me.EstSTDBox.ReadOnly = True
        Me.EstSTDBox.Size = New System.Drawing.Size(280, 15)
        Me.EstSTDBox.TabIndex = 43
        Me.EstSTDBox.TabStop = False
        Me.EstSTDBox.Text = "Estimated Std. Dev. = 0.123456"
        Me.EstSTDBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.EstSTDBox.Visible = False
        '
        'StdDev2Box
        '
        Me.StdDev2Box.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.StdDev2Box.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StdDev2Box.Location = New System.Drawing.Point(272, 480)
        Me.StdDev2Box.Name = "StdDev2Box"
        Me.StdDev2Box.ReadOnly = True
        Me.StdDev2Box.Size = New System.Drawing.Size(280, 15)
        Me.StdDev2Box.TabIndex = 44
        Me.StdDev2Box.Text = "0"
        Me.StdDev2Box.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.StdDev2Box.Visible = False
        '
        'TrendTextBox
        '
        Me.TrendTextBox.Location = New System.Drawing.Point(624, 248)
        Me.TrendTextBox.Multiline = True
        Me.TrendTextBox.Name = "TrendTextBox"
        Me.TrendTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TrendTextBox.Size = New System.Drawing.Size(360, 200)
        Me.TrendTextBox.TabIndex = 10
        Me.TrendTextBox.TabStop = False
        Me.TrendTextBox.Text = "This box will contain additional information about the analysis"
        Me.TrendTextBox.Visible = False
        '
        'TVALBox
        '
        Me.TVALBox.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.TVALBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TVALBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TVALBox.Location = New System.Drawing.Point(512, 576)
        Me.TVALBox.Name = "TVALBox"
        Me.TVALBox.ReadOnly = True
        Me.TVALBox.Size = New System.Drawing.Size(32, 15)
        Me.TVALBox.TabIndex = 47
        Me.TVALBox.Text = "2.86"
        Me.TVALBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TVALBox.Visible = False
        '
        'MaxItrLbl
        '
        Me.MaxItrLbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaxItrLbl.Location = New System.Drawing.Point(285, 0)
        Me.MaxItrLbl.Name = "MaxItrLbl"
        Me.MaxItrLbl.Size = New System.Drawing.Size(78, 23)
        Me.MaxItrLbl.TabIndex = 49
        Me.MaxItrLbl.Text = "Max Iterations"
        Me.MaxItrLbl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.MaxItrLbl.Visible = False
        '
        'MaxItrBx
        '
        Me.MaxItrBx.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MaxItrBx.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaxItrBx.Location = New System.Drawing.Point(365, 0)
        Me.MaxItrBx.Name = "MaxItrBx"
        Me.MaxItrBx.Size = New System.Drawing.Size(22, 20)
        Me.MaxItrBx.TabIndex = 8
        Me.MaxItrBx.Text = "11"
        Me.MaxItrBx.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.MaxItrBx.Visible = False
        '
        'StepBtn
        '
        Me.StepBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StepBtn.Location = New System.Drawing.Point(108, 0)
        Me.StepBtn.Name = "StepBtn"
        Me.StepBtn.Size = New System.Drawing.Size(74, 27)
        Me.StepBtn.TabIndex = 7
        Me.StepBtn.Text = "FIT (Step)"
        Me.StepBtn.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(1420, 270)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(239, 116)
        Me.PictureBox1.TabIndex = 55
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'TPLbl
        '
        Me.TPLbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TPLbl.Location = New System.Drawing.Point(390, 0)
        Me.TPLbl.Name = "TPLbl"
        Me.TPLbl.Size = New System.Drawing.Size(129, 23)
        Me.TPLbl.TabIndex = 58
        Me.TPLbl.Text = "Profile Percentage limit"
        Me.TPLbl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TPBox
        '
        Me.TPBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TPBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TPBox.Location = New System.Drawing.Point(520, 0)
        Me.TPBox.Name = "TPBox"
        Me.TPBox.Size = New System.Drawing.Size(22, 20)
        Me.TPBox.TabIndex = 9
        Me.TPBox.Text = "16"
        Me.TPBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ABStartbox
        '
        Me.ABStartbox.Location = New System.Drawing.Point(0, 368)
        Me.ABStartbox.Name = "ABStartbox"
        Me.ABStartbox.Size = New System.Drawing.Size(141, 28)
        Me.ABStartbox.TabIndex = 85
        Me.ABStartbox.Text = "Permit A' and/or  B'"
        Me.ToolTip1.SetToolTip(Me.ABStartbox, "Allows program to test whether A'  and/or B' should be varied and if so to vary " & _
                "them")
        Me.ABStartbox.Visible = False
        '
        'TValLbl
        '
        Me.TValLbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TValLbl.Location = New System.Drawing.Point(256, 528)
        Me.TValLbl.Name = "TValLbl"
        Me.TValLbl.Size = New System.Drawing.Size(248, 18)
        Me.TValLbl.TabIndex = 60
        Me.TValLbl.Text = "t distribution confidence limit ="
        Me.TValLbl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.TValLbl.Visible = False
        '
        'ParListView
        '
        Me.ParListView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ParListView.CheckBoxes = True
        Me.ParListView.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ParListView.FullRowSelect = True
        Me.ParListView.GridLines = True
        Me.ParListView.Location = New System.Drawing.Point(0, 208)
        Me.ParListView.Name = "ParListView"
        Me.ParListView.Scrollable = False
        Me.ParListView.Size = New System.Drawing.Size(472, 178)
        Me.ParListView.TabIndex = 82
        Me.ParListView.TabStop = False
        Me.ParListView.UseCompatibleStateImageBehavior = False
        Me.ParListView.View = System.Windows.Forms.View.Details
        '
        'TRtbLbl
        '
        Me.TRtbLbl.Location = New System.Drawing.Point(616, 224)
        Me.TRtbLbl.Name = "TRtbLbl"
        Me.TRtbLbl.Size = New System.Drawing.Size(97, 16)
        Me.TRtbLbl.TabIndex = 86
        Me.TRtbLbl.Text = "Analysis Notes"
        Me.TRtbLbl.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.TRtbLbl.Visible = False
        '
        'CIVal
        '
        Me.CIVal.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CIVal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CIVal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CIVal.Location = New System.Drawing.Point(504, 528)
        Me.CIVal.Name = "CIVal"
        Me.CIVal.Size = New System.Drawing.Size(50, 22)
        Me.CIVal.TabIndex = 10
        Me.CIVal.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.CIVal.Visible = False
        '
        'NValLbl
        '
        Me.NValLbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NValLbl.Location = New System.Drawing.Point(256, 576)
        Me.NValLbl.Name = "NValLbl"
        Me.NValLbl.Size = New System.Drawing.Size(248, 18)
        Me.NValLbl.TabIndex = 87
        Me.NValLbl.Text = "Normal distribution confidence limit ="
        Me.NValLbl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.NValLbl.Visible = False
        '
        'NValBox
        '
        Me.NValBox.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.NValBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.NValBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NValBox.Location = New System.Drawing.Point(512, 552)
        Me.NValBox.Name = "NValBox"
        Me.NValBox.ReadOnly = True
        Me.NValBox.Size = New System.Drawing.Size(32, 15)
        Me.NValBox.TabIndex = 88
        Me.NValBox.Text = "2.86"
        Me.NValBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NValBox.Visible = False
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuFile, Me.MenuEdit, Me.MenuView, Me.MenuTools, Me.MenuHelp})
        '
        'MenuFile
        '
        Me.MenuFile.Index = 0
        Me.MenuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuFileOpen, Me.MenuFileNew, Me.MenuFileSave, Me.MenuFileQuit, Me.MenuItem2, Me.MenuLastOpen1, Me.MenuLastOpen2, Me.MenuLastOpen3, Me.MenuLastOpen4, Me.MenuLastOpen5})
        Me.MenuFile.Text = "File"
        '
        'MenuFileOpen
        '
        Me.MenuFileOpen.Index = 0
        Me.MenuFileOpen.Text = "Open..."
        '
        'MenuFileNew
        '
        Me.MenuFileNew.Index = 1
        Me.MenuFileNew.Text = "New"
        '
        'MenuFileSave
        '
        Me.MenuFileSave.Index = 2
        Me.MenuFileSave.Text = "Save"
        '
        'MenuFileQuit
        '
        Me.MenuFileQuit.Index = 3
        Me.MenuFileQuit.Text = "Exit"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 4
        Me.MenuItem2.Text = "-"
        '
        'MenuLastOpen1
        '
        Me.MenuLastOpen1.Index = 5
        Me.MenuLastOpen1.Text = "1"
        '
        'MenuLastOpen2
        '
        Me.MenuLastOpen2.Index = 6
        Me.MenuLastOpen2.Text = "2"
        '
        'MenuLastOpen3
        '
        Me.MenuLastOpen3.Index = 7
        Me.MenuLastOpen3.Text = "3"
        '
        'MenuLastOpen4
        '
        Me.MenuLastOpen4.Index = 8
        Me.MenuLastOpen4.Text = "4"
        '
        'MenuLastOpen5
        '
        Me.MenuLastOpen5.Index = 9
        Me.MenuLastOpen5.Text = "5"
        '
        'MenuEdit
        '
        Me.MenuEdit.Index = 1
        Me.MenuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuEditPaste, Me.MenuItem6, Me.MenuEditReedit, Me.MenuEditIXY, Me.MenuEditReassign, Me.MenuEditNormY, Me.MenuItem8, Me.MenuCopyData, Me.MenuCopyResults, Me.MenuCopyGraph})
        Me.MenuEdit.Text = "Edit"
        '
        'MenuEditPaste
        '
        Me.MenuEditPaste.Index = 0
        Me.MenuEditPaste.Text = "Paste"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 1
        Me.MenuItem6.Text = "-"
        '
        'MenuEditReedit
        '
        Me.MenuEditReedit.Enabled = False
        Me.MenuEditReedit.Index = 2
        Me.MenuEditReedit.Text = "Edit Data"
        '
        'MenuEditIXY
        '
        Me.MenuEditIXY.Enabled = False
        Me.MenuEditIXY.Index = 3
        Me.MenuEditIXY.Text = "Interchange X, Y"
        '
        'MenuEditReassign
        '
        Me.MenuEditReassign.Index = 4
        Me.MenuEditReassign.Text = "Reassign X, Y"
        Me.MenuEditReassign.Visible = False
        '
        'MenuEditNormY
        '
        Me.MenuEditNormY.Enabled = False
        Me.MenuEditNormY.Index = 5
        Me.MenuEditNormY.Text = "Normalize Y"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 6
        Me.MenuItem8.Text = "-"
        '
        'MenuCopyData
        '
        Me.MenuCopyData.Index = 7
        Me.MenuCopyData.Text = "Copy Data"
        '
        'MenuCopyResults
        '
        Me.MenuCopyResults.Index = 8
        Me.MenuCopyResults.Text = "Copy Results"
        '
        'MenuCopyGraph
        '
        Me.MenuCopyGraph.Index = 9
        Me.MenuCopyGraph.Text = "Save or Copy Graph"
        '
        'MenuView
        '
        Me.MenuView.Index = 2
        Me.MenuView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuViewResiduals, Me.MenuViewTrends, Me.MenuViewScatter, Me.MenuItem4, Me.MenuViewConnect, Me.MenuViewMemD, Me.MenuViewMemC, Me.MenuViewMemSep, Me.MenuViewOutliers, Me.MenuViewErrorBars, Me.MenuViewCLimits, Me.MenuItem3, Me.MenuViewSelectBox, Me.MenuViewZoomin, Me.MenuViewZoomOut, Me.MenuViewRestore, Me.MenuItem1, Me.MenuViewInterval, Me.MenuViewMSI, Me.MenuViewBaseline, Me.MenuViewDrawDYDC, Me.MenuViewDrawD, Me.MenuItem5, Me.MenuViewIgData, Me.MenuViewANotes})
        Me.MenuView.Text = "View"
        '
        'MenuViewRefresh
        '
        Me.MenuViewRefresh.Enabled = False
        Me.MenuViewRefresh.Index = 0
        Me.MenuViewRefresh.Text = "Reset"
        '
        'MenuViewResiduals
        '
        Me.MenuViewResiduals.Enabled = False
        Me.MenuViewResiduals.Index = 0
        Me.MenuViewResiduals.Text = "Residuals"
        '
        'MenuViewTrends
        '
        Me.MenuViewTrends.Enabled = False
        Me.MenuViewTrends.Index = 1
        Me.MenuViewTrends.Text = "Trends"
        '
        'MenuViewScatter
        '
        Me.MenuViewScatter.Enabled = False
        Me.MenuViewScatter.Index = 2
        Me.MenuViewScatter.Text = "Data Scatter"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 3
        Me.MenuItem4.Text = "-"
        '
        'MenuViewConnect
        '
        Me.MenuViewConnect.Index = 4
        Me.MenuViewConnect.Text = "Connect"
        '
        'MenuViewMemD
        '
        Me.MenuViewMemD.Index = 5
        Me.MenuViewMemD.Text = "View Memory (Data)"
        Me.MenuViewMemD.Visible = False
        '
        'MenuViewMemC
        '
        Me.MenuViewMemC.Index = 6
        Me.MenuViewMemC.Text = "View Memory (calc)"
        Me.MenuViewMemC.Visible = False
        '
        'MenuViewMemSep
        '
        Me.MenuViewMemSep.Index = 7
        Me.MenuViewMemSep.Text = "-"
        '
        'MenuViewOutliers
        '
        Me.MenuViewOutliers.Enabled = False
        Me.MenuViewOutliers.Index = 8
        Me.MenuViewOutliers.Text = "Identify Outliers"
        '
        'MenuViewErrorBars
        '
        Me.MenuViewErrorBars.Enabled = False
        Me.MenuViewErrorBars.Index = 9
        Me.MenuViewErrorBars.Text = "Error Bars"
        '
        'MenuViewCLimits
        '
        Me.MenuViewCLimits.Enabled = False
        Me.MenuViewCLimits.Index = 10
        Me.MenuViewCLimits.Text = "Confidence Limits"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 11
        Me.MenuItem3.Text = "-"
        '
        'MenuViewSelectBox
        '
        Me.MenuViewSelectBox.Enabled = False
        Me.MenuViewSelectBox.Index = 12
        Me.MenuViewSelectBox.Text = "Select Data Box"
        '
        'MenuViewZoomin
        '
        Me.MenuViewZoomin.Enabled = False
        Me.MenuViewZoomin.Index = 13
        Me.MenuViewZoomin.Text = "Zoom in"
        '
        'MenuViewZoomOut
        '
        Me.MenuViewZoomOut.Index = 14
        Me.MenuViewZoomOut.Text = "Zoom out"
        '
        'MenuViewRestore
        '
        Me.MenuViewRestore.Enabled = False
        Me.MenuViewRestore.Index = 15
        Me.MenuViewRestore.Text = "Restore"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 16
        Me.MenuItem1.Text = "-"
        '
        'MenuViewInterval
        '
        Me.MenuViewInterval.Enabled = False
        Me.MenuViewInterval.Index = 17
        Me.MenuViewInterval.Text = "Interface"
        '
        'MenuViewMSI
        '
        Me.MenuViewMSI.Enabled = False
        Me.MenuViewMSI.Index = 18
        Me.MenuViewMSI.Text = "Statistical Interface"
        '
        'MenuViewBaseline
        '
        Me.MenuViewBaseline.Enabled = False
        Me.MenuViewBaseline.Index = 19
        Me.MenuViewBaseline.Text = "Asymptotes"
        '
        'MenuViewDrawDYDC
        '
        Me.MenuViewDrawDYDC.Index = 20
        Me.MenuViewDrawDYDC.Text = "Draw dY/dA"
        '
        'MenuViewDrawD
        '
        Me.MenuViewDrawD.Index = 21
        Me.MenuViewDrawD.Text = "Draw D"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 22
        Me.MenuItem5.Text = "-"
        '
        'MenuViewIgData
        '
        Me.MenuViewIgData.Index = 23
        Me.MenuViewIgData.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuViewIgDim, Me.MenuViewIgX, Me.MenuViewIgPixel})
        Me.MenuViewIgData.Text = "Ignored Data"
        '
        'MenuViewIgDim
        '
        Me.MenuViewIgDim.Checked = True
        Me.MenuViewIgDim.Index = 0
        Me.MenuViewIgDim.Text = "Dim"
        '
        'MenuViewIgX
        '
        Me.MenuViewIgX.Index = 1
        Me.MenuViewIgX.Text = "x"
        '
        'MenuViewIgPixel
        '
        Me.MenuViewIgPixel.Index = 2
        Me.MenuViewIgPixel.Text = "pixel"
        '
        'MenuViewANotes
        '
        Me.MenuViewANotes.Enabled = False
        Me.MenuViewANotes.Index = 24
        Me.MenuViewANotes.Text = "Analysis Notes"
        '
        'MenuTools
        '
        Me.MenuTools.Index = 3
        Me.MenuTools.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuViewRefresh, Me.MenuToolsRmbr, Me.MenuToolsLog, Me.MenuToolsStatistics, Me.MenuToolsSmooth, Me.MenuToolsRestore, Me.MenuItem7, Me.MenuToolsXYLine})
        Me.MenuTools.Text = "Tools"
        '
        'MenuToolsLog
        '
        Me.MenuToolsLog.Index = 2
        Me.MenuToolsLog.Text = "Log Results"
        '
        'MenuToolsStatistics
        '
        Me.MenuToolsStatistics.Index = 3
        Me.MenuToolsStatistics.Text = "Statistics"
        '
        'MenuToolsSmooth
        '
        Me.MenuToolsSmooth.Enabled = False
        Me.MenuToolsSmooth.Index = 4
        Me.MenuToolsSmooth.Text = "Smooth Data"
        '
        'MenuToolsRestore
        '
        Me.MenuToolsRestore.Enabled = False
        Me.MenuToolsRestore.Index = 5
        Me.MenuToolsRestore.Text = "Restore Data"
        Me.MenuToolsRestore.Visible = False
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 6
        Me.MenuItem7.Text = "-"
        '
        'MenuToolsRmbr
        '
        Me.MenuToolsRmbr.Index = 1
        Me.MenuToolsRmbr.Text = "Remember"
        '
        'MenuToolsXYLine
        '
        Me.MenuToolsXYLine.Index = 7
        Me.MenuToolsXYLine.Text = "Straight Line"
        '
        'MenuHelp
        '
        Me.MenuHelp.Index = 4
        Me.MenuHelp.Text = "Help"
        '
        'DataCancelBtn
        '
        Me.DataCancelBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.DataCancelBtn.Location = New System.Drawing.Point(616, 120)
        Me.DataCancelBtn.Name = "DataCancelBtn"
        Me.DataCancelBtn.Size = New System.Drawing.Size(60, 27)
        Me.DataCancelBtn.TabIndex = 91
        Me.DataCancelBtn.Text = "Cancel"
        Me.DataCancelBtn.Visible = False
        '
        'ChiSqBox
        '
        Me.ChiSqBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ChiSqBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChiSqBox.Location = New System.Drawing.Point(272, 448)
        Me.ChiSqBox.Name = "ChiSqBox"
        Me.ChiSqBox.ReadOnly = True
        Me.ChiSqBox.Size = New System.Drawing.Size(280, 15)
        Me.ChiSqBox.TabIndex = 92
        Me.ChiSqBox.Text = "0"
        Me.ChiSqBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ChiSqBox.Visible = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 10
        '
        'XGroupBox
        '
        Me.XGroupBox.Controls.Add(Me.RbtnX5)
        Me.XGroupBox.Controls.Add(Me.RbtnX4)
        Me.XGroupBox.Controls.Add(Me.RBtnX3)
        Me.XGroupBox.Controls.Add(Me.RBtnX2)
        Me.XGroupBox.Controls.Add(Me.XLabel)
        Me.XGroupBox.Controls.Add(Me.RBtnX1)
        Me.XGroupBox.Location = New System.Drawing.Point(688, 48)
        Me.XGroupBox.Name = "XGroupBox"
        Me.XGroupBox.Size = New System.Drawing.Size(306, 32)
        Me.XGroupBox.TabIndex = 94
        Me.XGroupBox.TabStop = False
        Me.XGroupBox.Visible = False
        '
        'RbtnX5
        '
        Me.RbtnX5.Location = New System.Drawing.Point(248, 8)
        Me.RbtnX5.Name = "RbtnX5"
        Me.RbtnX5.Size = New System.Drawing.Size(54, 22)
        Me.RbtnX5.TabIndex = 5
        Me.RbtnX5.Text = "Item 5"
        Me.RbtnX5.Visible = False
        '
        'RbtnX4
        '
        Me.RbtnX4.Location = New System.Drawing.Point(194, 8)
        Me.RbtnX4.Name = "RbtnX4"
        Me.RbtnX4.Size = New System.Drawing.Size(54, 22)
        Me.RbtnX4.TabIndex = 4
        Me.RbtnX4.Text = "Item 4"
        '
        'RBtnX3
        '
        Me.RBtnX3.Location = New System.Drawing.Point(140, 8)
        Me.RBtnX3.Name = "RBtnX3"
        Me.RBtnX3.Size = New System.Drawing.Size(54, 22)
        Me.RBtnX3.TabIndex = 3
        Me.RBtnX3.Text = "Item 3"
        '
        'RBtnX2
        '
        Me.RBtnX2.Location = New System.Drawing.Point(86, 8)
        Me.RBtnX2.Name = "RBtnX2"
        Me.RBtnX2.Size = New System.Drawing.Size(54, 22)
        Me.RBtnX2.TabIndex = 2
        Me.RBtnX2.Text = "Item 2"
        '
        'XLabel
        '
        Me.XLabel.Location = New System.Drawing.Point(8, 8)
        Me.XLabel.Name = "XLabel"
        Me.XLabel.Size = New System.Drawing.Size(24, 22)
        Me.XLabel.TabIndex = 1
        Me.XLabel.Text = "X:"
        Me.XLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'RBtnX1
        '
        Me.RBtnX1.Location = New System.Drawing.Point(32, 8)
        Me.RBtnX1.Name = "RBtnX1"
        Me.RBtnX1.Size = New System.Drawing.Size(54, 22)
        Me.RBtnX1.TabIndex = 0
        Me.RBtnX1.Text = "Item 1"
        '
        'OutRptBox
        '
        Me.OutRptBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.OutRptBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OutRptBox.Location = New System.Drawing.Point(272, 504)
        Me.OutRptBox.Name = "OutRptBox"
        Me.OutRptBox.ReadOnly = True
        Me.OutRptBox.Size = New System.Drawing.Size(280, 15)
        Me.OutRptBox.TabIndex = 95
        Me.OutRptBox.Text = "0"
        Me.OutRptBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.OutRptBox.Visible = False
        '
        'UnparsedLV
        '
        Me.UnparsedLV.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.UnparsedLV.FullRowSelect = True
        Me.UnparsedLV.Location = New System.Drawing.Point(0, 153)
        Me.UnparsedLV.MultiSelect = False
        Me.UnparsedLV.Name = "UnparsedLV"
        Me.UnparsedLV.Size = New System.Drawing.Size(220, 34)
        Me.UnparsedLV.TabIndex = 96
        Me.UnparsedLV.UseCompatibleStateImageBehavior = False
        Me.UnparsedLV.View = System.Windows.Forms.View.Details
        '
        'DataLV
        '
        Me.DataLV.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DataLV.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DataLV.FullRowSelect = True
        Me.DataLV.HideSelection = False
        Me.DataLV.Location = New System.Drawing.Point(247, 153)
        Me.DataLV.MultiSelect = False
        Me.DataLV.Name = "DataLV"
        Me.DataLV.Size = New System.Drawing.Size(260, 34)
        Me.DataLV.TabIndex = 97
        Me.DataLV.UseCompatibleStateImageBehavior = False
        Me.DataLV.View = System.Windows.Forms.View.Details
        '
        'ParLVLbl
        '
        Me.ParLVLbl.Location = New System.Drawing.Point(0, 192)
        Me.ParLVLbl.Name = "ParLVLbl"
        Me.ParLVLbl.Size = New System.Drawing.Size(264, 16)
        Me.ParLVLbl.TabIndex = 98
        Me.ParLVLbl.Text = "Double Click Selection to Enter Value"
        Me.ParLVLbl.Visible = False
        '
        'YGroupBox
        '
        Me.YGroupBox.Controls.Add(Me.RbtnY5)
        Me.YGroupBox.Controls.Add(Me.RBtnY4)
        Me.YGroupBox.Controls.Add(Me.RBtnY3)
        Me.YGroupBox.Controls.Add(Me.RBtnY2)
        Me.YGroupBox.Controls.Add(Me.RBtnY1)
        Me.YGroupBox.Controls.Add(Me.LblY)
        Me.YGroupBox.Location = New System.Drawing.Point(688, 75)
        Me.YGroupBox.Name = "YGroupBox"
        Me.YGroupBox.Size = New System.Drawing.Size(306, 32)
        Me.YGroupBox.TabIndex = 99
        Me.YGroupBox.TabStop = False
        Me.YGroupBox.Visible = False
        '
        'RbtnY5
        '
        Me.RbtnY5.Location = New System.Drawing.Point(248, 8)
        Me.RbtnY5.Name = "RbtnY5"
        Me.RbtnY5.Size = New System.Drawing.Size(54, 22)
        Me.RbtnY5.TabIndex = 15
        Me.RbtnY5.Text = "Item 5"
        Me.RbtnY5.Visible = False
        '
        'RBtnY4
        '
        Me.RBtnY4.Location = New System.Drawing.Point(194, 8)
        Me.RBtnY4.Name = "RBtnY4"
        Me.RBtnY4.Size = New System.Drawing.Size(54, 22)
        Me.RBtnY4.TabIndex = 14
        Me.RBtnY4.Text = "Item 4"
        '
        'RBtnY3
        '
        Me.RBtnY3.Location = New System.Drawing.Point(140, 8)
        Me.RBtnY3.Name = "RBtnY3"
        Me.RBtnY3.Size = New System.Drawing.Size(54, 22)
        Me.RBtnY3.TabIndex = 13
        Me.RBtnY3.Text = "Item 3"
        '
        'RBtnY2
        '
        Me.RBtnY2.Location = New System.Drawing.Point(86, 8)
        Me.RBtnY2.Name = "RBtnY2"
        Me.RBtnY2.Size = New System.Drawing.Size(54, 22)
        Me.RBtnY2.TabIndex = 12
        Me.RBtnY2.Text = "Item 2"
        '
        'RBtnY1
        '
        Me.RBtnY1.Location = New System.Drawing.Point(32, 8)
        Me.RBtnY1.Name = "RBtnY1"
        Me.RBtnY1.Size = New System.Drawing.Size(54, 22)
        Me.RBtnY1.TabIndex = 11
        Me.RBtnY1.Text = "Item1"
        '
        'LblY
        '
        Me.LblY.Location = New System.Drawing.Point(8, 8)
        Me.LblY.Name = "LblY"
        Me.LblY.Size = New System.Drawing.Size(24, 22)
        Me.LblY.TabIndex = 10
        Me.LblY.Text = "Y:"
        Me.LblY.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'WGroupBox
        '
        Me.WGroupBox.Controls.Add(Me.RbtnW5)
        Me.WGroupBox.Controls.Add(Me.RBtnW4)
        Me.WGroupBox.Controls.Add(Me.RBtnW3)
        Me.WGroupBox.Controls.Add(Me.RBtnW2)
        Me.WGroupBox.Controls.Add(Me.RBtnW1)
        Me.WGroupBox.Controls.Add(Me.LblW)
        Me.WGroupBox.Location = New System.Drawing.Point(688, 102)
        Me.WGroupBox.Name = "WGroupBox"
        Me.WGroupBox.Size = New System.Drawing.Size(306, 32)
        Me.WGroupBox.TabIndex = 100
        Me.WGroupBox.TabStop = False
        Me.WGroupBox.Visible = False
        '
        'RbtnW5
        '
        Me.RbtnW5.Location = New System.Drawing.Point(248, 8)
        Me.RbtnW5.Name = "RbtnW5"
        Me.RbtnW5.Size = New System.Drawing.Size(54, 22)
        Me.RbtnW5.TabIndex = 20
        Me.RbtnW5.Text = "Item 5"
        Me.RbtnW5.Visible = False
        '
        'RBtnW4
        '
        Me.RBtnW4.Location = New System.Drawing.Point(194, 8)
        Me.RBtnW4.Name = "RBtnW4"
        Me.RBtnW4.Size = New System.Drawing.Size(54, 22)
        Me.RBtnW4.TabIndex = 19
        Me.RBtnW4.Text = "Item 4"
        '
        'RBtnW3
        '
        Me.RBtnW3.Location = New System.Drawing.Point(140, 8)
        Me.RBtnW3.Name = "RBtnW3"
        Me.RBtnW3.Size = New System.Drawing.Size(54, 22)
        Me.RBtnW3.TabIndex = 18
        Me.RBtnW3.Text = "Item 3"
        '
        'RBtnW2
        '
        Me.RBtnW2.Location = New System.Drawing.Point(86, 8)
        Me.RBtnW2.Name = "RBtnW2"
        Me.RBtnW2.Size = New System.Drawing.Size(54, 22)
        Me.RBtnW2.TabIndex = 17
        Me.RBtnW2.Text = "Item 2"
        '
        'RBtnW1
        '
        Me.RBtnW1.Location = New System.Drawing.Point(32, 8)
        Me.RBtnW1.Name = "RBtnW1"
        Me.RBtnW1.Size = New System.Drawing.Size(54, 22)
        Me.RBtnW1.TabIndex = 16
        Me.RBtnW1.Text = "Item 1"
        '
        'LblW
        '
        Me.LblW.Location = New System.Drawing.Point(8, 8)
        Me.LblW.Name = "LblW"
        Me.LblW.Size = New System.Drawing.Size(24, 22)
        Me.LblW.TabIndex = 15
        Me.LblW.Text = "W:"
        Me.LblW.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(1065, 688)
        Me.Controls.Add(Me.ParLVLbl)
        Me.Controls.Add(Me.DataLV)
        Me.Controls.Add(Me.UnparsedLV)
        Me.Controls.Add(Me.OutRptBox)
        Me.Controls.Add(Me.ChiSqBox)
        Me.Controls.Add(Me.NValBox)
        Me.Controls.Add(Me.TVALBox)
        Me.Controls.Add(Me.TPBox)
        Me.Controls.Add(Me.MaxItrBx)
        Me.Controls.Add(Me.TrendTextBox)
        Me.Controls.Add(Me.StdDev2Box)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.CIVal)
        Me.Controls.Add(Me.StdDevBox)
        Me.Controls.Add(Me.EstSTDBox)
        Me.Controls.Add(Me.XGroupBox)
        Me.Controls.Add(Me.DataCancelBtn)
        Me.Controls.Add(Me.NValLbl)
        Me.Controls.Add(Me.StepBtn)
        Me.Controls.Add(Me.ContinueBtn)
        Me.Controls.Add(Me.TRtbLbl)
        Me.Controls.Add(Me.ABStartbox)
        Me.Controls.Add(Me.ParListView)
        Me.Controls.Add(Me.TValLbl)
        Me.Controls.Add(Me.StartBtn)
        Me.Controls.Add(Me.TPLbl)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.MaxItrLbl)
        Me.Controls.Add(Me.CILbl)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.DataOKBtn)
        Me.Controls.Add(Me.InputLabel)
        Me.Controls.Add(Me.YGroupBox)
        Me.Controls.Add(Me.WGroupBox)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "Form1"
        Me.Text = "Form1"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XGroupBox.ResumeLayout(False)
        Me.YGroupBox.ResumeLayout(False)
        Me.WGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
