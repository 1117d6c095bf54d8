Imports System.Security.Cryptography

''' <summary>
''' Encrypts text into Base64 text and back with a symmetric algorithm keyed with common.bkey and
''' common.biv, so that a file written with Encrypt can be read with ReadAllText and Decrypt.
''' </summary>
Public Class Cryptographer
    Private algorithm As SymmetricAlgorithm

    Public Sub New(ByVal algorithm As SymmetricAlgorithm)
        Me.algorithm = algorithm
        Me.algorithm.Key = common.bkey
        Me.algorithm.IV = common.biv
    End Sub

    ''' <summary>
    ''' The UTF-8 bytes of text, encrypted, as Base64.
    ''' </summary>
    Public Function Encrypt(ByVal text As String) As String
        Dim plain() As Byte = System.Text.Encoding.UTF8.GetBytes(text)
        Dim enc As ICryptoTransform = algorithm.CreateEncryptor()
        Return Convert.ToBase64String(enc.TransformFinalBlock(plain, 0, plain.Length))
    End Function

    ''' <summary>
    ''' The text that Encrypt turned into the Base64 text given.
    ''' </summary>
    Public Function Decrypt(ByVal text As String) As String
        Dim cipher() As Byte = Convert.FromBase64String(text.Trim)
        Dim dec As ICryptoTransform = algorithm.CreateDecryptor()
        Return System.Text.Encoding.UTF8.GetString(dec.TransformFinalBlock(cipher, 0, cipher.Length))
    End Function
End Class
