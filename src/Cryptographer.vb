' SHELL - to be filled by issue 3.
Public Class Cryptographer
    Public Sub New(ByVal algorithm As System.Security.Cryptography.SymmetricAlgorithm)
    End Sub
    Public Function Encrypt(ByVal text As String) As String
        Return text
    End Function
    Public Function Decrypt(ByVal text As String) As String
        Return text
    End Function
End Class
