' Manages the attribute rows attached to one info profile inside a request template, built on a
' generic attribute base that is typed by the attribute entity and its parent row. GetHeaders
' reads the rows from the database context and turns them into DTOs with descriptions and value
' lists. The added, updated and deleted audit overrides share one helper that records the info
' profile's short description. The sequence override numbers a new row after the highest one
' already known for its parent.
Imports System.Linq.Expressions
Imports PostSharp.Serialization
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace RequestTemplate

    Friend Class RequestTemplateInfoProfileAttributes
        Inherits AttributeBase(Of RndvRtIpAu, RndvRtIp)
        Implements IRequestTemplateInfoProfileAttributes
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function GetHeaders(aRequestTemplateId As Decimal?, aRequestTemplateVersion As Decimal?, aInfoProfileId As Decimal?,
    aInfoProfileVersion As Decimal?, aInfoProfileSequence As Decimal?) As IQueryable(Of AttributeDTO) Implements IRequestTemplateInfoProfileAttributes.GetHeaders
            ' Rows must match all five keys and are ordered by AUSEQ. They are mapped to
            ' AttributeDTO and materialised into a list, so the steps below work on objects in
            ' memory.
            Dim lRndvRtIpAuDTOs As List(Of AttributeDTO) = (From lUvrtipau In Me.Session.Context.RndvRtIpAu Where lUvrtipau.RT = aRequestTemplateId AndAlso lUvrtipau.VERSION = aRequestTemplateVersion AndAlso lUvrtipau.IP = aInfoProfileId AndAlso lUvrtipau.IP_VERSION = aInfoProfileVersion AndAlso lUvrtipau.SEQ = aInfoProfileSequence Order By lUvrtipau.AUSEQ).Select(CustomMapper.RndvRtIpAu_DtoCompiled).ToList
            ' Both helpers receive the same list that is returned, so any values they fill in
            ' reach the caller.
            Me.Attributes.TryPopulateDescriptions(lRndvRtIpAuDTOs)
            FillValueList(lRndvRtIpAuDTOs)
            ' The query has already run, so operators a caller adds to this IQueryable run in
            ' memory, not against the database.
            Return lRndvRtIpAuDTOs.AsQueryable
        End Function

        ''' <summary>
        ''' If the entity is not a RndvRtIpAu, Values stays unset but What is still filled.
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
            Dim lAuditDetails As New AttributeAuditDetails
            Dim lRndvRtIpAu As RndvRtIpAu = TryCast(aEntityObject, RndvRtIpAu)
            If Not IsNothing(lRndvRtIpAu) Then
                lAuditDetails.Values = GetAuditDetails(lRndvRtIpAu)
            End If

            lAuditDetails.What = What.RndvRtIpAuUpdated.GetDescription
            Return lAuditDetails
        End Function

        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
            Dim lAuditDetails As New AttributeAuditDetails
            Dim lRndvRtIpAu As RndvRtIpAu = TryCast(aEntityObject, RndvRtIpAu)
            If Not IsNothing(lRndvRtIpAu) Then
                lAuditDetails.Values = GetAuditDetails(lRndvRtIpAu)
            End If

            lAuditDetails.What = What.RndvRtIpAuAdded.GetDescription
            Return lAuditDetails
        End Function

        Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
            Dim lAuditDetails As New AttributeAuditDetails
            Dim lRndvRtIpAu As RndvRtIpAu = TryCast(aEntityObject, RndvRtIpAu)
            If Not IsNothing(lRndvRtIpAu) Then
                lAuditDetails.Values = GetAuditDetails(lRndvRtIpAu)
            End If

            lAuditDetails.What = What.RndvRtIpAuDeleted.GetDescription
            Return lAuditDetails
        End Function

        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvRtIp) As Decimal
            ' Tracked rows, including added ones not yet saved, are combined with database rows. A
            ' row found in both places is counted twice, which does not change the maximum. The
            ' filter ignores IP_VERSION and SEQ.
            Dim lRndvRtIpAus As List(Of RndvRtIpAu) = Me.Session.Context.RndvRtIpAu.Local.Where(Function(aX) aX.RT = aParentInstance.RT AndAlso aX.VERSION = aParentInstance.VERSION AndAlso aX.IP = aParentInstance.IP).ToList
            lRndvRtIpAus.AddRange(Me.Session.Context.RndvRtIpAu.Where(Function(aX) aX.RT = aParentInstance.RT AndAlso
                                  aX.VERSION = aParentInstance.VERSION AndAlso
                                  aX.IP = aParentInstance.IP).ToList)
            ' For example, no rows gives 1, and existing AUSEQ values 1, 2 and 5 give 6.
            If Not lRndvRtIpAus.Any Then
                Return 1
            Else
                Return lRndvRtIpAus.Select(Function(aX) aX.AUSEQ).Max + 1
            End If
        End Function

        Private Function GetAuditDetails(aRndvRtIpAu As RndvRtIpAu) As Dictionary(Of String, Object)
            Dim lFormAuDetails As New Dictionary(Of String, Object)
            Dim lRndvIpDto As InfoProfileHeaderDTO
            ' When IP_VERSION is -1, the version whose ACTIVE flag is 1 is used. Otherwise the
            ' exact IP_VERSION is looked up.
            If aRndvRtIpAu.IP_VERSION = -1 Then
                lRndvIpDto = (From lUvIp In Me.Session.Context.RndvIp Where lUvIp.IP = aRndvRtIpAu.IP AndAlso CInt(lUvIp.ACTIVE) = CInt(1) Select lUvIp).Select(CustomMapper.RndvIp_Dto).FirstOrDefault
            Else
                lRndvIpDto = (From lUvIp In Me.Session.Context.RndvIp Where lUvIp.IP = aRndvRtIpAu.IP AndAlso lUvIp.VERSION = aRndvRtIpAu.IP_VERSION Select lUvIp).Select(CustomMapper.RndvIp_Dto).FirstOrDefault
            End If

            ' If no version matched, the version with the highest ObjectVersion for that IP is
            ' used.
            If lRndvIpDto Is Nothing Then
                Dim lIps As IQueryable(Of InfoProfileHeaderDTO) = (From lUvIp In Me.Session.Context.RndvIp Where lUvIp.IP = aRndvRtIpAu.IP Select lUvIp).Select(CustomMapper.RndvIp_Dto)
                lRndvIpDto = lIps.Where(Function(x) x.ObjectVersion.Value = lIps.Max(Function(y) y.ObjectVersion.Value)).FirstOrDefault
            End If

            ' If the IP has no rows at all, Nothing is stored under IP_SHORT_DESC.
            lFormAuDetails.Add("IP_SHORT_DESC", lRndvIpDto?.ShortDescription)
            Return lFormAuDetails
        End Function
    End Class
End Namespace
