Namespace Utility
    ''' <summary>
    ''' Counts the number of true/false in the set of boolean values.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AwBoolCount

        ' Fields *********************************************************************************
        Private _trueCount As Integer = 0
        Private _falseCount As Integer = 0
        '****************************************************************************************


        ' Constructor and Destructor *************************************************************
        ''' <summary>
        '''  Constructs an object.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()

        End Sub
        '****************************************************************************************


        ' Properties  ****************************************************************************
        ''' <summary>
        ''' Gets the number of true.
        ''' </summary>
        Public ReadOnly Property TrueCount() As Integer
            Get
                Return (_trueCount)
            End Get
        End Property

        ''' <summary>
        ''' Gets the number of false.
        ''' </summary>
        Public ReadOnly Property FalseCount() As Integer
            Get
                Return (_falseCount)
            End Get
        End Property
        '****************************************************************************************


        ' Method  ********************************************************************************
        ''' <summary>
        ''' Keeps account of the number of true/false in the value added.
        ''' </summary>
        ''' <param name="value">Boolean value to be judged.</param>
        ''' <remarks></remarks>
        Public Sub AddValue(ByVal value As Boolean)
            If value = True Then
                _trueCount = _trueCount + 1
            Else
                _falseCount = _falseCount + 1
            End If
        End Sub

        ''' <summary>
        ''' Resets TrueCount and FalseCount to zero.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Reset()
            _trueCount = 0
            _falseCount = 0
        End Sub



    End Class
End Namespace
