' Form that prompts for a registration key and turns the last words of its prompt into a clickable
' link. The typed key is copied into reginp only when Button1 is clicked. Callers read reginp
' after the form closes, and it stays empty otherwise.
Imports System.Windows.Forms

Public Class RegEntry
    Public reginp As String = ""

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub RegEntry_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim s As String
        s = "Please Enter Your Registration Key" & vbCrLf
        s = s & "If you don't have a key, you can request a trial key " & vbCrLf & "from here"
        LinkLabel1.Text = s
        ' The link covers the final nine characters, which is exactly "from here", so only that
        ' phrase is clickable.
        LinkLabel1.LinkArea = New LinkArea(s.Length - 9, 9)
        Me.Text = My.Resources.GarvoLorRegistration
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        reginp = TextBox1.Text
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            ' Any failure to launch the browser is caught and ignored.
            Process.Start("http://www.welnolio.com")
        Catch ex As Exception
        End Try
    End Sub


End Class
