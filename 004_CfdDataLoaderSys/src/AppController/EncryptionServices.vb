Option Strict On
Option Explicit On

Imports System.Security.Cryptography
Imports System.IO
Imports System.text

Namespace AppController
Public NotInheritable Class EncryptionServices

    Private TripleDes As TripleDESCryptoServiceProvider

    'ctor
    Public Sub New(ByVal key As String)
        TripleDes = New TripleDESCryptoServiceProvider
        TripleDes.Key = TruncateHash(key, TripleDes.KeySize \ 8)
        TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)
    End Sub

    'Encrypt some text and return a string suitable for passing in a URL.
    Public Function EncryptData(ByVal plaintext As String) As String

        'convert the plaintext string to a byte array.
        Dim plaintextBytes() As Byte = Encoding.Unicode.GetBytes(plaintext)

        'create the stream.
        Dim ms As New System.IO.MemoryStream
        'create the encoder to write to the stream.
        Dim encStream As New CryptoStream(ms, TripleDes.CreateEncryptor(), System.Security.Cryptography.CryptoStreamMode.Write)

        'use the crypto stream to write the byte array to the stream.
        encStream.Write(plaintextBytes, 0, plaintextBytes.Length)
        encStream.FlushFinalBlock()

        'convert the encrypted stream to a printable string.
        Dim base64String As String = Convert.ToBase64String(ms.ToArray)
        Dim I As Integer = CInt(Fix(base64String.Length / 3))
        Dim L(3) As String

        L(0) = Mid$(base64String, (I * 0) + 1, I)
        L(1) = Mid$(base64String, (I * 1) + 1, I)
        L(2) = Mid$(base64String, (I * 2) + 1, I)
        L(3) = Mid$(base64String, (I * 3) + 1)

        Return (L(2) & L(0) & L(1) & L(3))

    End Function


    Public Function DecryptData(ByVal encryptedText As String) As String

        'Reversing what was done in 'Encryption' 
        Dim I As Integer = CInt(Fix(encryptedText.Length / 3))
        Dim J(3) As String

        J(0) = Mid$(encryptedText, (I * 0) + 1, I)
        J(1) = Mid$(encryptedText, (I * 1) + 1, I)
        J(2) = Mid$(encryptedText, (I * 2) + 1, I)
        J(3) = Mid$(encryptedText, (I * 3) + 1)

        'Now convert the encoded&encrypted text into a byte array. 
        Dim byteEnc() As Byte = Convert.FromBase64String(J(1) & J(2) & J(0) & J(3))

        'Decrypt the data. 
        Dim ms As New IO.MemoryStream
        Dim decStream As New CryptoStream(ms, TripleDes.CreateDecryptor, CryptoStreamMode.Write)
        decStream.Write(byteEnc, 0, byteEnc.Length)
        decStream.FlushFinalBlock()

        'Convert the decrypted byte arry into a string whick contains the orginal message. 
        Return (Encoding.Unicode.GetString(ms.ToArray))

    End Function

    ' Convert the key string into a byte array of the correct length.
    Private Function TruncateHash(ByVal key As String, ByVal length As Integer) As Byte()
        Dim sha1 As New SHA1CryptoServiceProvider

        ' Create a Hash key 
        Dim keyBytes() As Byte = Encoding.Unicode.GetBytes(key)
        Dim hash() As Byte = sha1.ComputeHash(keyBytes)

        ' Truncate or pad the hash.
        ReDim Preserve hash(length - 1)
        Return hash

    End Function

End Class
End Namespace
