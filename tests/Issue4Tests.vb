Public Class Issue4Tests

    <Fact>
    Public Sub Probe()
        Using main As New MainForm
            main.Show()
            Application.DoEvents()
            Assert.NotNull(main.SetupWindow)
        End Using
    End Sub

End Class
