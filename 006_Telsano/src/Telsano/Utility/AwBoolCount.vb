Option Explicit On
Option Strict On


Namespace Telsano.Utility

    ' The true/fale statistics
    Public Class AwBoolCount

#Region " Private Variables "

        Private _trueCount As Integer = 0
        Private _falseCount As Integer = 0

#End Region

#Region " Public Properties "

        ''' <summary> A total of the true. </summary>
        Public ReadOnly Property TrueCount() As Integer
            Get
                Return _trueCount
            End Get
        End Property

        ''' <summary> A total of the false. </summary>
        Public ReadOnly Property FalseCount() As Integer
            Get
                Return _falseCount
            End Get
        End Property

#End Region

        ''' <summary> Counts a true/false value.</summary>
        Public Sub AddValue(ByVal value As Boolean)
            If value = True Then
                _trueCount += 1
            Else
                _falseCount += 1
            End If
        End Sub

        ''' <summary> Reset totals of the true and the false.</summary>
        Public Sub Reset()
            _trueCount = 0
            _falseCount = 0
        End Sub

    End Class

End Namespace
