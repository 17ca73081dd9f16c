''' <summary>
''' Checks the caption, the nine parameter rows and both visible input boxes of a freshly started
''' form.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub StartOpensTheWindowWithItsInputBoxAndParameterRows()
        Dim f = UI.Start()
        Try
            Assert.Equal("Logistic Function Profile Fit  Version 1.21", f.Text)
            Assert.Equal(9, f.ParListView.Items.Count)
            Assert.Equal("Xo", f.ParListView.Items(2).Text)
            Assert.True(f.TextBox1.Visible)
            Assert.True(f.TextBox2.Visible)
        Finally
            f.Dispose()
        End Try
    End Sub
End Class
