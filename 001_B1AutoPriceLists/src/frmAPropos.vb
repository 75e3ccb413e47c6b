''' <summary>
''' About dialog that fills its title and labels from the application's assembly information when it
''' loads, closes on OK, and opens a web address when the company name label is clicked.
''' </summary>
Public NotInheritable Class frmAPropos

    Private Sub AboutBox1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Définir le titre du formulaire.
        Dim ApplicationTitle As String
        ' An empty Title falls back to the assembly name with any extension removed:
        ' "Tools.Prices" becomes "Tools".
        If My.Application.Info.Title <> "" Then
            ApplicationTitle = My.Application.Info.Title
        Else
            ApplicationTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.Text = String.Format("À propos de {0}", ApplicationTitle)
        ' Renseigner le texte de la boîte de dialogue.
        Me.LabelProductName.Text = My.Application.Info.ProductName
        Me.LabelVersion.Text = String.Format("Version {0}", My.Application.Info.Version.ToString)
        Me.LabelCopyright.Text = My.Application.Info.Copyright
        Me.LabelCompanyName.Text = My.Application.Info.CompanyName
        Me.TextBoxDescription.Text = My.Application.Info.Description

    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

    Private Sub LabelCompanyName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelCompanyName.Click
        System.Diagnostics.Process.Start("http://www.zalteren.example")
    End Sub

End Class
