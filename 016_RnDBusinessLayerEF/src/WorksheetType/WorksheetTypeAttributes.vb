' Specializes the generic attribute base for worksheet types. It lists the attributes linked to
' one worksheet type version, supplies the audit descriptions for adding, updating and deleting
' those links, and computes the next sequence number for a new link. The listing loads the parent
' RndvWt and walks its RndvWtAu links. For each link it resolves the attribute through a navigable
' wrapper and maps it with the inherited GetAssociatedAttributeEntity. The three audit overrides
' ignore the entity passed to them and set only What.
Imports PostSharp.Patterns.Diagnostics

Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.ExtensionMethods
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace WorksheetType

    Public Class WorksheetTypeAttributes
        Inherits Attribute.AttributeBase(Of RndvWtAu, RndvWt)
        Implements IWorksheetTypeAttributes

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))

            MyBase.New(aSession)

        End Sub

        ''' <summary>
        ''' Gets the headers.
        ''' </summary>
        ''' <param name="aWorksheetTypeId">The parent instance id.</param>
        ''' <param name="aWorksheetTypeVersion">The parent instance version.</param>
        ''' <returns>IQueryable(Of AttributeDTO).</returns>
        <Log()>
        Friend Overloads Function GetHeaders(aWorksheetTypeId As Decimal?, aWorksheetTypeVersion As Decimal?) As IQueryable(Of AttributeDTO) Implements IWorksheetTypeAttributes.GetHeaders
            Dim lRndvWt As RndvWt = Session.Context.RndvWt.FindFast(Session.Context, aWorksheetTypeId, aWorksheetTypeVersion)
            If lRndvWt Is Nothing Then
                Throw New BusinessException(GetTranslatedException("WorksheetTypeNotFound"))
            End If
            Dim lAttributes As New List(Of AttributeDTO)

            ' Links are read in AUSEQ order, so the list follows the sequence numbers handed out
            ' by GetSequenceNumber.
            For Each lAtt As RndvWtAu In lRndvWt.RndvWtAu.OrderBy(Function(x) x.AUSEQ)
                Dim lAttributeEntity As RndvAu = New Navigable.NavigableRndvWtAu(Session, lAtt, True).RndvAu
                Dim lAttributeDTO As AttributeDTO = GetAssociatedAttributeEntity(lAttributeEntity, lAtt)

                ' Every DTO is stamped with the requested parent id and version taken from the
                ' arguments, not from the link entity.
                lAttributeDTO.ParentId = aWorksheetTypeId
                lAttributeDTO.ParentVersion = aWorksheetTypeVersion
                lAttributes.Add(lAttributeDTO)
            Next

            ' The result is already built in memory, so further query operators applied by callers
            ' run over this list and not against the database.
            Return lAttributes.AsQueryable()
        End Function

        <Log()>
        Protected Friend Overrides Function GetUpdatedState(ByVal aEntityObject As Object) As Attribute.AttributeAuditDetails
            Dim lDetails As New Attribute.AttributeAuditDetails

            lDetails.What = What.WorksheetTypeAttributeMasterDataUpdated.GetDescription

            Return lDetails
        End Function

        <Log()>
        Protected Friend Overrides Function GetAddedState(ByVal aEntityObject As Object) As Attribute.AttributeAuditDetails
            Dim lDetails As New Attribute.AttributeAuditDetails

            lDetails.What = What.WorksheetTypeAttributeMasterDataAdded.GetDescription

            Return lDetails
        End Function

        <Log()>
        Protected Friend Overrides Function GetDeletedState(ByVal aEntityObject As Object) As Attribute.AttributeAuditDetails
            Dim lDetails As New Attribute.AttributeAuditDetails

            lDetails.What = What.WorksheetTypeAttributeMasterDataDeleted.GetDescription

            Return lDetails
        End Function

        <Log()>
        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvWt) As Decimal
            Dim lRndvWtAu As List(Of RndvWtAu)

            ' Local also contains links that have been added to the context but not yet saved.
            ' Including them keeps sequence numbers unique when several attributes are added
            ' before a single save.
            lRndvWtAu = Session.Context.RndvWtAu.Local.Where(Function(aX) aX.WT = aParentInstance.WT AndAlso aX.VERSION = aParentInstance.VERSION).ToList()

            ' Saved rows are appended, so a tracked row can appear twice; only the maximum is
            ' used, so duplicates do not change the result.
            lRndvWtAu.AddRange((From aX In Session.Context.RndvWtAu
                                Where aX.WT = aParentInstance.WT _
                    AndAlso aX.VERSION = aParentInstance.VERSION).ToList())

            ' A worksheet type version with no linked attributes starts numbering at 1.
            If Not lRndvWtAu.Any() Then Return 1

            ' For example, existing AUSEQ values of 1, 2 and 5 give a next sequence number of 6;
            ' gaps are not filled.
            Return lRndvWtAu.Select(Function(aX) aX.AUSEQ).Max() + 1
        End Function

    End Class
End Namespace
