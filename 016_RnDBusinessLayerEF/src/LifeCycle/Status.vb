' Handles the status records of the RnD lifecycle: it reads one into a StatusDTO, builds a blank
' one, creates or changes one, and removes one. Every method works on the session's shared
' context, user rights and cache, and converts between the RndvSs entity and the DTO through
' CustomMapper. Update handles translation changes first and then passes to Save. Save chooses
' between insert and update by looking up the DTO's ID.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.LifeCycle
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Enums.FunctionalAccessRights
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods


Namespace LifeCycle
Public Class Status
  Inherits BusinessObject
  Implements IStatus

#Region "c'tor"

  Friend Sub New(aSession As ISession(Of RnDConnection))
    MyBase.New(aSession)
  End Sub

#End Region

#Region "Public"

  ''' <summary>
  ''' For given Status returns Status. If no Status is available null reference is returned.
  ''' </summary>
  ''' <param name="aStatusId">ID of requested Status.</param>
  ''' <returns>Instance of Status.</returns>
  Public Function GetHeader(aStatusId As Decimal?) As StatusDTO Implements IStatus.GetHeader
    ' SingleOrDefault gives Nothing when no row has this ID and throws when more than one does.
    ' The row's own flags go to SsActive and SsAllowModify, while Active and AllowModify get fixed
    ' values here.
    Dim lResult = (From ss In Session.Context.RndvSs
      Where ss.SS = aStatusId
      Select New StatusDTO With {
        .SsActive = ss.ACTIVE,
        .SsAllowModify = ss.ALLOW_MODIFY,
        .Active = NullableBool.True,
        .AllowModify = AllowModify.No,
        .Color = ss.COLOR,
        .Description = ss.DESCRIPTION,
        .Name = ss.NAME,
        .Shortchut = ss.SHORTCUT,
        .ShortDescription = ss.SS_DESC,
        .ID = ss.SS,
        .StatusClass = ss.SS_CLASS,
        .SsStyle1 = ss.SS_STYLE1,
        .SsStyle2 = ss.SS_STYLE2,
        .Approved = ss.APPROVED,
        .Rejected = ss.REJECTED,
        .Historic = ss.HISTORIC
      }).SingleOrDefault()
    If lResult IsNot Nothing Then
      ' The edit right comes from the current user's functional access right, not from the row's
      ' ALLOW_MODIFY.
      lResult.AllowModify = If(Session.User.FAR.UserHasFar(APPLIC.RNDDATATOOL, FEATURE.STATUS, TOPIC.EDIT),
                               AllowModify.Yes,
                               AllowModify.No)
      ' Translations are loaded only when a row was found, so a missing ID returns plain Nothing.
      lResult.Translations = MultiLanguage.GetTranslations(lResult)
      lResult.LocalizableProperties = MultiLanguage.GetProperties(lResult)
    End If
    Return lResult
  End Function

  Public Function GetEmpty() As StatusDTO Implements IStatus.GetEmpty
    Dim lResult = New StatusDTO()
    ' Starts from a blank entity with ID 0, so Save treats the result as new unless a row with SS
    ' 0 exists.
    CustomMapper.Map(New RndvSs() With {.SS = 0,
                                        .SS_DESC = "",
                                        .NAME = "",
                                        .DESCRIPTION = "",
                                        .SS_STYLE1 = "COLOR=#ffffff",
                                        .ALLOW_MODIFY = AllowModify.Yes}, lResult)
    lResult.AllowModify = AllowModify.Yes
    lResult.Active = NullableBool.False
    Return lResult
  End Function

  Public Function Save(aStatus As StatusDTO) As StatusDTO Implements IStatus.Save
    Dim lNewStatus = DirectCast(CustomMapper.MapDto(aStatus), RndvSs)
    Dim lStatus As RndvSs = Nothing
    ' A DTO without an ID is rejected before any lookup.
    If CompareObjectsUtils.IsNotNull(aStatus.ID) Then
      lStatus = Session.Context.RndvSs.FindFast(Session.Context, aStatus.ID)
    Else
      Throw New BusinessException(GetTranslatedException("StatusIDNoValue"))
    End If
    If lStatus Is Nothing Then
      ' A new status fails if any row shares either its SS_DESC or its NAME, for example the same
      ' NAME with a different SS_DESC.
      If Session.Context.RndvSs.Any(Function(s) s.SS_DESC.Equals(lNewStatus.SS_DESC) OrElse s.NAME.Equals(lNewStatus.NAME)) Then
        Throw New BusinessException(GetTranslatedException("StatusNameShouldBeUnique"))
      Else
        ' The logging flag is taken from the cached object-type settings for statuses and defaults
        ' to True when none are cached.
        Dim lRndvObjects = Session.Cache.GetRndvObjects(ObjectType.STATUS, Session.Context)
        lNewStatus.LOG_HS = If(lRndvObjects IsNot Nothing, lRndvObjects.LOG_HS, NullableBool.True)
        lNewStatus.WHAT = What.StatusCreated.GetDescription()
        ' The incoming ID is replaced by the next sequence value. It is written back to aStatus
        ' before UpdateTranslations, so the translations are stored under the new ID.
        lNewStatus.SS = SequenceGenerator.GetSequence(Of RndvSs)()
        aStatus.ID = lNewStatus.SS
        lNewStatus.LAST_MODIFIED = DateTime.UtcNow
        lNewStatus.TRANSFERRED = NullableBool.False
        Session.Context.RndvSs.AddFast(Session.Context, lNewStatus)
        MultiLanguage.UpdateTranslations(aStatus)
        ' Maps the entity back so the caller sees the stamped fields WHAT, LAST_MODIFIED and
        ' TRANSFERRED.
        CustomMapper.Map(lNewStatus, aStatus)
      End If
    ElseIf CompareObjectsUtils.GetObjectComparer().Compare(lNewStatus, lStatus).Differences.Any() Then
      ' An existing row is stamped and overwritten only when the comparer finds field differences.
      ' An identical DTO leaves it untouched.
      lStatus.WHAT = What.StatusUpdated.GetDescription()
      lStatus.TRANSFERRED = NullableBool.False
      lStatus.LAST_MODIFIED = DateTime.UtcNow
      CustomMapper.Map(aStatus, lStatus)
    End If
    aStatus.AllowModify = If(Session.User.FAR.UserHasFar(APPLIC.RNDDATATOOL, FEATURE.STATUS, TOPIC.EDIT),
                             AllowModify.Yes,
                             AllowModify.No)
    Return aStatus
  End Function

  Public Function Update(aNewStatus As StatusDTO, aOldStatus As StatusDTO) As StatusDTO Implements IStatus.Update
    Dim lNewStatus = aNewStatus
    ' Save stamps only when entity fields differ, so a change to translations alone is stamped on
    ' the row here.
    If CompareObjectsUtils.GetObjectComparer().Compare(lNewStatus.Translations, aOldStatus.Translations).Differences.Any() Then
      MultiLanguage.UpdateTranslations(lNewStatus)
      ' If no row matches, nothing is stamped, and Save then takes its create path.
      Dim lStatus = Session.Context.RndvSs.Where(Function(lSs) lSs.SS = lNewStatus.ID).SingleOrDefault()
      If lStatus IsNot Nothing Then
        lStatus.TRANSFERRED = NullableBool.False
        lStatus.LAST_MODIFIED = DateTime.UtcNow
      End If
    End If
    Return Save(lNewStatus)
  End Function

  Public Sub Delete(aStatus As StatusDTO) Implements IStatus.Delete
    Dim lStatus As RndvSs = Nothing
    If CompareObjectsUtils.IsNotNull(aStatus.ID) Then
      lStatus = Session.Context.RndvSs.FindFast(Session.Context, aStatus.ID)
    Else
      Throw New BusinessException(GetTranslatedException("StatusIDNoValue"))
    End If
    ' An ID with no matching row is silently ignored.
    If lStatus IsNot Nothing Then
      Session.Context.RndvSs.RemoveFast(Session.Context, lStatus)
    End If
  End Sub

#End Region

End Class
End Namespace
