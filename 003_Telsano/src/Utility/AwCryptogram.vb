Imports System.Text
Imports System.Windows.Forms
Imports System.Security.Cryptography

Namespace Utility
    ''' <summary>
    ''' Conducts encoding(encryption) and deconding(decryption).
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AwCryptogram

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Encodes(encrypts) the specified data with the specified key.
        ''' </summary>
        ''' <param name="src">Source to be encoded (encrypted).</param>
        ''' <param name="key">Key used when encoding (encrypting).</param>
        ''' <returns>Encoded (encrypted) data.</returns>
        ''' <remarks></remarks>
        Public Shared Function Encrypt(ByVal src() As Byte, ByVal key() As Byte) As Byte()
            Dim dst() As Byte = New Byte(-1) {}
            If src Is Nothing OrElse src.Length = 0 Then Return dst
            If key Is Nothing OrElse key.Length = 0 Then Return dst

            Dim crypt As DESCryptoServiceProvider = New DESCryptoServiceProvider()
            crypt.Key = key
            crypt.IV = key

            Dim crypto As ICryptoTransform = crypt.CreateEncryptor()
            dst = crypto.TransformFinalBlock(src, 0, src.Length)
            crypto.Dispose()
            Return dst
        End Function

        ''' <summary>
        ''' Decodes(Decrypt) the specified data with the specified key.
        ''' </summary>
        ''' <param name="src">Source to be decoded(decrypted).</param>
        ''' <param name="key">Key used when decoding(decrypting).</param>
        ''' <returns>Decoded(decrypted) data.</returns>
        ''' <remarks></remarks>
        Public Shared Function Decrypt(ByVal src() As Byte, ByVal key() As Byte) As Byte()
            Dim dst() As Byte = New Byte(-1) {}
            If src Is Nothing OrElse src.Length = 0 Then Return dst
            If key Is Nothing OrElse key.Length = 0 Then Return dst

            Using crypt As DESCryptoServiceProvider = New DESCryptoServiceProvider()
                crypt.Key = key
                crypt.IV = key

                Using crypto As ICryptoTransform = crypt.CreateDecryptor()
                    dst = crypto.TransformFinalBlock(src, 0, src.Length)
                End Using
            End Using
            Return dst
        End Function

    End Class
End Namespace
