Partial Public Class Form1
    Private Sub fmtwndw() 'Placeholder for issue 3
    End Sub
    Private Sub Grafit() 'Placeholder for issue 3
    End Sub
    Private Sub G3d() 'Placeholder for issue 3
    End Sub
    Private Sub selectbox() 'Placeholder for issue 4
    End Sub
    Private Sub selboxdraw() 'Placeholder for issue 4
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
