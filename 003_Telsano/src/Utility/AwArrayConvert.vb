Namespace Utility
    ''' <summary>
    ''' Provides array-conversion feature.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AwArrayConvert

        Private Sub New()
        End Sub


        ' Methods  *******************************************************************************
        ''' <summary>
        ''' Converts array to it's new length.
        ''' </summary>
        ''' <param name="targetArray">Target array.</param>
        ''' <param name="newLength">New length of the array.</param>
        ''' <returns>Converted array.</returns>
        ''' <remarks>newLength must be positive.</remarks>
        Public Shared Function ConvertArrayLength(ByVal targetArray() As Integer, ByVal newLength As Integer) As Integer()
            Dim aTemp(newLength - 1) As Integer
            If targetArray Is Nothing Then Return (aTemp)
            If targetArray.Length <= newLength Then
                Array.Copy(targetArray, aTemp, targetArray.Length)
            Else
                'Copy only as many as the new size.
                Array.Copy(targetArray, aTemp, newLength)
            End If

            Return (aTemp)
        End Function

        Public Shared Function ConvertArrayLength(ByVal targetArray() As String, ByVal newLength As Integer) As String()
            Dim aTemp(newLength - 1) As String
            If targetArray Is Nothing Then Return (aTemp)
            If targetArray.Length <= newLength Then
                Array.Copy(targetArray, aTemp, targetArray.Length)
            Else
                'Copy only as many as the new size.
                Array.Copy(targetArray, aTemp, newLength)
            End If
            Return (aTemp)
        End Function

        Public Shared Function ConvertArrayLength(ByVal targetArray() As Object, ByVal newLength As Integer) As Object()
            Dim aTemp(newLength - 1) As Object
            If targetArray Is Nothing Then Return (aTemp)
            If targetArray.Length <= newLength Then
                Array.Copy(targetArray, aTemp, targetArray.Length)
            Else
                'Copy only as many as the new size.
                Array.Copy(targetArray, aTemp, newLength)
            End If
            Return (aTemp)
        End Function
        '****************************************************************************************

    End Class
End Namespace
