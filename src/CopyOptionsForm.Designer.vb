<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CopyOptionsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.RBPNG = New System.Windows.Forms.RadioButton()
        Me.RBBMP = New System.Windows.Forms.RadioButton()
        Me.RBCopy = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RBGIF = New System.Windows.Forms.RadioButton()
        Me.RBJPEG = New System.Windows.Forms.RadioButton()
        Me.RBTIFF = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.RBBW = New System.Windows.Forms.RadioButton()
        Me.RBColor = New System.Windows.Forms.RadioButton()
        Me.CopyBtn = New System.Windows.Forms.Button()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.ChkBoxCap = New System.Windows.Forms.CheckBox()
        Me.XAXISLabelTB = New System.Windows.Forms.TextBox()
        Me.YAXISLabelTB = New System.Windows.Forms.TextBox()
        Me.XAxisLbl = New System.Windows.Forms.Label()
        Me.YAxisLbl = New System.Windows.Forms.Label()
        Me.ChkBoxHdr = New System.Windows.Forms.CheckBox()
        Me.ChkBoxTck = New System.Windows.Forms.CheckBox()
        Me.ChkBoxBdr = New System.Windows.Forms.CheckBox()
        Me.FontLBL = New System.Windows.Forms.Label()
        Me.TBFontSize = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'RBPNG
        '
        Me.RBPNG.Location = New System.Drawing.Point(8, 100)
        Me.RBPNG.Name = "RBPNG"
        Me.RBPNG.Size = New System.Drawing.Size(200, 15)
        Me.RBPNG.TabIndex = 0
        Me.RBPNG.Text = "Graph to PNG file"
        '
        'RBBMP
        '
        Me.RBBMP.Location = New System.Drawing.Point(8, 40)
        Me.RBBMP.Name = "RBBMP"
        Me.RBBMP.Size = New System.Drawing.Size(200, 15)
        Me.RBBMP.TabIndex = 1
        Me.RBBMP.Text = "Graph to BMP file"
        '
        'RBCopy
        '
        Me.RBCopy.Location = New System.Drawing.Point(8, 10)
        Me.RBCopy.Name = "RBCopy"
        Me.RBCopy.Size = New System.Drawing.Size(200, 15)
        Me.RBCopy.TabIndex = 2
        Me.RBCopy.Text = "Graph to Clipboard"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RBGIF)
        Me.GroupBox1.Controls.Add(Me.RBJPEG)
        Me.GroupBox1.Controls.Add(Me.RBTIFF)
        Me.GroupBox1.Controls.Add(Me.RBCopy)
        Me.GroupBox1.Controls.Add(Me.RBBMP)
        Me.GroupBox1.Controls.Add(Me.RBPNG)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(212, 145)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        '
        'RBGIF
        '
        Me.RBGIF.Location = New System.Drawing.Point(8, 60)
        Me.RBGIF.Name = "RBGIF"
        Me.RBGIF.Size = New System.Drawing.Size(200, 15)
        Me.RBGIF.TabIndex = 6
        Me.RBGIF.TabStop = True
        Me.RBGIF.Text = "Graph to GIF file"
        Me.RBGIF.UseVisualStyleBackColor = True
        '
        'RBJPEG
        '
        Me.RBJPEG.Location = New System.Drawing.Point(8, 80)
        Me.RBJPEG.Name = "RBJPEG"
        Me.RBJPEG.Size = New System.Drawing.Size(200, 15)
        Me.RBJPEG.TabIndex = 5
        Me.RBJPEG.TabStop = True
        Me.RBJPEG.Text = "Graph to JPEG file"
        Me.RBJPEG.UseVisualStyleBackColor = True
        '
        'RBTIFF
        '
        Me.RBTIFF.Location = New System.Drawing.Point(8, 120)
        Me.RBTIFF.Name = "RBTIFF"
        Me.RBTIFF.Size = New System.Drawing.Size(200, 15)
        Me.RBTIFF.TabIndex = 4
        Me.RBTIFF.TabStop = True
        Me.RBTIFF.Text = "Graph to TIFF file"
        Me.RBTIFF.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.RBBW)
        Me.GroupBox2.Controls.Add(Me.RBColor)
        Me.GroupBox2.Location = New System.Drawing.Point(250, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(212, 51)
        Me.GroupBox2.TabIndex = 5
        Me.GroupBox2.TabStop = False
        '
        'RBBW
        '
        Me.RBBW.Location = New System.Drawing.Point(8, 30)
        Me.RBBW.Name = "RBBW"
        Me.RBBW.Size = New System.Drawing.Size(104, 15)
        Me.RBBW.TabIndex = 1
        Me.RBBW.Text = "No Color"
        '
        'RBColor
        '
        Me.RBColor.Location = New System.Drawing.Point(8, 10)
        Me.RBColor.Name = "RBColor"
        Me.RBColor.Size = New System.Drawing.Size(104, 15)
        Me.RBColor.TabIndex = 0
        Me.RBColor.Text = "Retain Colors"
        '
        'CopyBtn
        '
        Me.CopyBtn.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CopyBtn.Location = New System.Drawing.Point(11, 239)
        Me.CopyBtn.Name = "CopyBtn"
        Me.CopyBtn.Size = New System.Drawing.Size(60, 24)
        Me.CopyBtn.TabIndex = 6
        Me.CopyBtn.Text = "Copy"
        '
        'CancelBtn
        '
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(79, 239)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(60, 24)
        Me.CancelBtn.TabIndex = 7
        Me.CancelBtn.Text = "Cancel"
        '
        'ChkBoxCap
        '
        Me.ChkBoxCap.Location = New System.Drawing.Point(258, 67)
        Me.ChkBoxCap.Name = "ChkBoxCap"
        Me.ChkBoxCap.Size = New System.Drawing.Size(200, 17)
        Me.ChkBoxCap.TabIndex = 8
        Me.ChkBoxCap.Text = "File Name and Date as caption"
        '
        'XAXISLabelTB
        '
        Me.XAXISLabelTB.Location = New System.Drawing.Point(79, 162)
        Me.XAXISLabelTB.Name = "XAXISLabelTB"
        Me.XAXISLabelTB.Size = New System.Drawing.Size(416, 20)
        Me.XAXISLabelTB.TabIndex = 9
        '
        'YAXISLabelTB
        '
        Me.YAXISLabelTB.Location = New System.Drawing.Point(79, 188)
        Me.YAXISLabelTB.Name = "YAXISLabelTB"
        Me.YAXISLabelTB.Size = New System.Drawing.Size(416, 20)
        Me.YAXISLabelTB.TabIndex = 10
        '
        'XAxisLbl
        '
        Me.XAxisLbl.AutoSize = True
        Me.XAxisLbl.Location = New System.Drawing.Point(8, 165)
        Me.XAxisLbl.Name = "XAxisLbl"
        Me.XAxisLbl.Size = New System.Drawing.Size(65, 13)
        Me.XAxisLbl.TabIndex = 11
        Me.XAxisLbl.Text = "X Axis Label"
        '
        'YAxisLbl
        '
        Me.YAxisLbl.AutoSize = True
        Me.YAxisLbl.Location = New System.Drawing.Point(8, 188)
        Me.YAxisLbl.Name = "YAxisLbl"
        Me.YAxisLbl.Size = New System.Drawing.Size(65, 13)
        Me.YAxisLbl.TabIndex = 12
        Me.YAxisLbl.Text = "Y Axis Label"
        '
        'ChkBoxHdr
        '
        Me.ChkBoxHdr.AutoSize = True
        Me.ChkBoxHdr.Location = New System.Drawing.Point(258, 87)
        Me.ChkBoxHdr.Name = "ChkBoxHdr"
        Me.ChkBoxHdr.Size = New System.Drawing.Size(193, 17)
        Me.ChkBoxHdr.TabIndex = 13
        Me.ChkBoxHdr.Text = "Retain Header ( if one is displayed )"
        Me.ChkBoxHdr.UseVisualStyleBackColor = True
        '
        'ChkBoxTck
        '
        Me.ChkBoxTck.AutoSize = True
        Me.ChkBoxTck.Checked = True
        Me.ChkBoxTck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkBoxTck.Location = New System.Drawing.Point(258, 107)
        Me.ChkBoxTck.Name = "ChkBoxTck"
        Me.ChkBoxTck.Size = New System.Drawing.Size(191, 17)
        Me.ChkBoxTck.TabIndex = 14
        Me.ChkBoxTck.Text = "Retain Tick Marks and Axis Values"
        Me.ChkBoxTck.UseVisualStyleBackColor = True
        '
        'ChkBoxBdr
        '
        Me.ChkBoxBdr.AutoSize = True
        Me.ChkBoxBdr.Checked = True
        Me.ChkBoxBdr.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkBoxBdr.Location = New System.Drawing.Point(258, 127)
        Me.ChkBoxBdr.Name = "ChkBoxBdr"
        Me.ChkBoxBdr.Size = New System.Drawing.Size(123, 17)
        Me.ChkBoxBdr.TabIndex = 15
        Me.ChkBoxBdr.Text = "Retain Graph Border"
        Me.ChkBoxBdr.UseVisualStyleBackColor = True
        '
        'FontLBL
        '
        Me.FontLBL.AutoSize = True
        Me.FontLBL.Location = New System.Drawing.Point(6, 217)
        Me.FontLBL.Name = "FontLBL"
        Me.FontLBL.Size = New System.Drawing.Size(102, 13)
        Me.FontLBL.TabIndex = 16
        Me.FontLBL.Text = "Axis Label Font Size"
        '
        'TBFontSize
        '
        Me.TBFontSize.Location = New System.Drawing.Point(119, 213)
        Me.TBFontSize.Name = "TBFontSize"
        Me.TBFontSize.Size = New System.Drawing.Size(38, 20)
        Me.TBFontSize.TabIndex = 17
        '
        'CopyOptionsForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(516, 277)
        Me.ControlBox = False
        Me.Controls.Add(Me.TBFontSize)
        Me.Controls.Add(Me.FontLBL)
        Me.Controls.Add(Me.ChkBoxBdr)
        Me.Controls.Add(Me.ChkBoxTck)
        Me.Controls.Add(Me.ChkBoxHdr)
        Me.Controls.Add(Me.YAxisLbl)
        Me.Controls.Add(Me.XAxisLbl)
        Me.Controls.Add(Me.YAXISLabelTB)
        Me.Controls.Add(Me.XAXISLabelTB)
        Me.Controls.Add(Me.ChkBoxCap)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.CopyBtn)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CopyOptionsForm"
        Me.Text = "Copy Options"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents RBPNG As System.Windows.Forms.RadioButton
    Friend WithEvents RBBMP As System.Windows.Forms.RadioButton
    Friend WithEvents RBCopy As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents RBColor As System.Windows.Forms.RadioButton
    Friend WithEvents RBBW As System.Windows.Forms.RadioButton
    Friend WithEvents CopyBtn As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents XAXISLabelTB As System.Windows.Forms.TextBox
    Friend WithEvents YAXISLabelTB As System.Windows.Forms.TextBox
    Friend WithEvents XAxisLbl As System.Windows.Forms.Label
    Friend WithEvents YAxisLbl As System.Windows.Forms.Label
    Friend WithEvents ChkBoxHdr As System.Windows.Forms.CheckBox
    Friend WithEvents RBTIFF As System.Windows.Forms.RadioButton
    Friend WithEvents RBJPEG As System.Windows.Forms.RadioButton
    Friend WithEvents RBGIF As System.Windows.Forms.RadioButton
    Friend WithEvents ChkBoxTck As System.Windows.Forms.CheckBox
    Friend WithEvents ChkBoxBdr As System.Windows.Forms.CheckBox
    Friend WithEvents FontLBL As System.Windows.Forms.Label
    Friend WithEvents TBFontSize As System.Windows.Forms.TextBox
    Friend WithEvents ChkBoxCap As System.Windows.Forms.CheckBox
End Class
