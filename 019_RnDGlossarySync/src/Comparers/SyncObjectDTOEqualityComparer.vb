' Compares SyncObjectDTO values on the same eleven identity fields as
' GenericTransferObjectEqualityComparer, but on the DTO itself rather than through a transfer
' object's SourceSyncObjectDTO.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Comparers
Public Class SyncObjectDTOEqualityComparer
    Implements IEqualityComparer(Of SyncObjectDTO)

    Public Overloads Function Equals(aObject1 As SyncObjectDTO, aObject2 As SyncObjectDTO) As Boolean Implements IEqualityComparer(Of SyncObjectDTO).Equals
        ' Any single field differing, for example ContextKey3, makes the objects unequal; both
        ' arguments must be non-Nothing.
        Return aObject1.ShortDescription = aObject2.ShortDescription _
            AndAlso aObject1.Version = aObject2.Version _
            AndAlso aObject1.Type = aObject2.Type _
            AndAlso aObject1.Context = aObject2.Context _
            AndAlso aObject1.ContextKey1 = aObject2.ContextKey1 _
            AndAlso aObject1.ContextKey2 = aObject2.ContextKey2 _
            AndAlso aObject1.ContextKey3 = aObject2.ContextKey3 _
            AndAlso aObject1.ContextKey4 = aObject2.ContextKey4 _
            AndAlso aObject1.ContextKey5 = aObject2.ContextKey5 _
            AndAlso aObject1.TaskType = aObject2.TaskType _
            AndAlso aObject1.LayoutType = aObject2.LayoutType
    End Function

    Public Overloads Function GetHashCode(aObj As SyncObjectDTO) As Integer Implements IEqualityComparer(Of SyncObjectDTO).GetHashCode
        ' XOR of only two of the compared fields, so DTOs differing just in Context or its keys
        ' share a hash and fall to Equals.
        Return aObj.ShortDescription.GetHashCode Xor aObj.Version.GetHashCode
    End Function

    ''' <summary>
    ''' Shared helper that creates a fresh comparer for each call.
    ''' </summary>
    Shared Function CheckIfEqual(aObject1 As SyncObjectDTO, aObject2 As SyncObjectDTO) As Boolean
        Dim lComparer As New SyncObjectDTOEqualityComparer
        Return lComparer.Equals(aObject1, aObject2)
    End Function
End Class
End Namespace
