Imports System.Reflection

''' <summary>
''' Drives Form1 the way a user does: it starts the form, types into its boxes, clicks its
''' buttons and menu items, and answers the modal windows that open on the way.
''' </summary>
Friend Module UI
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>Captions of the modal windows answered by the last Answering call.</summary>
    Friend Seen As New List(Of String)

    Function Start() As Form1
        Environment.SetEnvironmentVariable("MONO_IOMAP", "all")
        Dim f As New Form1
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>Types text into the input box, clicks OK, and OK again on the column lists.</summary>
    Sub Enter(f As Form1, text As String, ParamArray answers() As Object)
        Answering(Sub()
                      f.TextBox1.Text = text
                      f.DataOKBtn.PerformClick()
                      Application.DoEvents()
                      f.DataOKBtn.PerformClick()
                      Application.DoEvents()
                  End Sub, answers)
    End Sub

    ''' <summary>Data of the model with Q = 0 and no slopes, with a small deterministic noise.</summary>
    Function Sigmoid(n As Integer, a As Double, b As Double, xo As Double, d0 As Double, noise As Double) As String
        Dim sb As New System.Text.StringBuilder
        For i = 0 To n - 1
            Dim x = xo - 5 * d0 + 10 * d0 * i / (n - 1)
            Dim r = (x - xo) / (2 * d0)
            Dim y = a / (1 + Math.Exp(r)) + b / (1 + Math.Exp(-r)) + noise * Math.Sin(7.3 * i)
            sb.AppendLine(x.ToString("0.0###", Globalization.CultureInfo.InvariantCulture) & " " & y.ToString("0.0####", Globalization.CultureInfo.InvariantCulture))
        Next
        Return sb.ToString()
    End Function

    Function GetField(o As Object, name As String) As Object
        Return GetType(Form1).GetField(name, Flags).GetValue(o)
    End Function

    Sub SetField(o As Object, name As String, value As Object)
        GetType(Form1).GetField(name, Flags).SetValue(o, value)
    End Sub

    ''' <summary>Calls a member of Form1 that is not reachable from outside the class.</summary>
    Function Run(o As Object, name As String, ParamArray args() As Object) As Object
        Try
            Return GetType(Form1).InvokeMember(name, Flags Or BindingFlags.InvokeMethod, Nothing, o, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>
    ''' Runs act; each modal window that opens meanwhile gets the next answer: the text of the
    ''' button to click, or an Action(Of Form). Once the answers run out, windows are closed.
    ''' </summary>
    Sub Answering(act As Action, ParamArray answers() As Object)
        Dim queue As New Queue(Of Object)(answers)
        Dim done As New HashSet(Of Form)
        Seen.Clear()
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each w As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If Not w.Modal OrElse done.Contains(w) OrElse Not w.Visible Then Continue For
                                   done.Add(w)
                                   Seen.Add(w.Text)
                                   Dim answer As Object = If(queue.Count > 0, queue.Dequeue(), Nothing)
                                   If TypeOf answer Is Action(Of Form) Then
                                       CType(answer, Action(Of Form))(w)
                                   ElseIf answer IsNot Nothing AndAlso Click(w, CStr(answer)) Then
                                   Else
                                       w.Close()
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            act()
            Application.DoEvents()
        Finally
            t.Stop()
            t.Dispose()
        End Try
    End Sub

    ''' <summary>Clicks the button of w whose text, less its ampersands, is caption.</summary>
    Function Click(w As Control, caption As String) As Boolean
        For Each c As Control In w.Controls
            If TypeOf c Is IButtonControl AndAlso c.Text.Replace("&", "") = caption Then
                CType(c, IButtonControl).PerformClick()
                Return True
            End If
            If Click(c, caption) Then Return True
        Next
        Return False
    End Function

    ''' <summary>Starts the form, enters the data and fits them with Initial Estimate and FIT (Converge).</summary>
    Function Fitted(data As String) As Form1
        Dim f = Start()
        Enter(f, data)
        Answering(Sub() f.StartBtn.PerformClick())
        Answering(Sub() f.ContinueBtn.PerformClick())
        Return f
    End Function

    ''' <summary>
    ''' Disposes the form after its dialogs: Form1 does not dispose them, and Mono's finalizer of a
    ''' dialog once shown touches its disposed owner, which can break the test run.
    ''' </summary>
    Sub Close(f As Form1)
        f.pdlg1.Dispose()
        f.tdlg1.Dispose()
        f.Dispose()
    End Sub

    ''' <summary>Raises the form's own mouse event, as a press or release on the form does.</summary>
    Sub Mouse(f As Form1, name As String, p As Point, Optional button As MouseButtons = MouseButtons.Left)
        GetType(Control).GetMethod(name, Flags).Invoke(f, {New MouseEventArgs(button, 1, p.X, p.Y, 0)})
        Application.DoEvents()
    End Sub

    ''' <summary>The pixel on the middle line of the plot at data value x.</summary>
    Function Pixel(f As Form1, x As Double) As Point
        Dim area = CType(GetField(f, "xyarea"), Rectangle)
        Dim px = CInt(GetField(f, "PlotOriginX")) + (x - CDec(GetField(f, "xmin"))) * CDec(GetField(f, "XScale"))
        Return New Point(CInt(px), area.Top + area.Height \ 2)
    End Function

    ''' <summary>Fills the statistics dialog with n sets, a target deviation and an X scatter, then clicks button.</summary>
    Function Options(n As String, std As String, scatter As String, button As String) As Action(Of Form)
        Return Sub(w)
                   Dim d = CType(w, AnalysisOptionsDialog)
                   d.TextBox1.Text = n : d.TextBox2.Text = std : d.TextBox3.Text = scatter
                   Click(w, button)
               End Sub
    End Function

    ''' <summary>Clicks a row of a list, or double-clicks it, as the mouse does.</summary>
    Sub ClickRow(lv As ListView, row As Integer, Optional ev As String = "OnClick")
        For Each i As ListViewItem In lv.Items
            i.Selected = i.Index = row
        Next
        GetType(Control).GetMethod(ev, Flags).Invoke(lv, {EventArgs.Empty})
    End Sub
End Module
