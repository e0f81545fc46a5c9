Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Cifrado simétrico de los archivos de preferencias exportados: AES-256 (CBC, PKCS7) con la
''' clave derivada (SHA-256) de la cadena dada; cada cifrado lleva delante su IV aleatorio.
''' </summary>
Public Class clsCrypt

    Private ReadOnly _key() As Byte

    Public Sub New(ByVal key As String)
        Using sha As SHA256 = SHA256.Create()
            _key = sha.ComputeHash(Encoding.UTF8.GetBytes(If(key, String.Empty)))
        End Using
    End Sub

    Public Function EncryptDataBytes(ByVal data() As Byte) As Byte()
        Using aes As Aes = Aes.Create()
            aes.Key = _key
            aes.GenerateIV()
            Using enc As ICryptoTransform = aes.CreateEncryptor()
                Dim cipher() As Byte = enc.TransformFinalBlock(data, 0, data.Length)
                Dim result(aes.IV.Length + cipher.Length - 1) As Byte
                Buffer.BlockCopy(aes.IV, 0, result, 0, aes.IV.Length)
                Buffer.BlockCopy(cipher, 0, result, aes.IV.Length, cipher.Length)
                Return result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Lanza CryptographicException si los datos no se cifraron con la misma clave.
    ''' </summary>
    Public Function DecryptDataBytes(ByVal data() As Byte) As Byte()
        Using aes As Aes = Aes.Create()
            Dim ivLen As Integer = aes.BlockSize \ 8
            If data Is Nothing OrElse data.Length < ivLen Then Throw New CryptographicException()
            Dim iv(ivLen - 1) As Byte
            Buffer.BlockCopy(data, 0, iv, 0, ivLen)
            aes.Key = _key
            aes.IV = iv
            Using dec As ICryptoTransform = aes.CreateDecryptor()
                Return dec.TransformFinalBlock(data, ivLen, data.Length - ivLen)
            End Using
        End Using
    End Function

End Class
