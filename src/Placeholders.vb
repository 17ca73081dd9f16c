'Placeholder for issue 6
Public Class ValueInputDialog
    Inherits System.Windows.Forms.Form
    Friend Label1 As New Label, TextBox1 As New TextBox
End Class
'Placeholder for issue 6
Public Class AnalysisOptionsDialog
    Inherits System.Windows.Forms.Form
    Friend Label1 As New Label, TextBox1 As New TextBox, TextBox2 As New TextBox, TextBox3 As New TextBox
    Friend CheckBox1 As New CheckBox, CheckBox2 As New CheckBox
    Friend RadioButton1 As New RadioButton, RadioButton2 As New RadioButton, RadioButton3 As New RadioButton
End Class
Partial Public Class Form1
End Class
