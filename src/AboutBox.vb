''' <summary>
''' Information > About: the program's name and version, and the description of the QuickBooks
''' connection (QBInfo, set by MainForm; empty before a connection is made).
''' </summary>
Public Class AboutBox
    Public QBInfo As String

    Private Sub AboutBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "About " & My.Application.Info.Title
        LabelProductName.Text = My.Application.Info.ProductName
        LabelVersion.Text = "Version " & My.Application.Info.Version.ToString
        LabelQBInfo.Text = "QuickBooks: " & QBInfo
    End Sub
End Class
