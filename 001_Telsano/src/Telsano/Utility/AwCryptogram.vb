Option Explicit On 
Option Strict On

Imports System.Security.Cryptography

Namespace Telsano.Utility
    ''' <summary>
    ''' Encrypts and decrypts whole byte arrays with DES. Decrypt needs the same key that Encrypt
    ''' used.
    ''' </summary>
    Public Class AwCryptogram
        Public Shared Function Encrypt(ByVal src As Byte(), ByVal key As Byte()) As Byte()
            ' An empty or Nothing source or key gives an empty array instead of an exception.
            Dim dst As Byte() = New Byte(-1) {}
            If src Is Nothing OrElse src.Length = 0 Then Return dst
            If key Is Nothing OrElse key.Length = 0 Then Return dst

            Dim des As DESCryptoServiceProvider = New DESCryptoServiceProvider()

            ' The key must be 8 bytes long, or the setter throws. The same bytes are used as the
            ' IV, so the key is the only value that must be kept.
            des.Key = key
            des.IV = key

            Dim enc As ICryptoTransform = des.CreateEncryptor()
            ' Uses the default CBC mode with PKCS7 padding, so 5 input bytes give 8 output bytes
            ' and 8 input bytes give 16.
            dst = enc.TransformFinalBlock(src, 0, src.Length)

            enc.Dispose()

            Return dst
        End Function

        Public Shared Function Decrypt(ByVal src As Byte(), ByVal key As Byte()) As Byte()
            Dim dst As Byte() = New Byte(-1) {}
            If src Is Nothing OrElse src.Length = 0 Then Return dst
            If key Is Nothing OrElse key.Length = 0 Then Return dst

            Using des As DESCryptoServiceProvider = New DESCryptoServiceProvider()

                des.Key = key
                des.IV = key

                Using enc As ICryptoTransform = des.CreateDecryptor()
                    ' The padding must check out, so a wrong key or damaged data usually throws
                    ' here.
                    dst = enc.TransformFinalBlock(src, 0, src.Length)
                End Using
            End Using

            Return dst
        End Function

#Region "Pubic Method"

#End Region ' End of "Pubic Method"

#Region "Private Method"
        Private Sub New()
        End Sub
#End Region ' End of "Private Method"

    End Class
End Namespace
