' Immutable Double result of a method cell custom calculation; GetValue returns the Double boxed.
Option Explicit On
Option Strict On

Public Class NumericValue
    Inherits MethodCellCustomCalculationResult

    Private ReadOnly mValue As Double
    ''' <summary>
    ''' Shared by every instance and set to ValueTypes.NumericValue, so ValueType reads this single
    ''' field for all objects.
    ''' </summary>
    Private Shared mValueType As ValueTypes = ValueTypes.NumericValue

#Region " Constructor "

    Public Sub New(aValue As Double?)
        If aValue.HasValue Then
            mValue = aValue.Value
        Else
            Throw New InvalidValueException
        End If
    End Sub

#End Region


    Public Overrides ReadOnly Property ValueType As ValueTypes
        Get
            Return mValueType
        End Get
    End Property

    Public Overrides Function GetValue() As Object
        Return mValue
    End Function

End Class
