' Base class for business objects that carry access rights, which it reads, sorts and writes back
' through one session. The constructor builds an AccessRightsManager and an AuthenticationInfo
' from the same session, so reads and writes share its connection. GetAll reads the attached
' access-right entities by reflection, maps each one to an AccessRightDTO using AuthInfo, and
' sorts them by type and then by description. SetAccessRights compares a new DTO list with the old
' one and acts only when they differ: it first removes entries whose key is gone, then writes the
' whole new list. Its Boolean result tells derived classes whether anything was written.
Imports RnD.BusinessLayer.EF.Aspects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Enums
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Utilities

Namespace AccessRight
    Public MustInherit Class AccessRights
        Inherits BusinessObject

#Region "Local variables"
        ''' <summary>
        ''' Only SetAccessRights uses this; it is built once per instance in the constructor.
        ''' </summary>
        Private mAccessRightsManager As AccessRightsManager = Nothing
        ''' <summary>
        ''' Passed to every DTO mapping call, so the DTOs depend on the session's authentication
        ''' data.
        ''' </summary>
        Protected AuthInfo As AuthenticationInfo = Nothing
#End Region

#Region "Property's"

#End Region

#Region "MustOverride"


#End Region

#Region "Contructors"
        ''' <summary>
        ''' Both helpers get the same session that the base BusinessObject receives.
        ''' </summary>
        Protected Sub New(aSession As ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
            mAccessRightsManager = New AccessRightsManager(aSession)
            AuthInfo = New AuthenticationInfo(aSession)
        End Sub
#End Region

#Region "Functions"
        <Traced>
        Friend Function GetAll(aEntityWithAccessRight As RnD.Common.Interfaces.IEntityWithAccessRights) As List(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO)
            Dim lResultEntities As List(Of Object) = Common.ReflectionHelper.GetAcEntities(aEntityWithAccessRight)
            Dim lResult As New List(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO)
            For Each lAccessRightEntity As Object In lResultEntities
                Dim lAcDto = Common.CustomMapper.MapEntityToDto(lAccessRightEntity, AuthInfo)

                ' A mapping that yields Nothing is dropped, so the list holds fewer DTOs than
                ' there were entities.
                If lAcDto IsNot Nothing Then
                    lResult.Add(lAcDto)
                End If
            Next
            ' Sorts by type first and then by description. Two rights of the same type, described
            ' "Write" and "Read", come out as "Read" then "Write".
            Return lResult.OrderBy(Function(x) x.AccessRightType).ThenBy(Function(x) x.AccessRightDescription).ToList()
        End Function

        <Traced>
        Friend Function GetDefaultAccessRights() As IEnumerable(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO)
            ' A new empty list is returned on each call.
            Dim lResult = New List(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO)()
            Return lResult
        End Function

        <Traced>
        Friend Function MapEntitites(aEntities As IEnumerable(Of RnD.Common.Interfaces.IAccessRightEntity)) As List(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO)
            ' Unlike GetAll, this keeps every mapped result with no Nothing filter, then sorts the
            ' same way.
            Return aEntities.Select(Function(s) Common.CustomMapper.MapEntityToDto(s, AuthInfo)).OrderBy(Function(x) x.AccessRightType).ThenBy(Function(x) x.AccessRightDescription).ToList()
        End Function

        <Traced>
        Protected Function SetAccessRights(aNewAccessRightDtos As List(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO), aOldAccessRightDtos As List(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO), lObjectWithAccessRights As RnD.Common.Interfaces.IEntityWithAccessRights) As Boolean
            ' Groups the new list with one comparer instance, so the lambdas below reuse that
            ' instance.
            Dim lNewAcsCompare = New With {.aNewAccessRightDtos = aNewAccessRightDtos, .AccessRightKeyComparer = New AccessRightKeyComparer()}
            ' If the object comparer finds no differences, nothing is removed or written and the
            ' result is False.
            If CompareObjectsUtils.GetObjectComparer().Compare(lNewAcsCompare.aNewAccessRightDtos, aOldAccessRightDtos).Differences.Any() Then
                Dim lRemovedAcs As IEnumerable(Of AccessRightDTO)
                ' Removed means an old entry with no key-equal entry in the new list. With old {A,
                ' B} and new {B, C}, only A is removed.
                lRemovedAcs = aOldAccessRightDtos.Where(Function(x) lNewAcsCompare.aNewAccessRightDtos.FirstOrDefault(Function(i) lNewAcsCompare.AccessRightKeyComparer.Equals(i, x)) Is Nothing)
                Dim lRemovedAccessRightsKeys As List(Of AccessRightKeyDTO)
                ' A removal key carries only UserId and UserProfileId; other DTO fields are not
                ' used to find the right to delete.
                lRemovedAccessRightsKeys = lRemovedAcs.Select(Function(i) New AccessRightKeyDTO() With {.UserId = i.UserId, .UserProfileId = i.UserProfileId}).ToList()
                ' Removal runs before the set, so dropped keys are gone before the new list is
                ' written.
                mAccessRightsManager.RemoveAccessRights(lObjectWithAccessRights, lRemovedAccessRightsKeys, False)

                ' The full new list is passed on, not just the entries that were added or changed.
                mAccessRightsManager.SetAccessRights(lObjectWithAccessRights, lNewAcsCompare.aNewAccessRightDtos)

                Return True
            End If
            Return False
        End Function

#End Region

#Region "Protected Function"
        <Traced>
        Protected Function GetAccessRights(aItem As Object) As List(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO)
            ' The Object argument is converted to IEntityWithAccessRights at run time. An item
            ' that does not implement that interface raises InvalidCastException.
            Return GetAll(aItem)
        End Function

#End Region

    End Class
End Namespace
