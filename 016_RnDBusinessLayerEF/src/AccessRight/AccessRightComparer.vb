' Equality comparers for access-right DTOs, for use with dictionaries, hash sets or LINQ set
' operations. The first treats two rights as equal when profile, user and access type all match;
' the second compares only the profile and user key. Each hash is built from exactly the fields
' its Equals compares, so objects that compare equal always hash alike.
Imports System
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model

Namespace AccessRight

    Public Class AccessRightComparer
        Implements IEqualityComparer(Of AccessRightDTO)

        Public Overloads Function Equals(x As AccessRightDTO, y As AccessRightDTO) As Boolean Implements IEqualityComparer(Of AccessRightDTO).Equals
            If x Is Nothing OrElse y Is Nothing Then Return False
            Return x.UserProfileId = y.UserProfileId AndAlso
                x.UserId = y.UserId AndAlso
                x.AccessType = y.AccessType
        End Function

        Public Overloads Function GetHashCode(obj As AccessRightDTO) As Integer Implements IEqualityComparer(Of AccessRightDTO).GetHashCode
            If obj Is Nothing Then Return 0
            ' XOR keeps the hash independent of field order; any collisions are settled by Equals.
            Return obj.AccessType.GetHashCode() Xor obj.UserId.GetHashCode() Xor obj.UserProfileId.GetHashCode()
        End Function
    End Class

    Public Class AccessRightKeyComparer
        Implements IEqualityComparer(Of AccessRightKeyDTO)

        Public Overloads Function Equals(x As AccessRightKeyDTO, y As AccessRightKeyDTO) As Boolean Implements IEqualityComparer(Of AccessRightKeyDTO).Equals
            If x Is Nothing OrElse y Is Nothing Then Return False
            ' Only profile and user are compared here, so the key identifies a user and profile
            ' pair.
            Return x.UserProfileId = y.UserProfileId AndAlso
                x.UserId = y.UserId
        End Function

        Public Overloads Function GetHashCode(obj As AccessRightKeyDTO) As Integer Implements IEqualityComparer(Of AccessRightKeyDTO).GetHashCode
            If obj Is Nothing Then Return 0
            ' Uses the same two fields as Equals so that the hash stays consistent with it.
            Return obj.UserId.GetHashCode() Xor obj.UserProfileId.GetHashCode()
        End Function
    End Class
End Namespace
