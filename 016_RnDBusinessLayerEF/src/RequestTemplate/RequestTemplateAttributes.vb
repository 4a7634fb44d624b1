' Lists the attribute links of one request template version as header DTOs, in sequence order.
' Each DTO is tagged with the template id and version, and the whole list then goes through
' FillValueList. The base class calls the audit hooks to label attribute updates, additions and
' deletions. It also uses GetSequenceNumber to give a new link the next free sequence number,
' counting both pending and saved links.
Imports System.Transactions
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model

Namespace RequestTemplate
Public Class RequestTemplateAttributes
    Inherits AttributeBase(Of RndvRtAu, RequestTemplateRecord)
    Implements Global.RnD.BusinessLayer.Interfaces.IRequestTemplateAttributes


    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Friend Function GetHeaders(ByVal aRequestTemplateId As Decimal?, ByVal aRequestTemplateVersion As Decimal?) As IQueryable(Of AttributeDTO) Implements Global.RnD.BusinessLayer.Interfaces.IRequestTemplateAttributes.GetHeaders

        Dim lRequestTemplate As RequestTemplateRecord = Session.Context.RndvRt.FindFast(Session.Context, aRequestTemplateId, aRequestTemplateVersion)
        Dim lResult As New List(Of AttributeDTO)
        ' An unknown id/version pair gives an empty queryable, never Nothing.
        If lRequestTemplate Is Nothing Then Return lResult.AsQueryable
        ' AUSEQ order sets the order of the headers.
        For Each lAssociation In lRequestTemplate.RndvRtAu.OrderBy(Function(x) x.AUSEQ)
            Dim lAttribute As RndvAu = New Navigable.NavigableRndvRtAu(Session, lAssociation, True).RndvAu

            Dim lItemAttributeInfo = GetAssociatedAttributeEntity(lAttribute, lAssociation)
            lItemAttributeInfo.ParentId = aRequestTemplateId
            lItemAttributeInfo.ParentVersion = aRequestTemplateVersion
            lResult.Add(lItemAttributeInfo)
        Next

        ' Value lists are filled in one call, only after every header is built.
        FillValueList(lResult)


        Return lResult.AsQueryable

    End Function


    Protected Friend Overrides Function GetUpdatedState(ByVal aEntityObject As Object) As Attribute.AttributeAuditDetails
        Return New AttributeAuditDetails With {.What = What.updated_custom_attribute_AT26.GetDescription()}
    End Function

    Protected Friend Overrides Function GetAddedState(ByVal aEntityObject As Object) As Attribute.AttributeAuditDetails
        Return New AttributeAuditDetails With {.What = What.customAttributeAdded.GetDescription()}
    End Function

    Protected Friend Overrides Function GetDeletedState(ByVal aEntityObject As Object) As Attribute.AttributeAuditDetails
        Return New AttributeAuditDetails With {.What = What.customAttributeDeleted.GetDescription()}
    End Function

    Protected Overrides Function GetSequenceNumber(ByVal aParentInstance As RequestTemplateRecord) As Decimal
        ' Local holds links added in this context but not yet saved, so several adds before one
        ' save get distinct numbers. The database query below adds the saved links. A link present
        ' in both lists only repeats a value, which leaves Max unchanged.
        Dim lExisingItems As List(Of RndvRtAu) = Session.Context.RndvRtAu.Local.Where(Function(aX) aX.RT = aParentInstance.RT AndAlso aX.VERSION = aParentInstance.VERSION).ToList
        lExisingItems.AddRange(Session.Context.RndvRtAu.Where(Function(aX) aX.RT = aParentInstance.RT AndAlso aX.VERSION = aParentInstance.VERSION).ToList)

        If Not lExisingItems.Any Then
            Return 1
        Else
            Return lExisingItems.Select(Function(aX) aX.AUSEQ).Max() + 1
        End If
    End Function

End Class

End Namespace
