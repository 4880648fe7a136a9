Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Symmetric encryption of settings values and option values.
''' </summary>
Public NotInheritable Class Encryption

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Encrypts a text with a key (a serial number or a string) into Base64 text. The same text
    ''' and key always give the same result; an empty text stays empty.
    ''' </summary>
    Public Shared Function EncryptString2(text As String, key As String) As String
        If String.IsNullOrEmpty(text) Then Return String.Empty
        Using aes As SymmetricAlgorithm = CreateAlgorithm(key)
            Using encryptor = aes.CreateEncryptor()
                Dim data = Encoding.UTF8.GetBytes(text)
                Return Convert.ToBase64String(encryptor.TransformFinalBlock(data, 0, data.Length))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Gives back the text that EncryptString2 encrypted with the same key.
    ''' </summary>
    Public Shared Function DecryptString2(text As String, key As String) As String
        If String.IsNullOrEmpty(text) Then Return String.Empty
        Using aes As SymmetricAlgorithm = CreateAlgorithm(key)
            Using decryptor = aes.CreateDecryptor()
                Dim data = Convert.FromBase64String(text)
                Return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(data, 0, data.Length))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Encrypts a text with the given algorithm, its key and IV derived from password and salt.
    ''' </summary>
    Public Shared Function Encrypt(algorithm As SymmetricAlgorithm, text As String, password As Byte(), salt As Byte()) As Byte()
        Using derived As New Rfc2898DeriveBytes(password, salt, 1000)
            algorithm.Key = derived.GetBytes(algorithm.KeySize \ 8)
            algorithm.IV = derived.GetBytes(algorithm.BlockSize \ 8)
        End Using
        Using encryptor = algorithm.CreateEncryptor()
            Dim data = Encoding.UTF8.GetBytes(text)
            Return encryptor.TransformFinalBlock(data, 0, data.Length)
        End Using
    End Function

    Private Shared Function CreateAlgorithm(key As String) As SymmetricAlgorithm
        Dim keyBytes = Encoding.UTF8.GetBytes(If(key, String.Empty))
        Dim aes As SymmetricAlgorithm = New AesManaged()
        Using sha As SHA256 = SHA256.Create(), md5 As MD5 = MD5.Create()
            aes.Key = sha.ComputeHash(keyBytes)
            aes.IV = md5.ComputeHash(keyBytes)
        End Using
        Return aes
    End Function

End Class
