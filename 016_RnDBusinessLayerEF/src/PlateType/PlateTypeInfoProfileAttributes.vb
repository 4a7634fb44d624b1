Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace PlateType
    ''' <summary>
    ''' Attributes on a plate type's info profile link, keyed by plate type, version, profile,
    ''' profile version and sequence.
    ''' </summary>
    Friend Class PlateTypeInfoProfileAttributes
        Inherits RnD.BusinessLayer.EF.Attribute.AttributeBase(Of RndvPltIpAu, RndvPltIp)
        Implements RnD.BusinessLayer.Interfaces.IPlateTypeInfoProfileAttributes


        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' The result is materialized before descriptions and value lists are filled, so those
        ''' changes persist. The returned IQueryable is in memory and does not query the database
        ''' again.
        ''' </summary>
        Friend Function GetHeaders(ByVal aPlateTypeId As Decimal?, ByVal aPlateTypeVersion As Decimal?, ByVal aInfoProfileId As Decimal?, ByVal aInfoProfileVersion As Decimal?, ByVal aInfoProfileSequence As Decimal?) As IQueryable(Of AttributeDTO) Implements RnD.BusinessLayer.Interfaces.IPlateTypeInfoProfileAttributes.GetHeaders
            '' fetch the attribute headers
            Dim lReturnValue As List(Of AttributeDTO) = (From lUvPltipau In Me.Session.Context.RndvPltIpAu Where lUvPltipau.PT = aPlateTypeId AndAlso lUvPltipau.VERSION = aPlateTypeVersion AndAlso lUvPltipau.IP = aInfoProfileId AndAlso lUvPltipau.IP_VERSION = aInfoProfileVersion AndAlso lUvPltipau.SEQ = aInfoProfileSequence Order By lUvPltipau.AUSEQ).Select(CustomMapper.RndvPltIpAu_DtoCompiled).ToList
            '' update the description to the correct language
            Me.Attributes.TryPopulateDescriptions(lReturnValue)
            ' if applicable, re-fetch the selection set items
            FillValueList(lReturnValue.AsQueryable)
            '' return value list.
            Return lReturnValue.AsQueryable
        End Function

        ''' <summary>
        ''' If the object is not an RndvPltIpAu, only What is set and Values is left unset.
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(ByVal aEntityObject As Object) As Attribute.AttributeAuditDetails
            Dim lReturnValue As New Attribute.AttributeAuditDetails
            Dim lRndvPltIpAuUpdated = TryCast(aEntityObject, RndvPltIpAu)
            If Not IsNothing(lRndvPltIpAuUpdated) Then
                '' if the entered object is not nothing,  fetch the audit log based on the existing object.
                lReturnValue.Values = Me.getAuditDetails(lRndvPltIpAuUpdated)
            End If
            '' indicate what is updated.
            lReturnValue.What = What.AttributeUpdated.GetDescription
            Return lReturnValue
        End Function

        Protected Friend Overrides Function GetAddedState(ByVal aEntityObject As Object) As Attribute.AttributeAuditDetails
            Dim lReturnValue As New Attribute.AttributeAuditDetails
            Dim lRndvPltIpAuAdded = TryCast(aEntityObject, RndvPltIpAu)
            If Not IsNothing(lRndvPltIpAuAdded) Then
                '' if the entered object is not nothing,  fetch the audit log based on the existing object.
                lReturnValue.Values = Me.getAuditDetails(lRndvPltIpAuAdded)
            End If
            '' indicate what is added.
            lReturnValue.What = What.AttributeAdded.GetDescription
            Return lReturnValue
        End Function

        Protected Friend Overrides Function GetDeletedState(ByVal aEntityObject As Object) As Attribute.AttributeAuditDetails
            Dim lReturnValue As New Attribute.AttributeAuditDetails
            Dim lRndvPltIpAuDeleted = TryCast(aEntityObject, RndvPltIpAu)
            If Not IsNothing(lRndvPltIpAuDeleted) Then
                '' if the entered object is not nothing,  fetch the audit log based on the existing object.
                lReturnValue.Values = Me.getAuditDetails(lRndvPltIpAuDeleted)
            End If
            '' indicate what is deleted.
            lReturnValue.What = What.AttributeDeleted.GetDescription
            Return lReturnValue
        End Function

        Protected Overrides Function GetSequenceNumber(ByVal aParentInstance As RndvPltIp) As Decimal
            '' Try to fetch the latest sequence in case multiple attributes have been added.
            Dim lAttributes = (From aX In Me.Session.Context.RndvPltIpAu.Local Where aX.PT = aParentInstance.PT AndAlso aX.VERSION = aParentInstance.VERSION AndAlso aX.IP = aParentInstance.IP).ToList
            ' Matching ignores IP_VERSION and SEQ, so numbering is shared across the profile on
            ' this plate type version. Example: tracked AUSEQ 1 and 3 plus stored 2 gives 4.
            lAttributes.AddRange((From aX In Me.Session.Context.RndvPltIpAu Where aX.PT = aParentInstance.PT AndAlso aX.VERSION = aParentInstance.VERSION AndAlso aX.IP = aParentInstance.IP).ToList)
            ' if we still can't determine the next, guess 1
            If Not lAttributes.Any Then Return 1
            '' return next.
            Return lAttributes.Select(Function(aX) aX.AUSEQ).Max + 1
        End Function

        ''' <summary>
        ''' Fetch (creates) the audit log record based on the current state
        ''' </summary>
        ''' <param name="alRndvPltIpAu">the subject to base the record on</param>
        ''' <returns>the audit log details</returns>
        ''' <remarks>Descriptions in dictionary should match with infoprofileheader fields from RnD.BusinessLayer.Interfaces.InfoProfileHeaderDTO</remarks>
        Private Function getAuditDetails(ByVal alRndvPltIpAu As RndvPltIpAu) As Dictionary(Of String, Object)
            Dim lReturnValue As New Dictionary(Of String, Object)
            Dim lRndvIp As RnD.BusinessLayer.Interfaces.InfoProfileHeaderDTO
            ' An IP_VERSION of -1 links to whichever profile version is currently active.
            If alRndvPltIpAu.IP_VERSION = -1 Then
                '' last version available.
                lRndvIp = (From lUvIp In Me.Session.Context.RndvIp Where lUvIp.IP = alRndvPltIpAu.IP AndAlso lUvIp.ACTIVE = NullableBool.True).Select(CustomMapper.RndvIp_Dto).FirstOrDefault
            Else
                lRndvIp = (From lUvIp In Me.Session.Context.RndvIp Where lUvIp.IP = alRndvPltIpAu.IP AndAlso lUvIp.VERSION = alRndvPltIpAu.IP_VERSION).Select(CustomMapper.RndvIp_Dto).FirstOrDefault
            End If
            '' If the info is not found, try to use the last version (this may be the case in this scenario, but the link is inactive)
            If lRndvIp Is Nothing Then
                ' The fallback takes the row with the highest version of this profile.
                Dim lInfoProfiles = (From lUvIp In Me.Session.Context.RndvIp Where lUvIp.IP = alRndvPltIpAu.IP).Select(CustomMapper.RndvIp_Dto)
                lRndvIp = lInfoProfiles.Where(Function(x) x.ObjectVersion.Value = lInfoProfiles.Max(Function(y) y.ObjectVersion.Value)).FirstOrDefault
            End If

            ' If no profile row exists for IP, lRndvIp is still Nothing here and this line throws.
            ' The key must match the InfoProfileHeaderDTO field named in the remarks.
            lReturnValue.Add("IP_SHORT_DESC", lRndvIp.ShortDescription)
            Return lReturnValue
        End Function

    End Class
End Namespace
