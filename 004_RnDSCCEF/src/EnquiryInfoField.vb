' Loads, creates and updates the info fields that belong to an enquiry's info cards, translating
' between RndvEnIi rows and info field DTOs. Reading starts in GetLazy, which finds the card row,
' and continues in GetInfoFields. That method maps each field and, depending on display type,
' attaches either a parameter spec set grid (with its layout, spec set and formulas) or a
' component list, then lets card-level helpers complete the whole list. CreateInfoField builds a
' new row from the field definition, the info profile entry and the default settings, seeds its
' value from the parent template, adds it to the context and creates its dependent grid or
' component list. Update compares new and old DTOs and writes through UpdateInfoField only when
' they differ; helper objects are built on first access, the session-bound ones with this
' instance's Session.
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ModelAssemblers
Imports RnD.BusinessLayer.EF.ObjectsLifecycle
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.SCC.Enquiry
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Utilities
Imports RnD.SCC.EF.ModelAssemblers
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Layout
Imports System.Data.Entity
Imports RnD.Belmebex.EF.ModelAssemblers

Public Class EnquiryInfoField
  Inherits InfoFieldBase
  Implements IEnquiryInfoField

#Region " Private Properties "

  ''' <summary>
  ''' Each collaborator below stays Nothing until its property is first read; the property then
  ''' builds it, passing Session where the type takes one, and keeps it for the life of this
  ''' instance, so code should go through the properties rather than the fields.
  ''' </summary>
  Private _mInfoFieldFormulas As EnquiryInfoFieldFormulas = Nothing
  Private _mParameterSpecSetAssembler As Belmebex.EF.ModelAssemblers.ParameterSpecSetAssembler = Nothing
  Private _mEnquiryInfoFieldAssembler As EnquiryInfoFieldAssembler
  Private _mEnquiryInfoCards As IEnquiryInfoCards = Nothing
  Private _mEnquiryParameterSpecSet As EnquiryParameterSpecSet = Nothing
  Private _mInfoFieldComponentList As EnquiryInfoFieldComponentList
  Private _mLayout As RnD.BusinessLayer.EF.Layout.Layout = Nothing

  Private ReadOnly Property EnquiryInfoFieldComponentList As EnquiryInfoFieldComponentList
    Get
      If (_mInfoFieldComponentList Is Nothing) Then
        _mInfoFieldComponentList = New EnquiryInfoFieldComponentList(Session)
      End If
      Return _mInfoFieldComponentList
    End Get
  End Property

  Private ReadOnly Property EnquiryInfoCard() As EnquiryInfoCards
    Get
      If (_mEnquiryInfoCards Is Nothing) Then
        _mEnquiryInfoCards = New EnquiryInfoCards(Session)
      End If
      Return _mEnquiryInfoCards
    End Get
  End Property

  Public ReadOnly Property InfoFieldFormulas() As EnquiryInfoFieldFormulas
    Get
      If (_mInfoFieldFormulas Is Nothing) Then
        _mInfoFieldFormulas = New EnquiryInfoFieldFormulas(Session)
      End If
      Return _mInfoFieldFormulas
    End Get
  End Property

  Private ReadOnly Property EnquiryInfoFieldAssembler() As EnquiryInfoFieldAssembler
    Get
      If (_mEnquiryInfoFieldAssembler Is Nothing) Then
        _mEnquiryInfoFieldAssembler = New EnquiryInfoFieldAssembler()
      End If
      Return _mEnquiryInfoFieldAssembler
    End Get
  End Property

  Public ReadOnly Property EnquiryParameterSpecSet As EnquiryParameterSpecSet
    Get
      If (_mEnquiryParameterSpecSet Is Nothing) Then
        _mEnquiryParameterSpecSet = New EnquiryParameterSpecSet(Session)
      End If
      Return _mEnquiryParameterSpecSet
    End Get
  End Property

  Private ReadOnly Property ParameterSpecSetAssembler As Belmebex.EF.ModelAssemblers.ParameterSpecSetAssembler
    Get
      If (_mParameterSpecSetAssembler Is Nothing) Then
        _mParameterSpecSetAssembler = New Belmebex.EF.ModelAssemblers.ParameterSpecSetAssembler()
      End If
      Return _mParameterSpecSetAssembler
    End Get
  End Property

  Private ReadOnly Property Layout As RnD.BusinessLayer.EF.Layout.Layout
    Get
      If _mLayout Is Nothing Then
        _mLayout = New RnD.BusinessLayer.EF.Layout.Layout(Session)
      End If
      Return _mLayout
    End Get
  End Property
#End Region

  Public Sub New(ByVal aSession As ISession(Of RnDConnection))
    MyBase.New(aSession)
  End Sub

  ''' <summary>
  ''' Finds the single card row for the enquiry and card node; SingleOrDefault throws if more than
  ''' one row matches. With no matching card the caller gets an empty sequence, never Nothing, and
  ''' because the result wraps an in-memory list any further query on it runs in memory rather than
  ''' against the database.
  ''' </summary>
  Public Function GetLazy(ByVal aEnquiry As Decimal, ByVal aInfoCardNodeNumber As Decimal) As IQueryable(Of InfoFieldFullDTO) Implements IEnquiryInfoField.GetLazy

    Dim lRndvEnIc As RndvEnIc = Session.Context.RndvEnIc.SingleOrDefault(Function(lRndvEnIcs) lRndvEnIcs.EN = aEnquiry AndAlso lRndvEnIcs.ICNODE = aInfoCardNodeNumber)

    If lRndvEnIc Is Nothing Then
      Return New List(Of InfoFieldFullDTO)().AsQueryable()
    End If

    Return GetInfoFields(lRndvEnIc).AsQueryable()
  End Function

  Friend Function GetInfoFields(ByVal aEnquiryInfoCard As RndvEnIc) As List(Of InfoFieldFullDTO)
    ' A field belongs to the card only when enquiry, card id and card node all match; ToList
    ' fetches them all before the loop, so the per-field lookups below work over a fixed list.
    Dim lEnquiryInfoFields As List(Of RndvEnIi) = Session.Context.RndvEnIi.Where(Function(infoField) infoField.EN.Equals(aEnquiryInfoCard.EN) AndAlso infoField.IC.Equals(aEnquiryInfoCard.IC) AndAlso infoField.ICNODE.Equals(aEnquiryInfoCard.ICNODE)).ToList()
    Dim lInfoFields As New List(Of InfoFieldFullDTO)
    MessageService.SendMessage(LocalizationService.GetExceptionTranslation("Messages", "GetInfoFields"))

    For Each lEnquiryInfoField As RndvEnIi In lEnquiryInfoFields

      Dim lInfoFieldDTO As InfoFieldFullDTO = EnquiryInfoFieldAssembler.Map(lEnquiryInfoField)

      ' The grid must be mapped first, because the layout details, spec set and formulas below all
      ' read from ParameterSpecSetGrid or from the DTO it was attached to.
      If lInfoFieldDTO.DisplayType = DisplayType.ParameterProfileGrid Then
        lInfoFieldDTO.ParameterSpecSetGrid = ParameterSpecSetAssembler.Map(lEnquiryInfoField)


        Dim lPPSGLayout As Decimal = lInfoFieldDTO.ParameterSpecSetGrid.Layout
        Dim lPPSGLayoutVersion As Decimal = lInfoFieldDTO.ParameterSpecSetGrid.LayoutVersion
        lInfoFieldDTO.ParameterSpecSetGrid.LayoutDetails = Layout.GetLayoutDetailsBasedOnId(lPPSGLayout)

        'get spec set
        lInfoFieldDTO.ParameterSpecSetGrid.SpecSet = EnquiryParameterSpecSet.GetAll(lInfoFieldDTO.ParameterSpecSetGrid).ToList()

        'get cf
        lInfoFieldDTO.CalculationFormulas = InfoFieldFormulas.GetAll(lInfoFieldDTO).ToList()

      End If

      ' Component list fields get a component list built from their definition's layout and the
      ' card's components; other display types keep only the plain mapped values.
      If (lInfoFieldDTO.DisplayType = DisplayType.ComponentList) Then
        GetComponentListInformation(lInfoFieldDTO, aEnquiryInfoCard, lEnquiryInfoField)
      End If

      lInfoFields.Add(lInfoFieldDTO)
    Next

    ' These run once over the finished list rather than per field, so every field, grids and
    ' component lists included, gets the extra properties and value lists.
    EnquiryInfoCard().PopulateAdditionalInfofieldProperties(lInfoFields)
    EnquiryInfoCard.FillValueList(lInfoFields)

    Return lInfoFields
  End Function

  ''' <summary>
  ''' Standard properties are written only when the comparison finds a difference, but component
  ''' lists are always passed to UpdateComponents with the new and old lists, even when nothing else
  ''' changed.
  ''' </summary>
  Friend Overrides Sub Update(ByVal aNewInfoFieldDTO As InfoFieldDTO, ByVal aOldInfoFieldDTO As InfoFieldDTO)

    UpdateInfoFieldStandardProperties(aNewInfoFieldDTO, aOldInfoFieldDTO)

    If aNewInfoFieldDTO.DisplayType = DisplayType.ComponentList Then
      EnquiryInfoFieldComponentList.UpdateComponents(aNewInfoFieldDTO, aNewInfoFieldDTO.ComponentList, aOldInfoFieldDTO.ComponentList)
    End If

  End Sub

  ''' <summary>
  ''' Builds and stores a new field row for the card. Display settings come from the info profile
  ''' entry unless it leaves them unspecified, in which case the field definition supplies them; the
  ''' row starts with ALLOW_MODIFY Inherit and ACTIVE Undefined.
  ''' </summary>
  Friend Overrides Function CreateInfoField(ByVal aInfoCardStub As InfoCardStub, ByVal aInfoFieldDefinition As RndvIe, ByVal aInfoProfileInfoField As RndvIpIe, ByVal aInfoFieldNodeNumber As Decimal, ByVal aDefaultSettings As RndvObjects, ByVal aInfoFieldDefinitionVersion As Decimal) As InfoFieldFullDTO
    Dim lNewInfoField = New RndvEnIi()

    With lNewInfoField
      .IINODE = aInfoFieldNodeNumber
      .II_SHORT_DESC = aInfoFieldDefinition.SHORT_DESC
      .LOG_HS = aDefaultSettings.LOG_HS
      .LC = If(Not aInfoFieldDefinition.SC_LC.HasValue, aDefaultSettings.DEF_LC, aInfoFieldDefinition.SC_LC)
      .II = aInfoProfileInfoField.IE
      .IE_VERSION = aInfoFieldDefinitionVersion
      .EN = aInfoCardStub.ParentId
      .IC = aInfoCardStub.ID
      .ICNODE = aInfoCardStub.NodeNumber
      .POS_X = aInfoProfileInfoField.POS_X
      .POS_Y = aInfoProfileInfoField.POS_Y
      .ALLOW_MODIFY = AllowModify.Inherit
      .ACTIVE = NullableBool.Undefined
      ' Example: profile MANDATORY NotSpecified with definition MANDATORY True gives the row True,
      ' while profile False overrides a definition True. DSP_TITLE follows the same rule, with a
      ' Nothing or empty title standing for unspecified.
      .IS_PROTECTED = If(aInfoProfileInfoField.IS_PROTECTED = ThreeState.NotSpecified, aInfoFieldDefinition.IS_PROTECTED, aInfoProfileInfoField.IS_PROTECTED)
      .MANDATORY = If(aInfoProfileInfoField.MANDATORY = ThreeState.NotSpecified, aInfoFieldDefinition.MANDATORY, aInfoProfileInfoField.MANDATORY)
      .HIDDEN = If(aInfoProfileInfoField.HIDDEN = ThreeState.NotSpecified, aInfoFieldDefinition.HIDDEN, aInfoProfileInfoField.HIDDEN)
      .DSP_TITLE = If(String.IsNullOrEmpty(aInfoProfileInfoField.DSP_TITLE), aInfoFieldDefinition.DSP_TITLE, aInfoProfileInfoField.DSP_TITLE)
      .COMMENT_REQUIRED = aInfoFieldDefinition.COMMENT_REQUIRED
      .DSP_LEN = aInfoProfileInfoField.DSP_LEN
      .DSP_ROWS = aInfoProfileInfoField.DSP_ROWS
      .DSP_TP = aInfoFieldDefinition.DSP_TP
      .CALC_FORMULA = aInfoProfileInfoField.CALC_FORMULA
      .IDENTIFIER = aInfoProfileInfoField.IDENTIFIER

      'set infofield lifecycle version
      If (Not aInfoFieldDefinition.LC.HasValue OrElse Not aInfoFieldDefinition.LC_VERSION.HasValue) Then
        Throw New BusinessException(GetTranslatedException("InfoFieldLifeCycle"))
      End If
      ' The active lifecycle version is looked up once per lifecycle id and kept in the session
      ' cache, so later fields sharing that lifecycle reuse it without another query.
      Dim lLcVersion = Session.Cache.LifeCycleVersionCache.GetOrAdd(aInfoFieldDefinition.LC.Value, Function() VersionValidator.GetActiveVersion(Of RndvLc)(aInfoFieldDefinition.LC.Value, -1D))
      .LC_VERSION = lLcVersion
    End With

    ' The default comes from the parent template's entry for this card and field; FirstOrDefault
    ' takes the first row if several match, and with none the value columns stay unset.
    Dim lDefaultSpecSetValue As RndvSpIi = Session.Context.RndvSpIi.FirstOrDefault(Function(SpIi) SpIi.SP = aInfoCardStub.ParentTemplate AndAlso SpIi.SP_VERSION = aInfoCardStub.ParentTemplateVersion AndAlso SpIi.IC = aInfoCardStub.ID AndAlso SpIi.II = aInfoProfileInfoField.IE)
    If Not (lDefaultSpecSetValue Is Nothing) Then
      lNewInfoField.IIVALUE = lDefaultSpecSetValue.IIVALUE
      lNewInfoField.IIVALUEF = lDefaultSpecSetValue.IIVALUEF
    End If

    ' The row is added first; the grid or component list below is then built from it and from the
    ' same template entry.
    Session.Context.RndvEnIi.AddFast(Session.Context, lNewInfoField)

    ' Dependent spec set or component list rows are created only when the template held an entry;
    ' a field without one gets neither.
    If (Not lDefaultSpecSetValue Is Nothing) Then
      Select Case (lNewInfoField.DSP_TP)
        Case DisplayType.ParameterProfileGrid
          EnquiryParameterSpecSet.CreateInfoFieldParameterSpecSet(aInfoProfileInfoField, lNewInfoField, lDefaultSpecSetValue)
        Case DisplayType.ComponentList
          EnquiryInfoFieldComponentList.CreateComponentList(lDefaultSpecSetValue, lNewInfoField)
      End Select
    End If

    ' The creation event carries the definition version as extra data.
    InsertEvent(lNewInfoField, EventType.InfoFieldCreated, New CustomKeyValuePair(Of String, Object)() _
    {New CustomKeyValuePair(Of String, Object)("IE_VERSION", lNewInfoField.IE_VERSION)})

    Dim lNewInfoFieldDTO = New InfoFieldFullDTO
    ' The returned DTO is mapped fresh from the stored row, so it reflects every column set above.
    Return EnquiryInfoFieldAssembler.Map(lNewInfoField)
  End Function

  Friend Overrides Function UpdateInfoField(ByVal aInfoFieldStub As InfoFieldStub, ByVal aComparisonResult As ComparisonResult) As InfoFieldDTO
    ' The row is located by four keys: enquiry, card, card node and field node. A missing row
    ' raises an ArgumentException rather than a business error.
    Dim lEnquiryInfoField As RndvEnIi = Session.Context.RndvEnIi.[FindFast](Session.Context, aInfoFieldStub.ParentId, aInfoFieldStub.InfoCard,
                                                                   aInfoFieldStub.InfoCardNodeNumber, aInfoFieldStub.InfoFieldNodeNumber)

    If lEnquiryInfoField Is Nothing Then
      Throw New ArgumentException(String.Format(Constants.CustomConstants.Culture, "Info Field which we want to update was not found!"))
    End If

    Dim lOldInfoField = EnquiryInfoFieldAssembler.Map(lEnquiryInfoField)

    RnD.BusinessLayer.EF.ExtensionMethods.ExtensionMethods.SetObjectDifferenceOnly(aComparisonResult, lOldInfoField)

    'Update new info field as a local object
    Dim lNewInfoField = lOldInfoField

    CustomMapper.Map(lNewInfoField, aInfoFieldStub)

    'update info field    
    EnquiryInfoFieldAssembler.Map(aInfoFieldStub, lEnquiryInfoField)
    InsertEvent(lEnquiryInfoField, EventType.InfoFieldUpdated)
    CustomMapper.Map(aInfoFieldStub, lNewInfoField)

    Return lNewInfoField
  End Function

  ''' <summary>
  ''' The layout is the first one linked to the field's definition, or the default value when the
  ''' definition has none.
  ''' </summary>
  ''' <summary>
  ''' A changed value needs a comment when the stored field requires one and already held a
  ''' non-blank value; the first field without one is reported.
  ''' </summary>
  Friend Overrides Sub CheckCommentRequired(aInfoFields As List(Of InfoFieldFullDTO), aParentId As Decimal?)
    ' All stored fields of the enquiry are read once without change tracking and matched in
    ' memory. aParentId and each incoming field's key values must be set, since .Value throws on
    ' Nothing.
    Dim lStoredInfoFields = Me.Session.Context.RndvEnIi.Where(Function(x) x.EN = aParentId.Value).AsNoTracking.ToList
    ' Only incoming fields with a blank comment can fail; a field that carries a comment passes
    ' whatever its value.
    For Each lInfoField In aInfoFields.Where(Function(x) String.IsNullOrWhiteSpace(x.Comment))
      Dim lStored = lStoredInfoFields.SingleOrDefault(Function(x) x.IC = lInfoField.InfoCard.Value AndAlso x.ICNODE = lInfoField.InfoCardNodeNumber.Value AndAlso
                                                          x.II = lInfoField.ID.Value AndAlso x.IINODE = lInfoField.InfoFieldNodeNumber.Value)
      ' Example: stored COMMENT_REQUIRED True, stored value "5", incoming value "6" and no comment
      ' make the exception name the field. A blank stored value, an unchanged value or a field
      ' with no stored row passes.
      If lStored IsNot Nothing AndAlso lStored.COMMENT_REQUIRED = NullableBool.True AndAlso Not String.IsNullOrWhiteSpace(lStored.IIVALUE) AndAlso
         lStored.IIVALUE <> lInfoField.InfoFieldValue Then
        Throw New BusinessException(String.Format(GetTranslatedException("InfoFieldComment"), lInfoField.ShortDescription))
      End If
    Next
  End Sub

  ''' <summary>
  ''' The value the parent template (the specification version the enquiry is made from) holds for
  ''' this info field; empty when it holds none.
  ''' </summary>
  Protected Overrides Function GetInfoFieldDefaultValue(aInfoFieldDefinition As RndvIe, aParentId As Decimal, aParentTemplateId As Decimal, aParentTemplateVersion As Decimal) As String
    Dim lTemplateInfoField As RndvSpIi = Session.Context.RndvSpIi.FirstOrDefault(Function(x) x.SP = aParentTemplateId AndAlso x.SP_VERSION = aParentTemplateVersion AndAlso x.II = aInfoFieldDefinition.IE)
    Return If(lTemplateInfoField?.IIVALUE, String.Empty)
  End Function

  ''' <summary>
  ''' An enquiry's info fields hold no documents (the model has no document link for RndvEnIi), so
  ''' both lists are empty.
  ''' </summary>
  Friend Overrides Sub AttachDocuments(ByRef lInfoFieldDto As InfoFieldDTO, Optional aHeadersOnly As Boolean = False)
    lInfoFieldDto.Documents = New List(Of DocumentDTO)
    lInfoFieldDto.DocumentHeaders = New List(Of DocumentHeaderDTO)
  End Sub

  ''' <summary>
  ''' The component list is rebuilt from scratch each time. Its format is copied from the field, and
  ''' its components are read by the card's enquiry and card node together with the field DTO.
  ''' </summary>
  Private Sub GetComponentListInformation(ByRef aEnquiryInfoFieldDTO As InfoFieldFullDTO, ByVal aEnquiryInfoCard As RndvEnIc, ByVal aEnquiryInfoField As RndvEnIi)
    aEnquiryInfoFieldDTO.ComponentList = New ComponentListFullDTO()
    Dim lComponentListDTO As ComponentListFullDTO = aEnquiryInfoFieldDTO.ComponentList
    lComponentListDTO.Layout = aEnquiryInfoField.RndvIe.RndvIeLy.Select(Function(x) x.LY).FirstOrDefault()
    aEnquiryInfoFieldDTO.ComponentList.Format = aEnquiryInfoFieldDTO.Format
    aEnquiryInfoFieldDTO.ComponentList.LayoutDetails = Layout.GetLayoutDetailsBasedOnId(aEnquiryInfoFieldDTO.ComponentList.Layout)
    aEnquiryInfoFieldDTO.ComponentList.Components = EnquiryInfoFieldComponentList.GetComponentList(aEnquiryInfoCard.EN, aEnquiryInfoCard.ICNODE, aEnquiryInfoFieldDTO)
  End Sub

  ''' <summary>
  ''' Compares using the comparer configured for InfoFieldDTO. With no differences nothing is
  ''' written and no event is raised; otherwise the new DTO is mapped onto a fresh stub and passed,
  ''' with the differences, to UpdateInfoField.
  ''' </summary>
  Private Sub UpdateInfoFieldStandardProperties(aNewInfoFieldDTO As InfoFieldDTO, aOldInfoFieldDTO As InfoFieldDTO)
    Dim lObjectsComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(InfoFieldDTO))
    Dim lDifferences As ComparisonResult = lObjectsComparer.Compare(aNewInfoFieldDTO, aOldInfoFieldDTO)

    If (lDifferences.Differences.Any()) Then
      Dim lNewInfoFieldStub = New InfoFieldStub()
      CustomMapper.Map(aNewInfoFieldDTO, lNewInfoFieldStub)
      UpdateInfoField(lNewInfoFieldStub, lDifferences)
    End If
  End Sub
End Class
