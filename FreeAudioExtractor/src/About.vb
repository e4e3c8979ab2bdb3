''' <summary>
''' On load, titles the box from Langue(22) and shows the product name, version and the main
''' window's status-label text.
''' </summary>
Public Class About
    Private Sub About_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Langue(22)
        LabelProduct.Text = Application.ProductName
        LabelVersion.Text = "Version " & Application.ProductVersion
        LabelCompany.Text = main.ToolStripStatusLabel1.Text
    End Sub
End Class
