' Reads and audits the attribute rows attached to an info profile inside a workflow template
' version. GetHeaders filters the RndvWfTpIpAu view by template, info profile and sequence, orders
' the rows by AUSEQ and maps them to AttributeDTOs. It then enriches them through the base class's
' Attributes and FillValueList. The three state overrides build audit records for updated, added
' and removed rows, each tagged with the info profile's short description. GetSequenceNumber hands
' out the next AUSEQ for a parent, looking at both unsaved and stored rows.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace WorkflowTemplate
Friend Class WorkflowTemplateInfoProfileAttributes

    Inherits RnD.BusinessLayer.EF.Attribute.AttributeBase(Of RndvWfTpIpAu, RndvWfTpIp)
    Implements IWorkflowTemplateInfoProfileAttributes

    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Friend Function GetHeaders(ByVal aWorkflowTemplateId As Decimal?, ByVal aWorkflowTemplateVersion As Decimal?, ByVal aInfoProfileId As Decimal?, ByVal aInfoProfileVersion As Decimal?, ByVal aInfoProfileSequence As Decimal?) As IQueryable(Of AttributeDTO) Implements IWorkflowTemplateInfoProfileAttributes.GetHeaders
        Dim lWorkflowTemplateInfoProfileAttributes As List(Of AttributeDTO)
        ' ToList runs the query once. The description and value-list steps and the returned
        ' IQueryable then all work on this in-memory list rather than issuing new database
        ' queries.
        lWorkflowTemplateInfoProfileAttributes = (From lUvWtipau As RndvWfTpIpAu In Me.Session.Context.RndvWfTpIpAu
                                                  Where lUvWtipau.WF_TP = aWorkflowTemplateId AndAlso
                                                        lUvWtipau.WF_TP_VERSION = aWorkflowTemplateVersion AndAlso
                                                        lUvWtipau.IP = aInfoProfileId AndAlso
                                                        lUvWtipau.IP_VERSION = aInfoProfileVersion AndAlso
                                                        lUvWtipau.SEQ = aInfoProfileSequence
                                                  Order By lUvWtipau.AUSEQ).Select(CustomMapper.RndvWfTpIpAu_DtoCompiled).ToList

        ' Descriptions are filled before value lists, and both steps work on the same list that is
        ' returned.
        Me.Attributes.TryPopulateDescriptions(lWorkflowTemplateInfoProfileAttributes)
        FillValueList(lWorkflowTemplateInfoProfileAttributes.AsQueryable)
        Return lWorkflowTemplateInfoProfileAttributes.AsQueryable
    End Function


    ''' <summary>
    ''' If the object is not an RndvWfTpIpAu, Values keeps whatever the new AttributeAuditDetails
    ''' holds by default, and only What is set.
    ''' </summary>
    Protected Friend Overrides Function GetUpdatedState(ByVal aEntityObject As Object) As RnD.BusinessLayer.EF.Attribute.AttributeAuditDetails
        Dim lAttributeAuditDetails As New RnD.BusinessLayer.EF.Attribute.AttributeAuditDetails
        Dim lvwWf_tp_Ip_Ie_au = TryCast(aEntityObject, RndvWfTpIpAu)
        If Not IsNothing(lvwWf_tp_Ip_Ie_au) Then
            Dim lAuditDetails As Dictionary(Of String, Object) = GetAuditDetails(lvwWf_tp_Ip_Ie_au)
            lAttributeAuditDetails.Values = lAuditDetails
        End If
        lAttributeAuditDetails.What = What.WorkflowTemplateInfoProfileAttributeUpdated.GetDescription
        Return lAttributeAuditDetails
    End Function

    Protected Friend Overrides Function GetAddedState(ByVal aEntityObject As Object) As RnD.BusinessLayer.EF.Attribute.AttributeAuditDetails
        Dim lAttributeAuditDetails As New RnD.BusinessLayer.EF.Attribute.AttributeAuditDetails
        Dim lvwWf_tp_Ip_Ie_au = TryCast(aEntityObject, RndvWfTpIpAu)
        If Not IsNothing(lvwWf_tp_Ip_Ie_au) Then
            Dim lAuditDetails As Dictionary(Of String, Object) = GetAuditDetails(lvwWf_tp_Ip_Ie_au)
            lAttributeAuditDetails.Values = lAuditDetails
        End If
        lAttributeAuditDetails.What = What.WorkflowTemplateInfoProfileAttributeAdded.GetDescription
        Return lAttributeAuditDetails
    End Function

    ''' <summary>
    ''' Mirrors GetUpdatedState and GetAddedState; only the What description differs.
    ''' </summary>
    Protected Friend Overrides Function GetDeletedState(ByVal aEntityObject As Object) As RnD.BusinessLayer.EF.Attribute.AttributeAuditDetails
        Dim lAttributeAuditDetails As New RnD.BusinessLayer.EF.Attribute.AttributeAuditDetails
        Dim lvwWf_tp_Ip_Ie_au As RndvWfTpIpAu = TryCast(aEntityObject, RndvWfTpIpAu)
        If Not IsNothing(lvwWf_tp_Ip_Ie_au) Then
            Dim lAuditDetails As Dictionary(Of String, Object) = GetAuditDetails(lvwWf_tp_Ip_Ie_au)
            lAttributeAuditDetails.Values = lAuditDetails
        End If
        lAttributeAuditDetails.What = What.WorkflowTemplateInfoProfileAttributeRemoved.GetDescription
        Return lAttributeAuditDetails
    End Function

    Protected Overrides Function GetSequenceNumber(ByVal aParentInstance As RndvWfTpIp) As Decimal
        Dim lNewSequence As Decimal
        Dim lVwWf_tp_Ip_Au As List(Of RndvWfTpIpAu)

        ' Local holds entities the context is tracking, including added rows not yet saved.
        ' Without it, two attributes added in one session could receive the same number.
        lVwWf_tp_Ip_Au = Me.Session.Context.RndvWfTpIpAu.Local.Where(Function(aX) aX.WF_TP = aParentInstance.WF_TP AndAlso
                                                                         aX.WF_TP_VERSION = aParentInstance.VERSION AndAlso
                                                                         aX.IP = aParentInstance.IP).ToList
        ' Stored rows are added as well. A row that is both tracked and stored appears twice,
        ' which is harmless because only the maximum is used. The filter ignores IP_VERSION and
        ' SEQ, so numbering runs across every row for this template version and info profile.
        lVwWf_tp_Ip_Au.AddRange((From aX In Me.Session.Context.RndvWfTpIpAu Where aX.WF_TP = aParentInstance.WF_TP AndAlso
                                                                     aX.WF_TP_VERSION = aParentInstance.VERSION AndAlso
                                                                     aX.IP = aParentInstance.IP).ToList)

        ' Example: stored AUSEQ values 1 and 3 plus an unsaved 4 give 5; with no rows at all the
        ' result is 1.
        If Not lVwWf_tp_Ip_Au.Any Then
            lNewSequence = 1
        Else
            lNewSequence = lVwWf_tp_Ip_Au.Select(Function(aX) aX.AUSEQ).Max + 1
        End If
        Return lNewSequence
    End Function


    Private Function GetAuditDetails(aRndvIpIeAu As RndvWfTpIpAu) As Dictionary(Of String, Object)
        Dim lAuditDetails As New Dictionary(Of String, Object)
        Dim lInfoProfileHeaders As IQueryable(Of InfoProfileHeaderDTO) = (From lUvIp As RndvIp In Me.Session.Context.RndvIp Where lUvIp.IP = aRndvIpIeAu.IP).Select(CustomMapper.RndvIp_Dto)
        ' Picks the header with the highest ObjectVersion across all versions of this info
        ' profile; for versions 1, 2 and 3 it takes version 3. When no RndvIp row matches,
        ' FirstOrDefault yields Nothing.
        Dim lInfoProfileHeader As InfoProfileHeaderDTO = lInfoProfileHeaders.Where(Function(x) x.ObjectVersion.Value = lInfoProfileHeaders.Max(Function(y) y.ObjectVersion.Value)).FirstOrDefault
        lAuditDetails.Add("IP_SHORT_DESC", lInfoProfileHeader.ShortDescription)
        Return lAuditDetails
    End Function

End Class
End Namespace
