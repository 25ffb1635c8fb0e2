Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Namespace Utilities

    Public Class Encryption64
        ''' <summary>
        ''' Shared by Encrypt and Decrypt, which must use the same eight bytes; since it is fixed,
        ''' equal plaintext and key always give equal ciphertext.
        ''' </summary>
        Private Shared IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}

        Public Shared Function Decrypt(ByVal stringToDecrypt As String, ByVal sEncryptionKey As String) As String

            ' Sized before the Try, so a Nothing input throws here instead of returning an empty
            ' string; FromBase64String replaces this array.
            Dim inputByteArray(stringToDecrypt.Length) As Byte

            Try
                ' Only the first eight characters are used; DES needs exactly eight key bytes, so
                ' a shorter key or multibyte characters make creating the transform fail.
                Dim key() As Byte = System.Text.Encoding.UTF8.GetBytes(Left(sEncryptionKey, 8))
                Dim des As New DESCryptoServiceProvider()
                inputByteArray = Convert.FromBase64String(stringToDecrypt)
                Dim ms As New System.IO.MemoryStream()
                Dim cs As New CryptoStream(ms, des.CreateDecryptor(key, IV), CryptoStreamMode.Write)
                cs.Write(inputByteArray, 0, inputByteArray.Length)
                cs.FlushFinalBlock()
                Dim encoding As System.Text.Encoding = System.Text.Encoding.UTF8

                Return encoding.GetString(ms.ToArray)

            Catch e As Exception
                ' Bad Base64, a wrong key and bad padding all end here, so callers cannot tell a
                ' failure from an empty plaintext.
                Return ""
            End Try
        End Function

        Public Shared Function Encrypt(ByVal stringToEncrypt As String, ByVal SEncryptionKey As String) As String
            Try
                Dim key() As Byte = System.Text.Encoding.UTF8.GetBytes(Left(SEncryptionKey, 8))

                Dim des As New DESCryptoServiceProvider()
                Dim inputByteArray() As Byte = Encoding.UTF8.GetBytes(stringToEncrypt)

                Dim ms As New System.IO.MemoryStream()
                Dim cs As New CryptoStream(ms, des.CreateEncryptor(key, IV), CryptoStreamMode.Write)
                cs.Write(inputByteArray, 0, inputByteArray.Length)
                cs.FlushFinalBlock()
                ' Padding fills whole eight-byte blocks, so a five-byte input gives eight bytes,
                ' encoded as twelve Base64 characters.
                Return Convert.ToBase64String(ms.ToArray())

            Catch e As Exception
                Throw
            End Try

        End Function

    End Class
End Namespace
