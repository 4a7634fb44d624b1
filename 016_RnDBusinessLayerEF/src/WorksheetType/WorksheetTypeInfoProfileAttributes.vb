' Reads and audits the attribute rows attached to an info profile inside a worksheet type, using
' RndvWtIpAu as the attribute entity and RndvWtIp as its parent in AttributeBase. GetHeaders
' filters by the five key values and orders by attribute sequence. It then maps the rows to DTOs
' and adds descriptions and value lists. The three audit overrides share one shape: cast the
' entity, look up its info profile short description through getAuditDetails, and tag the action.
' GetSequenceNumber hands out the next attribute sequence from both tracked and stored rows.
Imports System.Data.Entity
Imports System.Data.SqlClient
Imports AutoMapper
Imports Microsoft.VisualBasic.FileIO
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace WorksheetType

Friend Class WorksheetTypeInfoProfileAttributes
    Inherits AttributeBase(Of RndvWtIpAu, RndvWtIp)
    Implements IWorksheetTypeInfoProfileAttributes

    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' The query is materialized with ToList before enrichment, so the returned IQueryable runs
    ''' over an in-memory list; any further filtering a caller adds runs in memory, not in the
    ''' database.
    ''' </summary>
    Friend Function GetHeaders(aWorksheetTypeId As Decimal?, aWorksheetTypeVersion As Decimal?, aInfoProfileId As Decimal?, aInfoProfileVersion As Decimal?, aInfoProfileSequence As Decimal?) As IQueryable(Of AttributeDTO) Implements IWorksheetTypeInfoProfileAttributes.GetHeaders

        Dim lAttributes As List(Of AttributeDTO) = Session.Context().RndvWtIpAu _
                                                           .Where(Function(lUvWtipau) lUvWtipau.WT = aWorksheetTypeId _
                                                           AndAlso lUvWtipau.VERSION = aWorksheetTypeVersion _
                                                           AndAlso lUvWtipau.IP = aInfoProfileId _
                                                           AndAlso lUvWtipau.IP_VERSION = aInfoProfileVersion _
                                                           AndAlso lUvWtipau.SEQ = aInfoProfileSequence) _
                                                           .OrderBy(Function(lUvWtipau) lUvWtipau.AUSEQ) _
                                                           .Select(CustomMapper.RndvWtIpAu_DtoCompiled) _
                                                           .ToList()

        ' Descriptions and value lists are filled on the list already loaded, and FillValueList is
        ' handed a queryable over that same list, which is then returned.
        Attributes.TryPopulateDescriptions(lAttributes)
        FillValueList(lAttributes.AsQueryable())

        Return lAttributes.AsQueryable()

    End Function

    ''' <summary>
    ''' If the object is not a RndvWtIpAu, Values keeps whatever the new AttributeAuditDetails
    ''' holds, but What is still set, so an audit entry is produced either way.
    ''' </summary>
    Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails

        Dim lAuditDetails As AttributeAuditDetails = New AttributeAuditDetails

        Dim lRndvWtIpAu As RndvWtIpAu = TryCast(aEntityObject, RndvWtIpAu)
        If Not IsNothing(lRndvWtIpAu) Then
            lAuditDetails.Values = getAuditDetails(lRndvWtIpAu)
        End If

        lAuditDetails.What = What.W_IP_ATTRIBUTE_UPDATED.GetDescription()
        Return lAuditDetails
    End Function

    Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails

        Dim lAuditDetails As AttributeAuditDetails = New AttributeAuditDetails

        Dim lRndvWtIpAu As RndvWtIpAu = TryCast(aEntityObject, RndvWtIpAu)
        If Not IsNothing(lRndvWtIpAu) Then
            lAuditDetails.Values = getAuditDetails(lRndvWtIpAu)
        End If

        lAuditDetails.What = What.W_IP_ATTRIBUTE_ADDED.GetDescription()
        Return lAuditDetails
    End Function

    Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails

        Dim lAuditDetails As AttributeAuditDetails = New AttributeAuditDetails

        Dim lRndvWtIpAu As RndvWtIpAu = TryCast(aEntityObject, RndvWtIpAu)
        If Not IsNothing(lRndvWtIpAu) Then
            lAuditDetails.Values = getAuditDetails(lRndvWtIpAu)
        End If

        lAuditDetails.What = What.W_IP_ATTRIBUTE_DELETED.GetDescription()
        Return lAuditDetails
    End Function


    ''' <summary>
    ''' Local adds tracked rows not yet saved, so a second attribute added before SaveChanges does
    ''' not reuse a sequence. Rows in both sources appear twice, which does not change Max. Example:
    ''' stored AUSEQ 1 and 2 plus a pending 3 gives 4; no rows gives 1. The filter ignores
    ''' IP_VERSION and SEQ, so numbering is shared across them.
    ''' </summary>
    Protected Overrides Function GetSequenceNumber(aParentInstance As RndvWtIp) As Decimal
        Dim allAttributes = Session.Context.RndvWtIpAu.Local.Where(Function(aX) aX.WT = aParentInstance.WT AndAlso aX.VERSION = aParentInstance.VERSION AndAlso aX.IP = aParentInstance.IP).ToList()
        allAttributes.AddRange(Session.Context.RndvWtIpAu.Where(Function(aX) aX.WT = aParentInstance.WT AndAlso aX.VERSION = aParentInstance.VERSION AndAlso aX.IP = aParentInstance.IP).ToList())
        If Not allAttributes.Any() Then Return 1

        Return allAttributes.Select(Function(aX) aX.AUSEQ).Max() + 1
    End Function


    Private Function getAuditDetails(ByVal alRndvWtIpAu As RndvWtIpAu) As Dictionary(Of String, Object)
        Dim lValues As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

        Dim lIPHeader As InfoProfileHeaderDTO
        ' The -1 case takes the row flagged active rather than matching a version number.
        If alRndvWtIpAu.IP_VERSION = -1 Then
            'get the most recent version..
            lIPHeader = Session.Context().RndvIp.Where(Function(lUvIp) lUvIp.IP = alRndvWtIpAu.IP AndAlso
                                          lUvIp.ACTIVE = NullableBool.True) _
                             .Select(CustomMapper.RndvIp_Dto) _
                             .FirstOrDefault()
        Else
            lIPHeader = Session.Context().RndvIp.Where(Function(lUvIp) lUvIp.IP = alRndvWtIpAu.IP AndAlso
                                          lUvIp.VERSION = alRndvWtIpAu.IP_VERSION) _
                             .Select(CustomMapper.RndvIp_Dto) _
                             .FirstOrDefault()
        End If
        ' When neither lookup finds a row, the fallback picks the row with the highest
        ' ObjectVersion among all versions of the info profile.
        If IsNothing(lIPHeader) Then

            'we do have a foreign key to the uv_ip view so there is no way this should happen, unless no visibility to ip
            'return latest version
            Dim lDummyIP = Session.Context().RndvIp.Where(Function(lUvIp) lUvIp.IP = alRndvWtIpAu.IP).Select(CustomMapper.RndvIp_Dto)
            lIPHeader = lDummyIP.Where(Function(x) x.ObjectVersion.Value = lDummyIP.Max(Function(y) y.ObjectVersion.Value)).FirstOrDefault()

        End If

        ' The key is added in every case; its value is Nothing when no header could be found at
        ' all.
        lValues.Add("IP_SHORT_DESC", If(IsNothing(lIPHeader), Nothing, lIPHeader.ShortDescription))

        Return lValues

    End Function

End Class
End Namespace
