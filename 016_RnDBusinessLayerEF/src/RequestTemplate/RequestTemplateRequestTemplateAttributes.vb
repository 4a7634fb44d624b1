' Reads and audits the attribute rows attached to a link between a parent request template and a
' child template, and supplies the AttributeBase overrides for this row type. GetHeaders queries
' stored rows, maps them to DTOs in attribute order, then fills in descriptions and value lists.
' The three audit-state overrides share one pattern: they cast the entity, collect values through
' GetAuditDetails, and set an added, updated or deleted label. GetSequenceNumber counts both
' tracked and stored rows, so numbers handed out earlier in the same session are taken into
' account.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.EF
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Namespace RequestTemplate

    Public Class RequestTemplateRequestTemplateAttributes
        Inherits EF.Attribute.AttributeBase(Of RndvRtRtAu, RequestTemplateRelation)
        Implements IRequestTemplateRequestTemplateAttributes

        ''' <summary>
        ''' Friend, so instances are created only inside this assembly; the session given to the
        ''' base class is the Session used by every query here.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function GetHeaders(aRequestTemplateId As Decimal, aRequestTemplateVersion As Decimal, aChildRequestTemplateId As Decimal, aChildRequestTemplateVersion As Decimal, aChildRequestTemplateSequence As Decimal?) As List(Of AttributeDTO) Implements IRequestTemplateRequestTemplateAttributes.GetHeaders
            Dim TempList As IQueryable(Of RndvRtRtAu) = Session.Context.RndvRtRtAu.Where(Function(lUvrtstau) lUvrtstau.RT = aRequestTemplateId AndAlso lUvrtstau.VERSION = aRequestTemplateVersion AndAlso lUvrtstau.RT_CHILD = aChildRequestTemplateId AndAlso lUvrtstau.RT_CHILD_VERSION = aChildRequestTemplateVersion AndAlso lUvrtstau.SEQ = aChildRequestTemplateSequence)
            ' Ordering by AUSEQ before mapping keeps the attributes in their stored sequence.
            Dim TempResult As List(Of AttributeDTO) = TempList.OrderBy(Function(lUvrtstau) lUvrtstau.AUSEQ).Select(Common.CustomMapper.RndvRtRtAu_DtoCompiled).ToList()
            ' Both steps modify the DTOs in this list in place, so descriptions are set before the
            ' value lists are filled.
            Attributes.TryPopulateDescriptions(TempResult)
            FillValueList(TempResult)
            Return TempResult.ToList()
        End Function

        Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As Attribute.AttributeAuditDetails
            Dim TempAttributeAuditDetails As New Attribute.AttributeAuditDetails()
            Dim TempEntityObject As RndvRtRtAu = TryCast(aEntityObject, RndvRtRtAu)
            ' When the object is not this row type, Values is left unset, but the What label is
            ' still filled in.
            If Not IsNothing(TempEntityObject) Then
                TempAttributeAuditDetails.Values = GetAuditDetails(TempEntityObject)
            End If
            TempAttributeAuditDetails.What = What.AuditState_RTR_UPDATED.GetDescription()
            Return TempAttributeAuditDetails
        End Function
        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As Attribute.AttributeAuditDetails
            Dim TempAttributeAuditDetails As New Attribute.AttributeAuditDetails()
            Dim TempEntityObject As RndvRtRtAu = TryCast(aEntityObject, RndvRtRtAu)
            If Not IsNothing(TempEntityObject) Then
                TempAttributeAuditDetails.Values = GetAuditDetails(TempEntityObject)
            End If
            TempAttributeAuditDetails.What = What.AuditState_RTR_ADDED.GetDescription()
            Return TempAttributeAuditDetails
        End Function
        Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As Attribute.AttributeAuditDetails
            Dim TempAttributeAuditDetails As New Attribute.AttributeAuditDetails()
            Dim TempEntityObject As RndvRtRtAu = TryCast(aEntityObject, RndvRtRtAu)
            If Not IsNothing(TempEntityObject) Then
                TempAttributeAuditDetails.Values = GetAuditDetails(TempEntityObject)
            End If
            TempAttributeAuditDetails.What = What.AuditState_RTR_DELETED.GetDescription()
            Return TempAttributeAuditDetails
        End Function
        Protected Overrides Function GetSequenceNumber(ByVal aParentInstance As RequestTemplateRelation) As Decimal
            ' Local holds entities the context already tracks, including added rows not yet saved.
            ' The filter ignores RT_CHILD_VERSION and SEQ, so numbering covers every row for this
            ' parent and child template.
            Dim lValues As List(Of RndvRtRtAu) = Session.Context.RndvRtRtAu.Local.Where(Function(aX) aX.RT = aParentInstance.RT AndAlso aX.VERSION = aParentInstance.VERSION AndAlso aX.RT_CHILD = aParentInstance.RT_CHILD).ToList()
            ' A row that is both tracked and stored appears twice, which does not change the
            ' maximum.
            lValues.AddRange(Session.Context.RndvRtRtAu.Where(Function(aX) aX.RT = aParentInstance.RT AndAlso aX.VERSION = aParentInstance.VERSION AndAlso aX.RT_CHILD = aParentInstance.RT_CHILD).ToList())
            If Not lValues.Any() Then
                Return 1
            End If

            ' Example: existing AUSEQ values 1, 2 and 5 give 6.
            Return lValues.Select(Function(aX) aX.AUSEQ).Max() + 1
        End Function

        Private Function GetAuditDetails(aRndvRtRtAu As RndvRtRtAu) As Dictionary(Of String, Object)
            Dim audit As Dictionary(Of String, Object) = New Dictionary(Of String, Object)()
            Dim lHeader As RequestTemplateHeaderDTO
            ' A child version of -1 looks up the child template's active version rather than a
            ' fixed one.
            If aRndvRtRtAu.RT_CHILD_VERSION = -1 Then
                lHeader = Session.Context.RndvRt.Where(Function(lUvRT) lUvRT.RT = aRndvRtRtAu.RT_CHILD AndAlso lUvRT.ACTIVE = NullableBool.True).Select(Common.CustomMapper.RndvRt_Dto).FirstOrDefault
            Else
                lHeader = Session.Context.RndvRt.Where(Function(lUvRT) lUvRT.RT = aRndvRtRtAu.RT_CHILD AndAlso lUvRT.VERSION = aRndvRtRtAu.RT_CHILD_VERSION).Select(Common.CustomMapper.RndvRt_Dto).FirstOrDefault
            End If
            If lHeader Is Nothing Then
                ' Used when no header was found; this falls back to the child template with the
                ' highest ObjectVersion.
                Dim lHeaders As IQueryable(Of RequestTemplateFullDTO) = Session.Context.RndvRt.Where(Function(lUvRT) lUvRT.RT = aRndvRtRtAu.RT_CHILD).Select(Common.CustomMapper.RndvRt_Dto)
                lHeader = lHeaders.Where(Function(x) x.ObjectVersion.Value = lHeaders.Max(Function(y) y.ObjectVersion.Value)).FirstOrDefault
            End If
            ' Only the child's short description is audited, and it is Nothing when no template
            ' exists.
            audit.Add("RT_CHILD_SHORT_DESC", If(lHeader Is Nothing, Nothing, lHeader.ShortDescription))

            Return audit
        End Function
    End Class
End Namespace
