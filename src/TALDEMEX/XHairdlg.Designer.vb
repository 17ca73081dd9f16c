Imports CurveFitting
Namespace Global.TALDEMEX
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class XHairdlg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.Add = New System.Windows.Forms.Button
        Me.ChkBoxA = New System.Windows.Forms.CheckBox
        Me.TBAX = New System.Windows.Forms.TextBox
        Me.TBAY = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.ChkBoxB = New System.Windows.Forms.CheckBox
        Me.ChkBoxC = New System.Windows.Forms.CheckBox
        Me.TBBX = New System.Windows.Forms.TextBox
        Me.TBBY = New System.Windows.Forms.TextBox
        Me.TBCX = New System.Windows.Forms.TextBox
        Me.TBCY = New System.Windows.Forms.TextBox
        Me.XLabel = New System.Windows.Forms.Label
        Me.YLabel = New System.Windows.Forms.Label
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(224, 217)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'Add
        '
        Me.Add.Location = New System.Drawing.Point(12, 131)
        Me.Add.Name = "Add"
        Me.Add.Size = New System.Drawing.Size(67, 23)
        Me.Add.TabIndex = 2
        Me.Add.Text = "Add"
        Me.Add.UseVisualStyleBackColor = True
        '
        'ChkBoxA
        '
        Me.ChkBoxA.AutoSize = True
        Me.ChkBoxA.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkBoxA.Location = New System.Drawing.Point(89, 132)
        Me.ChkBoxA.Name = "ChkBoxA"
        Me.ChkBoxA.Size = New System.Drawing.Size(33, 17)
        Me.ChkBoxA.TabIndex = 3
        Me.ChkBoxA.Text = "A"
        Me.ChkBoxA.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkBoxA.UseVisualStyleBackColor = True
        Me.ChkBoxA.Visible = False
        '
        'TBAX
        '
        Me.TBAX.Location = New System.Drawing.Point(128, 129)
        Me.TBAX.Name = "TBAX"
        Me.TBAX.Size = New System.Drawing.Size(96, 20)
        Me.TBAX.TabIndex = 4
        Me.TBAX.Visible = False
        '
        'TBAY
        '
        Me.TBAY.Location = New System.Drawing.Point(230, 129)
        Me.TBAY.Name = "TBAY"
        Me.TBAY.Size = New System.Drawing.Size(102, 20)
        Me.TBAY.TabIndex = 5
        Me.TBAY.Visible = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(362, 76)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Label1"
        '
        'ChkBoxB
        '
        Me.ChkBoxB.AutoSize = True
        Me.ChkBoxB.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkBoxB.Location = New System.Drawing.Point(89, 158)
        Me.ChkBoxB.Name = "ChkBoxB"
        Me.ChkBoxB.Size = New System.Drawing.Size(33, 17)
        Me.ChkBoxB.TabIndex = 7
        Me.ChkBoxB.Text = "B"
        Me.ChkBoxB.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkBoxB.UseVisualStyleBackColor = True
        Me.ChkBoxB.Visible = False
        '
        'ChkBoxC
        '
        Me.ChkBoxC.AutoSize = True
        Me.ChkBoxC.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkBoxC.Location = New System.Drawing.Point(89, 184)
        Me.ChkBoxC.Name = "ChkBoxC"
        Me.ChkBoxC.Size = New System.Drawing.Size(33, 17)
        Me.ChkBoxC.TabIndex = 8
        Me.ChkBoxC.Text = "C"
        Me.ChkBoxC.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkBoxC.UseVisualStyleBackColor = True
        Me.ChkBoxC.Visible = False
        '
        'TBBX
        '
        Me.TBBX.Location = New System.Drawing.Point(128, 155)
        Me.TBBX.Name = "TBBX"
        Me.TBBX.Size = New System.Drawing.Size(96, 20)
        Me.TBBX.TabIndex = 9
        Me.TBBX.Visible = False
        '
        'TBBY
        '
        Me.TBBY.Location = New System.Drawing.Point(230, 155)
        Me.TBBY.Name = "TBBY"
        Me.TBBY.Size = New System.Drawing.Size(102, 20)
        Me.TBBY.TabIndex = 10
        Me.TBBY.Visible = False
        '
        'TBCX
        '
        Me.TBCX.Location = New System.Drawing.Point(128, 181)
        Me.TBCX.Name = "TBCX"
        Me.TBCX.Size = New System.Drawing.Size(96, 20)
        Me.TBCX.TabIndex = 11
        Me.TBCX.Visible = False
        '
        'TBCY
        '
        Me.TBCY.Location = New System.Drawing.Point(230, 181)
        Me.TBCY.Name = "TBCY"
        Me.TBCY.Size = New System.Drawing.Size(102, 20)
        Me.TBCY.TabIndex = 12
        Me.TBCY.Visible = False
        '
        'XLabel
        '
        Me.XLabel.AutoSize = True
        Me.XLabel.Location = New System.Drawing.Point(171, 109)
        Me.XLabel.Name = "XLabel"
        Me.XLabel.Size = New System.Drawing.Size(14, 13)
        Me.XLabel.TabIndex = 13
        Me.XLabel.Text = "X"
        Me.XLabel.Visible = False
        '
        'YLabel
        '
        Me.YLabel.AutoSize = True
        Me.YLabel.Location = New System.Drawing.Point(276, 109)
        Me.YLabel.Name = "YLabel"
        Me.YLabel.Size = New System.Drawing.Size(14, 13)
        Me.YLabel.TabIndex = 14
        Me.YLabel.Text = "Y"
        Me.YLabel.Visible = False
        '
        'XHairdlg
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(382, 258)
        Me.Controls.Add(Me.YLabel)
        Me.Controls.Add(Me.XLabel)
        Me.Controls.Add(Me.TBCY)
        Me.Controls.Add(Me.TBCX)
        Me.Controls.Add(Me.TBBY)
        Me.Controls.Add(Me.TBBX)
        Me.Controls.Add(Me.ChkBoxC)
        Me.Controls.Add(Me.ChkBoxB)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TBAY)
        Me.Controls.Add(Me.TBAX)
        Me.Controls.Add(Me.ChkBoxA)
        Me.Controls.Add(Me.Add)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "XHairdlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "XHairdlg"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Add As System.Windows.Forms.Button
    Friend WithEvents ChkBoxA As System.Windows.Forms.CheckBox
    Friend WithEvents TBAX As System.Windows.Forms.TextBox
    Friend WithEvents TBAY As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ChkBoxB As System.Windows.Forms.CheckBox
    Friend WithEvents ChkBoxC As System.Windows.Forms.CheckBox
    Friend WithEvents TBBX As System.Windows.Forms.TextBox
    Friend WithEvents TBBY As System.Windows.Forms.TextBox
    Friend WithEvents TBCX As System.Windows.Forms.TextBox
    Friend WithEvents TBCY As System.Windows.Forms.TextBox
    Friend WithEvents XLabel As System.Windows.Forms.Label
    Friend WithEvents YLabel As System.Windows.Forms.Label

End Class
End Namespace
