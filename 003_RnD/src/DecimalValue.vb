' Immutable Decimal wrapper that derives directly from BaseValueType. It reports
' ValueTypes.DecimalValue and GetValue returns the Decimal boxed.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices.Marshal

Public Class DecimalValue
    Inherits BaseValueType

    Private ReadOnly mValue As Decimal


#Region " Constructor "

    ''' <summary>
    ''' This is the only constructor, and a plain Decimal widens to it implicitly; a nullable with
    ''' no value throws InvalidValueException.
    ''' </summary>
    Public Sub New(aValue As Decimal?)
        If aValue.HasValue Then
            mValue = aValue.Value
        Else
            Throw New InvalidValueException
        End If
    End Sub

#End Region

    Public Overrides ReadOnly Property ValueType As ValueTypes
        Get
            Return ValueTypes.DecimalValue
        End Get
    End Property

    Public Overrides Function GetValue() As Object
        Return mValue
    End Function

End Class
