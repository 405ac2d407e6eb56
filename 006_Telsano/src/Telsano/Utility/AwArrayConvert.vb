Option Explicit On
Option Strict On

Imports System.Windows.Forms

Namespace Telsano.Utility

    ''' <summary>Provides methods to convert an array.</summary>
    Public Class AwArrayConvert

#Region " Public Methods "

        ''' <summary>Change the length of an array.</summary>
        Public Shared Function ConvertArrayLength(ByVal targetArray() As Integer, ByVal newLength As Integer) As Integer()
            Dim d(newLength - 1) As Integer

            ' Empty array
            If targetArray Is Nothing Then
                Return d
            End If

            ' Convert an array length
            If targetArray.Length <= newLength Then
                Array.Copy(targetArray, d, targetArray.Length)
            Else
                Array.Copy(targetArray, d, newLength)
            End If

            Return d
        End Function

        ''' <summary>Change the length of an array.</summary>
        Public Shared Function ConvertArrayLength(ByVal targetArray() As String, ByVal newLength As Integer) As String()
            Dim d(newLength - 1) As String

            ' Empty array
            If targetArray Is Nothing Then
                Return d
            End If

            ' Convert an array length
            If targetArray.Length <= newLength Then
                Array.Copy(targetArray, d, targetArray.Length)
            Else
                Array.Copy(targetArray, d, newLength)
            End If

            Return d
        End Function

        ''' <summary>Change the length of an array.</summary>
        Public Shared Function ConvertArrayLength(ByVal targetArray() As Object, ByVal newLength As Integer) As Object()
            Dim d(newLength - 1) As Object

            ' Empty array
            If targetArray Is Nothing Then
                Return d
            End If

            ' Convert an array length
            If targetArray.Length <= newLength Then
                Array.Copy(targetArray, d, targetArray.Length)
            Else
                Array.Copy(targetArray, d, newLength)
            End If

            Return d
        End Function

#End Region

        ' Hides the default constructor.
#Region " Constractor "
        Private Sub New()
        End Sub
#End Region

    End Class

End Namespace
