' Manages the info fields placed on one version of an info profile. It reads info field
' definitions for listings and layouts, and saves a profile's list of info fields by comparing the
' client's new list with its old one. Update is the save entry point: it stamps the parent key
' onto each item, assigns positions and sequences, checks identifiers, then Save calls AddOrUpdate
' for each new item and deletes the old items left unmatched. AddInfoField and UpdateInfoField
' write RndvIpIe rows and pass attributes, parameter spec set grids, formulas, spreadsheets and
' documents to helper business objects. Each helper is created lazily on the shared Session.
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.SpreadSheet
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Belmebex.ComponentList
Imports RnD.BusinessLayer.EF.Documents
Imports RnD.BusinessLayer.EF.InfoFieldDefinition
Imports System.Data.Entity
Imports System.Web.Http.OData
Imports System.Web.Http.OData.Query
Imports Ninject.Infrastructure.Language
Imports RnD.Common
Imports RnD.Common.Enums

Namespace InfoProfile
  ''' <summary>
  ''' Business object for the RndvIpIe rows of an info profile version; every query and change goes
  ''' through the inherited Session.Context.
  ''' </summary>
  Public Class InfoProfileInfoFields
    Inherits RnD.BusinessLayer.EF.Base.BusinessObject
    Implements IInfoProfileInfoFields

#Region "Constructor"
    ''' <summary>
    ''' Friend, so only code in this assembly builds it. The session given here is kept by the base
    ''' class and handed to every helper this class creates.
    ''' </summary>
    Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
      MyBase.New(aSession)
    End Sub
#End Region

#Region "Declarations"
    ''' <summary>
    ''' Backing fields for the lazy properties below; each stays Nothing until its property is first
    ''' read.
    ''' </summary>
    Dim mDynamicQuery As DynamicQueryHelper
    Dim mInfoProfileInfoFieldAttributes As InfoProfileInfoFieldAttributes
    Dim mDefinitionValueList As InfoFieldDefinitionValueList
    ''' <summary>
    ''' One factory instance serves ParameterSpecificationSet, BillOfMaterial and ComponentList;
    ''' whichever of them is read first creates it.
    ''' </summary>
    Dim mBelmebex As RnD.BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory
    Dim mInfoFieldInfoProfileFormulas As InfoProfileInfoFieldFormulas
    Dim mInfoFieldSpreadSheet As InfoFieldSpreadSheet
    Dim mDocument As Document
    Dim mAssignedDocument As AssignedDocument(Of RndvIpIeDc, RndvIpIe)
#End Region

