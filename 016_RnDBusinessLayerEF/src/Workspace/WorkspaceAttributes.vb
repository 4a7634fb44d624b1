' Manages the attributes linked to a workspace through RndvWpAu rows. It reads them as DTOs
' ordered by sequence, and adds or removes them through the generic AttributeBase. It also
' supplies, through overrides, the audit details and sequence numbers that the base asks for.
' Reading walks the workspace's links, resolves each attribute definition, maps it, adds the
' per-workspace data and then fills value lists for the whole set. The three audit overrides share
' GetAuditDetails, which records the workspace's short description.
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.ResourceManagers

Namespace Workspace
    Public Class WorkspaceAttributes
        Inherits AttributeBase(Of RndvWpAu, RndvWp)
        Implements BusinessLayer.Interfaces.Workspace.IWorkspaceAttributes

        Friend Sub New(aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Retrieve the Attribute List(Header) associated with an Workspace
        ''' </summary>
        ''' <param name="aWorkspaceId">Id of the Workspace</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Overloads Function GetHeaders(aWorkspaceId As Decimal?) As IQueryable(Of AttributeDTO) Implements BusinessLayer.Interfaces.Workspace.IWorkspaceAttributes.GetHeaders
            ' An unknown workspace id ends the call with a BusinessException instead of returning
            ' an empty list.
            Dim lWorkspace = Session.Context.RndvWp.FindFast(Session.Context, aWorkspaceId)
            If IsNothing(lWorkspace) Then
                Throw New BusinessException(GetTranslatedException("NoWorkspace"))
            End If
            Dim lAttributesHeadersList = New List(Of AttributeDTO)()
            For Each wpAu As RndvWpAu In lWorkspace.RndvWpAu
                ' A link whose attribute definition cannot be resolved is treated as a data
                ' inconsistency, not skipped. One broken link therefore makes the whole call fail.
                Dim attribute = New NavigableRndvWpAu(Session, wpAu, True).RndvAu
                If IsNothing(attribute) Then
                    Throw New InconsistencyException(String.Format(GetTranslatedException("AttributeNotFound")))
                End If
                Dim attributeHeader = New AttributeDTO()
                ' The attribute definition is mapped first. ParentId, Sequence (from AUSEQ) and
                ' Value are then taken from the workspace link, so these per-workspace fields
                ' override anything the mapper set.
                CustomMapper.Map(attribute, attributeHeader)
                attributeHeader.ParentId = aWorkspaceId
                attributeHeader.Sequence = wpAu.AUSEQ
                attributeHeader.Value = wpAu.Value
                attributeHeader = FormatAttributeValueIfPossible(attributeHeader)
                lAttributesHeadersList.Add(attributeHeader)
            Next
            ' Value lists are filled once for the complete list, after every header has been
            ' built.
            FillValueList(lAttributesHeadersList)
            ' Headers are sorted by Sequence, so links with AUSEQ 3, 1, 2 come back as 1, 2, 3.
            ' AsQueryable wraps the in-memory list, so any further query the caller adds runs
            ' against this list and not against the database.
            Return lAttributesHeadersList.OrderBy(Function(x) x.Sequence).AsQueryable()
        End Function

        ''' <summary>
        ''' The updated, added and deleted overrides differ only in the What text. If the object is
        ''' not an RndvWpAu, Values stays unset but What is still filled.
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As BusinessLayer.EF.Attribute.AttributeAuditDetails
            Dim lAttributeAuditDetails As New BusinessLayer.EF.Attribute.AttributeAuditDetails

            Dim lEntityAu = TryCast(aEntityObject, RndvWpAu)

            If Not IsNothing(lEntityAu) Then
                lAttributeAuditDetails.Values = GetAuditDetails(lEntityAu)
            End If

            lAttributeAuditDetails.What = What.WpAttribute_Updated.GetDescription()
            Return lAttributeAuditDetails
        End Function

        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As BusinessLayer.EF.Attribute.AttributeAuditDetails
            Dim lAttributeAuditDetails As New BusinessLayer.EF.Attribute.AttributeAuditDetails

            Dim lEntityAu = TryCast(aEntityObject, RndvWpAu)

            If Not IsNothing(lEntityAu) Then
                lAttributeAuditDetails.Values = GetAuditDetails(lEntityAu)
            End If

            lAttributeAuditDetails.What = What.WpAttribute_Added.GetDescription()

            Return lAttributeAuditDetails
        End Function

        Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As BusinessLayer.EF.Attribute.AttributeAuditDetails
            Dim lAttributeAuditDetails As New BusinessLayer.EF.Attribute.AttributeAuditDetails

            Dim lEntityAu = TryCast(aEntityObject, RndvWpAu)

            If Not IsNothing(lEntityAu) Then
                lAttributeAuditDetails.Values = GetAuditDetails(lEntityAu)
            End If

            lAttributeAuditDetails.What = What.WpAttribute_Removed.GetDescription()
            Return lAttributeAuditDetails
        End Function

        ''' <summary>
        ''' Rows tracked in the context (Local) and rows already in the database are combined, so
        ''' attributes added but not yet saved still raise the next number. For example, saved AUSEQ
        ''' 1 and 2 plus one pending 3 give 4, and a workspace with no attributes gives 1. A row
        ''' present in both sources is counted twice, but this does not change the maximum.
        ''' </summary>
        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvWp) As Decimal
            Dim lAttributes As List(Of RndvWpAu) = Session.Context.RndvWpAu.Local.Where(Function(aX) aX.WP = aParentInstance.WP).ToList()
            lAttributes.AddRange(Session.Context.RndvWpAu.Where(Function(aX) aX.WP = aParentInstance.WP).ToList())
            If Not lAttributes.Any() Then
                GetSequenceNumber = 1
            Else
                GetSequenceNumber = lAttributes.Select(Function(aX) aX.AUSEQ).Max() + 1
            End If

        End Function


        ''' <summary>
        ''' Adds an Attribute to an Workspace
        ''' </summary>
        ''' <param name="aAttributeDTO"></param>
        ''' <remarks></remarks>
        Public Sub AssignAttribute(ByVal aAttributeDTO As AttributeDTO) Implements BusinessLayer.Interfaces.Workspace.IWorkspaceAttributes.AssignAttribute
            ' The DTO's ParentId identifies the target workspace, and that workspace must exist
            ' before the base class adds the link.
            Dim lEntityWorkspace = Session.Context.RndvWp.FindFast(Session.Context, aAttributeDTO.ParentId)

            If IsNothing(lEntityWorkspace) Then
                Throw New BusinessException(GetTranslatedException("NoWorkspace"))
            End If

            AddAttribute(aAttributeDTO, lEntityWorkspace)
        End Sub


        ''' <summary>
        ''' Remove an Attribute from an workspace
        ''' </summary>
        ''' <param name="aAttributeDTO"></param>
        ''' <remarks></remarks>
        Public Sub DeleteAttribute(ByVal aAttributeDTO As AttributeDTO) Implements BusinessLayer.Interfaces.Workspace.IWorkspaceAttributes.DeleteAttribute
            ' No workspace lookup happens here; the base class removes the link using only the
            ' DTO.
            RemoveAttribute(aAttributeDTO)
        End Sub

#Region "Methods"

        Private Function GetAuditDetails(aRndvWpAu As RndvWpAu) As Dictionary(Of String, Object)
            Dim lValues = New Dictionary(Of String, Object)
            ' The workspace is found through the link's WP, and its SHORT_DESC is stored under the
            ' key WP_SHORT_DESC as the only audit value.
            Dim lRndvWp As RndvWp = Session.Context.RndvWp.FindFast(Session.Context, aRndvWpAu.WP)
            lValues.Add("WP_SHORT_DESC", lRndvWp.SHORT_DESC)
            Return lValues
        End Function

#End Region

    End Class
End Namespace
