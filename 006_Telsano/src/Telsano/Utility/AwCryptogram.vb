Option Explicit On
Option Strict On


Imports System
Imports System.Security.Cryptography


Namespace Telsano.Utility

    ''' <summary>Encodes a cryptogram binary data.</summary>
    Public Class AwCryptogram

#Region " Public Methods "

        ''' <summary>Encodes a cryptogram binary data, and returns the encrypted data.</summary>
        Public Overloads Shared Function Encrypt(ByVal src As Byte(), ByVal key As Byte()) As Byte()
            ' A null or empty input or key yields an empty array instead of an exception.
            Dim dst() As Byte = New Byte() {}

            If src Is Nothing OrElse src.Length = 0 Then
                Return dst
            End If

            If key Is Nothing OrElse key.Length = 0 Then
                Return dst
            End If


            ' The same bytes serve as Key and IV, so the key must be 8 bytes; other lengths make
            ' the setters throw.
            Dim des As New DESCryptoServiceProvider()
            des.Key = key
            des.IV = key

            Dim encryptor As ICryptoTransform = des.CreateEncryptor()
            ' With the provider's default padding the output rounds up to the next multiple of 8
            ' bytes, so 5 bytes become 8 and 8 bytes become 16.
            dst = encryptor.TransformFinalBlock(src, 0, src.Length)
            encryptor.Dispose()

            Return dst
        End Function

        ''' <summary>Decodes a cryptogram binary data, and returns the decrypted data.</summary>
        Public Overloads Shared Function Decrypt(ByVal src As Byte(), ByVal key As Byte()) As Byte()
            Dim dst() As Byte = New Byte() {}

            If src Is Nothing OrElse src.Length = 0 Then
                Return dst
            End If

            If key Is Nothing OrElse key.Length = 0 Then
                Return dst
            End If


            Using des As New DESCryptoServiceProvider()
                des.Key = key
                des.IV = key

                Using decryptor As ICryptoTransform = des.CreateDecryptor()
                    ' Needs the same 8-byte key used by Encrypt. A wrong key or an input that is
                    ' not a multiple of 8 bytes generally throws here, and the exception is not
                    ' caught.
                    dst = decryptor.TransformFinalBlock(src, 0, src.Length)
                End Using
            End Using

            Return dst
        End Function

#End Region

        ' Hides the default constructor.
#Region " Constractor "
        ''' <summary>
        ''' A private constructor, so the class is used only through its Shared methods.
        ''' </summary>
        Private Sub New()
        End Sub
#End Region

    End Class

End Namespace
