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
End Module
