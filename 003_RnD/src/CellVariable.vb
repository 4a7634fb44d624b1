' Mutable pairing of a name with an IValueType; both can be reassigned after construction.
Option Explicit On
Option Strict On

Public Class CellVariable
    Public Property Name As String
    Public Property WrappedValue As IValueType

    Public Sub New(aName As String, aValue As IValueType)
        Name = aName
        WrappedValue = aValue
    End Sub
End Class
