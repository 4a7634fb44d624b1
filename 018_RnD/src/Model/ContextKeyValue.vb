' Exposes a context key entry as read-only values taken straight from its DTO. Committing does
' nothing, because no member can change the wrapped data.
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace Model
Public Class ContextKeyValue
    Inherits BaseCustomisationObject(Of ContextKeyDTO)
    Implements IContextKeyValue

    Public Sub New(ByVal aContextKeyDTO As ContextKeyDTO, ByVal aApi As IAPI)
        MyBase.New(aContextKeyDTO, aApi)
    End Sub

    Public ReadOnly Property Sequence As Decimal Implements IContextKeyValue.Sequence
        Get
            Return InternalDTO.Sequence
        End Get
    End Property

    Public ReadOnly Property KeyType As ContextKeyType Implements IContextKeyValue.KeyType
        Get
            Return InternalDTO.KeyType
        End Get
    End Property


    Public ReadOnly Property Description As String Implements IContextKeyValue.Description
        Get
            Return InternalDTO.Description
        End Get
    End Property

    ''' <summary>
    ''' Key is nullable, so callers must handle Nothing.
    ''' </summary>
    Public ReadOnly Property Key As Decimal? Implements IContextKeyValue.Key
        Get
            Return InternalDTO.Key
        End Get
    End Property

    Public ReadOnly Property Value As String Implements IContextKeyValue.Value
        Get
            Return InternalDTO.Value
        End Get
    End Property

    ''' <summary>
    ''' The body is empty because no setter exists, so there is never a change to write back.
    ''' </summary>
    Friend Overrides Sub CommitChanges()

    End Sub
End Class
End Namespace