#Region "Properties"
    ''' <summary>
    ''' Created on first read and reused afterwards, so every call on this object works through one
    ''' helper bound to the same Session.
    ''' </summary>
    Private ReadOnly Property DynamicQueryHelper() As DynamicQueryHelper
      Get
        If mDynamicQuery Is Nothing Then
          mDynamicQuery = New DynamicQueryHelper(Session)
        End If
        Return mDynamicQuery
      End Get
    End Property

    Private ReadOnly Property Attributes As InfoProfileInfoFieldAttributes
      Get
        If mInfoProfileInfoFieldAttributes Is Nothing Then
          mInfoProfileInfoFieldAttributes = New InfoProfileInfoFieldAttributes(Session)
        End If
        Return mInfoProfileInfoFieldAttributes
      End Get
    End Property

    Private ReadOnly Property DefinitionValueList As InfoFieldDefinitionValueList
      Get
        If mDefinitionValueList Is Nothing Then
          mDefinitionValueList = New InfoFieldDefinitionValueList(Session)
        End If
        Return mDefinitionValueList
      End Get
    End Property

    ''' <summary>
    ''' Shares mBelmebex with the next two properties, so the container is built at most once per
    ''' object.
    ''' </summary>
    Private ReadOnly Property ParameterSpecificationSet As ISpecificationInfoFieldParameterSpecSet
      Get
        If mBelmebex Is Nothing Then
          mBelmebex = New BelmebexIoCContainer(Session).Instance
        End If
        Return mBelmebex.InfoFieldParameterSpecSet
      End Get
    End Property

    Private ReadOnly Property BillOfMaterial As IBillOfMaterial
      Get
        If mBelmebex Is Nothing Then
          mBelmebex = New BelmebexIoCContainer(Session).Instance
        End If
        Return mBelmebex.BillOfMaterial
      End Get
    End Property

    Private ReadOnly Property ComponentList As IInfoFieldComponentList
      Get
        If mBelmebex Is Nothing Then
          mBelmebex = New BelmebexIoCContainer(Session).Instance
        End If
        Return mBelmebex.InfoFieldComponentList
      End Get
    End Property

    Private ReadOnly Property InfoFieldInfoProfileFormulas() As InfoProfileInfoFieldFormulas
      Get
        If mInfoFieldInfoProfileFormulas Is Nothing Then
          mInfoFieldInfoProfileFormulas = New InfoProfileInfoFieldFormulas(Session)
        End If
        Return mInfoFieldInfoProfileFormulas
      End Get
    End Property

    Private ReadOnly Property InfoFieldSpreadSheet() As InfoFieldSpreadSheet
      Get
        If mInfoFieldSpreadSheet Is Nothing Then
          mInfoFieldSpreadSheet = New InfoFieldSpreadSheet(Session)
        End If
        Return mInfoFieldSpreadSheet
      End Get
    End Property

    Private ReadOnly Property Document() As Document
      Get
        If mDocument Is Nothing Then
          mDocument = New Document(Session)
        End If
        Return mDocument
      End Get
    End Property

    Private ReadOnly Property AssignedDocument() As AssignedDocument(Of RndvIpIeDc, RndvIpIe)
      Get
        If mAssignedDocument Is Nothing Then
          mAssignedDocument = New AssignedDocument(Of RndvIpIeDc, RndvIpIe)(Session)
        End If
        Return mAssignedDocument
      End Get
    End Property

    ''' <summary>
    ''' Backing field for InfoFieldDefinitionInstance, declared outside the Declarations region but
    ''' lazily filled in the same way.
    ''' </summary>
    Private mInfoFieldDefinitionInstance As InfoFieldDefinition.InfoFieldDefinition

    Private ReadOnly Property InfoFieldDefinitionInstance() As InfoFieldDefinition.InfoFieldDefinition
      Get
        If mInfoFieldDefinitionInstance Is Nothing Then
          mInfoFieldDefinitionInstance = New InfoFieldDefinition.InfoFieldDefinition(Session)
        End If
        Return mInfoFieldDefinitionInstance
      End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' The active info field definitions, one column each in the layouts that show info fields.
    ''' </summary>
    Friend Function GetHeadersForLayout() As IQueryable(Of InfoFieldDTO) Implements IInfoProfileInfoFields.GetHeadersForLayout
      ' Stays an IQueryable, so the ACTIVE filter and the CustomMapper.RndvIe_Dto projection run
      ' in the database only when the caller enumerates.
      Return Session.Context.RndvIe.Where(Function(x) x.ACTIVE = NullableBool.True).Select(CustomMapper.RndvIe_Dto)
    End Function

    Friend Function GetAllHeaders(ByVal aOqo As ODataQueryOptions(Of InfoFieldFullDTO), ByVal aInfoFieldType As Decimal) As IQueryable(Of InfoFieldFullDTO) Implements IInfoProfileInfoFields.GetAllHeaders

      ' The excluded info field types depend on aInfoFieldType; the projection is still deferred
      ' at this point.
      Dim lResult = InfoFieldDefinition.InfoFieldDefinition.ExcludeInfoFieldTypesFromQuery(Session.Context.RndvIe, aInfoFieldType).Select(Of InfoFieldFullDTO)(CustomMapper.RndvIe_FullDto)

      ' Without OData options the caller gets the plain projection. With options, ApplyTo adds the
      ' client's filter, order and paging, and AsNoTracking keeps the results out of the change
      ' tracker.
      If aOqo Is Nothing Then
        Return lResult
      Else
        Return aOqo.ApplyTo(lResult).AsNoTracking().AsQueryable()
      End If

    End Function

    Friend Function GetAllActiveHeaders(ByVal aTaskFilterDtos As List(Of TaskFilterDTO),
                                    ByVal aOrderBy As String,
                                    ByVal aSkip As Integer, ByVal aTake As Integer,
                                    ByVal infoFieldType As Decimal) As ODataWrapper(Of InfoFieldFullDTO) Implements IInfoProfileInfoFields.GetAllActiveHeaders

      ' The exclusion expression plays the same role as ExcludeInfoFieldTypesFromQuery in
      ' GetAllHeaders, but is handed to the dynamic query helper. The helper combines it with the
      ' task filters, ordering and skip/take into one paged result.
      Dim exludeCriteria = InfoFieldDefinition.InfoFieldDefinition.GetExclusionExpressionForInfoField(infoFieldType)
      Return DynamicQueryHelper.GetTemplateHeaders(Of RndvIe, InfoFieldFullDTO)(aTaskFilterDtos, CustomMapper.RndvIe_FullDto, aOrderBy, aSkip, aTake, exludeCriteria, Nothing)
    End Function

    Friend Function GetAllHeadersAttributes(ByVal aInfoFieldType As Decimal) As IQueryable(Of InfoFieldFullDTO) Implements IInfoProfileInfoFields.GetAllHeadersAttributes

      ' RndvIeAu is eager loaded, with its name taken from the lambda so a rename is followed.
      ' ToList materialises the definitions because the loop below sets navigation properties in
      ' memory.
      Dim lDefinitions = InfoFieldDefinition.InfoFieldDefinition.ExcludeInfoFieldTypesFromQuery(Session.Context.RndvIe.Include(String.Format("{0}", Utils.GetPropertyName(Function(aX As RndvIe) aX.RndvIeAu))), aInfoFieldType).ToList()

      For Each lItem In lDefinitions
        For Each lUnit In lItem.RndvIeAu
          ' An AU_VERSION of -1 is resolved to the active RndvAu row for that AU, so the mapper
          ' sees that row rather than a fixed version.
          If lUnit.AU_VERSION = -1 Then
            ' The Local set is tried first, so an AU shared by many definitions is queried from
            ' the database only once per context. SingleOrDefault throws if two matching active
            ' rows exist for one AU.
            Dim lDatabaseBehaviour As RndvAu = Session.Context.RndvAu.Local.SingleOrDefault(Function(x) x.AU = lUnit.AU AndAlso x.ACTIVE = NullableBool.True)
            ' Falls back to the database. If no active row exists, RndvAu is set to Nothing.
            If lDatabaseBehaviour Is Nothing Then lDatabaseBehaviour = Session.Context.RndvAu.SingleOrDefault(Function(x) x.AU = lUnit.AU AndAlso x.ACTIVE = NullableBool.True)
            lUnit.RndvAu = lDatabaseBehaviour
          End If
        Next
      Next

      ' The compiled mapper is used because the source is already a list. AsQueryable only wraps
      ' it, so any further query operators the caller applies run in memory.
      Return lDefinitions.Select(Of InfoFieldFullDTO)(CustomMapper.RndvIe_FullDtoCompiled).AsQueryable()
    End Function

    Friend Function GetHeaders(ByVal aInfoProfileId As Decimal, ByVal aInfoProfileVersion As Decimal) As IEnumerable(Of InfoProfileInfoFieldDefinitionHeaderDTO) Implements IInfoProfileInfoFields.GetHeaders
      ' Loads the profile, which throws BusinessException if it is missing, and maps each of its
      ' RndvIpIe rows into a header DTO in the order of the navigation collection.
      Dim lResult = New List(Of InfoProfileInfoFieldDefinitionHeaderDTO)
      Dim lInfoProfile = GetInfoProfile(aInfoProfileId, aInfoProfileVersion)
      For Each lItem In lInfoProfile.RndvIpIe
        Dim lDto As New InfoProfileInfoFieldDefinitionHeaderDTO
        CustomMapper.Map(lItem, lDto)
        lResult.Add(lDto)
      Next

      Return lResult
    End Function

    ''' <summary>
    ''' Inserts one row per item. IsHidden values of NO and Undefined are both inserted.
    ''' </summary>
    Friend Sub InsertInfoFields(ByVal aInfoFields As List(Of InfoProfileInfoFieldDefinitionFullDTO), ByVal aParentVersion As Decimal)
      For Each lItem In aInfoFields
        ' Only items explicitly marked YES are skipped.
        If lItem.IsHidden <> ThreeState.YES Then
          Dim lEntry As New RndvIpIe
          CustomMapper.Map(lItem, lEntry)
          ' The row takes the version from aParentVersion, while every other field, the profile id
          ' included, comes from the mapper.
          lEntry.VERSION = aParentVersion
          lEntry.WHAT = What.AddInfoFieldDefinition.ToString()
          Session.Context.RndvIpIe.AddFast(Session.Context, lEntry)
        End If
      Next
    End Sub

    ''' <summary>
    ''' The info fields of an info profile version, each with its definition's title, display type
    ''' and default value, as GetHeaderRelations gives them.
    ''' </summary>
    Friend Function GetFullRelations(ByVal aId As Decimal?, ByVal aVersion As Decimal?) As IEnumerable(Of InfoProfileInfoFieldDefinitionFullDTO)
      ' Throws BusinessException when the profile is missing; an empty RndvIpIe collection gives
      ' an empty list.
      Dim lInfoProfile = GetInfoProfile(aId, aVersion)
      Dim lResult = New List(Of InfoProfileInfoFieldDefinitionFullDTO)
      For Each lItem In lInfoProfile.RndvIpIe
        Dim lDtoInfoFieldDefinition = New InfoProfileInfoFieldDefinitionFullDTO
        CustomMapper.Map(lItem, lDtoInfoFieldDefinition)
        ' Resolves the info field definition behind the link row. A row whose definition cannot be
        ' found stops the whole call with InconsistencyException rather than being skipped.
        Dim lInfoField = New Navigable.NavigableRndvIpIe(Session, lItem, True).RndvIe
        If lInfoField Is Nothing Then
          Throw New RnD.BusinessLayer.EF.Exceptions.InconsistencyException(String.Format(GetTranslatedException("ParameterDefinitionNotFound")))
        End If
        ' These three values are taken from the definition and replace whatever the mapper copied
        ' from the link row.
        lDtoInfoFieldDefinition.DisplayTitle = lInfoField.DSP_TITLE
        lDtoInfoFieldDefinition.DisplayType = lInfoField.DSP_TP
        lDtoInfoFieldDefinition.IE_Value = lInfoField.IEVALUE
        lResult.Add(lDtoInfoFieldDefinition)
      Next
      Return lResult
    End Function

    ''' <summary>
    ''' Every info field version (inactive ones included), for the task keys, as the attributes'
    ''' task keys are listed.
    ''' </summary>
    Friend Function GetHeadersForTaskKeys() As IQueryable(Of InfoFieldForTaskKeysDTO) Implements IInfoProfileInfoFields.GetHeadersForTaskKeys
      ' Stays a deferred query ordered by SHORT_DESC, with the numeric IE turned into the string
      ' ID that the DTO carries.
      Return (From ie In Session.Context.RndvIe
              Order By ie.SHORT_DESC
              Select New InfoFieldForTaskKeysDTO With {.ID = ie.IE.ToString, .Version = ie.VERSION, .ShortDescription = ie.SHORT_DESC,
                  .LookUpPtr = ie.LOOK_UP_PTR_IE, .DisplayType = ie.DSP_TP})
    End Function

    Friend Function GetHeaderRelations(ByVal aId As Decimal,
                                          ByVal aVersion As Decimal) As IQueryable(Of InfoProfileInfoFieldDefinitionHeaderDTO)
      ' Follows the same steps as GetFullRelations but builds header DTOs, including the
      ' InconsistencyException for a missing definition.
      Dim lInfoProfile = GetInfoProfile(aId, aVersion)
      Dim lResult = New List(Of InfoProfileInfoFieldDefinitionHeaderDTO)
      For Each lItem In lInfoProfile.RndvIpIe
        Dim lDtoInfoFieldDefinition = New InfoProfileInfoFieldDefinitionHeaderDTO
        CustomMapper.Map(lItem, lDtoInfoFieldDefinition)
        Dim lInfoField = New Navigable.NavigableRndvIpIe(Session, lItem, True).RndvIe
        If lInfoField Is Nothing Then
          Throw New RnD.BusinessLayer.EF.Exceptions.InconsistencyException(String.Format(GetTranslatedException("ParameterDefinitionNotFound")))
        End If
        lDtoInfoFieldDefinition.DisplayTitle = lInfoField.DSP_TITLE
        lDtoInfoFieldDefinition.DisplayType = lInfoField.DSP_TP
        lDtoInfoFieldDefinition.IE_Value = lInfoField.IEVALUE
        lResult.Add(lDtoInfoFieldDefinition)
      Next

      ' Wraps the in-memory list, so further query operators run in memory and not in the
      ' database.
      Return lResult.AsQueryable()

    End Function

    Friend Sub Update(ByVal aNewInfoFields As List(Of InfoProfileInfoFieldDefinitionFullDTO),
                       ByVal aOldInfoFields As List(Of InfoProfileInfoFieldDefinitionFullDTO),
                       ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
      ' A non-empty new list against an empty old list is treated as a new version or copy. The
      ' spreadsheet helper handles the items before anything else touches them.
      If aNewInfoFields.Count > 0 AndAlso aOldInfoFields.Count = 0 Then
        InfoFieldSpreadSheet.OnCreateNewVersionOrCopy(aNewInfoFields)
      End If

      ' Every DTO must carry the parent key before the steps below, because Save matches old and
      ' new items and finds database rows by IP, Version, IE and Sequence.
      UpdateParentInfo(aParentId, aParentVersion, aNewInfoFields)
      ' Positions are assigned, verified and then turned into sequences in this order. New items
      ' must have a Sequence before Save, since Sequence is part of every row lookup.
      Common.SequenceCalculator.AssignPositionToNewItems(aNewInfoFields.ToEnumerable)
      Common.SequenceCalculator.VerifyAndUpdatePositions(aNewInfoFields.ToEnumerable, True)
      Common.SequenceCalculator.AssignSequenceToNewItems(aNewInfoFields.ToEnumerable)

      ' The whole new list is compared with the old one, including positions and sequences just
      ' computed. Only when something differs are the identifiers checked and anything written.
      If (CompareObjectsUtils.GetObjectComparer().Compare(aNewInfoFields, aOldInfoFields)).Differences.Any Then
        VerifiyIdentifierUniqueness(aNewInfoFields)
        Save(aNewInfoFields, aOldInfoFields, aParentId, aParentVersion)
      End If

    End Sub

    Friend Sub UpdateInfoFieldDocuments(ByVal aNewInfoFieldDto As InfoProfileInfoFieldDefinitionFullDTO,
                                        ByVal aOldInfoFieldDto As InfoProfileInfoFieldDefinitionFullDTO) Implements IInfoProfileInfoFields.UpdateInfoFieldDocuments

      ' Finds the row by the DTO's key. For a row added in this same save, the key still finds it.
      Dim lDatabaseInfoFieldDefinition = Session.Context.RndvIpIe.FindFast(Session.Context, aNewInfoFieldDto.IP, aNewInfoFieldDto.Version, aNewInfoFieldDto.IE, aNewInfoFieldDto.Sequence)
      ' With no old DTO or no old headers, the old side is empty, so every document in the new DTO
      ' is treated as added.
      Dim lOldDocumentHeaders As List(Of DocumentHeaderDTO) = If(aOldInfoFieldDto IsNot Nothing AndAlso aOldInfoFieldDto.DocumentHeaders IsNot Nothing, aOldInfoFieldDto.DocumentHeaders, New List(Of DocumentHeaderDTO))
      Dim lCultureDependentAttributes As Dictionary(Of String, Object) = New Dictionary(Of String, Object) From {{"IE_SHORT_DESC", aNewInfoFieldDto.ShortDescription}}
      ' Maps each kind of document change to the audit What code recorded for it.
      Dim lWhat = New Dictionary(Of DocumentsWhatType, What) From {{DocumentsWhatType.DocumentsAdded, What.Add}, {DocumentsWhatType.DocumentsUpdated, What.AddEDSC}, {DocumentsWhatType.DocumentsRemoved, What.AddSIMILAR_EDSC}}
      ' For a row added in this context, its documents are audited as documents added to the
      ' new info field definition in place of What.Add.
      If Session.Context.Entry(lDatabaseInfoFieldDefinition).State = EntityState.Added Then lWhat(DocumentsWhatType.DocumentsAdded) = What.InfoFieldDefinitionDocumentAddedToList
      ' AssignedDocument compares the two header lists and adds, updates or removes the document
      ' links on this row, recording the short description for the audit text.
      AssignedDocument.UpdateAssignedDocuments(aNewInfoFieldDto.DocumentHeaders, lOldDocumentHeaders, lDatabaseInfoFieldDefinition, lWhat, lCultureDependentAttributes)

    End Sub

    ''' <summary>
    ''' Overwrites IP and Version on every item with the parent key. Equals on the nullable values
    ''' also treats two Nothing values as equal, so no assignment is made then.
    ''' </summary>
    Private Sub UpdateParentInfo(ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?,
                                 ByVal aItems As List(Of InfoProfileInfoFieldDefinitionFullDTO))
      For lIndex = 0 To aItems.Count - 1
        Dim lItem As InfoProfileInfoFieldDefinitionFullDTO = aItems(lIndex)
        If Not lItem.IP.Equals(aParentId) Then
          lItem.IP = aParentId
        End If
        If Not lItem.Version.Equals(aParentVersion) Then
          lItem.Version = aParentVersion
        End If
      Next
    End Sub

    ''' <summary>
    ''' Uses a dictionary as a set. The first item with an identifier is accepted and every later
    ''' item with the same identifier is reported. Example: identifiers A, B, A, A give two errors,
    ''' for the third and fourth items.
    ''' </summary>
    Private Sub VerifiyIdentifierUniqueness(ByVal aNewInfoFields As List(Of InfoProfileInfoFieldDefinitionFullDTO))
      Dim lIdentifiers = New Dictionary(Of String, Boolean)
      Dim lErrors = New List(Of Tuple(Of String, String))
      For Each lItem In aNewInfoFields
        ' An item whose Identifier is Nothing makes ContainsKey throw ArgumentNullException before
        ' any duplicate is reported.
        If lIdentifiers.ContainsKey(lItem.Identifier) Then
          lErrors.Add(New Tuple(Of String, String)(lItem.DisplayTitle, lItem.Identifier))
        Else
          lIdentifiers.Add(lItem.Identifier, True)
        End If
      Next

      If lErrors.Count <> 0 Then
        ' Duplicates are written as [title,identifier] and joined with a space and a line break,
        ' then placed into the translated DuplicateInfoFieldIdentifier message.
        Dim lDelimiter As String = " " + vbNewLine
        Dim lDuplicateList As String = String.Join(lDelimiter, lErrors.Select(Function(x As Tuple(Of String, String)) String.Format("[{0},{1}]", x.Item1, x.Item2)))
        Throw New RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("DuplicateInfoFieldIdentifier"), lDuplicateList))
      End If

    End Sub

    Private Sub Save(ByVal aNewInfoFields As ICollection(Of InfoProfileInfoFieldDefinitionFullDTO),
                     ByVal aOldInfoFields As ICollection(Of InfoProfileInfoFieldDefinitionFullDTO),
                     ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)

      For Each lNewInfoField In aNewInfoFields
        ' UseCurrentVersion is stored as IE_Version -1. AddInfoField reads -1 as "take the active
        ' version, otherwise the newest".
        If lNewInfoField.UseCurrentVersion AndAlso lNewInfoField.IE_Version <> -1 Then
          lNewInfoField.IE_Version = -1
        End If
        ' Old and new items are paired by IE, IP, Version and Sequence. Reading .Value throws
        ' InvalidOperationException if any of these is Nothing on either side.
        Dim lOldInfoField = aOldInfoFields.FirstOrDefault(Function(aX) aX.IE.Value = lNewInfoField.IE.Value AndAlso aX.IP.Value = lNewInfoField.IP.Value AndAlso aX.Version.Value = lNewInfoField.Version.Value AndAlso aX.Sequence.Value = lNewInfoField.Sequence.Value)
        ' The database row is looked up with the parent key; after UpdateParentInfo this equals
        ' the DTO's own IP and Version.
        Dim lItemFromDb = Session.Context.RndvIpIe.FindFast(Session.Context, aParentId, aParentVersion, lNewInfoField.IE, lNewInfoField.Sequence)
        ' Removes the matched item from the caller's old collection. After the loop, only old
        ' items with no new counterpart remain, and these are deleted below. Example: old holds
        ' (IE 5, seq 1) and (IE 7, seq 2), new holds only (IE 5, seq 1); IE 7 seq 2 is left and
        ' deleted.
        If lOldInfoField IsNot Nothing Then aOldInfoFields.Remove(lOldInfoField)
        ' The old DTO is Nothing for items not in the old list. AddOrUpdate chooses add or update
        ' by whether the database row exists, not by the old DTO.
        AddOrUpdate(lNewInfoField, lOldInfoField, lItemFromDb, aParentId, aParentVersion)
      Next

      ' The profile class is set from the complete new list after all adds and updates.
      Dim lInfoProfile = Session.Context.RndvIp.FindFast(Session.Context, aParentId, aParentVersion)
      SetInfoProfileClass(lInfoProfile, aNewInfoFields)

      ' Each leftover old item is paired with its database row and with the child data the helpers
      ' need to undo it. The Select is lazy, so the lookup runs as each item is reached.
      For Each lOldInfoFieldSynced In aOldInfoFields.
                                  Select(Function(X) New With {.lItemFromDatabase = Session.Context.RndvIpIe.FindFast(Session.Context, aParentId, aParentVersion, X.IE, X.Sequence),
                                                              .lAttributes = X.Attributes,
                                                              .lDisplayType = X.DisplayType,
                                                              .lParameterSpecSetGrid = X.ParameterSpecSetGrid,
                                                              .lCalculationFormulas = X.CalculationFormulas})

        Dim lOldInfoField As RndvIpIe = lOldInfoFieldSynced.lItemFromDatabase

        ' Old items with no database row are skipped entirely, including their attributes, grids
        ' and formulas.
        If lOldInfoField IsNot Nothing Then
          ' WHAT is set before SetAuditWhatDescription reads it. The short description comes from
          ' the linked definition, or, when navigation cannot resolve it, from the first RndvIe
          ' row with the same IE, whatever its version.
          lOldInfoField.WHAT = What.DeleteInfoFieldDefinitionDefinitionPBS.ToString()
          Dim lIeShortDesc As String
          Dim lParentObject = New Navigable.NavigableRndvIpIe(Session, lOldInfoFieldSynced.lItemFromDatabase, True).RndvIe
          If lParentObject Is Nothing Then
            Dim lInfoField = Session.Context.RndvIe.FirstOrDefault(Function(x) x.IE = lOldInfoFieldSynced.lItemFromDatabase.IE)
            If lInfoField IsNot Nothing Then
              lIeShortDesc = lInfoField.SHORT_DESC
            End If
          Else
            lIeShortDesc = lParentObject.SHORT_DESC
          End If
          Dim lAuditTrailAttributes As New Dictionary(Of String, Object)
          lAuditTrailAttributes.Add("IE_SHORT_DESC", lIeShortDesc)
          lOldInfoFieldSynced.lItemFromDatabase.SetAuditWhatDescription(lOldInfoFieldSynced.lItemFromDatabase.WHAT, Session, Nothing, lAuditTrailAttributes)

          ' SingleOrDefault passes Nothing when the row has no spreadsheet, and throws if it has
          ' more than one.
          If lOldInfoField.DSP_TP = DisplayType.SpreadSheet Then
            InfoFieldSpreadSheet.Remove(lOldInfoField.SpreadSheet.SingleOrDefault)
          End If

          'Delete Linked Infofield
          If lOldInfoField.DSP_TP = DisplayType.LinkedDocument Then
            ' The document link rows are removed together with the row they hang from.
            If lOldInfoField.RndvIpIeDc IsNot Nothing Then
              Session.Context.RndvIpIeDc.RemoveRange(lOldInfoField.RndvIpIeDc)
            End If
          End If
          ' After the row is removed, its children are undone by giving each helper an empty new
          ' side. That way every old attribute, grid parameter and formula counts as removed.
          Session.Context.RndvIpIe.Remove(lOldInfoField)

          'Remove attributes on the linked infofield
          If lOldInfoFieldSynced.lAttributes IsNot Nothing AndAlso lOldInfoFieldSynced.lAttributes.Any Then
            Attributes.Update(New List(Of AttributeDTO), lOldInfoFieldSynced.lAttributes.ToList, lOldInfoField)
          End If

          If lOldInfoFieldSynced.lDisplayType = DisplayType.ParameterProfileGrid Then
            Dim lPPSG As New PPSGGridSpecificationDTO
            lPPSG.SpecSet = New List(Of ParameterPPSGFullDTO)
            ' An empty SpecSet is compared against the old grid, so every old grid parameter
            ' counts as removed.
            ParameterSpecificationSet.Update(lPPSG, lOldInfoFieldSynced.lParameterSpecSetGrid, lOldInfoField, lOldInfoFieldSynced.lParameterSpecSetGrid.LayoutDetails.ToList)
          End If

          'Remove Formulas in linked infofield
          If (lOldInfoFieldSynced.lDisplayType = DisplayType.ParameterProfileGrid Or lOldInfoFieldSynced.lDisplayType = DisplayType.QuestionAttributeSet) AndAlso
             lOldInfoFieldSynced.lCalculationFormulas IsNot Nothing AndAlso lOldInfoFieldSynced.lCalculationFormulas.Any Then
            ' Only ParameterProfileGrid and QuestionAttributeSet fields carry formulas, and only a
            ' non-empty old formula list is passed on.
            InfoFieldInfoProfileFormulas.Update(New List(Of CalculationFormulaDTO), lOldInfoFieldSynced.lCalculationFormulas.ToList, lOldInfoField)
          End If
        End If

      Next
    End Sub

    ''' <summary>
    ''' The first matching rule wins. AddPipingComponentType or QuestionAttributeSet gives
    ''' InfoTemplate; otherwise ParameterProfileGrid gives InfoProfileSpecification; otherwise
    ''' BillOfMaterial gives InfoProfileBOM; otherwise the class is cleared. Example: a list with a
    ''' grid field and a BOM field gets InfoProfileSpecification.
    ''' </summary>
    Private Sub SetInfoProfileClass(ByVal aInfoProfile As RndvIp, ByVal aNewInfoFields As ICollection(Of InfoProfileInfoFieldDefinitionFullDTO))
      If aNewInfoFields.Any(Function(x) x.DisplayType = DisplayType.AddPipingComponentType OrElse x.DisplayType = DisplayType.QuestionAttributeSet) Then
        aInfoProfile.IP_CLASS = ObjectType.InfoTemplate.GetDescription()
      ElseIf aNewInfoFields.Any(Function(x) x.DisplayType = DisplayType.ParameterProfileGrid) Then
        aInfoProfile.IP_CLASS = ObjectType.InfoProfileSpecification.GetDescription()
      ElseIf aNewInfoFields.Any(Function(x) x.DisplayType = DisplayType.BillOfMaterial) Then
        aInfoProfile.IP_CLASS = ObjectType.InfoProfileBOM.GetDescription()
      Else
        aInfoProfile.IP_CLASS = Nothing
      End If
    End Sub

    Private Sub AddOrUpdate(ByVal aNewInfoFieldDefinition As InfoProfileInfoFieldDefinitionFullDTO,
                            ByVal aOldInfoFieldDefinition As InfoProfileInfoFieldDefinitionFullDTO,
                            ByVal aItemFromDb As RndvIpIe,
                            ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)

      ' Add or update is chosen by whether the row already exists in the database, whatever the
      ' old DTO holds.
      If aItemFromDb Is Nothing Then
        AddInfoField(aNewInfoFieldDefinition, aParentId, aParentVersion)
      Else
        UpdateInfoField(aNewInfoFieldDefinition, aOldInfoFieldDefinition, aItemFromDb)
      End If

      ' Translations, spreadsheets and documents are handled after the row is added or updated,
      ' for both paths.
      MultiLanguage.UpdateTranslations(aNewInfoFieldDefinition)

      If aNewInfoFieldDefinition.DisplayType = DisplayType.SpreadSheet Then
        ' The parent key must be set here, because .Value is read on it.
        InfoFieldSpreadSheet.AddOrUpdate(aNewInfoFieldDefinition, aParentId.Value, aParentVersion.Value)
      End If

      If aNewInfoFieldDefinition.DisplayType = DisplayType.LinkedDocument Then
        ' A Nothing old DTO makes every document of the new DTO count as added.
        UpdateInfoFieldDocuments(aNewInfoFieldDefinition, aOldInfoFieldDefinition)
      End If

    End Sub

    Private Sub AddInfoField(ByVal aInfoFieldDefinition As InfoProfileInfoFieldDefinitionFullDTO, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
      Dim lInfoField As RndvIe
      ' With -1, the active definition is taken; if no version is active, the one with the highest
      ' VERSION is taken. Any other value must match a VERSION exactly.
      If aInfoFieldDefinition.IE_Version = -1 Then
        lInfoField = Session.Context.RndvIe.Where(Function(lRndvIe) lRndvIe.IE = aInfoFieldDefinition.IE AndAlso lRndvIe.ACTIVE = NullableBool.True).FirstOrDefault
        If lInfoField Is Nothing Then lInfoField = Session.Context.RndvIe.Where(Function(aRndvIe) aRndvIe.IE = aInfoFieldDefinition.IE).OrderByDescending(Function(x) x.VERSION).FirstOrDefault
      Else
        lInfoField = Session.Context.RndvIe.Where(Function(lRndvIe) lRndvIe.IE = aInfoFieldDefinition.IE AndAlso lRndvIe.VERSION = aInfoFieldDefinition.IE_Version).FirstOrDefault
      End If

      ' The definition must exist, because the title and value comparisons below read it.
      ' Undefined ThreeState flags are stored as NO. The stored IE_VERSION keeps -1 so the link
      ' continues to mean the current version.
      Dim lDatabaseInfoFieldDefinition As New RndvIpIe With {
                    .IP = aParentId.Value,
                    .VERSION = aParentVersion.Value,
                    .IE = aInfoFieldDefinition.IE.Value,
                    .IE_VERSION = aInfoFieldDefinition.IE_Version,
                    .IS_PROTECTED = If(aInfoFieldDefinition.IsProtected = ThreeState.Undefined, ThreeState.NO, aInfoFieldDefinition.IsProtected),
                    .MANDATORY = If(aInfoFieldDefinition.IsMandatory = ThreeState.Undefined, ThreeState.NO, aInfoFieldDefinition.IsMandatory),
                    .SEQ = aInfoFieldDefinition.Sequence.Value,
                    .HIDDEN = If(aInfoFieldDefinition.IsHidden = ThreeState.Undefined, ThreeState.NO, aInfoFieldDefinition.IsHidden),
                    .DSP_LEN = aInfoFieldDefinition.DisplayLength,
                    .DSP_ROWS = aInfoFieldDefinition.DisplayRows,
                    .DSP_TITLE = If(aInfoFieldDefinition.DisplayTitle = lInfoField.DSP_TITLE, Nothing, aInfoFieldDefinition.DisplayTitle),
                    .DSP_TP = aInfoFieldDefinition.DisplayType,
                    .DEF_VAL_TP = DefaultValueType.Undefined,
                    .IEVALUE = If(aInfoFieldDefinition.IE_Value = lInfoField.IEVALUE, Nothing, TryChangeIeValueThreeState(aInfoFieldDefinition).IE_Value),
                    .POS_X = aInfoFieldDefinition.PositionX,
                    .POS_Y = aInfoFieldDefinition.PositionY,
                    .DSP_TITLE_USE_IE = aInfoFieldDefinition.UseIE,
                    .CALC_FORMULA = aInfoFieldDefinition.CalculationFormula,
                    .IDENTIFIER = aInfoFieldDefinition.Identifier,
                    .RADIO_BUTTON_GROUP = aInfoFieldDefinition.RadioButtonGroup,
                    .POSITION = aInfoFieldDefinition.Position
                    }
      ' The What code has to be set on the row before SetAuditWhatDescription reads it.
      lDatabaseInfoFieldDefinition.WHAT = What.AddInfoFieldDefinition.ToString()
      Dim lAuditTrailAttributes As New Dictionary(Of String, Object)
      lAuditTrailAttributes.Add("IE_SHORT_DESC", aInfoFieldDefinition.ShortDescription)
      lDatabaseInfoFieldDefinition.SetAuditWhatDescription(lDatabaseInfoFieldDefinition.WHAT, Session, Nothing, lAuditTrailAttributes)

      Session.Context.RndvIpIe.AddFast(Session.Context, lDatabaseInfoFieldDefinition)

      ' The helpers below receive the row as found by its key, IP, VERSION, IE and SEQ.
      Dim lDatabaseinfoFieldSpecification = Session.Context.RndvIpIe.FindFast(Session.Context, aParentId, aParentVersion, aInfoFieldDefinition.IE, aInfoFieldDefinition.Sequence)

      If aInfoFieldDefinition.Attributes IsNot Nothing AndAlso aInfoFieldDefinition.Attributes.Any Then
        Dim lAttributes = aInfoFieldDefinition.Attributes.ToList
        For Each lItem In lAttributes
          ' Attributes are stamped with the parent key and compared against an empty old list, so
          ' all of them are inserted.
          lItem.ParentId = aParentId
          lItem.ParentVersion = aParentVersion
        Next
        Attributes.Update(lAttributes, New List(Of AttributeDTO), lDatabaseinfoFieldSpecification)
      End If

      If aInfoFieldDefinition.DisplayType = DisplayType.ParameterProfileGrid Then
        ' Nothing as the old grid makes every grid entry new; LayoutDetails must be present on the
        ' new grid.
        ParameterSpecificationSet.Update(aInfoFieldDefinition.ParameterSpecSetGrid, Nothing, lDatabaseinfoFieldSpecification, aInfoFieldDefinition.ParameterSpecSetGrid.LayoutDetails.ToList)
      End If

      If aInfoFieldDefinition.DisplayType = DisplayType.ParameterProfileGrid Or
         aInfoFieldDefinition.DisplayType = DisplayType.QuestionAttributeSet Then

        ' No old formulas are passed, so all formulas of the DTO are added.
        InfoFieldInfoProfileFormulas.Update(aInfoFieldDefinition.CalculationFormulas, Nothing, lDatabaseinfoFieldSpecification)
      End If
    End Sub

    Private Sub UpdateInfoField(ByVal aNewInfoFieldDefinition As InfoProfileInfoFieldDefinitionFullDTO,
                            ByVal aOldInfoFieldDefinition As InfoProfileInfoFieldDefinitionFullDTO,
                            ByVal aItemFromDb As RndvIpIe)
      ' Compared with a CompareLogic object rather than the GetDifferences extension method, for performance
      Dim lObjectsComparer As KellermanSoftware.CompareNetObjects.CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(InfoProfileInfoFieldDefinitionFullDTO))
      ' The parent profile is marked with SaveInfoProfile so the change to one of its fields shows
      ' in its audit.
      Dim lItemFromDb = Session.Context.RndvIp.FindFast(Session.Context, aItemFromDb.IP, aItemFromDb.VERSION)
      If lItemFromDb IsNot Nothing Then lItemFromDb.WHAT = What.SaveInfoProfile.ToString()

      ' The baseline for comparison is the old client DTO when there is one, otherwise a DTO
      ' filled from the database row's own fields.
      Dim lClientInfoFieldDefinition As New InfoProfileInfoFieldDefinitionFullDTO
      If aOldInfoFieldDefinition IsNot Nothing Then
        lClientInfoFieldDefinition = aOldInfoFieldDefinition
      Else
        lClientInfoFieldDefinition.IP = aItemFromDb.IP
        lClientInfoFieldDefinition.IE_Version = aItemFromDb.IE_VERSION
        lClientInfoFieldDefinition.IsHidden = aItemFromDb.HIDDEN
        lClientInfoFieldDefinition.DisplayTitle = aItemFromDb.DSP_TITLE
        lClientInfoFieldDefinition.IE_Value = aItemFromDb.IEVALUE
        lClientInfoFieldDefinition.IsHidden = aItemFromDb.HIDDEN
        lClientInfoFieldDefinition.IsMandatory = aItemFromDb.MANDATORY
        lClientInfoFieldDefinition.IsProtected = aItemFromDb.IS_PROTECTED
        lClientInfoFieldDefinition.DefaultValueType = aItemFromDb.DEF_VAL_TP
        lClientInfoFieldDefinition.DisplayLength = aItemFromDb.DSP_LEN
        lClientInfoFieldDefinition.DisplayRows = aItemFromDb.DSP_ROWS
        lClientInfoFieldDefinition.UseIE = aItemFromDb.DSP_TITLE_USE_IE
        lClientInfoFieldDefinition.PositionX = aItemFromDb.POS_X
        lClientInfoFieldDefinition.PositionY = aItemFromDb.POS_Y
        lClientInfoFieldDefinition.Sequence = aItemFromDb.SEQ
        lClientInfoFieldDefinition.Identifier = aItemFromDb.IDENTIFIER
        lClientInfoFieldDefinition.RadioButtonGroup = aItemFromDb.RADIO_BUTTON_GROUP
        lClientInfoFieldDefinition.Position = aItemFromDb.POSITION
      End If

      ' Returns here without changing the row when the new DTO matches the baseline. Attributes,
      ' grids and formulas below are still synchronised.
      Dim lComparisonResult = lObjectsComparer.Compare(aNewInfoFieldDefinition, lClientInfoFieldDefinition)
      If lComparisonResult.Differences.Any Then
        Dim lDatabaseInfoFieldDefinition As InfoProfileInfoFieldDefinitionFullDTO = New InfoProfileInfoFieldDefinitionFullDTO
        ' The differences are applied onto a DTO mapped from the current database row. The result
        ' holds the database values with the client's changes on top.
        CustomMapper.Map(aItemFromDb, lDatabaseInfoFieldDefinition)
        lComparisonResult.SetObjectDifferenceOnly(lDatabaseInfoFieldDefinition)
        'keep sequence for propagating the sequence changes
        If lDatabaseInfoFieldDefinition.Sequence <> aItemFromDb.SEQ Then
          ' The sequence is part of the key used to find the row, so a changed sequence is not
          ' edited in place. The tracked row is copied, removed, updated with the changes, and
          ' added again. Example: SEQ 3 changed to 5 removes the row keyed with 3 and adds one
          ' keyed with 5.
          Dim lDelete As New RndvIpIe With {
            .DEF_AU_LEVEL = aItemFromDb.DEF_AU_LEVEL,
            .DEF_VAL_TP = aItemFromDb.DEF_VAL_TP,
            .DSP_LEN = aItemFromDb.DSP_LEN,
            .DSP_ROWS = aItemFromDb.DSP_ROWS,
            .DSP_TITLE = aItemFromDb.DSP_TITLE,
            .DSP_TITLE_USE_IE = aItemFromDb.DSP_TITLE_USE_IE,
            .DSP_TP = aItemFromDb.DSP_TP,
            .HIDDEN = aItemFromDb.HIDDEN,
            .IE = aItemFromDb.IE,
            .IEVALUE = aItemFromDb.IEVALUE,
            .IE_VERSION = aItemFromDb.IE_VERSION,
            .IP = aItemFromDb.IP,
            .IS_PROTECTED = aItemFromDb.IS_PROTECTED,
            .MANDATORY = aItemFromDb.MANDATORY,
            .POS_X = aItemFromDb.POS_X,
            .POS_Y = aItemFromDb.POS_Y,
            .IDENTIFIER = aItemFromDb.IDENTIFIER,
            .VERSION = aItemFromDb.VERSION,
            .RADIO_BUTTON_GROUP = aItemFromDb.RADIO_BUTTON_GROUP,
            .POSITION = aItemFromDb.POSITION
          }
          Session.Context.RndvIpIe.RemoveFast(Session.Context, aItemFromDb)
          'Check for Any 3 state objects that failed to transform
          lDatabaseInfoFieldDefinition = TryChangeIeValueThreeState(lDatabaseInfoFieldDefinition)
          CustomMapper.Map(lDatabaseInfoFieldDefinition, lDelete)
          lDelete.WHAT = What.ModifyInfoFieldDefinitionPBS.ToString()
          Dim lAuditTrailAttributes As New Dictionary(Of String, Object)
          lAuditTrailAttributes.Add("IE_SHORT_DESC", aNewInfoFieldDefinition.ShortDescription)
          lDelete.SetAuditWhatDescription(lDelete.WHAT, Session, Nothing, lAuditTrailAttributes)
          Session.Context.RndvIpIe.AddFast(Session.Context, lDelete)

        Else
          'Check for Any 3 state objects that failed to transform
          lDatabaseInfoFieldDefinition = TryChangeIeValueThreeState(lDatabaseInfoFieldDefinition)
          ' When the sequence is unchanged, the differences are mapped straight onto the tracked
          ' row.
          CustomMapper.Map(lDatabaseInfoFieldDefinition, aItemFromDb)
          aItemFromDb.WHAT = What.ModifyInfoFieldDefinitionPBS.ToString()
          Dim lAuditTrailAttributes As New Dictionary(Of String, Object)
          lAuditTrailAttributes.Add("IE_SHORT_DESC", aNewInfoFieldDefinition.ShortDescription)
          aItemFromDb.SetAuditWhatDescription(aItemFromDb.WHAT, Session, Nothing, lAuditTrailAttributes)
        End If

      End If

      'If the computed aItemFromDb would have deltas, then the RndvIpIe will have a new version
      Dim lDatabaseInfoFieldDefinitionForAttribute = Session.Context.RndvIpIe.FindFast(Session.Context, aNewInfoFieldDefinition.IP, aNewInfoFieldDefinition.Version, aNewInfoFieldDefinition.IE, aNewInfoFieldDefinition.Sequence)
      ' The row is looked up with the new DTO's key, so after a sequence change the helpers work
      ' on the re-added row. Missing attribute lists are treated as empty.
      Attributes.Update(If(aNewInfoFieldDefinition.Attributes IsNot Nothing, aNewInfoFieldDefinition.Attributes.ToList, New List(Of AttributeDTO)),
                           If(aOldInfoFieldDefinition IsNot Nothing AndAlso aOldInfoFieldDefinition.Attributes IsNot Nothing, aOldInfoFieldDefinition.Attributes.ToList, New List(Of AttributeDTO)),
                           lDatabaseInfoFieldDefinitionForAttribute)

      'Sync parameter spec set grid
      If aNewInfoFieldDefinition.DisplayType = DisplayType.ParameterProfileGrid Then
        ' Grid fields get a Modify audit entry on every save that reaches here, even when only the
        ' grid itself changed.
        lDatabaseInfoFieldDefinitionForAttribute.WHAT = What.ModifyInfoFieldDefinitionPBS.ToString()
        Dim lAuditTrailAttributes As New Dictionary(Of String, Object)
        lAuditTrailAttributes.Add("IE_SHORT_DESC", aNewInfoFieldDefinition.ShortDescription)
        lDatabaseInfoFieldDefinitionForAttribute.SetAuditWhatDescription(lDatabaseInfoFieldDefinitionForAttribute.WHAT, Session, Nothing, lAuditTrailAttributes)
        ' The old grid is Nothing when there is no old DTO, which makes every grid entry new.
        ParameterSpecificationSet.Update(aNewInfoFieldDefinition.ParameterSpecSetGrid, If(aOldInfoFieldDefinition IsNot Nothing, aOldInfoFieldDefinition.ParameterSpecSetGrid, Nothing), lDatabaseInfoFieldDefinitionForAttribute, aNewInfoFieldDefinition.ParameterSpecSetGrid.LayoutDetails.ToList)
        ' CalculationFormulas is a property passed ByRef. VB copies the filtered list back into
        ' the DTO after the call, so the formula update below sees only formulas whose parameters
        ' are still in the grid.
        SyncCalculationFormulas(aNewInfoFieldDefinition, aNewInfoFieldDefinition.ParameterSpecSetGrid, aNewInfoFieldDefinition.CalculationFormulas)
      End If
      'Formulas
      If aNewInfoFieldDefinition.DisplayType = DisplayType.ParameterProfileGrid Or
                aNewInfoFieldDefinition.DisplayType = DisplayType.QuestionAttributeSet Then

        ' Formulas are compared against the old DTO's formulas, or against Nothing when no old DTO
        ' exists.
        InfoFieldInfoProfileFormulas.Update(aNewInfoFieldDefinition.CalculationFormulas,
                                                If(aOldInfoFieldDefinition IsNot Nothing, aOldInfoFieldDefinition.CalculationFormulas, Nothing),
                                                lDatabaseInfoFieldDefinitionForAttribute)
      End If

    End Sub

    ''' <summary>
    ''' Synchronize alias formula for all Related CL's and removes formula not present in a grid
    ''' </summary>
    ''' <param name="aInfoProfileInfoField">info profile InfoField</param>
    ''' <param name="aParameterSpecSetGrid">Parameter Specification Set Grid</param>
    ''' <param name="aFormulas">List of all Formulas</param>
    Friend Sub SyncCalculationFormulas(aInfoProfileInfoField As RnD.BusinessLayer.Interfaces.Model.InfoProfileInfoFieldDefinitionFullDTO, aParameterSpecSetGrid As RnD.BusinessLayer.Interfaces.Model.PPSGGridFullDTO, ByRef aFormulas As System.Collections.Generic.List(Of RnD.BusinessLayer.Interfaces.Model.CalculationFormulaDTO))
      ' When the grid, its SpecSet or the formula list is Nothing, the formulas are left
      ' untouched.
      If aParameterSpecSetGrid IsNot Nothing AndAlso aParameterSpecSetGrid.SpecSet IsNot Nothing AndAlso aFormulas IsNot Nothing Then
        'Get parameter gridSet
        Dim lParameters As List(Of String) = aParameterSpecSetGrid.SpecSet.Where(Function(x As RnD.BusinessLayer.Interfaces.Model.ParameterPPSGFullDTO) Not x.IsNewEntity).Select(Function(x) If(x.FrequencyType = FrequencyType.Always, String.Format("{0}[{1}].", aInfoProfileInfoField.Identifier, x.Sequence), String.Format("{0}['{1}'].", aInfoProfileInfoField.Identifier, x.ShortDescription))).Distinct.ToList
        'Select only formulas with parameters used in Parameterspecsetgrid
        aFormulas = aFormulas.Where(Function(formula) lParameters.Any(Function(x) Not String.IsNullOrEmpty(formula.Identifier) AndAlso formula.Identifier.StartsWith(x))).ToList
      End If
    End Sub

    ''' <summary>
    ''' Changes the DTO it is given and returns that same instance. Values are converted only for
    ''' CheckBox and BoolOrCombo fields with a non-Nothing value.
    ''' </summary>
    Private Function TryChangeIeValueThreeState(ByVal aInfoField As InfoProfileInfoFieldDefinitionFullDTO) As InfoProfileInfoFieldDefinitionFullDTO
      Dim lInfoField As InfoProfileInfoFieldDefinitionFullDTO = aInfoField
      If lInfoField.IE_Value IsNot Nothing Then
        If lInfoField.DisplayType = DisplayType.CheckBox OrElse lInfoField.DisplayType = DisplayType.BoolOrCombo Then
          Dim lBoolValues As List(Of String) = New List(Of String) From {"0", "1", "2"}
          ' A value outside "0", "1" and "2" is read as a ThreeState name or number by Enum.Parse
          ' and replaced with that member's description. A value Enum.Parse cannot read throws
          ' ArgumentException.
          If Not lBoolValues.Contains(lInfoField.IE_Value) Then
            lInfoField.IE_Value = EnumExtensions.GetDescription(CType(System.Enum.Parse(GetType(ThreeState), lInfoField.IE_Value), ThreeState))
          End If
        End If
      End If
      Return lInfoField
    End Function

    Private Function GetInfoProfile(ByVal aInfoProfileId As Decimal?, ByVal aInfoProfileVersion As Decimal?) As RndvIp
      ' Every public read that starts from a profile goes through here, so a missing profile
      ' always ends in a BusinessException with the translated InfoProfileNotFound text.
      Dim lResult = Session.Context.RndvIp.FindFast(Session.Context, aInfoProfileId, aInfoProfileVersion)
      If lResult Is Nothing Then
        Throw New RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("InfoProfileNotFound")))
      Else
        Return lResult
      End If
    End Function

    Private Sub AttachDocuments(ByRef aInfoFieldDto As InfoProfileInfoFieldDefinitionFullDTO)
      ' Finds the row by the DTO's key. A missing row or a row with no document links leaves the
      ' DTO with an empty header list.
      Dim lInfoFieldDefinition = Session.Context.RndvIpIe.FindFast(Session.Context, aInfoFieldDto.IP, aInfoFieldDto.Version, aInfoFieldDto.IE, aInfoFieldDto.Sequence)
      Dim lDocumentHeaderDtos = New List(Of DocumentHeaderDTO)
      If lInfoFieldDefinition IsNot Nothing AndAlso lInfoFieldDefinition.RndvIpIeDc IsNot Nothing Then
        For Each lInfoFieldDc In lInfoFieldDefinition.RndvIpIeDc
          ' Documents for which GetAssignedDocument returns Nothing are skipped. The others are
          ' mapped into headers with AutoMapper.
          Dim lDocument = Document.GetAssignedDocument(lInfoFieldDc.DC, lInfoFieldDc.DC_VERSION)
          If lDocument IsNot Nothing Then
            Dim lDocumentHeaderDto = AutoMapper.Mapper.Map(Of BusinessLayer.Interfaces.Model.DocumentDTO, BusinessLayer.Interfaces.Model.DocumentHeaderDTO)(lDocument)
            lDocumentHeaderDtos.Add(lDocumentHeaderDto)
          End If
        Next
      End If
      ' The DTO's DocumentHeaders is replaced with the collected headers, sorted by description.
      aInfoFieldDto.DocumentHeaders = lDocumentHeaderDtos.OrderBy(Function(x) x.Description).ToList
    End Sub

#End Region

  End Class
End Namespace
