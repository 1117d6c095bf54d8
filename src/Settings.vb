' SHELL - to be filled by issue 3.
Public Class Settings
    Inherits System.Windows.Forms.Form
    Public qbType As String
    Public trialApplicationState As Boolean
    Public qbAccess As qbAccessViaQBxml
    Public oemName As String
    Public vtName As String
    Public settings As Collections.Specialized.ListDictionary
End Class
