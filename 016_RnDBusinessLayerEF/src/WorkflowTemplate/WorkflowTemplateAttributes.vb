' Exposes the attributes linked to a workflow template, identified by template id and version,
' through the shared attribute base. GetHeaders turns stored links into AttributeDTO rows, the
' audit overrides supply the text recorded for each change, and GetSequenceNumber numbers new
' links, all through the session's context.
Imports AutoMapper
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces

Namespace WorkflowTemplate
    Public Class WorkflowTemplateAttributes
        Inherits AttributeBase(Of RndvWfTpAu, RndvWfTp)
        Implements IWorkflowTemplateAttributes
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' The list is built in memory before being returned as a queryable, so later operators run
        ''' against objects, not the database.
        ''' </summary>
        Friend Shadows Function GetHeaders(aWorkflowTemplateId As Decimal?,
                                           aWorkflowTemplateVersion As Decimal?) As IQueryable(Of AttributeDTO) _
            Implements IWorkflowTemplateAttributes.GetHeaders

            Dim lParentInstance = Session.Context.RndvWfTp.FindFast(Session.Context, aWorkflowTemplateId, aWorkflowTemplateVersion)
            If lParentInstance Is Nothing Then
                ' An unknown id and version pair raises a translated error instead of giving an
                ' empty result.
                Throw New Global.RnD.Common.Exceptions.BusinessException(GetTranslatedException("WorkflowTemplateNotFound"))
            End If
            Dim lResultList As List(Of AttributeDTO) = New List(Of AttributeDTO)

            ' Ordering by AUSEQ makes rows follow the numbers handed out by GetSequenceNumber.
            For Each lAs In lParentInstance.RndvWfTpAu.OrderBy(Function(x) x.AUSEQ)
                Dim lAu = New NavigableRndvWfTpAu(Session, lAs, True).RndvAu
                Dim lAttribute = GetAssociatedAttributeEntity(lAu, lAs)
                lAttribute.ParentId = aWorkflowTemplateId
                lAttribute.ParentVersion = aWorkflowTemplateVersion
                lResultList.Add(lAttribute)
            Next
            Return lResultList.AsQueryable
        End Function

        Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails With {.What = EnumExtensions.GetDescription(What.WorkflowTemplateAttributeUpdated)}
        End Function

        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails With {.What = EnumExtensions.GetDescription(What.WorkflowTemplateAttributeAdded)}
        End Function

        Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails With {.What = EnumExtensions.GetDescription(What.WorkflowTemplateAttributeRemoved)}
        End Function

        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvWfTp) As Decimal
            ' Combines entities tracked by the context, including added but unsaved ones, with
            ' rows already stored; an entity found in both only repeats a value and leaves the
            ' maximum unchanged.
            Dim lAttributesCreatedOrUpdatedInSession = Session.Context.RndvWfTpAu.Local.Where(Function(aX) aX.WF_TP = aParentInstance.WF_TP AndAlso aX.WF_TP_VERSION = aParentInstance.WF_TP_VERSION).ToList()
            lAttributesCreatedOrUpdatedInSession.AddRange(Session.Context.RndvWfTpAu.Where(Function(aX) (aX.WF_TP = aParentInstance.WF_TP AndAlso aX.WF_TP_VERSION = aParentInstance.WF_TP_VERSION)).ToList())
            If Not lAttributesCreatedOrUpdatedInSession.Any() Then
                Return 1
            End If
            ' For example, stored sequences 1 and 2 plus an unsaved link with 3 give 4.
            Return lAttributesCreatedOrUpdatedInSession.Select(Function(aX) aX.AUSEQ).Max + 1
        End Function
    End Class
End Namespace
