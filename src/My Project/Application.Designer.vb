Namespace My

    'The Visual Basic application start: it sets the Windows user on the thread, so that
    'My.User.Name names who logged in, and then opens MainForm.
    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.GarvoLor.MainForm
        End Sub
    End Class
End Namespace
