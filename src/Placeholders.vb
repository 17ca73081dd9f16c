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
    Private Sub fmtwndw() 'Placeholder for issue 3
    End Sub
    Private Sub Grafit() 'Placeholder for issue 3
    End Sub
    Private Sub G3d() 'Placeholder for issue 3
    End Sub
    Private Sub DELX(ByVal tol As Single, ByVal icon As Integer) 'Placeholder for issue 5
    End Sub
    Private Sub C2Midpoint(ByVal ilo As Integer, ByVal ihi As Integer) 'Placeholder for issue 5
    End Sub
    Private Sub C3Max() 'Placeholder for issue 5
    End Sub
    Private Sub estimdraw() 'Placeholder for issue 5
    End Sub
    Private Sub drawtr() 'Placeholder for issue 5
    End Sub
    Private Sub drawstr() 'Placeholder for issue 5
    End Sub
End Class
