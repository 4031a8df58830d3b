Public NotInheritable Class AboutBox1

    Private Sub AboutBox1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Title, version, copyright and description come from the assembly information set in the
        ' project file.
        Me.Text = "Acerca de " & My.Application.Info.Title
        Me.LabelTitle.Text = My.Application.Info.Title
        Me.LabelVersion.Text = "Versión " & My.Application.Info.Version.ToString
        Me.LabelCopyright.Text = My.Application.Info.Copyright
        Me.TextBoxDescription.Text = My.Application.Info.Description
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

End Class
