' Manages the attributes attached to one info-profile entry of a sample type version, using
' AttributeBase with RndvStIpAu rows as the attributes and RndvStIp rows as their parent.
' GetHeaders reads one entry's attributes in AUSEQ order and maps them to DTOs, then fills their
' descriptions and value lists in memory. The three audit-state overrides share getAuditDetails,
' which records the info profile's short description next to an added, updated or removed label.
' New attribute sequence numbers are worked out from both tracked and stored rows.
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports System.Transactions
Imports System.Collections.Generic

Namespace SampleType
    Public Class SampleTypeInfoProfileAttributes
        Inherits AttributeBase(Of RndvStIpAu, RndvStIp)
        Implements ISampleTypeInfoProfileAttributes

        Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region " Properties "

#End Region

#Region " Methods "

        Friend Function GetHeaders(aSampleTypeId As [Decimal]?, aSampleTypeVersion As [Decimal]?, aInfoProfileId As [Decimal]?, aInfoProfileVersion As [Decimal]?, aInfoProfileSequence As [Decimal]?) As IQueryable(Of AttributeDTO) Implements ISampleTypeInfoProfileAttributes.GetHeaders
            ' ToList runs the query before descriptions and value lists are filled, so both steps
            ' work on materialized DTOs, and the returned IQueryable wraps that in-memory list
            ' rather than the database.
            Dim lResult = (
                From lUvstau In Session.Context.RndvStIpAu
                Where lUvstau.ST = aSampleTypeId _
                    AndAlso lUvstau.VERSION = aSampleTypeVersion _
                    AndAlso lUvstau.IP = aInfoProfileId _
                    AndAlso lUvstau.IP_VERSION = aInfoProfileVersion _
                    AndAlso lUvstau.SEQ = aInfoProfileSequence
                Order By lUvstau.AUSEQ
                Select lUvstau
            ).Select(Common.CustomMapper.RndvStIpAu_DtoCompiled).ToList()
            Attributes.TryPopulateDescriptions(lResult)
            Me.FillValueList(lResult)
            Return lResult.AsQueryable()
        End Function

        Protected Friend Overrides Function GetUpdatedState(aEntityObject As [Object]) As AttributeAuditDetails
            Dim lResult = New AttributeAuditDetails()
            Dim lRndvStIpAu = TryCast(aEntityObject, RndvStIpAu)
            ' An argument that is Nothing or not an RndvStIpAu still yields a result with What
            ' set, but Values is left as constructed.
            If Not IsNothing(lRndvStIpAu) Then
                lResult.Values = getAuditDetails(lRndvStIpAu)
            End If
            lResult.What = What.SampleTypeInfoProfileAttributeUpdated.GetDescription()
            Return lResult
        End Function

        Protected Friend Overrides Function GetAddedState(aEntityObject As [Object]) As AttributeAuditDetails
            Dim lResult = New AttributeAuditDetails()
            Dim lRndvStIpAu = TryCast(aEntityObject, RndvStIpAu)
            If Not IsNothing(lRndvStIpAu) Then
                lResult.Values = getAuditDetails(lRndvStIpAu)
            End If
            lResult.What = What.SampleTypeInfoProfileAttributeAdded.GetDescription()
            Return lResult
        End Function

        Protected Friend Overrides Function GetDeletedState(aEntityObject As [Object]) As AttributeAuditDetails
            Dim lResult = New AttributeAuditDetails()
            Dim lRndvStIpAu = TryCast(aEntityObject, RndvStIpAu)
            If Not IsNothing(lRndvStIpAu) Then
                lResult.Values = getAuditDetails(lRndvStIpAu)
            End If
            lResult.What = What.SampleTypeInfoProfileAttributeRemoved.GetDescription()
            Return lResult
        End Function

        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvStIp) As Decimal
            ' Local holds tracked rows, including ones added but not yet saved, so an attribute
            ' added earlier in the same session counts toward the next number. A row that is both
            ' tracked and stored appears twice, which leaves the maximum unchanged. The filter
            ' matches ST, VERSION, IP and SEQ but not IP_VERSION.
            Dim lRndvStIpAus = Session.Context.RndvStIpAu.Local.Where(Function(aX) aX.ST = aParentInstance.ST AndAlso aX.VERSION = aParentInstance.VERSION AndAlso aX.IP = aParentInstance.IP AndAlso aX.SEQ = aParentInstance.SEQ).ToList()
            lRndvStIpAus.AddRange(Session.Context.RndvStIpAu.Where(Function(aX) aX.ST = aParentInstance.ST AndAlso aX.VERSION = aParentInstance.VERSION AndAlso aX.IP = aParentInstance.IP AndAlso aX.SEQ = aParentInstance.SEQ).ToList())

            If Not lRndvStIpAus.Any Then
                Return 1D
            End If

            ' Example: existing AUSEQ values 1, 2 and 4 give 5. Gaps are not reused.
            Return lRndvStIpAus.Select(Function(aX) aX.AUSEQ).Max() + 1D
        End Function

        Private Function getAuditDetails(aRndvStIpAu As RndvStIpAu) As Dictionary(Of String, Object)
            Dim lResult As New Dictionary(Of String, Object)
            Dim lInfoProfile As InfoProfileHeaderDTO

            ' An IP_VERSION of -1 takes whichever version of the info profile is flagged active,
            ' instead of one fixed version.
            If aRndvStIpAu.IP_VERSION = -1D Then
                lInfoProfile = (From lUvIp In Session.Context.RndvIp Where lUvIp.IP = aRndvStIpAu.IP _
                                    AndAlso lUvIp.ACTIVE = NullableBool.True).Select(Common.CustomMapper.RndvIp_Dto).FirstOrDefault
            Else
                lInfoProfile = (From lUvIp In Session.Context.RndvIp Where lUvIp.IP = aRndvStIpAu.IP _
                                    AndAlso lUvIp.VERSION = aRndvStIpAu.IP_VERSION).Select(Common.CustomMapper.RndvIp_Dto).FirstOrDefault
            End If

            ' Fallback when no version matched: among all versions of the same IP, the one with
            ' the highest ObjectVersion is chosen.
            If lInfoProfile Is Nothing Then
                Dim lInfoProfiles = (From lUvIp In Session.Context.RndvIp Where lUvIp.IP = aRndvStIpAu.IP).Select(Common.CustomMapper.RndvIp_Dto)
                lInfoProfile = lInfoProfiles.Where(Function(x) x.ObjectVersion.Value = lInfoProfiles.Max(Function(y) y.ObjectVersion.Value)).FirstOrDefault
            End If

            ' The audit values for every action hold this one entry, the info profile's short
            ' description.
            lResult.Add("IP_SHORT_DESC", lInfoProfile.ShortDescription)
            Return lResult
        End Function

#End Region

    End Class
End Namespace
