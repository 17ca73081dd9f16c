Option Strict Off
Option Explicit On
Public Class ValueInputDialog

    ''' <summary>
    ''' The dialog is kept and shown again for each parameter, so it moves to the place the caller
    ''' left in Form1.pdlgloc each time it becomes visible.
    ''' </summary>
    Private Sub ValueInputDialog_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            Me.Location = Form1.pdlgloc
        End If
    End Sub

    ''' <summary>
    ''' The caller reads the typed text from the shared Form1.parval.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Form1.parval = TextBox1.Text
    End Sub
End Class
