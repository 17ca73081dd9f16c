' Dialog for up to three crosshair entries, slots A, B and C, each a check box with X and Y text
' boxes. Add reveals the slots strictly in order. Unchecking a slot, or pressing OK with a checked
' but blank slot, shifts the later slots' text up one slot and hides the last visible slot, so the
' visible slots stay contiguous from A. Cancel hides every slot and sets Form1.nxh to zero.
Imports CurveFitting
Namespace Global.TALDEMEX
Public Class XHairdlg
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ' A blank A is filled from B when B is checked. Example: A blank, B = (3,4), C = (5,""): B
        ' moves to A, C moves to B, and C is hidden. Close is called only in the Else branch, so
        ' this path leaves the dialog open.
        If (ChkBoxA.Checked AndAlso Len(Trim(TBAX.Text)) = 0 AndAlso Len(Trim(TBAY.Text)) = 0) Then
            If (ChkBoxB.Checked) Then
                Bpromote()
                If (ChkBoxC.Checked) Then
                    Cpromote()
                    Ccancel()
                Else
                    Bcancel()
                End If
            Else
                Acancel()
            End If
        Else
            ' Blank B and blank C are handled independently, so both can be compacted on one click
            ' before closing.
            If (ChkBoxB.Checked AndAlso Len(Trim(TBBX.Text)) = 0 AndAlso Len(Trim(TBBY.Text)) = 0) Then
                If (ChkBoxC.Checked) Then
                    Cpromote()
                    Ccancel()
                Else
                    Bcancel()
                End If
            End If
            If (ChkBoxC.Checked AndAlso Len(Trim(TBCX.Text)) = 0 AndAlso Len(Trim(TBCY.Text)) = 0) Then
                Ccancel()
            End If
            Me.Close()
        End If
    End Sub

    Private Sub Acancel()
        ChkBoxA.Checked = False
        ChkBoxA.Visible() = False
        TBAX.Visible = False
        TBAY.Visible = False
        XLabel.Visible = False
        YLabel.Visible = False
        ' Resetting Label1 removes the usage hints that the first Add appended to it.
        Label1.Text = "Display following crosshairs on the graph." + Chr(13) + Chr(10) + "Click Add to add a new crosshair, vertical or horizontal line." + Chr(13) + Chr(10)
    End Sub

    ''' <summary>
    ''' Copies B's values into A. The caller must then hide or overwrite B, or the same point would
    ''' appear twice.
    ''' </summary>
    Private Sub Bpromote()
        ChkBoxA.Checked = True
        ChkBoxA.Visible = True
        TBAX.Visible = True
        TBAX.Text() = TBBX.Text
        TBAY.Visible = True
        TBAY.Text() = TBBY.Text
    End Sub

    Private Sub Bcancel()
        ChkBoxB.Checked() = False
        ChkBoxB.Visible() = False
        TBBX.Visible = False
        TBBY.Visible = False
    End Sub

    ''' <summary>
    ''' Copies C's values into B. Callers follow this with Ccancel so C is not duplicated.
    ''' </summary>
    Private Sub Cpromote()
        ChkBoxB.Checked = True
        ChkBoxB.Visible = True
        TBBX.Visible = True
        TBBX.Text() = TBCX.Text
        TBBY.Visible = True
        TBBY.Text() = TBCY.Text
    End Sub
    Private Sub Ccancel()
        ChkBoxC.Checked() = False
        ChkBoxC.Visible() = False
        TBCX.Visible = False
        TBCY.Visible = False
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Call Acancel()
        Call Bcancel()
        Call Ccancel()
        Form1.nxh = 0
        Me.Close()
    End Sub

    Private Sub Add_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Add.Click
        ' A slot that is already shown but has no X and no Y blocks Add, so at most one empty slot
        ' exists at a time. Once all three slots are filled, Add does nothing.
        If (ChkBoxA.Checked And Len(Trim(TBAX.Text)) = 0 And Len(Trim(TBAY.Text)) = 0) Then
            Exit Sub
        End If
        If Not ChkBoxA.Checked() Then
            ChkBoxA.Visible = True
            ChkBoxA.Checked = True
            XLabel.Visible = True
            YLabel.Visible = True
            TBAX.Visible = True
            TBAY.Visible = True
            ' The hints are appended only when A is first revealed, and Acancel removes them
            ' again.
            Label1.Text = Label1.Text + "Enter X alone for a vertical line" + Chr(13) + Chr(10) + "Enter Y alone for a horizontal line" + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "Click check box to remove crosshair." + Chr(13) + Chr(10)
            Exit Sub
        End If
        If (ChkBoxB.Checked And Len(Trim(TBBX.Text)) = 0 And Len(Trim(TBBY.Text)) = 0) Then
            Exit Sub
        End If
        If Not ChkBoxB.Checked() Then
            ChkBoxB.Visible = True
            ChkBoxB.Checked = True
            TBBX.Visible = True
            TBBY.Visible = True
            Exit Sub
        End If
        If (ChkBoxC.Checked And Len(Trim(TBCX.Text)) = 0 And Len(Trim(TBCY.Text)) = 0) Then
            Exit Sub
        End If
        If Not ChkBoxC.Checked() Then
            ChkBoxC.Visible = True
            ChkBoxC.Checked = True
            TBCX.Visible = True
            TBCY.Visible = True
            Exit Sub
        End If
    End Sub

    Private Sub ChkBoxA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkBoxA.Click
        ' Checked has already toggled when Click runs, so False here means the user just removed
        ' crosshair A.
        If Not ChkBoxA.Checked Then
            ' B and C each shift up one slot. Only the slot that is last after the shift is
            ' hidden.
            If ChkBoxB.Checked Then
                Call Bpromote()
                If ChkBoxC.Checked Then
                    Call Cpromote()
                    Call Ccancel()
                Else
                    Call Bcancel()
                End If
            Else
                Call Acancel()
            End If
        End If
    End Sub

    Private Sub ChkBoxB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkBoxB.Click
        If Not ChkBoxB.Checked Then
            If ChkBoxC.Checked Then
                Call Cpromote()
                Call Ccancel()
            Else
                Call Bcancel()
            End If
        End If
    End Sub

    Private Sub chkboxC_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkBoxC.Click
        If Not ChkBoxC.Checked() Then
            Call Ccancel()
        End If
    End Sub

End Class
End Namespace
