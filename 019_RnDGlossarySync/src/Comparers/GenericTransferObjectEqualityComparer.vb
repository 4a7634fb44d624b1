' Compares transfer objects by the identity fields of their SourceSyncObjectDTO: short
' description, version, type, context with its five keys, task type and layout type. Two objects
' match only when all eleven agree. The hash combines just ShortDescription and Version by XOR, so
' objects differing in, say, Context alone share a hash and are told apart by Equals.
Imports RnD.Glossary.Sync.Interfaces

Namespace Comparers
Public Class GenericTransferObjectEqualityComparer
    Implements IEqualityComparer(Of ITransferObject)

    Public Overloads Function Equals(aObject1 As ITransferObject, aObject2 As ITransferObject) As Boolean _
        Implements IEqualityComparer(Of ITransferObject).Equals
        ' Both arguments and their SourceSyncObjectDTO must be non-Nothing, since each field is
        ' read directly from them.
        Return aObject1.SourceSyncObjectDTO.ShortDescription = aObject2.SourceSyncObjectDTO.ShortDescription _
            AndAlso aObject1.SourceSyncObjectDTO.Version = aObject2.SourceSyncObjectDTO.Version _
            AndAlso aObject1.SourceSyncObjectDTO.Type = aObject2.SourceSyncObjectDTO.Type _
            AndAlso aObject1.SourceSyncObjectDTO.Context = aObject2.SourceSyncObjectDTO.Context _
            AndAlso aObject1.SourceSyncObjectDTO.ContextKey1 = aObject2.SourceSyncObjectDTO.ContextKey1 _
            AndAlso aObject1.SourceSyncObjectDTO.ContextKey2 = aObject2.SourceSyncObjectDTO.ContextKey2 _
            AndAlso aObject1.SourceSyncObjectDTO.ContextKey3 = aObject2.SourceSyncObjectDTO.ContextKey3 _
            AndAlso aObject1.SourceSyncObjectDTO.ContextKey4 = aObject2.SourceSyncObjectDTO.ContextKey4 _
            AndAlso aObject1.SourceSyncObjectDTO.ContextKey5 = aObject2.SourceSyncObjectDTO.ContextKey5 _
            AndAlso aObject1.SourceSyncObjectDTO.TaskType = aObject2.SourceSyncObjectDTO.TaskType _
            AndAlso aObject1.SourceSyncObjectDTO.LayoutType = aObject2.SourceSyncObjectDTO.LayoutType
    End Function

    Public Overloads Function GetHashCode(aObj As ITransferObject) As Integer _
        Implements IEqualityComparer(Of ITransferObject).GetHashCode
        Return aObj.SourceSyncObjectDTO.ShortDescription.GetHashCode Xor aObj.SourceSyncObjectDTO.Version.GetHashCode
    End Function

    ''' <summary>
    ''' Shared shortcut that builds a throwaway comparer for a one-off check.
    ''' </summary>
    Shared Function CheckIfEqual(aObject1 As ITransferObject, aObject2 As ITransferObject) As Boolean
        Dim lComparer As New GenericTransferObjectEqualityComparer
        Return lComparer.Equals(aObject1, aObject2)
    End Function
End Class
End Namespace
