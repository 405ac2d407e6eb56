Imports System

Namespace Telsano.Utility
    ''' <summary>
    ''' Shared methods only. The private constructor blocks instances.
    ''' </summary>
    Public Class AwArrayConvert
#Region "Public Shared Method"
        ' Add new method @ 2006.03.02
        Public Shared Function ConvertArrayLength(ByVal targetArray As Integer(), ByVal newLength As Integer) As Integer()
            ' Copies as many elements as fit into a new array of newLength, and leaves the rest at
            ' their default. For example, {1,2,3} becomes {1,2,3,0,0} for a length of 5 and {1,2}
            ' for a length of 2. A newLength of 0 gives an empty array.
            Dim returnArray As Integer() = New Integer(0 To newLength - 1) {}

            ' A Nothing input still gives a full-length array, all zeros.
            If (targetArray Is Nothing) = True Then Return returnArray

            If targetArray.Length <= newLength Then
                System.Array.Copy(targetArray, returnArray, targetArray.Length)
            Else
                System.Array.Copy(targetArray, returnArray, newLength)
            End If

            Return returnArray
        End Function

        Public Shared Function ConvertArrayLength(ByVal targetArray As String(), ByVal newLength As Integer) As String()
            ' The extra slots are Nothing, not empty strings.
            Dim returnArray As String() = New String(0 To newLength - 1) {}

            If (targetArray Is Nothing) = True Then Return returnArray

            If targetArray.Length <= newLength Then
                System.Array.Copy(targetArray, returnArray, targetArray.Length)
            Else
                System.Array.Copy(targetArray, returnArray, newLength)
            End If

            Return returnArray
        End Function

        Public Shared Function ConvertArrayLength(ByVal targetArray As Object(), ByVal newLength As Integer) As Object()
            ' Only the references are copied. The elements are shared with the source array, not
            ' cloned.
            Dim returnArray As Object() = New Object(0 To newLength - 1) {}

            If (targetArray Is Nothing) = True Then Return returnArray

            If targetArray.Length <= newLength Then
                System.Array.Copy(targetArray, returnArray, targetArray.Length)
            Else
                System.Array.Copy(targetArray, returnArray, newLength)
            End If

            Return returnArray
        End Function
#End Region ' End of Public Shared Method

#Region "Private Method"
        ''' <summary>
        ''' Blocks instances, since every member is shared.
        ''' </summary>
        Private Sub New()
        End Sub
#End Region ' End of Private Method 

    End Class
End Namespace
