''' <summary>
''' Shows the program's title, version, copyright and description, read through
''' My.Application.Info from the assembly attributes the project file sets.
''' </summary>
Public Class AboutBox1

  Private Sub AboutBox1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Me.Text = "关于 " & My.Application.Info.Title
    Me.TitleLabel.Text = My.Application.Info.Title
    Me.VersionLabel.Text = "版本 " & My.Application.Info.Version.ToString
    Me.CopyrightLabel.Text = My.Application.Info.Copyright
    Me.DescriptionLabel.Text = My.Application.Info.Description
  End Sub

  Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
    Me.Close()
  End Sub
End Class
