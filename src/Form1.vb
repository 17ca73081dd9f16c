Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Math

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Instance field initializers, including the pens and dialogs created with New below, run
    ''' after MyBase.New and before InitializeComponent, so none of them can rely on designer
    ''' controls existing yet.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is False when called from the finalizer, where managed objects must not be
        ' touched. components stays Nothing when the designer added nothing to it, so both checks
        ' are needed.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base form must release its window handle and controls on both paths, so this call
        ' stays outside the If.
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Dispose frees only what was added to this container. Objects held in the fields below are
    ''' not released by it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents DataOKBtn As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents InputLabel As System.Windows.Forms.Label
    Friend WithEvents ContinueBtn As System.Windows.Forms.Button
    Friend WithEvents CILbl As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TrendTextBox As System.Windows.Forms.TextBox
    Friend WithEvents StdDevBox As System.Windows.Forms.TextBox
    Friend WithEvents EstSTDBox As System.Windows.Forms.TextBox
    Friend WithEvents StdDev2Box As System.Windows.Forms.TextBox
    Friend WithEvents TVALBox As System.Windows.Forms.TextBox
    Friend WithEvents MaxItrLbl As System.Windows.Forms.Label
    Friend WithEvents MaxItrBx As System.Windows.Forms.TextBox
    Friend WithEvents StepBtn As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents TPLbl As System.Windows.Forms.Label
    Friend WithEvents TPBox As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TValLbl As System.Windows.Forms.Label
    Friend WithEvents ParListView As System.Windows.Forms.ListView
    Friend WithEvents ABStartbox As System.Windows.Forms.CheckBox
    Friend WithEvents TRtbLbl As System.Windows.Forms.Label
    Friend WithEvents CIVal As System.Windows.Forms.TextBox
    Friend WithEvents NValLbl As System.Windows.Forms.Label
    Friend WithEvents NValBox As System.Windows.Forms.TextBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuFile As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFileOpen As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEdit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuView As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewResiduals As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewTrends As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewOutliers As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewErrorBars As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewCLimits As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewInterval As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFileNew As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEditPaste As System.Windows.Forms.MenuItem
    Friend WithEvents DataCancelBtn As System.Windows.Forms.Button
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewRefresh As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEditReedit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCopyResults As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCopyGraph As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewSelectBox As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewRestore As System.Windows.Forms.MenuItem
    Friend WithEvents StartBtn As System.Windows.Forms.Button
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuLastOpen1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuLastOpen2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuLastOpen3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuLastOpen4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuLastOpen5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewBaseline As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewScatter As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFileQuit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewDrawDYDC As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewDrawD As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewZoomin As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewZoomOut As System.Windows.Forms.MenuItem
    Friend WithEvents MenuTools As System.Windows.Forms.MenuItem
    Friend WithEvents MenuToolsLog As System.Windows.Forms.MenuItem
    Friend WithEvents MenuToolsStatistics As System.Windows.Forms.MenuItem
    Friend WithEvents ChiSqBox As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents MenuFileSave As System.Windows.Forms.MenuItem
    Friend WithEvents MenuToolsSmooth As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEditIXY As System.Windows.Forms.MenuItem
    Friend WithEvents UnparsedLV As System.Windows.Forms.ListView
    Friend WithEvents DataLV As System.Windows.Forms.ListView
    Friend WithEvents ParLVLbl As System.Windows.Forms.Label
    Friend WithEvents OutRptBox As System.Windows.Forms.TextBox
    Friend WithEvents MenuViewMSI As System.Windows.Forms.MenuItem
    Friend WithEvents RBtnX1 As System.Windows.Forms.RadioButton
    Friend WithEvents XLabel As System.Windows.Forms.Label
    Friend WithEvents RBtnX2 As System.Windows.Forms.RadioButton
    Friend WithEvents RBtnX3 As System.Windows.Forms.RadioButton
    Friend WithEvents RbtnX4 As System.Windows.Forms.RadioButton
    Friend WithEvents XGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents YGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents RBtnY4 As System.Windows.Forms.RadioButton
    Friend WithEvents RBtnY3 As System.Windows.Forms.RadioButton
    Friend WithEvents RBtnY2 As System.Windows.Forms.RadioButton
    Friend WithEvents RBtnY1 As System.Windows.Forms.RadioButton
    Friend WithEvents LblY As System.Windows.Forms.Label
    Friend WithEvents WGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents RBtnW4 As System.Windows.Forms.RadioButton
    Friend WithEvents RBtnW3 As System.Windows.Forms.RadioButton
    Friend WithEvents RBtnW2 As System.Windows.Forms.RadioButton
    Friend WithEvents RBtnW1 As System.Windows.Forms.RadioButton
    Friend WithEvents LblW As System.Windows.Forms.Label
    Friend WithEvents MenuViewIgDim As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewIgData As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewIgX As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewIgPixel As System.Windows.Forms.MenuItem
    Friend WithEvents RbtnX5 As System.Windows.Forms.RadioButton
    Friend WithEvents RbtnY5 As System.Windows.Forms.RadioButton
    Friend WithEvents RbtnW5 As System.Windows.Forms.RadioButton
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuToolsRestore As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewConnect As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewANotes As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuToolsRmbr As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEditReassign As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewMemD As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewMemC As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewMemSep As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEditNormY As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCopyData As System.Windows.Forms.MenuItem
    Friend WithEvents MenuToolsXYLine As System.Windows.Forms.MenuItem
    Private helpProvider1 As System.Windows.Forms.HelpProvider

#Region "Variable declarations "

    ''' <summary>
    ''' The type codes -1, 0 and 1 belong to dftype, declared three lines down.
    ''' </summary>
    Private dfname As String ' datafile path, name, core, extension, and type (-1 default, 0 xy, 1 xyw)
    Private dfcore As String
    Private dfext As String
    Private dftype As Integer
    Private curdf As String  'path and file name in lflist
    Private LFPFpath As String
    Private LDFpath As String
    Private logctrl As Integer
    Private lflist As String
    Private outpath As String
    Private FBpath As String
    Private LogPath As String
    Private logname As String ' log file path
    'main menu Open controls
    Private ofmc(4) As MenuItem
    'identity layout variables
    Private IdRadioButtons(2, 4) As RadioButton
    ''' <summary>
    ''' VB bounds are upper indices: IdRadioButtons(2, 4) is 3 groups by 5 buttons, which matches
    ''' the three group boxes here and the five X, Y and W radio buttons each.
    ''' </summary>
    Private IdGroupBoxes(2) As GroupBox
    ''' <summary>
    ''' Five entries, index 0 to 4, like ofmc and the five MenuLastOpen items.
    ''' </summary>
    Private oforder(4) As String
    'object layout variables
    Private iformw As Integer
    Private iformh As Integer
    Private iformtop As Integer
    Private iformwl As Integer
    Private iformhl As Integer
    Private idcount As Integer
    Private StatusMessage As String
    Private qmsg As String
    Private slopemsg As String
    'graphic variables
    Private grph, grphg, grphb As System.Drawing.Graphics
    Private grphc As System.Drawing.Color
    Private mycanvas As Bitmap
    Private gtype As Integer
    Private g_area As Rectangle
    Private xyarea As Rectangle
    Private gax, gay, gaw, gah As Integer
    Private LowIndex As Integer
    Private HighIndex As Integer
    Private nlofit As Integer
    Private nhifit As Integer
    Private lgrph As Boolean
    Private lcalc As Boolean
    Private dsel As Boolean
    Private dontpaint As Boolean
    Private derivon As Boolean
    Private drawDon As Boolean
    Private Estimon As Boolean
    Private xylineon As Boolean
    Private itrboxlo, itrboxhi As Integer
    Private ScratchPoint, pt2, sbx1, sbx2, clickpt As System.Drawing.Point
    Private idpt As Point
    ''' <summary>
    ''' Shared, so one location serves every Form1 instance.
    ''' </summary>
    Public Shared pdlgloc As Point
    Public Shared nxh As Integer
    ' y values
    Private dpt() As Point
    ' cached temporary plot points - values on screen
    Private cpts() As Point
    Private cmempts() As Point
    Private ucpts() As Integer
    Private idw As Integer
    ''' <summary>
    ''' Decimal holds at most about 7.9E28 in magnitude. Converting a larger Double, or Infinity or
    ''' NaN, into these four fields or the scales throws OverflowException.
    ''' </summary>
    Private xmin As Decimal
    Private xmax As Decimal
    Private ymin As Decimal
    Private ymax As Decimal
    Private PlotOriginX, PlotWidth As Integer
    Private PlotOriginY, PlotHeight As Integer
    ''' <summary>
    ''' These scales are Decimal, so arithmetic with Double values needs explicit conversion under
    ''' Option Strict.
    ''' </summary>
    Private XScale As Decimal
    Private YScale As Decimal
    Private nex As Integer
    Private ney As Integer
    Private newt As Integer
    Private nsfX As Integer
    Private nsfY As Integer
    Private nsfW As Integer
    Private iDataLV As Integer      ' current row of the data list
    Private isel As Integer
    Private isel2 As Integer
    Private idpton As Boolean
    ''' <summary>
    ''' Pen copies the Color and width when it is created. Changing gpnc, igpnw or igdpw later does
    ''' not alter gpn, gdp, gdpi or gperase.
    ''' </summary>
    Private gpnc As Color = Color.FromArgb(0, 0, 0)
    Private igpnw As Integer = 1
    Private gpn As New Pen(gpnc, igpnw)
    Private igdpw As Integer = 2
    Private gdp As New Pen(gpnc, igdpw)
    Private gdpi As New Pen(Color.LightGray, igdpw)
    'data variables
    Private fstrx As String     ' x format string
    Private fstry As String     ' y format string
    Private fstrw As String     ' w format string
    Public strxyin() As String  ' xy data strings from input file
    Public XStrings() As String ' x data strings from input file
    Public stry() As String     ' y data strings from input file
    Public WStrings() As String ' w data strings from input file
    Public strxhold() As String ' temporary x data holder for replacements
    Public stryhold() As String ' temporary y data holder for replacements
    Public weighted As Boolean
    Public iorderXY As Integer  ' identity order in XY matrix = 1
    Public idcolX As Integer    ' identity order in datacol array for X variable
    Public idcolY As Integer    ' identity order in datacol array for Y variable
    Public idcolW As Integer    ' identity order in datacol array for W variable
    Public lstrxy As Integer    ' length of strxy string
    ''' <summary>
    ''' datacol starts as 5 by 2 and must be resized before use. ReDim Preserve can only change the
    ''' last dimension, so the column count of 5 is fixed once data is kept.
    ''' </summary>
    Public datacol(4, 1) As Double ' true X, Y, W data arrays from user input - no omits
    Public ncol As Integer      ' number of data arrays
    ''' <summary>
    ''' One entry per datacol row, index 0 to 4.
    ''' </summary>
    Public nsfcol(4) As Integer  ' sf's input for arrays
    Public npreccol(4) As Integer ' array for input precision
    Public XData() As Double    ' X data array from input - no omits
    Public YData() As Double    ' Y data array from input - no omits
    Public Weights() As Double  ' W weight data array from input
    Public XVAL As Double       ' data variable X value
    Public YCalculated As Double ' calculated Y value at XVAL
    Public uyc As Double
    Public infit() As Integer   ' array of rdg locations in fit - 0 or 1
    Public ifout() As Integer   ' array rdg locations fit deleted - 0 or 1
    Public XInput() As Double   ' data arrays as input
    Public YInput() As Double   ' data arrays as input
    Public Win() As Double      ' data arrays as input
    Public nxyin As Integer     ' original length of xyin input
    Public nval As Integer      ' length of unfitted data set
    Public nvalkeep As Integer  ' length of unfitted data set
    Public nfit As Integer      ' number of points in fit
    Public ndisp As Integer     ' number of rows shown in the unparsed list
    Public nin As Integer       ' number of points in the interface
    Public nctr As Integer      ' point nearest the interface midpoint
    Public ntested As Integer   ' number of points tested for the interface
    ''' <summary>
    ''' IFC and IFCHK have nine slots, index 0 to 8, the same bound as Coefficients, Corrections,
    ''' Gradients, IPINDX, npexp and each side of VCV.
    ''' </summary>
    Public IFC(8) As Integer    ' parameter and equation activity variable - controls calculation
    ''' <summary>
    ''' Copied from IFC when iterations begin, so later IFC edits do not change a fit already
    ''' running.
    ''' </summary>
    Public IFCHK(8) As Integer  ' same values, frozen when iterations begin
    Public noutl As Integer     ' number of points deleted as outliers
    Public npar As Integer      ' total number of parameters in equation
    Public nparfit As Integer   ' actual number of parameters in fit
    Public nparkeep As Integer ' nparfit stored for smoothing interval modes
    ''' <summary>
    ''' StandardErrors and U are Single, about 7 significant digits, while Coefficients are Double,
    ''' so values stored here lose precision.
    ''' </summary>
    Public StandardErrors(8) As Single
    Public U(8) As Single       ' parameter uncertainty values
    'fit variables
    Public StandardDeviation As Single ' Standard deviation of the fit
    Public orthostd As Single   ' Orthogonal standard deviation
    Public GMDT As Double
    Public std2 As Single
    Public s3diff As Single
    Public corrcoef As Single   ' correlation coefficient
    ''' <summary>
    ''' Kept as an absolute value, so the sign never has to be restored when it is used as a
    ''' multiplier.
    ''' </summary>
    Public tval As Single       ' Student's t value - absolute value
    Public ConfidenceLimitFactor As Single
    Public ndf3d As Integer
    Public ndfall As Integer    ' degrees of freedom for all valid points in fitted range
    Public ndfout As Integer    ' degrees of freedom excluding outliers
    'estimation variables
    Public D0est As Single     ' estimated D0 value
    Public sD0est As Single    ' uncertainty in the estimated D0 value
    Public Qest As Single
    Public sQest As Single
    Public D0max As Single
    Public rptest As Boolean   ' estimation report available flag
    Public started As Boolean  ' testing in progress flag
    Public dvrgtest As Boolean ' flag that the least squares fit has diverged
    Public incomplete As Boolean
    Public Dodivrg As Boolean
    Public Xodivrg As Boolean
    Public IPINDX(8) As Integer
    Public Coefficients(8) As Double
    Public Corrections(8) As Double
    Public Gradients(8) As Double
    ''' <summary>
    ''' 9 by 9 elements, index 0 to 8 on each side.
    ''' </summary>
    Public VCV(8, 8) As Double
    ''' <summary>
    ''' Fixed at 11 by 209 elements, 2299 Doubles or about 18 KB, allocated with every Form1
    ''' instance. Any index past 10 or 208 throws IndexOutOfRangeException.
    ''' </summary>
    Public DesignMatrix(10, 208) As Double
    Public npexp(8) As Integer
    Public nparval As Single    ' number of parameters in equation
    Public iparsel As Integer
    Public idderiv As Integer
    ''' <summary>
    ''' These dialogs are built when the form is constructed and live as long as it does, so their
    ''' state carries over between uses.
    ''' </summary>
    Public pdlg1 As New ValueInputDialog    'PLOTBOX dialog object
    Public tdlg1 As New AnalysisOptionsDialog    'TEST dialog object
    Public gcpy As New CopyOptionsForm 'copy graph
    ''' <summary>
    ''' Shared fields are one value for every Form1 instance and can be read or set from other
    ''' classes as Form1.parval and the like.
    ''' </summary>
    Public Shared parval As String
    Public Shared nsetstr As String
    Public Shared stdtargetstr As String
    Public Shared errorrestart As Boolean
    Public Shared keepifc As Boolean      ' should the IFC list be kept?
    Public Shared crestart As Boolean
    Private nsetsav, stdtargetsav, xscatsav As String ' TEST dialog entries
    Public DXTRI As Single
    Public UDXTRI As Single
    Public ETA As Single
    Public UETA As Single
    Public QD0 As Single
    Public UQD0 As Single
    Public xstattrm As Single   ' left limit of test statistic range
    Public xstattrp As Single   ' right limit of test statistic range
    Public statwdth As Single   ' selectable range of test statistic
