' Abstract base for the IValueType wrappers. Subclasses supply GetValue and ValueType, while
' IsEmpty defaults to False and IsResolved to True unless a subclass overrides them.
Option Explicit On
Option Strict On

Public MustInherit Class BaseValueType
    Implements IValueType

    Public MustOverride Function GetValue() As Object Implements IValueType.GetValue

    ''' <summary>
    ''' A Friend constructor means only types in this assembly can derive from it.
    ''' </summary>
    Friend Sub New()
    End Sub

    Public MustOverride ReadOnly Property ValueType As ValueTypes Implements IValueType.ValueType

    Public Overridable ReadOnly Property IsEmpty As Boolean Implements IValueType.IsEmpty
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property IsResolved As Boolean Implements IValueType.IsResolved
        Get
            Return True
        End Get
    End Property
End Class
