Public Class MainFormTests

    <Fact>
    Public Sub StartShowsCheckAndSubmitOn()
        Using form As New MainForm()
            form.Show()
            Assert.True(form.Controls("CheckButton").Enabled)
            Assert.True(form.Controls("SubmitButton").Enabled)
        End Using
    End Sub

End Class
