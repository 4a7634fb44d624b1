' Exposes the attributes attached to an information field definition, identified by IE and
' version, and supplies the hooks that the shared attribute base needs. GetHeaders loads the
' definition, resolves each attribute link to its attribute, maps both into a DTO tagged with the
' parent's id and version, fills the value lists and sorts the result by sequence. The three audit
' overrides return a fixed description per change type. GetSequenceNumber gives the next free
' sequence number when a new link is added.
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.InfoFieldDefinition
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports PostSharp.Patterns.Diagnostics

Namespace InfoFieldDefinition
    ''' <summary>
    ''' Business logic for InfoFieldDefinitionAttributes
    ''' </summary>
    Public Class InfoFieldDefinitionAttributes
        Inherits AttributeBase(Of RndvIeAu, RndvIe)
        Implements IInfoFieldDefinitionAttributes

        ''' <summary>
        ''' Constructor for InfoFieldDefinitionAttributes.
        ''' </summary>
        ''' <param name="aSession">The session instance</param>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Gets all the attributes and their values for the specified infofield ordered by their sequence
        ''' </summary>
        ''' <param name="aInfoFieldId">The infofield id</param>
        ''' <param name="aInfoFieldVersion">The version</param>
        Friend Function GetHeaders(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As IEnumerable(Of AttributeDTO) Implements IInfoFieldDefinitionAttributes.GetHeaders
            Dim lInfoFieldDefinition = Session.Context.RndvIe.FindFast(Session.Context, aInfoFieldId, aInfoFieldVersion)
            Dim lInfoFieldDefinitionAttributes As New List(Of AttributeDTO)
            For Each lIeAu As RndvIeAu In lInfoFieldDefinition.RndvIeAu
                Dim lAu As RndvAu = New NavigableRndvIeAu(Session, lIeAu, True).RndvAu
                Dim lAttributeDto = GetAssociatedAttributeEntity(lAu, lIeAu)
                ' The parent id and version are stamped on each DTO so that callers can tell which
                ' definition owns the attribute.
                lAttributeDto.ParentId = aInfoFieldId
                lAttributeDto.ParentVersion = aInfoFieldVersion
                lInfoFieldDefinitionAttributes.Add(lAttributeDto)
            Next
            ' Value lists are filled in one pass over the whole collection, after every DTO has
            ' been built.
            FillValueList(lInfoFieldDefinitionAttributes)

            ' OrderBy runs lazily, so the sorting is done only when the caller enumerates the
            ' result.
            Return lInfoFieldDefinitionAttributes.OrderBy(Function(x) x.Sequence)
        End Function

        Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {.What = What.InfoFieldDefAttributeUpdated.GetDescription()}
        End Function

        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {.What = What.InfoFieldDefAttributeAdded.GetDescription()}
        End Function

        Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {.What = What.InfoFieldDefAttributeDeleted.GetDescription()}
        End Function

        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvIe) As Decimal
            ' Tracked local entities include links that were added but not yet saved, so these
            ' count toward the next sequence number.
            Dim lCurrentEntityInstances = Session.Context.RndvIeAu.Local.Where(Function(aX) aX.IE = aParentInstance.IE AndAlso aX.VERSION = aParentInstance.VERSION).ToList()
            ' Saved rows can appear in both lists, but a duplicate does not change the maximum.
            lCurrentEntityInstances.AddRange(Session.Context.RndvIeAu.Where(Function(aX) aX.IE = aParentInstance.IE AndAlso aX.VERSION = aParentInstance.VERSION).ToList())

            ' With no links the numbering starts at 1. With sequences 1 and 3 saved and 4 pending,
            ' the result is 5.
            If Not lCurrentEntityInstances.Any() Then
                Return 1
            Else
                Return lCurrentEntityInstances.Select(Function(aX) aX.AUSEQ).Max() + 1
            End If
        End Function
    End Class
End Namespace
