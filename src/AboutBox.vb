' SHELL - to be filled by issue 7.
Public Class AboutBox
    Inherits System.Windows.Forms.Form
    Public QBInfo As String
End Class
