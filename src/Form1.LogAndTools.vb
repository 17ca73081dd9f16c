Option Strict Off
Option Explicit On

Imports System.Drawing.Color
Imports System.Drawing
Imports system.Int32
Imports system.Double
Imports system.Windows.Forms
Imports System.IO

Partial Public Class Form1
	Inherits System.Windows.Forms.Form
	
	Private Sub MenuToolsLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuToolsLog.Click
		MenuToolsLog.Checked =  Not MenuToolsLog.Checked
		If MenuToolsLog.Checked Then
			If logctrl = 0 Then logresults(0) 'Sets the logging procedure if no log file has yet been created for this run
		Else
			logresults(99) 'Closes the log file if it is open
		End If
	End Sub
	
	Private Sub logresults(ByVal icon As Integer)
		'icon = 0 for starting the log process,
        '               1 appends results from the active code,
        '               2 controls logging parameter results from InputData
        '               3 for finalized results
        '               4 notes
		'               99 ends logging
		
		Dim strdum As String
        Dim pkee, pke As Single
        Dim i, j, m As Integer

        Select Case icon
            Case Is = (99)
                ' When logctrl is 1, a successful close ends this case at once, so the size check
                ' and report below run only when logctrl is not 1, as when Quit resets it to 0
                ' first.
                If logctrl = 1 Then 'Closes log file in all analysis modes
                    Try
                        LFW.Close()
                        Exit Select
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
                End If
                If Len(Trim(logname)) = 0 Then Exit Select 'Make sure a log has been started
                Try
                    logtext.Close()
                    Try
                        ' The file is reopened for reading only to get its length; if that fails,
                        ' nothing more is done.
                        logtext = New FileStream(logname, FileMode.Open, FileAccess.Read)
                    Catch ex As Exception
                        Exit Select
                    End Try
                    i = logtext.Length
                    ' A log under 100 bytes is deleted instead of reported; after mode 0 the file
                    ' holds only the single timestamp line.
                    If i < 100 Then
                        'Must use the following commands to close and delete the file
                        LFW.Close()
                        LFW.Dispose()
                        logtext.Dispose()
                        My.Computer.FileSystem.DeleteFile(logname)
                    Else
                        MenuToolsLog.Checked = False
                        strdum = "The log of the analyses performed by TALDEMEX on "
                        If curdf = "TALDEMEX Data." Then
                            strdum = strdum & "data entered into the text box "
                        Else
                            strdum = strdum & "data file: " & vbCrLf & dfname & vbCrLf
                        End If
                        strdum = strdum & "can be found in" & vbCrLf & vbCrLf & logname
                        ' Quit sets the text to "Goodbye", which leaves this note out when the
                        ' program is exiting.
                        If TrendTextBox.Text <> "Goodbye" Then strdum = strdum & vbCrLf & vbCrLf & _
                                            "Note that Menu > tools > Log has been unchecked."
                        MsgBox(strdum)
                        LFW.Close()
                        logtext.Close()
                        MenuToolsLog.Checked = False
                    End If
                Catch ex As Exception
                    Console.WriteLine(ex.Message & vbCrLf)
                End Try
            Case Is = (0)
                If logctrl = 1 Then
                    MsgBox("A programming error has led to an attempt to create a new" & _
                           "log file while " & logname & _
                                      " is still active and has not been closed.")
                    Exit Select
                End If
                ' Without a current data name no log file is created and logctrl stays 0.
                If Len(Trim(curdf)) = 0 Then Exit Select
                'The following lines add code to try alternative directories for the
                'output file in case access to the output path is denied (for instance,
                'when the user does not have write privileges in Program Files).
                LogPath = outpath
                ' The log name is the output path, curdf and "log"; a curdf of "TALDEMEX Data." gives
                ' a name ending in "TALDEMEX Data.log".
                logname = LogPath & curdf & "log"
                Try
                    logtext = New IO.FileStream(logname, IO.FileMode.Create, IO.FileAccess.Write)
                Catch ex As Exception
                    LogPath = FBpath
                    logname = LogPath & curdf & "log"
                    Try
                        logtext = New IO.FileStream(logname, IO.FileMode.Create, IO.FileAccess.Write)
                    Catch ex2 As Exception
                        MsgBox("The target LogTALDEMEX.txt file in the directory" & vbCrLf & vbCrLf & _
                               LogPath & vbCrLf & vbCrLf & "cannot be written to." & _
                               "  It may be write protected or open in another application!")
                        MsgBox(ex2.Message)
                        MenuToolsLog.Checked = False
                        Exit Select
                    End Try
                End Try
                LFW = New StreamWriter(logtext)
                'log record begins on the next line with what may look like a date function,
                'but which actually serves to identify the beginning of a new analysis in the
                'possible presence of multiple analyses in the logfile
                LFW.WriteLine(Now)
                ' The writer is closed right after the header; modes 1 and 2 reopen the file in
                ' Append mode, and mode 4 closes it again.
                LFW.Close()
                ' Mode 0 opens with FileMode.Create, so a second call would overwrite the log;
                ' logctrl blocks that.
                logctrl = 1 'Avoids attempt to start a log file that has been started
            Case Is = (1)
                Try
                    logtext = New IO.FileStream(logname, IO.FileMode.Append, IO.FileAccess.Write)
                    LFW = New StreamWriter(logtext)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            Case Is = (2)
                Console.WriteLine("logresults(2) called")
                Try
                    logtext = New IO.FileStream(logname, IO.FileMode.Append, IO.FileAccess.Write)
                Catch ex As Exception
                    MsgBox(ex.Message & " in logresults(2), step 1")
                End Try
                Try
                    LFW = New StreamWriter(logtext)
                Catch ex As Exception
                    MsgBox(ex.Message & " in logresults(2), step 2")
                End Try
                Try
                    LFW.WriteLine(vbCrLf & "Results for" & dfname)
                Catch ex As Exception
                    MsgBox(ex.Message & " in logresults(2), step 3")
                    special = False
                End Try
            Case Is = (3)
                LogMsg = "Following Ortho: Current Values, corrections, (Standard Deviations)" & vbCrLf
                ' At least five rows are listed, and enough to reach the highest index in IPINDX
                ' for the fitted parameters.
                j = Math.Max(nparfit, 5)
                j = Math.Max(j, IPINDX(nparfit - 1) + 1)
                m = -1
                For i = 0 To j - 1
                    ' Corrections and StandardErrors are packed over varied parameters only, so m
                    ' advances only when IFC(i) is nonzero.
                    If IFC(i) = 0 Then 'Parameter was not varied
                        LogMsg = LogMsg & vbTab & parname(i) & " = " & _
                                Str(CSng(Coefficients(i))) & vbTab & vbTab & "not varied" & vbCrLf
                    Else
                        m = m + 1
                        LogMsg = LogMsg & vbTab & parname(i) & " = " & _
                                Str(CSng(Coefficients(i))) & vbTab & Str(CSng(Corrections(m))) & vbTab & _
                                "(" & Str(StandardErrors(m)) & ")" & vbCrLf
                    End If
                Next i
                ' For example 0.5 and 3 give |QDo| = 1.50, which triggers the warning.
                If Math.Abs(Coefficients(3) * Coefficients(4)) > 1.0# Then
                    LogMsg = LogMsg & "The magnitude of the product of Q and Do, |QDo| = " & _
                            Format(Math.Abs(Coefficients(3) * Coefficients(4)), "0.00") & _
                            " implies an unrealistic asymmetry and possibly runaway values of Q" & vbCrLf
                End If
                LogMsg = LogMsg & "The number of parameters fit was" & Str(nparfit) & vbCrLf
                LogMsg = LogMsg & "Prior to Ortho and based on the current values of the parameters, " & _
                            "the standard deviation =" & Str(StandardDeviation) & vbCrLf
                LogMsg = LogMsg & "The standard Deviation returned by Ortho =" & Str(orthostd) & vbCrLf
                LogMsg = LogMsg & "The change in standard deviation = " & Str(StandardDeviation - orthostd) & vbCrLf
                ' nprec holds a digit count; 3 gives a precision of 0.001.
                LogMsg = LogMsg & "Precision of X = " & Str(10.0 ^ (-nprec(0))) & vbCrLf
                LogMsg = LogMsg & "Precision of Y = " & Str(10.0 ^ (-nprec(1))) & vbCrLf
                LogMsg = LogMsg & "Number of points in the interface =" & Str(nin) & vbCrLf
                LogMsg = LogMsg & "Number of points tested =" & Str(ntested) & vbCrLf
                LogMsg = LogMsg & "The Gram Determinant = " & Str(CSng(GMDT)) & vbCrLf
                LogMsg = LogMsg & "The value of X closest to (A+B)/2 = " & Str(XData(nctr))
                ' At either end of the data only one neighbor exists.
                If nctr = LowIndex Then
                    LogMsg = LogMsg & " below X = " & Str(XData(nctr + 1)) & vbCrLf
                ElseIf nctr = HighIndex Then
                    LogMsg = LogMsg & " above X = " & Str(XData(nctr - 1)) & vbCrLf
                Else
                    LogMsg = LogMsg & " between X = " & Str(XData(nctr - 1)) & _
                                        " and X = " & Str(XData(nctr + 1)) & vbCrLf
                End If
                XVAL = XInput(0)
                pkee = fraccom()
                LogMsg = LogMsg & "At the initial point, X = " & Str(XVAL) & _
                                        ", the interface is " & Format(pkee / 100.0F, "0.00%") & " complete." & vbCrLf
                XVAL = XInput(nfit)
                pke = fraccom()
                LogMsg = LogMsg & "At the final point, X = " & Str(XVAL) & _
                                         ", the interface is " & Format(pke / 100.0F, "0.00%") & " complete." & vbCrLf
                Try
                    LFW.WriteLine(LogMsg)
                Catch ex As IO.IOException
                    MsgBox(ex.Message & vbCrLf & _
                        "In logresults(3) failed to write the following to the log file:" & vbCrLf & LogMsg)
                    special = False
                End Try
            Case Is = (4)
                Try
                    LFW.WriteLine(vbCrLf & "Analysis notes follow:")
                    LFW.WriteLine(vbCrLf & TrendTextBox.Text & vbCrLf)
                    LFW.Close()
                Catch ex As IO.IOException
                    MsgBox(ex.Message)
                    special = False
                End Try
        End Select
		
	End Sub
	
	Private Sub MenuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelp.Click
		Help.ShowHelp(Me, LFPFpath & "\lfpfhelp.chm")
	End Sub
	
	Private Sub MenuFileQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileQuit.Click
		If MenuToolsLog.Checked Then
			' logctrl is set to 0 so that mode 99 goes on to the size check and report instead of
			' ending after the close.
			TrendTextBox.Text = "Goodbye"
			logctrl = 0
			logresults(99)
		End If
		' Under Mono, End with the form alive lets the finalizers of the message boxes it owned
		' fail on its disposed font; disposing it first ends the program cleanly.
		Dispose() : End
	End Sub
	
	Private Sub MenuToolsSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuToolsSmooth.Click
		Dim t1 As String
		Dim ans As MsgBoxResult
		Dim fiv As Boolean 'TRUE for usual LS fit.
		
		t1 = "This will perform a 7 point quadratic fit of the data, replacing" & vbCrLf & _
