' Builds and audits attribute entries linked to a user record, on a generic attribute base typed
' by the link entity RndvUsAu and the parent RndvUs. GetAttributes reads the links through the
' session context, the audit overrides describe each change kind, and GetSequenceNumber numbers
' new links for each user.
Imports RnD.Common.Enums
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.UserManagement
Imports RnD.Model.EF

Namespace UserManagement

    Public Class UserAttributes
        Inherits AttributeBase(Of RndvUsAu, RndvUs)
        Implements IUserAttributes

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function GetAttributes(ByVal aUserID As Decimal?) As IQueryable(Of AttributeDTO) _
            Implements IUserAttributes.GetAttributes

            Dim lResult As New List(Of AttributeDTO)
            Dim lUser As RndvUs = Session.Context.RndvUs.Where(Function(lUs) lUs.US = aUserID).SingleOrDefault()
            For Each lUserAttribute In lUser.RndvUsAu
                ' Each link row is wrapped to reach its attribute definition, which is then merged
                ' with the link's own data into one DTO.
                Dim lAttribute = New NavigableRndvUsAu(Session, lUserAttribute, True).RndvAu
                Dim lAttributeDTO = GetAssociatedAttributeEntity(lAttribute, lUserAttribute)
                lAttributeDTO.ParentId = aUserID
                lResult.Add(lAttributeDTO)

            Next
            ' Value lists are filled once for the whole list after the loop, and the result is an
            ' in-memory list exposed as IQueryable, so later queries on it run in memory.
            FillValueList(lResult)
            Return lResult.AsQueryable
        End Function

        ''' <summary>
        ''' The three audit overrides ignore the entity passed in and differ only in the event
        ''' description.
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(ByVal aEntityObject As Object) _
            As AttributeAuditDetails

            Return New AttributeAuditDetails() With {.What = What.UserAttributeUpdated.GetDescription()}

        End Function

        Protected Friend Overrides Function GetAddedState(ByVal aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {.What = What.UserAttributeAdded.GetDescription()}
        End Function

        Protected Friend Overrides Function GetDeletedState(ByVal aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {.What = What.UserAttributeRemoved.GetDescription()}
        End Function

        Protected Overrides Function GetSequenceNumber(ByVal aParentInstance As RndvUs) As Decimal
            ' Tracked, unsaved rows are included so that several links added before one save get
            ' distinct numbers. Stored rows may repeat tracked ones, which leaves the maximum
            ' unchanged.
            Dim lLocalValueAttributes = (
                                            Session.Context.RndvUsAu.Local.Where(Function(aX) aX.US = aParentInstance.US).
                    ToList())
            lLocalValueAttributes.AddRange(
                Session.Context.RndvUsAu.Where(Function(aX) aX.US = aParentInstance.US).ToList())

            ' Example: stored AUSEQ 1 and 3 plus a pending 4 give 5, and a user with no links
            ' starts at 1.
            If (Not lLocalValueAttributes.Any()) Then Return 1
            Return lLocalValueAttributes.Select(Function(aX) aX.AUSEQ).Max() + 1

        End Function
    End Class
End Namespace
