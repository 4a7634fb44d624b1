' Keeps the links between a life cycle version and its life cycle types in sync, working through
' the Entity Framework context held by Session. Request classes are mirrored as life cycle type
' rows by the insert and remove helpers. GetLifeCycleTypes reads the types linked to one life
' cycle version and gives each a readable description. UpdateLifeCycleTypes compares the new and
' old lists, and only when they differ does SaveLifeCycleTypes add links missing from the database
' and remove dropped ones, stamping an audit description on each removal.
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.LifeCycle
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.ExtensionMethods

Namespace LifeCycle

  ''' <summary>
  ''' Class <c>LifeCycle</c> contains life cycle handling stuffs.
  ''' </summary>
  Partial Public Class LifeCycle
    Inherits BusinessObject
    Implements ILifeCycle

    Private Sub RemoveRequestClassLifeCycleType(aItem As RequestClassDTO)
      ' The type row is matched on its value, which equals the request type. SingleOrDefault
      ' throws if more than one row shares that value.
      Dim lLifeCycleTypeFromDatabase = Session.Context.RndvLcType.SingleOrDefault(Function(x) x.LCTYPE_VALUE.Equals(aItem.RequestType))
      If lLifeCycleTypeFromDatabase IsNot Nothing Then
        Session.Context.RndvLcType.RemoveFast(Session.Context, lLifeCycleTypeFromDatabase)
      End If
    End Sub

    Private Sub InsertRequestClassLifeCycleType(aItem As RequestClassDTO)
      Dim lLifeCycleType = New RndvLcType With {
        .LCTYPE = SequenceGenerator.GetSequence(Of RndvLcType)(),
        .LCTYPE_VALUE = aItem.RequestType
      }
      Session.Context.RndvLcType.AddFast(Session.Context, lLifeCycleType)
    End Sub

    Private Function GetLifeCycleTypes(ByVal aLifeCycleId As Decimal, ByVal aLifeCycleVersion As Decimal) As IQueryable(Of LifeCycleTypeDTO)
      ' ToList runs the join right away, so the loop below can issue its own queries for each row.
      Dim lLifeCycleTypes = (From lLcLcType In Session.Context.RndvLcLcType
                             Where lLcLcType.LC = aLifeCycleId AndAlso lLcLcType.VERSION = aLifeCycleVersion
                             Join lLcType In Session.Context.RndvLcType
                                 On lLcLcType.LCTYPE Equals lLcType.LCTYPE
                             Select New LifeCycleTypeDTO With {
                               .ID = lLcType.LCTYPE,
                               .LifeCycleType =  lLcType.LCTYPE_VALUE
                             }).ToList()

      For Each lLifeCycleType In lLifeCycleTypes
        Dim lLifeCycleTypeDescription = ""
        ' IsDefined with a string checks enum member names. Values that are not member names are
        ' treated as request class keys and looked up in RndvRtCl.
        If [Enum].IsDefined(GetType(LifeCycleType), lLifeCycleType.LifeCycleType) Then
          lLifeCycleTypeDescription = CType([Enum].Parse(GetType(LifeCycleType), lLifeCycleType.LifeCycleType), LifeCycleType).GetDescription()
        Else
          ' A matching RT_CL row is required here, because DESCRIPTION is read straight off
          ' FirstOrDefault.
          lLifeCycleTypeDescription = Session.Context.RndvRtCl.Where(Function(lRtCl) lRtCl.RT_CL = lLifeCycleType.LifeCycleType).Select(Function(lRtCl) lRtCl).FirstOrDefault().DESCRIPTION
        End If

        lLifeCycleType.LifeCycleTypeDescription = lLifeCycleTypeDescription
      Next

      ' The result wraps an in-memory list, so any operators the caller adds run in memory, not
      ' against the database.
      Return lLifeCycleTypes.AsQueryable()
    End Function

    Private Sub UpdateLifeCycleTypes(aNewLifeCycleTypes As List(Of LifeCycleTypeDTO), aOldLifeCycleTypes As List(Of LifeCycleTypeDTO), aParentId As Decimal?, aParentVersion As Decimal?)
      ' The deep comparison skips all database work when both lists hold equal items.
      If CompareObjectsUtils.GetObjectComparer().Compare(aNewLifeCycleTypes, aOldLifeCycleTypes).Differences.Any() Then
        SaveLifeCycleTypes(aNewLifeCycleTypes, aOldLifeCycleTypes, aParentId, aParentVersion)
      End If
    End Sub


    Private Sub SaveLifeCycleTypes(aNewLifeCycleTypes As ICollection(Of LifeCycleTypeDTO), aOldLifeCycleTypes As ICollection(Of LifeCycleTypeDTO), aParentId As Decimal?, aParentVersion As Decimal?)
      For Each lItem In aNewLifeCycleTypes
        Dim lOldLifeCycleType = aOldLifeCycleTypes.FirstOrDefault(Function(x) x.ID = lItem.ID)
        Dim lLifeCycleType = Session.Context.RndvLcLcType.FindFast(Session.Context, aParentId, aParentVersion, lItem.ID)
        If lOldLifeCycleType IsNot Nothing Then
          ' Matched entries are taken out of the caller's old list, so after this loop it holds
          ' only the types that were dropped. For example, with old {1,2} and new {2,3}, type 3 is
          ' added and only link 1 is left to be removed.
          aOldLifeCycleTypes.Remove(lOldLifeCycleType)
        End If

        ' A link that already exists in the database is skipped, so AddLifeCycleType's duplicate
        ' check does not fire from here.
        If lLifeCycleType Is Nothing Then
          AddLifeCycleType(lItem, aParentId, aParentVersion)
        End If
      Next

      For Each lItemFromDatabase In (From lOldLifeCycleType In aOldLifeCycleTypes Select Session.Context.RndvLcLcType.FindFast(Session.Context, aParentId, aParentVersion, lOldLifeCycleType.ID)).Where(Function(x) x IsNot Nothing)
        ' The type entity is loaded so its LCTYPE_VALUE can go into the audit details.
        lItemFromDatabase.RndvLcType = Session.Context.RndvLcType.FindFast(Session.Context, lItemFromDatabase.LCTYPE)
        lItemFromDatabase.WHAT = What.LifeCycleLifeCycleTypeRemoved.GetDescription()

        Dim lAdditionalInfo = New Dictionary(Of String, Object) From {
          {"LCTYPE_VALUE", lItemFromDatabase.RndvLcType.LCTYPE_VALUE}
        }

        lItemFromDatabase.SetAuditWhatDescription(lItemFromDatabase.WHAT, Session, Nothing, lAdditionalInfo)

        Session.Context.RndvLcLcType.RemoveFast(Session.Context, lItemFromDatabase)
      Next
    End Sub

    Private Sub AddLifeCycleType(aLifeCycleType As LifeCycleTypeDTO, aParentId As Decimal?, aParentVersion As Decimal?)
      Dim lItemFromDatabase = Session.Context.RndvLcLcType.FindFast(Session.Context, aParentId, aParentVersion, aLifeCycleType.ID)
      If lItemFromDatabase IsNot Nothing Then
        ' Assigning a type a second time to the same life cycle version is rejected with a
        ' translated message naming the type value.
        Throw New BusinessException(String.Format(GetTranslatedException("LifeCycleTypeAlreadyAssigned"), lItemFromDatabase.RndvLcType.LCTYPE_VALUE))
      End If

      Dim lLifeCycleUser = New RndvLcLcType
      ' The parent id and version must have values; .Value throws on Nothing.
      lLifeCycleUser.LC = aParentId.Value
      lLifeCycleUser.VERSION = aParentVersion.Value
      lLifeCycleUser.LCTYPE = aLifeCycleType.ID
      lLifeCycleUser.RndvLcType = Session.Context.RndvLcType.FindFast(Session.Context, aLifeCycleType.ID)
      lLifeCycleUser.WHAT = What.LifeCycleLifeCycleTypeAdded.GetDescription()
      Session.Context.RndvLcLcType.AddFast(Session.Context, lLifeCycleUser)
    End Sub

  End Class

End Namespace
