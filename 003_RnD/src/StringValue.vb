' Immutable string result of a method cell custom calculation that reports ValueTypes.StringValue.
Option Explicit On
Option Strict On

Public Class StringValue
    Inherits MethodCellCustomCalculationResult

    Private ReadOnly mValue As String

#Region " Constructor "

    Public Sub New(aValue As String)
        ' Nothing throws InvalidValueException; any other string, including a zero-length one, is
        ' stored.
        If aValue Is Nothing Then
            Throw New InvalidValueException
        Else
            mValue = aValue
        End If
    End Sub

#End Region


    Public Overrides ReadOnly Property ValueType As ValueTypes
        Get
            Return ValueTypes.StringValue
        End Get
    End Property

    Public Overrides Function GetValue() As Object
        Return mValue
    End Function
End Class
