Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Public Class DynamicAttributeUtils

    ''' <summary>
    ''' Gets the infofield dynamic attribute configurations for parameter.
    ''' </summary>
    ''' <param name="Session">The session.</param>
    ''' <param name="aInfoProfileId">The info profile identifier.</param>
    ''' <param name="aInfoProfielVersion">The info profile version.</param>
    ''' <param name="aInfoFieldId">The information field identifier.</param>
    ''' <param name="aParamId">The parameter identifier.</param>
    ''' <param name="aParamSeq">The parameter sequence.</param>
    ''' <param name="aLayoutId">The layout identifier.</param>
    Public Shared Function GetInfoFieldDynamicAttributeConfigurationsForParameter(
        Session As ISession(Of RnD.Model.EF.RnDConnection),
         aInfoProfileId As Decimal,
        aInfoProfielVersion As Decimal,
        aInfoFieldId As Decimal,
         aParamId As Decimal,
        aParamSeq As Decimal,
        aLayoutId As Decimal) As List(Of Decimal)

        Dim dynamicAttributes = GetDynamicAttributesForParameter(GetConfigSpecSetsOfInfofield(Session, aInfoProfileId, aInfoProfielVersion, aInfoFieldId), aParamId, aParamSeq, aLayoutId)
        ' Only the attribute ids of the layout's rows are returned; their SEQ values are dropped.
        Return dynamicAttributes.Select(Function(x) x.AU).ToList
    End Function

    ''' <summary>
    ''' Gets the possible dynamic attributes for parameter.
    ''' </summary>
    ''' <param name="Session">The session.</param>
    ''' <param name="aInfoField">The information field.</param>
    ''' <param name="aParamId">The parameter identifier.</param>
    ''' <param name="aParamSeq">The parameter sequence.</param>
    Public Shared Function GetPossibleDynamicAttributesForParameter(
       Session As ISession(Of RnD.Model.EF.RnDConnection),
        aInfoField As InfoFieldDTO,
         aParamId As Decimal,
       aParamSeq As Decimal) As List(Of Stubs.PPSGDynamicAttributeStub)

        ' Requires InfoCard, InfoCardVersion and ID to hold values, because reading .Value on an
        ' empty one throws.
        Dim dynamicAttributeRelationIds = GetPossibleDynamicAttributes(Session, aInfoField.InfoCard.Value, aInfoField.InfoCardVersion.Value, aInfoField.ID.Value, aParamId, aParamSeq)
        ' Rows from every layout are included here, unlike GetDynamicAttributesForParameter, which
        ' keeps only one layout.
        Return dynamicAttributeRelationIds.Select(Function(x) New Stubs.PPSGDynamicAttributeStub() With {.AU_ID = x.AU, .SEQ = x.SEQ}).ToList
    End Function

    ''' <summary>
    ''' Gets the dynamic attribute order number.
    ''' </summary>
    ''' <param name="aLayout">The layout.</param>
    Public Shared Function GetDynamicAttributeOrderNumber(aLayout As LayoutDetailDTO) As Decimal
        ' Parses the text after the last "@", so a column type such as "DA_x@3" gives 3. Without
        ' an "@", the whole column type is parsed. A non-numeric tail makes Decimal.Parse throw
        ' FormatException, and the parse follows the current culture.
        Return Decimal.Parse(aLayout.ColumnType.Split("@"c).Last)
    End Function

    ''' <summary>
    ''' Gets the ip ie configuration.
    ''' </summary>
    ''' <param name="Session">The session.</param>
    ''' <param name="aInfoProfileId">The info profile identifier.</param>
    ''' <param name="aInfoProfielVersion">The info profile version.</param>
    ''' <param name="aInfoFieldId">The information field identifier.</param>
    Private Shared Function GetIpIeConfiguration(
        Session As ISession(Of RnD.Model.EF.RnDConnection),
        aInfoProfileId As Decimal,
        aInfoProfielVersion As Decimal,
        aInfoFieldId As Decimal) As Global.RnD.Model.EF.RndvIpIe

        ' Filters by profile and version, sorts by SEQ, then narrows to the field, so the
        ' lowest-SEQ row for this field wins when a profile version lists the field more than
        ' once. Returns Nothing when the field is not in that profile version.
        Return Session.Context.RndvIpIe _
                 .Where(Function(x) x.IP = aInfoProfileId AndAlso x.VERSION = aInfoProfielVersion) _
                 .OrderBy(Function(x) x.SEQ) _
                 .Where(Function(x) x.IE = aInfoFieldId) _
                 .FirstOrDefault
    End Function

    ''' <summary>
    ''' Gets the possible ipie da rels.
    ''' </summary>
    ''' <param name="Session">The session.</param>
    ''' <param name="aInfoProfileId">The info profile identifier.</param>
    ''' <param name="aInfoProfileVersion">The info profile version.</param>
    ''' <param name="aInfoFieldId">The information field identifier.</param>
    ''' <param name="aParamId">The parameter identifier.</param>
    ''' <param name="aParamSeq">The parameter sequence.</param>
    Private Shared Function GetPossibleDynamicAttributes(
        Session As ISession(Of RnD.Model.EF.RnDConnection),
        aInfoProfileId As Decimal,
        aInfoProfileVersion As Decimal,
        aInfoFieldId As Decimal,
        aParamId As Decimal,
        aParamSeq As Decimal) As List(Of Global.RnD.Model.EF.RndvIpIePsDa)

        Dim infoFieldSpecSet = GetInfoFieldSpecSetConfiguration(Session, aInfoProfileId, aInfoProfileVersion, aInfoFieldId, aParamId, aParamSeq)

        ' A missing field configuration or spec set yields an empty list rather than Nothing.
        If infoFieldSpecSet Is Nothing Then
            Return New List(Of Global.RnD.Model.EF.RndvIpIePsDa)
        Else
            Return infoFieldSpecSet.RndvIpIePsDa.ToList
        End If
    End Function

    ''' <summary>
    ''' Gets the information field spec set configuration.
    ''' </summary>
    ''' <param name="Session">The session.</param>
    ''' <param name="aInfoProfileId">The info profile identifier.</param>
    ''' <param name="aInfoProfileVersion">The info profile version.</param>
    ''' <param name="aInfoFieldId">The information field identifier.</param>
    ''' <param name="aParamId">The parameter identifier.</param>
    ''' <param name="aParamSeq">The parameter sequence.</param>
    Private Shared Function GetInfoFieldSpecSetConfiguration(
        Session As ISession(Of RnD.Model.EF.RnDConnection),
      aInfoProfileId As Decimal,
       aInfoProfileVersion As Decimal,
       aInfoFieldId As Decimal,
       aParamId As Decimal,
       aParamSeq As Decimal) As Global.RnD.Model.EF.RndvIpIePs

        Dim configuration = GetIpIeConfiguration(Session, aInfoProfileId, aInfoProfileVersion, aInfoFieldId)
        ' Without a field configuration there are no spec sets to search, so Nothing is passed on
        ' to the caller.
        If configuration Is Nothing Then
            Return Nothing
        End If

        Dim possibleConfiguration = GetIpIePsOrGetManualAsDefault(
            configuration.RndvIpIePs.ToList,
            aParamId,
            aParamSeq)
        Return possibleConfiguration


    End Function

    ''' <summary>
    ''' Gets the ip ie ps or default.
    ''' </summary>
    ''' <param name="aSpecSets">The collection.</param>
    ''' <param name="aParamId">The parameter identifier.</param>
    ''' <param name="aParamSeq">The parameter sequence.</param>
    Private Shared Function GetIpIePsOrGetManualAsDefault(
        aSpecSets As List(Of Global.RnD.Model.EF.RndvIpIePs),
    aParamId As Decimal,
        aParamSeq As Decimal) As Global.RnD.Model.EF.RndvIpIePs

        ' An exact match on parameter and parameter sequence takes priority. Only when none exists
        ' does it fall back to the parameter's single-frequency set, whatever its sequence. Among
        ' several single-frequency sets, the first in the order of aSpecSets is used. Returns
        ' Nothing when neither lookup matches.
        Dim ipieps = aSpecSets.Where(Function(x) x.PR = aParamId AndAlso x.PR_SEQ = aParamSeq).FirstOrDefault
        If (ipieps Is Nothing) Then
            ipieps = aSpecSets.Where(Function(x) x.PR = aParamId AndAlso x.FREQ_TP = FrequencyType.Once).FirstOrDefault
        End If
        Return ipieps
    End Function

    ''' <summary>
    ''' Gets the manual ip ie ps list.
    ''' </summary>
    ''' <param name="aSpecSets">The collection.</param>
    Public Shared Function GetManualIpIePsList(
         aSpecSets As List(Of Global.RnD.Model.EF.RndvIpIePs)) As List(Of Global.RnD.Model.EF.RndvIpIePs)

        ' Returns every single-frequency set, not just the first. The fallback in
        ' GetIpIePsOrGetManualAsDefault uses the same frequency test.
        Return aSpecSets.Where(Function(x) x.FREQ_TP = FrequencyType.Once).ToList
    End Function

    ''' <summary>
    ''' Gets the config spec sets of infofield.
    ''' </summary>
    ''' <param name="Session">The session.</param>
    ''' <param name="aInfoProfileId">The info profile identifier.</param>
    ''' <param name="aInfoProfileVersion">The info profile version.</param>
    ''' <param name="aInfoFieldId">The information field identifier.</param>
    Public Shared Function GetConfigSpecSetsOfInfofield(
        Session As ISession(Of RnD.Model.EF.RnDConnection),
     aInfoProfileId As Decimal,
      aInfoProfileVersion As Decimal,
      aInfoFieldId As Decimal) As List(Of Global.RnD.Model.EF.RndvIpIePs)

        Dim configuration = GetIpIeConfiguration(Session, aInfoProfileId, aInfoProfileVersion, aInfoFieldId)
        ' Both a missing field configuration and an unloaded spec-set collection collapse to an
        ' empty list.
        If (configuration Is Nothing OrElse configuration.RndvIpIePs Is Nothing) Then
            Return New List(Of Global.RnD.Model.EF.RndvIpIePs)
        End If
        Return configuration.RndvIpIePs.ToList()
    End Function

    ''' <summary>
    ''' Gets the dynamic attribute ids for parameter.
    ''' </summary>
    ''' <param name="aConfigSpecSets">The configuration specific set.</param>
    ''' <param name="aParamId">The parameter identifier.</param>
    ''' <param name="aParamSeq">The parameter sequence.</param>
    ''' <param name="aLayoutId">The layout identifier.</param>
    ''' <param name="aDaOrderNumber">The dynamic attribute order number.</param>
    Public Shared Function GetDynamicAttributeIdsForParameter(
        aConfigSpecSets As List(Of Global.RnD.Model.EF.RndvIpIePs),
      aParamId As Decimal,
    aParamSeq As Decimal,
    aLayoutId As Decimal,
    aDaOrderNumber As Decimal) As List(Of Decimal)

        ' Narrows to the given layout first, then to rows whose SEQ equals the column's order
        ' number. Several attribute rows can share one order number, so a list is returned.
        Return GetDynamicAttributesForParameter(aConfigSpecSets, aParamId, aParamSeq, aLayoutId).
                        Where(Function(x) x.SEQ = aDaOrderNumber).
                        Select(Function(y) y.AU).ToList
    End Function

    ''' <summary>
    ''' Gets the dynamic attributes for parameter.
    ''' </summary>
    ''' <param name="aConfigSpecSets">The configuration specific set.</param>
    ''' <param name="aParamId">The parameter identifier.</param>
    ''' <param name="aParamSeq">The parameter sequence.</param>
    ''' <param name="aLayoutId">The layout identifier.</param>
    Private Shared Function GetDynamicAttributesForParameter(
        aConfigSpecSets As List(Of Global.RnD.Model.EF.RndvIpIePs),
        aParamId As Decimal,
        aParamSeq As Decimal,
        aLayoutId As Decimal) As List(Of Global.RnD.Model.EF.RndvIpIePsDa)

        Dim infoFieldSpecSet = GetIpIePsOrGetManualAsDefault(aConfigSpecSets, aParamId, aParamSeq)
        If Not infoFieldSpecSet Is Nothing Then
            ' Only attribute rows for the requested layout are kept.
            Return infoFieldSpecSet.RndvIpIePsDa.Where(Function(x) x.LY = aLayoutId).ToList
        Else
            ' No spec set was found, even through the single-frequency fallback. An empty list is
            ' returned so callers can enumerate without a null check.
            Return New List(Of Global.RnD.Model.EF.RndvIpIePsDa)
        End If
    End Function

    ''' <summary>
    ''' Checks the column if it represents a dynamic Attribute.
    ''' </summary>
    ''' <param name="lField">The column.</param>
    Public Shared Function IsDynamicAttributeColumn(lField As LayoutDetailDTO) As Boolean
        ' Case- and culture-sensitive prefix test. A Nothing ColumnType throws rather than
        ' returning False.
        Return lField.ColumnType.StartsWith("DA_")
    End Function
End Class
