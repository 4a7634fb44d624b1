Option Explicit On
Option Strict On

Public Class BooleanValue
    Inherits MethodCellCustomCalculationResult

    Private ReadOnly mValue As Boolean

#Region " Constructor "
    ''' <summary>
    ''' A nullable with no value throws InvalidValueException, so every instance holds a real
    ''' Boolean.
    ''' </summary>
    Public Sub New(aValue As Boolean?)
        If aValue.HasValue Then
            Me.mValue = aValue.Value
        Else
            Throw New InvalidValueException
        End If
    End Sub


    Public Sub New(aValue As Boolean)
        Me.mValue = aValue
    End Sub
#End Region

    Public Overrides ReadOnly Property ValueType As ValueTypes
        Get
            Return ValueTypes.BooleanValue
        End Get
    End Property

    Public Overrides Function GetValue() As Object
        Return Me.mValue
    End Function
End Class
