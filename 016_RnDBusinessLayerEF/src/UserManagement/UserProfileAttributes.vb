' Manages the attribute links attached to one version of a user profile. It reads them out as
' DTOs, supplies audit text for changes and picks the next sequence number for a new link.
' GetAttributes loads the profile by id and version and follows each link to its attribute. It
' stamps the parent keys on each DTO and fills value lists before returning.
Imports System
Imports System.Collections.Generic
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces.UserManagement
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Serialization
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF.ExtensionMethods

Namespace UserManagement

Public Class UserProfileAttributes
  Inherits AttributeBase(Of RndvUpAu, RndvUp)
  Implements IUserProfileAttributes

  Friend Sub New(aSession As ISession(Of RnDConnection))
    MyBase.New(aSession)

  End Sub

  Friend Function GetAttributes(aUserProfileId? As Decimal, aUserProfileVersion? As Decimal) As IQueryable(Of AttributeDTO) Implements IUserProfileAttributes.GetAttributes

    Dim lAttributes As New List(Of AttributeDTO)
    Dim lUserProfile As RndvUp = Session.Context.RndvUp.FindFast(Session.Context, aUserProfileId, aUserProfileVersion)

    For Each lUserProfileAu As RndvUpAu In lUserProfile.RndvUpAu
      Dim lAttribute As RndvAu = New NavigableRndvUpAu(Session, lUserProfileAu, True).RndvAu
      Dim lAttributeDTO As AttributeDTO = GetAssociatedAttributeEntity(lAttribute, lUserProfileAu)

      ' Parent keys come from the arguments rather than from the loaded profile.
      lAttributeDTO.ParentId = aUserProfileId
      lAttributeDTO.ParentVersion = aUserProfileVersion

      lAttributes.Add(lAttributeDTO)
    Next

    ' Value lists are filled once for the whole collection, after every DTO has been built.
    FillValueList(lAttributes)

    Return lAttributes.AsQueryable

  End Function

  Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails

    Return New AttributeAuditDetails With {.What = What.UserHasBeenUpdated.GetDescription}

  End Function

  Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails

    Return New AttributeAuditDetails With {.What = What.UserHasBeenAdded.GetDescription}

  End Function

  Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails

    Return New AttributeAuditDetails With {.What = What.UserHasBeenDeleted.GetDescription}

  End Function

  Protected Overrides Function GetSequenceNumber(aParentInstance As RndvUp) As Decimal

    ' Local holds tracked entities, including links added in this session but not yet saved, so
    ' those still count.
    Dim lAssociated As List(Of RndvUpAu) = Session.Context.RndvUpAu.Local.Where(Function(aX) aX.UP = aParentInstance.UP AndAlso aX.VERSION = aParentInstance.VERSION).ToList
    ' Saved rows are added too; a row that is both tracked and saved appears twice, which leaves
    ' the maximum unchanged.
    lAssociated.AddRange(Session.Context.RndvUpAu.Where(Function(aX) aX.UP = aParentInstance.UP AndAlso aX.VERSION = aParentInstance.VERSION).ToList)

    If Not lAssociated.Any Then Return 1.0

    ' Sequences 1, 2 and 5 give 6; gaps are never reused.
    Return lAssociated.Select(Function(aX) aX.AUSEQ).Max + 1

  End Function

End Class

End Namespace
