' Handles the attribute values of one document version on top of the generic attribute base, which
' does the adding, removing, formatting and value-list work. Each write method first looks up its
' parent document or attribute row and throws a translated business exception if it is not there.
' The overrides give audit descriptions for update, add and delete, and work out the next sequence
' number when an attribute is added, counting both tracked and stored rows.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Documents
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF

Namespace Documents
Public Class DocumentAttributes
    Inherits Attribute.AttributeBase(Of RndvDcAu, RndvDc)
    Implements IDocumentAttributes

    Friend Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Friend Function GetHeaders(aDocumentId As Decimal, aDocumentVersion As Decimal) As IQueryable(Of Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO) Implements IDocumentAttributes.GetHeaders
        Dim lAttributeHeaders As New List(Of Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO)

        Dim lAuDc = From lAu In Session.Context.RndvDcAu
                     Where lAu.DC = aDocumentId AndAlso lAu.VERSION = aDocumentVersion

        ' The result is ordered by AUSEQ, so headers come back in sequence order.
        Dim lRndvDcAurList = (From lAu In lAuDc Order By lAu.AUSEQ).ToList

        For Each lAu In lRndvDcAurList
            ' Rows with no linked attribute definition are skipped, so they never reach the
            ' mapper.
            If lAu.RndvAu Is Nothing Then Continue For

            Dim lAttributeDtoHeader As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO = CustomMapper.RndvDcAu_DtoCompiled(lAu)
            ' Without the GMP license the comment-required flag is reported as Undefined instead
            ' of the stored value.
            lAttributeDtoHeader.CommentRequired = If(
                Session.Licenses.RnDSuiteGMP,
                lAttributeDtoHeader.CommentRequired,
                NullableBool.Undefined
            )

            lAttributeDtoHeader = FormatAttributeValueIfPossible(lAttributeDtoHeader)
            ' Each header starts with an empty value list, and FillValueList gets the whole list
            ' after the loop.
            lAttributeDtoHeader.ValueList = New Global.RnD.BusinessLayer.Interfaces.Model.ValueList(Of Global.RnD.BusinessLayer.Interfaces.Model.ValueListBaseDTO)

            lAttributeHeaders.Add(lAttributeDtoHeader)
        Next

        FillValueList(lAttributeHeaders)

        Return lAttributeHeaders.AsQueryable
    End Function

    Friend Function AssignAttribute(aAttributeDTO As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO) As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO Implements IDocumentAttributes.AssignAttribute
        Dim lParentDocument As RndvDc = Session.Context.RndvDc.FindFast(Session.Context, aAttributeDTO.ParentId, aAttributeDTO.ParentVersion)
        If lParentDocument Is Nothing Then
            Throw New BusinessException(GetTranslatedException("DocumentNotFound"))
        End If
        AddAttribute(aAttributeDTO, lParentDocument)
        Return aAttributeDTO
    End Function

    Friend Sub UpdateAttribute(aAttributeDTO As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO) Implements IDocumentAttributes.UpdateAttribute
        Dim lUpdateEntity As RndvDcAu = Session.Context.RndvDcAu.FindFast(Session.Context, aAttributeDTO.ParentId, aAttributeDTO.ParentVersion, aAttributeDTO.ID, aAttributeDTO.Sequence)

        If lUpdateEntity Is Nothing Then
            Throw New BusinessException(GetTranslatedException("AttributeNotFound"))
        End If

        ' Only VALUE is copied onto the tracked entity, and all other DTO fields are ignored.
        lUpdateEntity.VALUE = aAttributeDTO.Value
    End Sub

    Friend Sub DeleteAttribute(aAttributeDTO As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO) Implements IDocumentAttributes.DeleteAttribute
        ' This lookup only checks that the parent document exists; RemoveAttribute is given the
        ' DTO alone.
        Dim lParentDocument As RndvDc = Session.Context.RndvDc.FindFast(Session.Context, aAttributeDTO.ParentId, aAttributeDTO.ParentVersion)
        If lParentDocument Is Nothing Then
            Throw New BusinessException(GetTranslatedException("DocumentNotFound"))
        End If
        RemoveAttribute(aAttributeDTO)
    End Sub

    Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As RnD.BusinessLayer.EF.Attribute.AttributeAuditDetails
        ' The entity argument is not used; each audit record only carries the description of its
        ' action.
        Return New RnD.BusinessLayer.EF.Attribute.AttributeAuditDetails() With
            {
                .What = What.DocumentAttributeUpdated.GetDescription()
            }
    End Function

    Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As RnD.BusinessLayer.EF.Attribute.AttributeAuditDetails
        Return New RnD.BusinessLayer.EF.Attribute.AttributeAuditDetails() With
            {
                .What = What.AttributeDocumentAdded.GetDescription()
            }
    End Function

    Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As RnD.BusinessLayer.EF.Attribute.AttributeAuditDetails
        Return New RnD.BusinessLayer.EF.Attribute.AttributeAuditDetails() With
           {
               .What = What.DocumentAttributeDeleted.GetDescription()
           }
    End Function

    Protected Overrides Function GetSequenceNumber(aParentInstance As RndvDc) As Decimal
        ' Local holds entities tracked by the context, including attributes added earlier in this
        ' session but not yet saved, so their sequence numbers count too.
        Dim lChildsInContext = Session.Context.RndvDcAu.Local.Where(Function(x) x.DC = aParentInstance.DC AndAlso x.VERSION = aParentInstance.VERSION).ToList
        ' Stored rows are added as well, so a row can appear twice, but this does not change the
        ' maximum.
        lChildsInContext.AddRange((From x In Session.Context.RndvDcAu Where x.DC = aParentInstance.DC AndAlso x.VERSION = aParentInstance.VERSION).ToList)

        ' For example, existing sequences 1 and 3 give 4, and a document version with no
        ' attributes gets 1.
        If Not lChildsInContext.Any Then
            Return 1
        Else
            Return lChildsInContext.Select(Function(aX) aX.AUSEQ).Max + 1
        End If
    End Function

End Class
End Namespace