"the center datum with its calculated value from the fit.  The purpose " & vbCrLf & _
"of this is to examine the effects of one particular type of data smoothing on " & vbCrLf & _
"the statistics associated with the least squares fit.  In particular, " & vbCrLf & _
"examining the residuals shows the effects of the averaging.  This ""smoothing""" & vbCrLf & _
"can be performed as often as desired, and can be undone by clicking ""restore"" " & vbCrLf & _
"on the Tools menu."
		
		ans = MsgBox(t1, MsgBoxStyle.YesNo)
		If ans = MsgBoxResult.No Then Exit Sub
		
		Dim i, j As Integer 'Loop control variables
        Dim hx(), hy() As Single 'Arrays to hold the smoothed interface
		
		' The original strings are saved only on the first smoothing since the last restore, so
		' repeated smoothing still restores the unsmoothed data. fiv is also set only here; on a
		' repeat it stays False and the fit flags are not reinstated below.
		If MenuToolsSmooth.Checked = False Then
			fiv = fitvalid 'save the state of fitvalid for restoration if the ftting was already performed
			nvalkeep = nval
			ReDim strxhold(nvalkeep)
			ReDim stryhold(nvalkeep)
			For i = 0 To nvalkeep
				strxhold(i) = XStrings(i)
				stryhold(i) = stry(i)
			Next i
		End If
		
		MenuToolsSmooth.Checked = True
		
		' Each window spans XData(i) to XData(i+8), nine points, and its result replaces the point
		' at XData(i+4); the four points at each end are dropped, so nval 100 becomes 92. nval
		' must be at least 8.
		j = 4
		nfit = 2 * j 'Prepare to fit only the deleted wings
		nparfit = 3
		nval = nval - 2 * j 'n+1 = the number of points in x(),y() beyond those fit
		ReDim hx(nval)
		ReDim hy(nval)
		
		For i = 0 To nval
			For j = 0 To nfit
				' Rows 0 to 2 hold the constant, linear and quadratic terms, row 3 the observed Y,
				' and row 4 is 1 for every point.
				DesignMatrix(0, j) = 1
				DesignMatrix(1, j) = XData(i + j)
				DesignMatrix(2, j) = XData(i + j) * XData(i + j)
				DesignMatrix(3, j) = YData(i + j)
				DesignMatrix(4, j) = 1
			Next j
			' j is also the inner loop variable, so it is set back to 0 before being passed to
			' Ortho.
			j = 0
			Ortho(j)
			hx(i) = XData(i + 4)
			' Corrections(0), (1) and (2) are used as the constant, linear and quadratic
			' coefficients and evaluated at the window center.
			hy(i) = Corrections(0) + Corrections(1) * XData(i + 4) + Corrections(2) * XData(i + 4) * XData(i + 4)
		Next i
		nsfY = 8 'Seven point smoothing will be tested
		For i = 0 To nval
			XData(i) = hx(i)
			YData(i) = hy(i)
			' datacol is updated as well so that RebuildDataColumns works from the smoothed
			' values.
			datacol(idcolX - 1, i) = XData(i)
			datacol(idcolY - 1, i) = YData(i)
		Next i
		RebuildDataColumns(1)
		setup()
		
		If fiv Then 'If the fit had been performedprior to this step
			fitvalid = True 'restore this flag
			parreport(1) 'restore the datacol() results
			parreport(2) 'restore the datacol() results
			MenuViewResiduals.Enabled = True 'Residuals valid to display
		End If
		MenuToolsRestore.Visible = True 'Restore button may now be clicked
		MenuToolsRestore.Enabled = True 'Restore button may now be clicked
	End Sub
	
	Private Sub MenuToolsRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuToolsRestore.Click
		MenuToolsRestore.Visible = False
		MenuToolsRestore.Enabled = False
		MenuToolsSmooth.Checked = False 'May now redo the smoothing, if desired
		
		Dim fiv As Boolean
		Dim j As Integer
		
		nval = nvalkeep
		' The graph points are sized for all the data again before setup, whose layout may
		' repaint the graph.
		ReDim dpt(nval)
		' fitvalid is read before RebuildDataColumns and setup so its earlier value can be
		' reinstated after them.
		fiv = fitvalid
		For j = 0 To nval 'Restore the stored x,y data
			' The data come back from the saved strings through Val, so the restored values are
			' those of the original text.
			datacol(idcolX - 1, j) = Val(strxhold(j))
			datacol(idcolY - 1, j) = Val(stryhold(j))
		Next j
		RebuildDataColumns(1)
		setup()
		If fiv Then 'If the fit had been performed prior to the smoothing
			fitvalid = True 'restore this flag
			parreport(1) 'restore the datacol() results
			parreport(2) 'restore the datacol() results
			MenuViewResiduals.Enabled = True 'Residuals valid to display
		End If
	End Sub
	
	Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        StatusMessage = "from Form1_Resize"
        If MenuViewTrends.Checked Then 'off tanh, TrendWin
            resetfit()
            MenuViewTrends.Checked = False
        End If
        MenuViewMSI.Checked = False
        Me.Invalidate()
    End Sub

    Private Sub MenuViewIgPixel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewIgPixel.Click
        MenuViewIgPixel.Checked = True
        MenuViewIgX.Checked = False
        MenuViewIgDim.Checked = False
        Me.Invalidate()
    End Sub

    Private Sub MenuViewIgX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewIgX.Click
        MenuViewIgX.Checked = True
        MenuViewIgPixel.Checked = False
        MenuViewIgDim.Checked = False
        Me.Invalidate()
    End Sub

    Private Sub MenuViewIgDim_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewIgDim.Click
        MenuViewIgDim.Checked = True
        MenuViewIgX.Checked = False
        MenuViewIgPixel.Checked = False
        Me.Invalidate()
    End Sub

    Private Function estimX0() As Single
        'Purpose of this function is to estimate X0 and use it as the initial value
        'of Xo(2).  The function tests successive values of X0 across the range of
        'the data and selects the value that minimizes the root-mean-square deviation
        'relative to the initial data.  During the test, the other parameters remain
        'at their original values 

        Dim dum As Single = Coefficients(2) 'saves the initial value
        Dim i As Integer
        Dim rms, rmsprev, rmsstart As Single
        Dim dXo As Single
        Dim dXofinal As Single

        'Start at the center of the data
        dXo = XInput(nxyin) - XInput(0)
        dXofinal = dXo / 200.0F 'Sets the final test resolution of X0
        Coefficients(2) = XInput(0)
        rmsstart = Math.Abs(Coefficients(0) - Coefficients(1))
        'shifts starting point to center of the range (could move this constant
        'times the range up, if the range were extensive)
        Coefficients(2) = XInput(0) + dXo / 2.0R
        ' Coarse-to-fine search: each pass steps back half the previous step, divides the step by
        ' 10 and advances up to 11 times until rms rises. For a range of 10 the passes use steps
        ' 1, 0.1 and 0.01, and the loop ends once the step drops below 10/200 = 0.05.
        Do While (dXo >= dXofinal)
            Coefficients(2) = Coefficients(2) - dXo / 2.0R
            dXo = dXo / 10 'scale down by a factor of 10
            ' Each pass compares its first rms against |A-B|, not against the best rms of the
            ' previous pass.
            rmsprev = rmsstart
            For i = 1 To 11 'scale so X0 shifts by 10 X the resolution
                rms = rmsin()
                If rms > rmsprev Then Exit For
                Coefficients(2) = Coefficients(2) + dXo
                rmsprev = rms
            Next i
            Coefficients(2) = Coefficients(2) - dXo
        Loop
        estimX0 = Coefficients(2) + dXo / 2.0R '\\\\\ high point
        Coefficients(2) = dum 'Restores the original value
    End Function

    Private Function EstimDo() As Single
        'Purpose of this function is to estimate Do and use it as the initial value
        'of Dfn(3).  

        Dim dum As Single = Coefficients(3) 'saves the initial value
        Dim Dofinal As Single 'smallest value of Do tested
        Dim i As Integer
        Dim rms, rmsprev As Single
        Dim dDo As Single 'increment in Do tested

        'Start at the center of the data
        Dofinal = (XInput(nxyin) - XInput(0)) / 1000.0R 'Sets the final resolution of Xo
        Coefficients(3) = (XInput(nxyin) - XInput(0)) / 2.0R
        'shifts starting point to center of the range (could move this constant
        'times the range up, if the range were extensive)
        rmsprev = rmsin()
        ' Do is halved from half the X range until rms rises or Do drops to range/1000; for a
        ' range of 10 it tries 5, 2.5, 1.25, and so on.
        Do While (Coefficients(3) > Dofinal)
            Coefficients(3) = Coefficients(3) / 2.0R
            rms = rmsin()
            If rms > rmsprev Then Exit Do
            rmsprev = rms
        Loop
        rmsprev = rms
        ' The linear scan then moves Do upward in steps of 3/10 of the value where halving
        ' stopped, and the last step is taken back afterwards.
        dDo = 3 * Coefficients(3) / 10.0R
        For i = 1 To 11
            rms = rmsin()
            If rms > rmsprev Then Exit For
            rmsprev = rms
            Coefficients(3) = Coefficients(3) + dDo
            '\\\\\ lowest value is then Xo - dDo set by the next line
        Next i
        rmsprev = rms
        Coefficients(3) = Coefficients(3) - dDo
        EstimDo = Coefficients(3)
        Coefficients(3) = dum 'Restores the original value
    End Function

    Private Function rmsin() As Double
        'See TanFcn() and Kay() for important information on the origins and purpose of
        'this function 
        Dim i As Integer
        Dim P1, P2, Z1, Z2, Z, T1, T2, Y3 As Double

        rmsin = 0
        For i = 0 To nxyin
            Z = XInput(i) - Coefficients(2) 'Big time saver
            Z1 = Z / Coefficients(3)
            ' Far below X0 the first term tends to Coefficients(0) and the second to 0; far above,
            ' the sum tends to Coefficients(1).
            T1 = 1 + Math.Exp(Z1)
            T2 = 1 + Math.Exp(-Z1)
            P1 = (Coefficients(0) + Coefficients(5) * Z) / T1
            P2 = (Coefficients(1) + Coefficients(6) * Z) / T2
            Y3 = P1 + P2
            rmsin = rmsin + (Y3 - YInput(i)) ^ 2
        Next i
        ' The sum runs over nxyin+1 points but is divided by nxyin; with nxyin = 0 the division is
        ' by zero.
        rmsin = Math.Sqrt(rmsin / nxyin)

    End Function

    Private Function rmsSel() As Double
        'Specific to selection aroa.  This function will find the center of the
        'transition region defined by the two cursors that is consistent with the
        'initial parameter values in Coefficients().
        'See TanFcn() for important information on the origins and purpose of
        'this function.
        Dim i, i1, i2, kont As Integer
        Dim sech2, T1, T2, B1, B2 As Double
        Dim rsech2, rT1, rT2, rY3 As Double

        'See whether the MSI check is checked
        If MenuViewSelectBox.Checked Then 'using the selection window limit  
            i1 = isbxlo
            i2 = isbxhi
        ElseIf MenuViewInterval.Checked Or MenuViewMSI.Checked Then
            For i = LowIndex To HighIndex
                If XData(i) >= XTransitionMin Then
                    i1 = i
                    Exit For
                End If
            Next i
            ' If no point reaches XTransitionMax, i2 stays at HighIndex.
            i2 = HighIndex
            For i = i1 + 1 To HighIndex
                If XData(i) >= XTransitionMax Then
                    i2 = i - 1
                    Exit For
                End If
            Next i
        Else 'using the full X-range 
            i1 = LowIndex
            i2 = HighIndex
        End If

        rmsSel = 0
        kont = 0
        For i = i1 To i2
            If infit(i) = 1 Then 'Test to be sure only points in the fit are tested in y
                rsech2 = (XData(i) - Coefficients(2))
                ' The width varies with X as 2*Coefficients(3)/(1+exp(Coefficients(4)*(X-X0))); at
                ' X = X0 it equals Coefficients(3), and with Coefficients(4) = 0 it is
                ' Coefficients(3) everywhere.
                sech2 = Coefficients(4) * rsech2
                ' Clamping the exponent to plus or minus 30 keeps Math.Exp finite and the width
                ' above zero, about 1.9e-13 times Coefficients(3) at the upper clamp.
                B1 = 30.0R '\\\\\ Set limit to values of theta to keep sech^2 < 1e-13
                If sech2 > B1 Then sech2 = B1
                If sech2 < (-B1) Then sech2 = (-B1)
                B2 = Math.Exp(sech2)
                sech2 = (2.0R * Coefficients(3)) / (1.0R + B2)
                rT1 = rsech2 / sech2
                T1 = 1.0R + Math.Exp(rT1)
                T2 = 1.0R + Math.Exp(-rT1)
                rT1 = (Coefficients(0) + (Coefficients(5) + rsech2 * Coefficients(7)) * rsech2) / T1
                rT2 = (Coefficients(1) + (Coefficients(6) + rsech2 * Coefficients(8)) * rsech2) / T2
                rY3 = rT1 + rT2
                rmsSel = rmsSel + (rY3 - YData(i)) ^ 2
                kont = kont + 1
            End If
        Next i
        ' With no point in the fit inside the range, the result stays 0.
        If kont > 0 Then
            rmsSel = Math.Sqrt(rmsSel / kont)
        End If

    End Function

    Private Sub MenuViewANotes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewANotes.Click
        Dim i As Integer
        Dim ANotes As String
        i = TrendTextBox.Text.IndexOf("Parameter values")
        ' A marker at position 0 also falls through, and then the whole text is shown and copied.
        If i > 0 Then
            ANotes = Strings.Left(TrendTextBox.Text, i)
        Else
            ANotes = TrendTextBox.Text
        End If
        If Len(Trim(TrendTextBox.Text)) > 0 Then
            MsgBox(ANotes, , "Analysis Notes")
            Clipboard.SetDataObject(ANotes)
        End If
    End Sub

    Private Sub MenuToolsRmbr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuToolsRmbr.Click
        Dim i, j As Integer
        Dim k(nval) As Integer
        Dim dumx(nval), dumy(nval) As Single

        remscat = MenuViewScatter.Checked
        remresid = MenuViewResiduals.Checked
        ' HighIndex - LowIndex gives nxyr+1 remembered points; the scatter branch takes 3 fewer.
        nxyr = HighIndex - LowIndex
        ReDim Xr(nxyr)
        ReDim Yr(nxyr)

        If MenuViewScatter.Checked Then
            nxyr = nxyr - 3
            For j = 0 To nxyr
                Xr(j) = X3d(j)
                Yr(j) = Y3d(j)
            Next j
        Else
            For j = 0 To nxyr
                Xr(j) = XData(LowIndex + j)
                If MenuViewResiduals.Checked Then
                    XVAL = XData(LowIndex + j)
                    ' DERIV(0) is called with XVAL set to the current point, and YCalculated is
                    ' read after it to form the residual.
                    DERIV(0)
                    Yr(j) = YData(LowIndex + j) - YCalculated
                    '\\\\\ Else below to handle the more basic analysis of data
                Else
                    Yr(j) = YData(LowIndex + j)
                End If
            Next j
        End If

        'Order the X,Y data in increasing order of X
        'Start with the initial index array
        For j = 1 To nxyr
            i = j
            Do While i > 0
                If Xr(j) >= Xr(k(i - 1)) Then Exit Do
                '\\\\\exit occurs when the value of Xr(j) > all values
                'previously ordered, i.e., Xr(k(any value of i)) -- 
                'even if Xr is already properly ordered.
                k(i) = k(i - 1)
                i = i - 1
            Loop
            k(i) = j
        Next j

        'Use the ordering index array to prepare the Xr data in ascending order
        For j = 0 To nxyr
            dumx(j) = Xr(k(j))
            dumy(j) = Yr(k(j))
        Next j

        'And put the results back in the original arrays, now properly ordered
        For j = 0 To nxyr
            Xr(j) = dumx(j)
            Yr(j) = dumy(j)
        Next j

        MenuViewMemD.Visible = True

        ' Coefficients are copied only with a valid fit; memfitv then allows DrawMemData to align
        ' on the interface midpoint.
        If fitvalid Then
            For j = 0 To npar
                Cmem(j) = Coefficients(j)
            Next j
            MenuViewMemC.Visible = True
            memfitv = True
        End If

        X0r = Xr(0)
        ' Any overlay already shown is turned off and redrawn so that the old memory is not
        ' displayed over the new one.
        If MenuViewMemC.Checked Or MenuViewMemD.Checked Then
            MenuViewMemC.Checked = False
            MenuViewMemD.Checked = False
            Me.Invalidate()
            Exit Sub
        End If

    End Sub

    Private Sub DrawMemData()
        'Draws memorized residuals or data
        'Presently the color of the residuals is set in Param() == "RR"
        Dim spoint(nxyr) As Point
        Dim i As Integer 'Loop index
        Dim cr As Rectangle 'Used to draw the circle
        Dim dincr As Integer
        Dim disp As Single
        Dim idxml As Integer
        Dim dXt As Single 'for detecting left shifts
        Dim dYt As Single
        Dim strdisplay As String

        If nxyr = 0 Then Exit Sub '\\\\\ Avoids possible divide by zero errors if there are no remembered data after an MSI
        Dim curpen As New Pen(colorr, igdpw)
        Dim lpen As New Pen(colorr, 1)

        'first, adjust the x positions of the memory data if they are outside the current
        'limits of the graph and there is an obvious overlap point
        strdisplay = "X scale of remembered data has been shifted to match"
        ' MemDataShift holds the last shift reported; the message below appears only when the shift
        ' changes and is nonzero.
        dXt = MemDataShift
        ' A shift is applied only when the remembered X range lies wholly outside the current
        ' axis.
        If Xr(nxyr) < xmin Or Xr(0) > xmax Then
            If (memfitv And (Coefficients(2) > XData(LowIndex) And Coefficients(2) < XData(HighIndex))) And (Cmem(2) > Xr(0) And Cmem(2) < Xr(nxyr)) Then
                ' For example Cmem(2) = 12 and Coefficients(2) = 5 give dXt = 7, so each
                ' remembered X is drawn at X - 7.
                dXt = Cmem(2) - Coefficients(2)
                strdisplay = strdisplay & vbCrLf & "the interface midpoint of the remembered data" & vbCrLf & "to the interface midpoint of the current data"
            Else
                dXt = Xr(0) - xmin
                strdisplay = strdisplay & vbCrLf & "the X origin of the displayed graph"
            End If
        Else
            dXt = 0
        End If

        If fitvalid And (remscat Or remresid) Then
            If MenuViewResiduals.Checked Then
                disp = 0.0R
            Else
                disp = Math.Min(Coefficients(0), Coefficients(1)) '\\\\\the value for the data in the fit
            End If
        Else
            disp = 0.0R
        End If

        Dim B, T, Y As Single 'used to center the memorized data
        ' If no remembered point falls inside the X axis, B and T stay 0.
        For i = 0 To nxyr
            If (Xr(i) - dXt > xmin) And (Xr(i) - dXt < xmax) Then
                B = (Yr(i) + disp)
                T = (Yr(i) + disp)
                Exit For
            End If
        Next i
        idxml = i + 1
        For i = idxml To nxyr
            If Xr(i) - dXt > xmin And Xr(i) - dXt < xmax Then
                B = Math.Min(Yr(i) + disp, B)
                T = Math.Max(Yr(i) + disp, T)
            End If
        Next i
        dYt = 0
        '\\\\\Now, make bottom >= ymin and Top <= ymax
        If T < ymin Then
            dYt = ymax - T
        ElseIf B > ymax Then
            dYt = ymin - B
        End If
        ' With idw = 5, dincr = 2 and the 5-pixel circle is centered on the point.
        dincr = (idw - 1) / 2.0R 'center display circle

        grph.SetClip(xyarea)
        Y = (disp + dYt) 'add any Y-dislacements
        Try
            For i = 0 To nxyr
                '\\\\\When 0 <= Y0 < xyhgt, calculates the circle center
                spoint(i).X = PlotOriginX + (Xr(i) - dXt - xmin) * XScale
                spoint(i).Y = PlotOriginY - (Yr(i) + Y + mDoffset - ymin) * YScale
                '\\\\\Defines a rectangle enclosing the circle, calling the center
                '\\\\\with a color setting, and an opaque interior
                cr = New System.Drawing.Rectangle(spoint(i).X - dincr, spoint(i).Y - dincr, idw, idw)
                '\\\\\Draws a cicle with center and color set by cr and curcolor
                grph.DrawEllipse(curpen, cr)
                grph.FillEllipse(dpbrushr, cr)
            Next i

            If connecton Then
                For i = 1 To nxyr
                    grph.DrawLine(lpen, spoint(i), spoint(i - 1))
                Next i
            End If
        Catch exc As Exception
            MsgBox("Memorized graph cannot be displayed in this range.  Results in numerical overflows")
            MenuViewMemD.Checked = False
        End Try
        ' The clip set for the plot area is replaced with the full graphics area after drawing.
        grph.SetClip(g_area)
        curpen.Dispose() : lpen.Dispose()

        If dXt <> MemDataShift And Math.Abs(dXt) > 0.0F Then
            strdisplay = strdisplay & vbCrLf & vbCrLf & _
            "See View Menu in Help for more details"
            MsgBox(strdisplay)
            MemDataShift = dXt
        End If

    End Sub

    Private Sub MenuViewMemD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewMemD.Click
        MenuViewMemD.Checked = Not MenuViewMemD.Checked
        If MenuViewMemD.Checked Then DrawMemData()
        ' The offset is cleared after the direct draw, so the repaint triggered by Invalidate uses
        ' zero.
        mDoffset = 0.0R
        Me.Invalidate()
    End Sub
End Class