#End Region

#End Region

#Region " Form Region "

    ''' <summary>
    ''' One dialog per form, so its last folder and file name persist between opens within the
    ''' session.
    ''' </summary>
    Private openFileDialog1 As New OpenFileDialog
    Dim gfback As Color
    ''' <summary>
    ''' gperase takes gpnc and igpnw at construction and does not follow later changes to them.
    ''' </summary>
    Dim gperase As New Pen(gpnc, igpnw)
    Private residfit As Boolean
    Private fitvalid As Boolean
    Private iitr As Integer
    Private maxitr As Integer
    Private nitr As Integer
    Private selbox As Rectangle
    Private lastact As Integer      ' last action number
    Dim sbxc As Color = Color.DarkSlateGray
    Dim sbxp As New Pen(sbxc)
    Private xsbx1, xsbx2, ysbx1, ysbx2 As Single
    Private isbxlo, isbxhi As Integer
    Private TRtbtxt As String
    Private xylbl As String        ' xy line equation
    Private LbltextY As Integer
    Private Axfont As New Font("Arial", 10)
    Private xyfont As New Font("Arial", 10)
    Private XYLblsize, AxLblsize As System.Drawing.SizeF  'size of xy line and x axis labels
    Private formx As String ' x input format description
    Private formy As String ' y input format description
    Private lfstatus As Integer ' result of the lflist write check at load: 1 opened, 2 created
    Private special As Boolean
    Private isetno As Integer
    Private nsets As Integer
    Private parname(8) As String
    Private itemchecked As Integer
    Private itemstate As Boolean
    Private clval As String
    Private trec As Rectangle
    Private XTransitionMin As Single
    Private Ytrm As Single
    Private XTransitionMax As Single
    Private Ytrp As Single
    Private xtrboxlo As Single
    Private xtrboxhi As Single
    Private ytrboxlo As Single
    Private ytrboxhi As Single
    Private X3d() As Single
    Private Y3d() As Single
    Private y3dmin, y3dmax As Single
    Private y3ds As Single
    Private Titlerec As Rectangle
    Private LFW As StreamWriter             '  log file
    Private logtext As FileStream
    Private partialif As Boolean
    Private iasymp As Integer
    Private indestype As Integer
    Private nowrite As Boolean
    Private nprec(4) As Integer
    Private unstable As Boolean
    Private restarted As Boolean
    Private estype(4) As String
    Private istrlo As Integer
    Private istrhi As Integer
    ''' <summary>
    ''' Three values, index 0 to 2. FtestX and FtestF below hold two each.
    ''' </summary>
    Private rrms(2) As Single
    Private FtestX(1) As Single
    Private FtestF(1) As Single
    Private ytrend() As Single  'y values at trend function
    Private xtrend() As Single  'x values at trend function
    Private DataListScrollVisible As Boolean
    ''' <summary>
    ''' These initializers run on every construction, before InitializeComponent.
    ''' </summary>
    Private nstart As Integer = 0
    Private connecton As Boolean
    Private LogMsg As String    ' log file string to save messages
    Private Xr() As Single
    Private Yr() As Single
    Private nxyr As Integer = 0
    Private X0r As Single = 0
    Private Y0r As Single
    Private Cmem(8) As Double
    Private memfitv As Boolean = False
    Private remresid As Boolean = False
    Private remscat As Boolean = False
    Private colorr, colorgr, colordr, colorb, colordg As Color
    Private XYLpt1 As Point         ' linear graphic variable
    Private XYLpt2 As Point         ' linear graphic variable
    Private XYL_lbl As String       ' linear graphic variable
    Private mCoffset As Integer     ' used with 1 parameter lines
    Private mDoffset As Single      '  used with two parameter lines
    Private ycapoffset As Integer   ' used in X=C type horizontal strings
    Private xcapoffset As Integer   ' used in Y=D type vertical strings
    Private HasDecimalPoint(4) As Boolean
    Private xdp As Boolean
    Private ydp As Boolean
    Private wdp As Boolean
    Private dpbrush As Brush
    Private dpbrushr As Brush
    Private resized As Boolean
    Private newsize As String
    Private YTM As Single
    Private YTMmin As Single
    Private YTinc As Single
    Private YTmininc As Single
    Private XTM As Single
    Private XTMmin As Single
    Private XTinc As Single
    Private XTmininc As Single

#End Region

End Class
