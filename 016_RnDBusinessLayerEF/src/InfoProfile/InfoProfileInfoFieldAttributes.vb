' Reads and audits the attributes attached to one info field inside one info profile version,
' using the generic attribute base with RndvIpIeAu rows under RndvIpIe parents. GetHeaders filters
' rows by the five-part key, maps them to AttributeDTO and then enriches the list. The three
' audit-state overrides share one pattern: cast the entity, record the info field's short
' description, and tag the kind of change. GetSequenceNumber picks the next attribute sequence
' from both unsaved and stored rows.
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace InfoProfile
  Public Class InfoProfileInfoFieldAttributes : Inherits AttributeBase(Of RndvIpIeAu, RndvIpIe) : Implements IInfoProfileInfoFieldAttributes

    Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

    Friend Shadows Function GetHeaders(ByVal aInfoProfileId As Decimal?, ByVal aInfoProfileVersion As Decimal?, _
                                       ByVal aInfoFieldId As Decimal?, ByVal aInfoFieldVersion As Decimal?, _
                                       ByVal aInfoFieldSequence As Decimal?) As IEnumerable(Of AttributeDTO) Implements IInfoProfileInfoFieldAttributes.GetHeaders

      Dim lQuery = (From lUvipieau In Session.Context.RndvIpIeAu Where lUvipieau.IP = aInfoProfileId AndAlso _
                                                                       lUvipieau.VERSION = aInfoProfileVersion AndAlso _
                                                                       lUvipieau.IE = aInfoFieldId AndAlso _
                                                                       lUvipieau.IE_VERSION = aInfoFieldVersion AndAlso _
                                                                       lUvipieau.SEQ = aInfoFieldSequence)


      ' Ordering by AUSEQ before the projection makes the DTO list follow attribute sequence;
      ' ToList runs the query once, so later steps work on an in-memory list.
      Dim lItems As List(Of AttributeDTO) = lQuery.OrderBy(Function(lUvipieau) lUvipieau.AUSEQ).Select(CustomMapper.RndvIpIeAu_DtoCompiled).ToList
      ' Descriptions and value lists are filled in place on the materialized list.
      Attributes.TryPopulateDescriptions(lItems)

      FillValueList(lItems)

      ' The returned queryable wraps the in-memory list, so further queries on it do not reach the
      ' database.
      Return lItems.AsQueryable
    End Function

    Protected Friend Overrides Function GetUpdatedState(ByVal aEntityObject As Object) As AttributeAuditDetails
      Dim lAttributeAuditDetails As New AttributeAuditDetails()

      ' TryCast gives Nothing for any other entity type; then Values stays unset and only What is
      ' filled in.
      Dim lRndvIpIeAu As RndvIpIeAu = TryCast(aEntityObject, RndvIpIeAu)

      If lRndvIpIeAu IsNot Nothing Then
        lAttributeAuditDetails.Values = GetAuditDetails(lRndvIpIeAu)
      End If

      lAttributeAuditDetails.What = What.AttributeUpdated.GetDescription

      Return lAttributeAuditDetails
    End Function

    Protected Friend Overrides Function GetAddedState(ByVal aEntityObject As Object) As AttributeAuditDetails

      Dim lAttributeAuditDetails As New AttributeAuditDetails()

      Dim lRndvIpIeAu As RndvIpIeAu = TryCast(aEntityObject, RndvIpIeAu)

      If lRndvIpIeAu IsNot Nothing Then
        lAttributeAuditDetails.Values = GetAuditDetails(lRndvIpIeAu)
      End If

      lAttributeAuditDetails.What = What.AttributeAdded.GetDescription

      Return lAttributeAuditDetails
    End Function

    Protected Friend Overrides Function GetDeletedState(ByVal aEntityObject As Object) As AttributeAuditDetails

      Dim lAttributeAuditDetails As New AttributeAuditDetails()

      Dim lRndvIpIeAu As RndvIpIeAu = TryCast(aEntityObject, RndvIpIeAu)

      If lRndvIpIeAu IsNot Nothing Then
        lAttributeAuditDetails.Values = GetAuditDetails(lRndvIpIeAu)
      End If

      lAttributeAuditDetails.What = What.AttributeDeleted.GetDescription

      Return lAttributeAuditDetails
    End Function

    Protected Overrides Function GetSequenceNumber(ByVal aParentInstance As RndvIpIe) As Decimal
      ' Local holds entities tracked by this context, including added rows not yet saved, so
      ' pending attributes count toward the next number.
      Dim lUvipieau = Session.Context.RndvIpIeAu.Local.Where(Function(aX) aX.IP = aParentInstance.IP AndAlso aX.VERSION = aParentInstance.VERSION AndAlso _
                                                      aX.IE = aParentInstance.IE AndAlso aX.SEQ = aParentInstance.SEQ).ToList


      ' Stored rows are appended; a row both loaded and stored appears twice, which leaves Max
      ' unchanged.
      lUvipieau.AddRange(Session.Context.RndvIpIeAu.Where(Function(aX) aX.IP = aParentInstance.IP AndAlso aX.VERSION = aParentInstance.VERSION AndAlso _
                                                      aX.IE = aParentInstance.IE AndAlso aX.SEQ = aParentInstance.SEQ).ToList)

      ' With no rows for this parent, numbering starts at 1; otherwise the highest AUSEQ plus one,
      ' e.g. stored 1 and 2 plus an unsaved 3 gives 4.
      If Not lUvipieau.Any Then
        Return 1
      Else
        Return lUvipieau.Select(Function(aX) aX.AUSEQ).Max() + 1
      End If

    End Function

    Private Function GetAuditDetails(ByVal aRndvIpIeAu As RndvIpIeAu) As Dictionary(Of String, Object)

      Dim lAuditDictionary As New Dictionary(Of String, Object)

      ' Each call builds a fresh definition object and looks up the header by info field id and
      ' version.
      Dim lInfoFieldDTO As InfoFieldDTO = New InfoFieldDefinition.InfoFieldDefinition(Session).GetHeader(aRndvIpIeAu.IE, aRndvIpIeAu.IE_VERSION)

      ' A missing header is recorded as an empty description instead of failing.
      Dim lInfoFieldBusinessAreaDesc As String = If(lInfoFieldDTO IsNot Nothing, lInfoFieldDTO.ShortDescription, String.Empty)

      lAuditDictionary.Add("IE_SHORT_DESC", lInfoFieldBusinessAreaDesc)

      Return lAuditDictionary
    End Function

  End Class
End Namespace
