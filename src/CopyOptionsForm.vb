''' <summary>
''' Keeps CopyBtn's caption in line with the chosen output option and ties ChkBoxTck to ChkBoxBdr.
''' Checking any of the five image-format radio buttons sets the caption to "Save", and checking
''' RBCopy sets it to "Copy".
''' </summary>
Public Class CopyOptionsForm

    Private Sub RBGIF_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBGIF.CheckedChanged
        ' Only the button that becomes checked acts, so the event for a button being unchecked
        ' never overwrites the caption set by the new choice.
        If RBGIF.Checked = True Then
            CopyBtn.Text = "Save"
        End If
    End Sub

    Private Sub RBJPEG_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBJPEG.CheckedChanged
        If RBJPEG.Checked = True Then
            CopyBtn.Text = "Save"
        End If
    End Sub

    Private Sub RBBMp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBBMP.CheckedChanged
        If RBBMP.Checked = True Then
            CopyBtn.Text = "Save"
        End If
    End Sub

    Private Sub RBTIFF_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBTIFF.CheckedChanged
        If RBTIFF.Checked = True Then
            CopyBtn.Text = "Save"
        End If
    End Sub

    Private Sub RBPNG_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBPNG.CheckedChanged
        If RBPNG.Checked = True Then
            CopyBtn.Text = "Save"
        End If
    End Sub

    Private Sub RBCopy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBCopy.CheckedChanged
        If RBCopy.Checked = True Then
            CopyBtn.Text = "Copy"
        End If
    End Sub

    Private Sub ChkBoxBdr_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkBoxBdr.CheckedChanged
        ' ChkBoxTck follows ChkBoxBdr both on and off, but nothing in this class links it back, so
        ' ChkBoxTck can still be changed on its own afterward.
        If ChkBoxBdr.Checked = True Then
            ChkBoxTck.Checked = True
        Else
            ChkBoxTck.Checked = False
        End If
    End Sub
End Class
