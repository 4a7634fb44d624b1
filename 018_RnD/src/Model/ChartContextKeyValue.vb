' Wraps one context key record from the business layer as an IChartContextKeyValue for
' customisation code. Every property reads straight from the ContextKeyDTO held by the
' BaseCustomisationObject base and none can be set, so the object exposes exactly what the DTO
' carried.
Imports RnD.Common.Enums
Imports RnD.Customizations.Interfaces
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Model
''' <summary>
''' This represents a ContextKeyDTO fetched from the Business Layer
''' </summary>
Public Class ChartContextKeyValue
    Inherits BaseCustomisationObject(Of ContextKeyDTO)
    Implements IChartContextKeyValue

    Public ReadOnly Property Sequence As Decimal Implements IChartContextKeyValue.Sequence
        Get
            Return InternalDTO.Sequence
        End Get
    End Property

    Public ReadOnly Property KeyType As ContextKeyType Implements IChartContextKeyValue.KeyType
        Get
            Return InternalDTO.KeyType
        End Get
    End Property

    Public ReadOnly Property Description As String Implements IChartContextKeyValue.Description
        Get
            Return InternalDTO.Description
        End Get
    End Property

    ''' <summary>
    ''' Key is Nullable(Of Decimal) and is passed through as is, so callers must allow for Nothing.
    ''' </summary>
    Public ReadOnly Property Key As Nullable(Of Decimal) Implements IChartContextKeyValue.Key
        Get
            Return InternalDTO.Key
        End Get
    End Property

    Public ReadOnly Property Value As String Implements IChartContextKeyValue.Value
        Get
            Return InternalDTO.Value
        End Get
    End Property

    Public Sub New(aContextKeyDTO As ContextKeyDTO, aApi As IAPI)
        MyBase.New(aContextKeyDTO, aApi)
    End Sub

    ''' <summary>
    ''' Has no body; with every property read-only there are no edits for this object to save.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
    End Sub

End Class
End Namespace
