' Lists the attributes attached to one version of a method definition and numbers new ones,
' building on AttributeBase with RndvMtAu link rows and RndvMt parents. GetHeaders loads the
' parent and resolves each link to its attribute through a navigable wrapper. It tags each DTO
' with the parent id and version, fills the value lists and returns the DTOs sorted by Sequence.
' The three state overrides supply the audit descriptions for update, add and delete.
' GetSequenceNumber picks the next AUSEQ for a link.
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Enums

Namespace MethodDefinition
    Public Class MethodDefinitionAttributes
        Inherits AttributeBase(Of RndvMtAu, RndvMt)
        Implements IMethodDefinitionAttributes

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Function GetHeaders(aMethodDefinitionId As Decimal, aMethodDefinitionVersion As Decimal) As IEnumerable(Of AttributeDTO) Implements IMethodDefinitionAttributes.GetHeaders
            Dim lParentInstance = Session.Context.RndvMt.FindFast(Session.Context, aMethodDefinitionId, aMethodDefinitionVersion)
            Dim lAttributes = New List(Of AttributeDTO)
            ' The id and version must name an existing method definition, because the parent is
            ' dereferenced here without a check.
            For Each lMtAu In lParentInstance.RndvMtAu
                Dim lAu = (New NavigableRndvMtAu(Session, lMtAu, True)).RndvAu
                Dim lAttr As AttributeDTO = GetAssociatedAttributeEntity(lAu, lMtAu)
                lAttr.ParentId = aMethodDefinitionId
                lAttr.ParentVersion = aMethodDefinitionVersion
                lAttributes.Add(lAttr)
            Next
            ' Value lists are filled once for the whole list, after every DTO has its parent id
            ' and version.
            FillValueList(lAttributes)
            Return lAttributes.OrderBy(Function(x) x.Sequence)
        End Function

        Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {.What = What.MethodDefinitionAttributeUpdated.GetDescription()}
        End Function

        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {.What = What.MethodDefinitionAttributeAdded.GetDescription()}
        End Function

        Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {.What = What.MethodDefinitionAttributeDeleted.GetDescription()}
        End Function

        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvMt) As Decimal
            ' Local holds the links tracked by the context, including ones added but not yet
            ' saved, so pending links count toward the next number.
            Dim lAttributesAssociatedToMethodDefinition As List(Of RndvMtAu) = Me.Session.Context.RndvMtAu.Local.Where(Function(aX) aX.MT = aParentInstance.MT AndAlso aX.VERSION = aParentInstance.VERSION).ToList()
            ' Saved rows come from the database. A link in both lists simply appears twice, which
            ' leaves the maximum unchanged. For example, saved AUSEQ values 1 and 3 plus a pending
            ' 4 give 5.
            lAttributesAssociatedToMethodDefinition.AddRange(Me.Session.Context.RndvMtAu.Where(Function(aX) aX.MT = aParentInstance.MT AndAlso aX.VERSION = aParentInstance.VERSION).ToList())
            If Not lAttributesAssociatedToMethodDefinition.Any() Then
                Return 1
            End If
            Return lAttributesAssociatedToMethodDefinition.Select(Function(aX) aX.AUSEQ).Max() + 1
        End Function

    End Class
End Namespace
