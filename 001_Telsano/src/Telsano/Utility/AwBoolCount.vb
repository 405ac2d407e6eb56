Imports System
Imports System.ComponentModel

Namespace Telsano.Utility
    ''' <summary>
    ''' Two separate tallies of the values passed to AddValue, kept until Reset.
    ''' </summary>
    Public Class AwBoolCount
#Region "Private Member Variable"
        Private _trueCount As Integer = 0
        Private _falseCount As Integer = 0
#End Region ' End of "Private Member Variable"

#Region "Public Method"
        Public ReadOnly Property TrueCount() As Integer
            Get
                Return Me._trueCount
            End Get
        End Property

        Public ReadOnly Property FalseCount() As Integer
            Get
                Return Me._falseCount
            End Get
        End Property

        ''' <summary>
        ''' Each call raises exactly one counter, so TrueCount + FalseCount equals the number of
        ''' calls since the last Reset.
        ''' </summary>
        Public Sub AddValue(ByVal value As Boolean)
            If value = True Then
                Me._trueCount += 1
            Else
                Me._falseCount += 1
            End If
        End Sub

        Public Sub Reset()
            Me._trueCount = 0
            Me._falseCount = 0
        End Sub
#End Region ' End of "Public Method"

    End Class
End Namespace
