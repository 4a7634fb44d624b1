' Manages the info fields on a sample's info cards, reading and writing them through the session's
' Entity Framework context. Creation builds a field row from its definition and info profile
' entry, resolving the default value, LC_VERSION, spreadsheet and linked documents, and then logs
' an event. Copying takes a source sample's rows for one card node and adds them under another
' sample in the same way. Updates compare new and old DTOs and write the field only when something
' differs, then handle linked documents and spreadsheets separately. Spreadsheet, document, info
' card and assigned-document work goes to helper objects that are created on first use, kept for
' the life of the instance and share one session.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Attributes
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Documents
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Common.Attributes.Licenses
Imports RnD.Model.EF
Imports KellermanSoftware.CompareNetObjects
Imports AutoMapper
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample
    ''' <summary>
    ''' Sample-level implementation of ISampleInfoField on top of InfoFieldBase, working on RndvScIi
    ''' rows looked up by sample, info card, card node, field and field node.
    ''' </summary>
    Public Class SampleInfoField
        Inherits InfoFieldBase
        Implements ISampleInfoField

        ''' <summary>
        ''' Each helper below stays Nothing until its property creates it on first access; all of
        ''' them share this instance's session.
        ''' </summary>
        Private mSampleInfoCards As SampleInfoCards
        Private _mSampleSpreadSheetInfoField As SampleSpreadSheetInfoField = Nothing
        Private mAssignedDocument As AssignedDocument(Of RndvScIiDc, RndvScIi)
        Private mDocument As RnD.BusinessLayer.EF.Documents.Document

        ''' <summary>
        ''' All work goes through the given session's context and cache.
        ''' </summary>
        Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub
        Friend Overloads Overrides Sub Update(aNewInfoFieldDTO As InfoFieldDTO, aOldInfoFieldDTO As InfoFieldDTO) Implements ISampleInfoField.Update
            ' Compares the whole DTOs with the comparer registered for InfoFieldDTO; the same
            ' result is later passed to UpdateInfoField.
            Dim lComparisonResult = CompareObjectsUtils.GetObjectComparer(GetType(InfoFieldDTO)).Compare(aNewInfoFieldDTO, aOldInfoFieldDTO)
            Dim lInfoFieldStub As InfoFieldStub
            ' The new DTO is mapped onto a stub and written only when something differs; an
            ' unchanged field causes no update and no event.
            If lComparisonResult.Differences.Any Then
                lInfoFieldStub = New InfoFieldStub
                CustomMapper.Map(aNewInfoFieldDTO, lInfoFieldStub)
                UpdateInfoField(lInfoFieldStub, lComparisonResult)
            End If

            ' These steps run even when the comparison found no differences, so documents and
            ' spreadsheets are processed on every call for fields of those display types.
            If aNewInfoFieldDTO.DisplayType = DisplayType.LinkedDocument Then
                UpdateInfoFieldDocuments(aNewInfoFieldDTO, aOldInfoFieldDTO)
            End If
            If aNewInfoFieldDTO.DisplayType = DisplayType.SpreadSheet Then
                SpreadSheetInfoField.AddOrUpdate(aNewInfoFieldDTO.SpreadSheet, aNewInfoFieldDTO)
            End If
        End Sub
        Friend Sub UpdateInfoFields(aNewInfoFields As IEnumerable(Of InfoFieldDTO), aOldInfoFields As IEnumerable(Of InfoFieldDTO)) Implements ISampleInfoField.UpdateInfoFields
            If aNewInfoFields IsNot Nothing AndAlso aOldInfoFields IsNot Nothing Then
                ' Pairs new and old fields by position. If the old list is shorter,
                ' ElementAtOrDefault passes Nothing as the old field, and extra old entries are
                ' ignored. If either list is Nothing, nothing happens.
                For i As Integer = 0 To aNewInfoFields.Count - 1
                    Update(aNewInfoFields.ElementAtOrDefault(i), aOldInfoFields.ElementAtOrDefault(i))
                Next
            End If
        End Sub

        Public Function GetLazy(aSampleId As Decimal, aInfoCard As Decimal, aInfoCardNodeNumber As Decimal, Optional aFetchValueList As Boolean = True) As IQueryable(Of InfoFieldFullDTO) Implements ISampleInfoField.GetLazy
            ' Materialises the rows for one card node, projected to full DTOs and ordered by field
            ' node number, so the steps below work on an in-memory list.
            Dim lInfoFields As List(Of InfoFieldFullDTO) = Me.Session.Context.RndvScIi.Where(Function(infofields) infofields.SC = aSampleId AndAlso
                                                                                                  infofields.IC = aInfoCard AndAlso
                                                                                                  infofields.ICNODE = aInfoCardNodeNumber) _
                                                                                                .Select(CustomMapper.RndvScIi_FullDto) _
                                                                                                .OrderBy(Function(ii) ii.InfoFieldNodeNumber).ToList()
            Me.SampleInfoCards.PopulateAdditionalInfofieldProperties(lInfoFields)
            ' ParentType is set on the shared SampleInfoCards helper, so the value stays there for
            ' later calls that reuse the same helper.
            Me.SampleInfoCards.ParentType = HasInfoCardsAndAttributesImplementations.Sample
            For Each infoField As InfoFieldFullDTO In lInfoFields
                ' Spreadsheet fields reload their entity to read the spreadsheet. Every other
                ' field gets an empty value list, which FillValueList may fill below and which
                ' stays empty when aFetchValueList is False.
                If infoField.DisplayType = DisplayType.SpreadSheet Then
                    Dim selectedInfoFieldSpreadSheet = Me.Session.Context.RndvScIi.FindFast(Me.Session.Context, infoField.ParentId, infoField.InfoCard, infoField.InfoCardNodeNumber, infoField.ID, infoField.InfoFieldNodeNumber)
                    infoField.SpreadSheet = SpreadSheetInfoField.GetSpreadSheet(selectedInfoFieldSpreadSheet)
                Else
                    infoField.ValueList = New ValueList(Of ValueListBaseDTO)
                End If
            Next
            If aFetchValueList Then
                Me.SampleInfoCards.FillValueList(lInfoFields)
            End If
            ' AsQueryable wraps the in-memory list, so any query operators that callers add run in
            ' memory and not against the database.
            Return lInfoFields.AsQueryable
        End Function
        Public Sub UpdateInfoFieldDocuments(aNewInfoFieldDto As InfoFieldDTO, aOldInfoFieldDto As InfoFieldDTO) Implements ISampleInfoField.UpdateInfoFieldDocuments
            ' The entity is the owner of the document links, and its info card's short description
            ' is passed along as the IC_SHORT_DESC identifier value.
            Dim lInfoFieldEntity = Me.Session.Context.RndvScIi.FindFast(Me.Session.Context, aNewInfoFieldDto.ParentId, aNewInfoFieldDto.InfoCard, aNewInfoFieldDto.InfoCardNodeNumber, aNewInfoFieldDto.ID, aNewInfoFieldDto.InfoFieldNodeNumber)
            Dim AdditionalIdentifierValues = New Dictionary(Of String, Object) From {
                    {"IC_SHORT_DESC", lInfoFieldEntity.RndvScIc.IC_SHORT_DESC}}

            ' Maps each kind of document change to the What value recorded for it.
            Dim whats As New Dictionary(Of DocumentsWhatType, What) From {{DocumentsWhatType.DocumentsAdded, What.SampleInfoCardDocumentCreated}, {DocumentsWhatType.DocumentsUpdated, What.SampleInfoCardDocumentUpdated}, {DocumentsWhatType.DocumentsRemoved, What.SampleInfoCardDocumentDeleted}}
            ' The new document headers are compared against the old ones to decide what is added,
            ' updated or deleted.
            ' A field with no old counterpart is compared against an empty list, so all its documents count as added.
            AssignedDocument.UpdateAssignedDocuments(aNewInfoFieldDto.DocumentHeaders, If(aOldInfoFieldDto IsNot Nothing, aOldInfoFieldDto.DocumentHeaders, New List(Of DocumentHeaderDTO)), lInfoFieldEntity, whats, AdditionalIdentifierValues)
        End Sub
        Friend Overrides Sub CheckCommentRequired(aInfoFields As List(Of InfoFieldFullDTO), aSampleId As Decimal?)
            ' Loads every stored field of the sample without tracking, so the values compared are
            ' read from the database and are not tracked in-context instances. aSampleId must have
            ' a value, or .Value throws.
            Dim lInfoFieldWithChangedValues = Me.Session.Context.RndvScIi.Where(Function(x) x.SC = aSampleId.Value).AsNoTracking.ToList
            ' Keeps incoming fields with a blank comment whose stored row (matched on card, card
            ' node, field and field node) requires a comment, has a non-blank value and differs
            ' from the incoming value. Example: stored "5", incoming "6" and comment "" is
            ' rejected. A stored empty value is not rejected, so a first value needs no comment.
            ' SingleOrDefault throws if two stored rows match one field.
            Dim lInfoFields = aInfoFields.Where(Function(mIi) String.IsNullOrWhiteSpace(mIi.Comment)) _
                .Select(Function(mIi) New With {mIi, .lScIi = lInfoFieldWithChangedValues.SingleOrDefault(Function(x) x.IC = mIi.InfoCard.Value AndAlso
                                                                                                              x.ICNODE = mIi.InfoCardNodeNumber.Value AndAlso
                                                                                                              x.II = mIi.ID.Value AndAlso
                                                                                                              x.IINODE = mIi.InfoFieldNodeNumber.Value)}) _
                .Where(Function(lScIi) lScIi.lScIi.COMMENT_REQUIRED = NullableBool.True AndAlso Not String.IsNullOrWhiteSpace(lScIi.lScIi.IIVALUE) AndAlso lScIi.lScIi.IIVALUE <> lScIi.mIi.InfoFieldValue) _
                .Select(Function(x) x.mIi)
            ' The first offending field aborts with a translated message naming its short
            ' description, and later ones are not reported.
            For Each lInfoField In lInfoFields
                Throw New BusinessException(String.Format(GetTranslatedException("InfoFieldComment"), lInfoField.ShortDescription))
            Next
        End Sub
        Friend Overrides Function CreateInfoField(aInfoCardStub As InfoCardStub, aInfoFieldDefinition As RndvIe, aInfoProfileInfoField As RndvIpIe, aInfoFieldNodeNumber As Decimal, aDefaultSettings As RndvObjects, aInfoFieldDefinitionVersion As Decimal) As InfoFieldFullDTO
            ' Profile settings override the definition: a ThreeState of NotSpecified, or an empty
            ' title, falls back to the definition's value. LC is the definition's SC_LC, else
            ' DEF_LC from the default settings. New fields start inactive and modifiable, and the
            ' value comes from GetInfoFieldDefaultValue.
            Dim lInfoFieldEntity = New RndvScIi With {
                .IINODE = aInfoFieldNodeNumber,
                .II_SHORT_DESC = aInfoFieldDefinition.SHORT_DESC,
                .LOG_HS = aDefaultSettings.LOG_HS,
                .LC = If(aInfoFieldDefinition.SC_LC, aDefaultSettings.DEF_LC),
                .II = aInfoProfileInfoField.IE,
                .IE_VERSION = aInfoFieldDefinitionVersion,
                .SC = aInfoCardStub.ParentId,
                .IC = aInfoCardStub.ID,
                .ICNODE = aInfoCardStub.NodeNumber,
                .POS_X = aInfoProfileInfoField.POS_X,
                .POS_Y = aInfoProfileInfoField.POS_Y,
                .ALLOW_MODIFY = AllowModify.Yes,
                .ACTIVE = NullableBool.False,
                .IS_PROTECTED = If(aInfoProfileInfoField.IS_PROTECTED = ThreeState.NotSpecified, aInfoFieldDefinition.IS_PROTECTED, aInfoProfileInfoField.IS_PROTECTED),
                .MANDATORY = If(aInfoProfileInfoField.MANDATORY = ThreeState.NotSpecified, aInfoFieldDefinition.MANDATORY, aInfoProfileInfoField.MANDATORY),
                .HIDDEN = If(aInfoProfileInfoField.HIDDEN = ThreeState.NotSpecified, aInfoFieldDefinition.HIDDEN, aInfoProfileInfoField.HIDDEN),
                .DSP_TITLE = If(String.IsNullOrEmpty(aInfoProfileInfoField.DSP_TITLE), aInfoFieldDefinition.DSP_TITLE, aInfoProfileInfoField.DSP_TITLE),
                .COMMENT_REQUIRED = aInfoFieldDefinition.COMMENT_REQUIRED,
                .DSP_LEN = Convert.ToDecimal(aInfoProfileInfoField.DSP_LEN, Globalization.CultureInfo.InvariantCulture),
                .DSP_ROWS = Convert.ToDecimal(aInfoProfileInfoField.DSP_ROWS, Globalization.CultureInfo.InvariantCulture),
                .DSP_TP = aInfoFieldDefinition.DSP_TP,
                .IIVALUE = GetInfoFieldDefaultValue(aInfoFieldDefinition, aInfoCardStub.ParentId, aInfoCardStub.ParentTemplate, aInfoCardStub.ParentTemplateVersion)
            }

            ' The numeric copy of the value comes from the definition when it has one. Otherwise
            ' the default value is parsed with the current culture, so "12.5" gives 12.5 under a
            ' dot-decimal culture. A non-numeric value leaves IIVALUEF as initialised.
            If aInfoFieldDefinition.IEVALUEF.HasValue Then
                lInfoFieldEntity.IIVALUEF = aInfoFieldDefinition.IEVALUEF
            Else
                Dim dVal As Double
                If Double.TryParse(lInfoFieldEntity.IIVALUE, dVal) Then
                    lInfoFieldEntity.IIVALUEF = dVal
                End If
            End If
            lInfoFieldEntity.CALC_FORMULA = aInfoProfileInfoField.CALC_FORMULA
            lInfoFieldEntity.IDENTIFIER = aInfoProfileInfoField.IDENTIFIER
            ' An empty radio button group on the profile entry falls back to the definition's
            ' group, like the settings above.
            lInfoFieldEntity.RADIO_BUTTON_GROUP = If(String.IsNullOrEmpty(aInfoProfileInfoField.RADIO_BUTTON_GROUP), aInfoFieldDefinition.RADIO_BUTTON_GROUP, aInfoProfileInfoField.RADIO_BUTTON_GROUP)
            ' The definition's LC and LC_VERSION must both be set. The LC_VERSION stored on the
            ' field is then taken from the session's LifeCycleVersionCache, keyed by the field's
            ' own LC, with VersionValidator supplying the active version.
            If Not aInfoFieldDefinition.LC.HasValue OrElse Not aInfoFieldDefinition.LC_VERSION.HasValue Then Throw New BusinessException(GetTranslatedException("InfoFieldLifeCycle"))
            Dim lcVersion = Me.Session.Cache.LifeCycleVersionCache.GetOrAdd(lInfoFieldEntity.LC.Value, Function() VersionValidator.GetActiveVersion(Of RndvLc)(lInfoFieldEntity.LC.Value, -1D))
            lInfoFieldEntity.LC_VERSION = lcVersion
            lInfoFieldEntity.WHAT = What.SampleInfoFieldCreated.GetDescription
            ' The profile entry is kept on the entity as its overridable parent view before the
            ' entity is added to the context.
            lInfoFieldEntity.OverridableParentView = aInfoProfileInfoField
            Me.Session.Context.RndvScIi.AddFast(Me.Session.Context, lInfoFieldEntity)

            If lInfoFieldEntity.DSP_TP = DisplayType.SpreadSheet Then
                ' A spreadsheet configured on the profile entry takes precedence, and the stub's
                ' spreadsheet is used only when there is none.
                Dim SpreadSheet As SpreadSheetDTO = SpreadSheetInfoField.GetConfigurationalInfoFieldObject(aInfoProfileInfoField)
                SpreadSheetInfoField.Create(If(SpreadSheet, aInfoCardStub.SpreadSheet), lInfoFieldEntity)
            End If

            If lInfoFieldEntity.DSP_TP = DisplayType.LinkedDocument Then
                ' Documents configured on the profile entry are all recorded as added, because
                ' they are compared against an empty old list.
                Dim lAssignedDocuments = AssignedDocument.GetDocumentsFromConfigObject(aInfoProfileInfoField.RndvIpIeDc)
                Dim AdditionalIdentifierValues = New Dictionary(Of String, Object) From {{"IC_SHORT_DESC", aInfoCardStub.ShortDescription}}
                Dim whats As New Dictionary(Of DocumentsWhatType, What) From {{DocumentsWhatType.DocumentsAdded, What.InfoCardDocumentCreated}, {DocumentsWhatType.DocumentsUpdated, What.SampleInfoCardDocumentUpdated}, {DocumentsWhatType.DocumentsRemoved, What.SampleInfoCardDocumentDeleted}}
                AssignedDocument.UpdateAssignedDocuments(lAssignedDocuments, New List(Of DocumentHeaderDTO), lInfoFieldEntity, whats, AdditionalIdentifierValues)
            End If
            ' Creation is logged together with the definition version that the field was built
            ' from.
            InsertEvent(lInfoFieldEntity, EventType.SampleInfoFieldCreated, New CustomKeyValuePair(Of String, Object)() {
                        New CustomKeyValuePair(Of String, Object) With {
                             .Key = "IE_VERSION",
                             .Value = lInfoFieldEntity.IE_VERSION}})

            ' The returned DTO is mapped from the entity just added, so it carries the resolved
            ' defaults.
            Dim lInfoFieldFullDTO = New InfoFieldFullDTO()
            CustomMapper.Map(lInfoFieldEntity, lInfoFieldFullDTO)
            Return lInfoFieldFullDTO
        End Function
        Friend Overrides Function UpdateInfoField(aInfoFieldStub As InfoFieldStub, aComparisonResult As ComparisonResult) As InfoFieldDTO
            ' Looks up the stored field by the stub's five-part key; a missing field fails with
            ' ArgumentException.
            Dim lInfoFieldEntity = Me.Session.Context.RndvScIi.FindFast(Me.Session.Context, aInfoFieldStub.ParentId, aInfoFieldStub.InfoCard, aInfoFieldStub.InfoCardNodeNumber, aInfoFieldStub.Id, aInfoFieldStub.InfoFieldNodeNumber)

            If lInfoFieldEntity Is Nothing Then
                Throw New ArgumentException(String.Format(CustomConstants.Culture, "Info field which we want to update was not found!"))
            End If
            Dim lDto = New InfoFieldDTO()

            ' The comment, value list and lookup reference are captured now, because mapping lDto
            ' onto the stub below overwrites the stub's properties.
            Dim lComment = aInfoFieldStub.Comment
            Dim lValueList = aInfoFieldStub.ValueList
            Dim oldReference = aInfoFieldStub.LookUpPtrIe


            ' lDto starts as a copy of the stored row, so any property that
            ' SetObjectDifferenceOnly leaves alone carries the stored value through the stub and
            ' back into the entity.
            CustomMapper.Map(lInfoFieldEntity, lDto)

            aComparisonResult.SetObjectDifferenceOnly(lDto)

            ' will unify the types
            CustomMapper.Map(lDto, aInfoFieldStub)
            CustomMapper.Map(aInfoFieldStub, lInfoFieldEntity)

            ' but untracked properties can not be affected (lazy loading)
            lInfoFieldEntity.WHY = lComment
            ' Linked-document fields are logged with a different What value than ordinary fields.
            If lInfoFieldEntity.DSP_TP = DisplayType.LinkedDocument Then
                lInfoFieldEntity.WHAT = What.SampleDynamicInfoFieldUpdated.GetDescription
            Else
                lInfoFieldEntity.WHAT = What.SampleInfoFieldUpdated.GetDescription
            End If

            InsertEvent(lInfoFieldEntity, EventType.SampleInfoFieldUpdated, New CustomKeyValuePair(Of String, Object)() {
                    New CustomKeyValuePair(Of String, Object)("IE_VERSION", lInfoFieldEntity.IE_VERSION)})
            ' The stub now holds the merged values, so the returned DTO reflects what was written
            ' and not the raw input.
            CustomMapper.Map(aInfoFieldStub, lDto)
            ' Saves the value list captured before the mapping, with its list type derived from
            ' the stub's original lookup reference.
            InfoCardValueList.UpdateLocalizableValues(lInfoFieldEntity, lInfoFieldEntity.RndvIe, lValueList, InfoCardValueList.GetValueListType(oldReference), False)
            Return lDto
        End Function
        Protected Overrides Function GetInfoFieldDefaultValue(aInfoFieldDefinition As RndvIe, aParentId As Decimal, aParentTemplateId As Decimal, aParentTemplateVersion As Decimal) As String
            ' The result stays empty when an Attribute level matches none of the branches below or
            ' its lookup finds no value.
            Dim defaultValue As String = String.Empty
            Dim parentEntity = Me.Session.Context.RndvSc.FindFast(Me.Session.Context, aParentId)
            Dim defaultValueDefined As Decimal
            ' IEVALUE also serves as the attribute id in the Attribute case; if it is empty or not
            ' a decimal, the id stays 0.
            If Not String.IsNullOrEmpty(aInfoFieldDefinition.IEVALUE) Then
                Decimal.TryParse(aInfoFieldDefinition.IEVALUE, defaultValueDefined)
            End If
            Select Case aInfoFieldDefinition.DEF_VAL_TP
                Case DefaultValueType.Standard
                    ' Standard takes the value of the parent sample's property whose name is
                    ' stored in IEVALUE.
                    defaultValue = parentEntity.GetValueByPropertyName(aInfoFieldDefinition.IEVALUE)
                Case DefaultValueType.Attribute
                    ' Each attribute level reads the first VALUE by AUSEQ from that level's table,
                    ' and an empty or missing value becomes the empty string. The Sample level
                    ' filters on the parent's ST and ST_VERSION.
                    If aInfoFieldDefinition.DEF_AU_LEVEL = ObjectType.Sample.GetDescription Then
                        Dim listOfADs = Me.Session.Context.RndvStAu.Where(Function(lUvstau) lUvstau.ST = parentEntity.ST AndAlso
                            lUvstau.VERSION = parentEntity.ST_VERSION AndAlso lUvstau.AU = defaultValueDefined).
                            OrderBy(Function(lUvstau) lUvstau.AUSEQ).
                            Select(Function(lUvstau) lUvstau.VALUE)
                        Dim tmp = listOfADs.FirstOrDefault
                        defaultValue = If(String.IsNullOrEmpty(tmp), String.Empty, tmp)
                    ElseIf aInfoFieldDefinition.DEF_AU_LEVEL = ObjectType.SampleInfoCard.GetDescription Then
                        ' The SampleInfoCard level filters directly on the parent id.
                        Dim listOfADs = Me.Session.Context.RndvScAu.Where(Function(lUvscau) lUvscau.SC = aParentId AndAlso lUvscau.AU = defaultValueDefined).
                            OrderBy(Function(lUvscau) lUvscau.AUSEQ).
                            Select(Function(lUvscau) lUvscau.VALUE)
                        Dim tmp = listOfADs.FirstOrDefault
                        defaultValue = If(String.IsNullOrEmpty(tmp), String.Empty, tmp)


                    ElseIf aInfoFieldDefinition.DEF_AU_LEVEL = ObjectType.InfoCard.GetDescription Then
                        Throw New NotImplementedException()
                    ElseIf aInfoFieldDefinition.DEF_AU_LEVEL = ObjectType.InfoField.GetDescription Then
                        Throw New NotImplementedException()
                    ElseIf aInfoFieldDefinition.DEF_AU_LEVEL = "pt" Then
                        ' This level loads the record found by the parent's SD and filters on its
                        ' PT and PT_VERSION.
                        Dim parentSubType = Me.Session.Context.RndvSd.FindFast(Me.Session.Context, parentEntity.SD)
                        Dim listOfADs = Me.Session.Context.RndvPtAu.Where(Function(lUvptau) lUvptau.PT = parentSubType.PT AndAlso
                                                                                                lUvptau.VERSION = parentSubType.PT_VERSION AndAlso
                                                                                                lUvptau.AU = defaultValueDefined) _
                            .OrderBy(Function(lUvptau) lUvptau.AUSEQ) _
                            .Select(Function(lUvptau) lUvptau.VALUE)
                        Dim tmp = listOfADs.FirstOrDefault
                        defaultValue = If(String.IsNullOrEmpty(tmp), String.Empty, tmp)

                    ElseIf aInfoFieldDefinition.DEF_AU_LEVEL = ObjectType.SampleSubtype.GetDescription Then
                        ' The SampleSubtype level filters on the parent's SD alone, with no
                        ' version.
                        Dim listOfADs = Me.Session.Context.RndvSdAu.Where(Function(lUvsdau) lUvsdau.SD = parentEntity.SD AndAlso
                           lUvsdau.AU = defaultValueDefined).
                            OrderBy(Function(lUvsdau) lUvsdau.AUSEQ).
                            Select(Function(lUvsdau) lUvsdau.VALUE)
                        Dim tmp = listOfADs.FirstOrDefault
                        defaultValue = If(String.IsNullOrEmpty(tmp), String.Empty, tmp)
                    End If
                Case DefaultValueType.Fixed
                    ' A fixed date value goes through OracleDateExpressionEvaluator, and a
                    ' non-empty time value throws NotSupportedException. Anything else, including
                    ' an empty date, is used as stored.
                    If aInfoFieldDefinition.DATA_TP = DataType.DateType AndAlso Not String.IsNullOrEmpty(aInfoFieldDefinition.IEVALUE) Then
                        defaultValue = OracleDateExpressionEvaluator.Evaluate(aInfoFieldDefinition.IEVALUE)
                    ElseIf aInfoFieldDefinition.DATA_TP = DataType.TimeType AndAlso Not String.IsNullOrEmpty(aInfoFieldDefinition.IEVALUE) Then
                        Throw New NotSupportedException()
                    Else
                        defaultValue = aInfoFieldDefinition.IEVALUE
                    End If
                Case Else
                    ' An unknown default value type is rejected as invalid data.
                    Throw New BusinessException(BusinessError.InvalidData)
            End Select
            ' The result of every branch is formatted for the definition's data type and format
            ' before it becomes the field value.
            Return FormatInfoFieldValue(aInfoFieldDefinition.DATA_TP, aInfoFieldDefinition.FORMAT, defaultValue)
        End Function
        Friend Overrides Function CopyInfoFields(aInfoCard As Decimal, aInfoCardNode As Decimal, aSourceSampleId As Decimal, aDestinationSampleId As Decimal) As IEnumerable(Of InfoFieldFullDTO)
            Dim toReturn As New List(Of InfoFieldFullDTO)
            ' Source rows are read without tracking, so each detached instance is changed in place
            ' below and added as the destination's row.
            Dim list As List(Of RndvScIi) = Me.Session.Context.RndvScIi.AsNoTracking.Where(Function(lSampleInfoField) lSampleInfoField.SC = aSourceSampleId AndAlso lSampleInfoField.IC = aInfoCard AndAlso lSampleInfoField.ICNODE = aInfoCardNode).ToList
            For Each lInfoField In list
                Dim SpreadSheet As SpreadSheetDTO = Nothing
                Dim lAssignedDocuments As List(Of DocumentHeaderDTO) = Nothing
                Dim AdditionalIdentifierValues As Dictionary(Of String, Object) = Nothing
                ' Spreadsheet and document data are collected from the source before the entity is
                ' re-keyed. The spreadsheet's ID and the entity's spreadsheet reference are
                ' cleared, so the spreadsheet is written through AddOrUpdate against the new
                ' field.
                If lInfoField.DSP_TP = DisplayType.SpreadSheet Then
                    SpreadSheet = SpreadSheetInfoField.GetSpreadSheet(lInfoField)
                    SpreadSheet.ID = Nothing
                    lInfoField.SpreadSheet = Nothing
                ElseIf lInfoField.DSP_TP = DisplayType.LinkedDocument Then
                    Dim lInfoFieldDocuments = Me.Session.Context.RndvScIiDc.Where(Function(x) x.SC = aSourceSampleId AndAlso x.IC = aInfoCard AndAlso x.ICNODE = aInfoCardNode AndAlso x.II = lInfoField.II AndAlso x.IINODE = lInfoField.IINODE).ToList()
                    Dim lInfoCardShortDescription = Me.Session.Context.RndvScIc.FindFast(Me.Session.Context, aSourceSampleId, aInfoCard, aInfoCardNode).IC_SHORT_DESC
                    lAssignedDocuments = AssignedDocument.GetDocumentsFromConfigObject(lInfoFieldDocuments)
                    AdditionalIdentifierValues = New Dictionary(Of String, Object) From {
                        {"IC_SHORT_DESC", lInfoCardShortDescription}}
                End If
                ' Each copy gets SS 1000000D and an LC_VERSION resolved now through the cache, not
                ' the source's value. LC must be set on the source row, or .Value throws.
                lInfoField.SC = aDestinationSampleId
                lInfoField.SS = 1000000D
                lInfoField.LC_VERSION = Me.Session.Cache.LifeCycleVersionCache.GetOrAdd(lInfoField.LC.Value, Function() VersionValidator.GetActiveVersion(Of RndvLc)(lInfoField.LC.Value, -1D))
                lInfoField.WHAT = What.SampleInfoFieldCreated.GetDescription
                Me.Session.Context.RndvScIi.AddFast(Me.Session.Context, lInfoField)

                InsertEvent(lInfoField, EventType.SampleInfoFieldCreated, New CustomKeyValuePair(Of String, Object)() {
                        New CustomKeyValuePair(Of String, Object)("IE_VERSION", lInfoField.IE_VERSION)})

                Dim infoFieldNewDTO = New InfoFieldFullDTO()
                CustomMapper.Map(lInfoField, infoFieldNewDTO)

                ' The spreadsheet and documents are written after the field is added, so they
                ' belong to the destination field, and every source document counts as added.
                If lInfoField.DSP_TP = DisplayType.SpreadSheet Then
                    SpreadSheetInfoField.AddOrUpdate(SpreadSheet, infoFieldNewDTO)
                    infoFieldNewDTO.SpreadSheet = SpreadSheet
                ElseIf lInfoField.DSP_TP = DisplayType.LinkedDocument Then
                    Dim whats As New Dictionary(Of DocumentsWhatType, What) From {{DocumentsWhatType.DocumentsAdded, What.InfoCardDocumentCreated}, {DocumentsWhatType.DocumentsUpdated, What.SampleInfoCardDocumentUpdated}, {DocumentsWhatType.DocumentsRemoved, What.SampleInfoCardDocumentDeleted}}
                    AssignedDocument.UpdateAssignedDocuments(lAssignedDocuments, New List(Of DocumentHeaderDTO), lInfoField, whats, AdditionalIdentifierValues)
                End If
                toReturn.Add(infoFieldNewDTO)
            Next
            ' Returns one DTO per copied field, in the order the source rows were read.
            Return toReturn
        End Function
        Friend Overrides Sub AttachDocuments(ByRef lInfoFieldDto As InfoFieldDTO, Optional aHeadersOnly As Boolean = False)
            ' A missing field, or one without document links, yields two empty lists.
            Dim lInfoField = Me.Session.Context.RndvScIi.FindFast(Me.Session.Context, lInfoFieldDto.ParentId, lInfoFieldDto.InfoCard, lInfoFieldDto.InfoCardNodeNumber, lInfoFieldDto.ID, lInfoFieldDto.InfoFieldNodeNumber)
            Dim lDocuments As New List(Of DocumentDTO)
            Dim lDocumentHeaders As New List(Of DocumentHeaderDTO)
            If lInfoField IsNot Nothing AndAlso lInfoField.RndvScIiDc IsNot Nothing Then
                For Each lInfoFieldDocument In lInfoField.RndvScIiDc
                    ' Each link is resolved by its DC and DC_VERSION, and links whose document is
                    ' not found are skipped.
                    Dim lDocument = Document.GetAssignedDocument(lInfoFieldDocument.DC, lInfoFieldDocument.DC_VERSION)
                    If lDocument IsNot Nothing Then
                        ' aHeadersOnly fills only the header list, otherwise only the document
                        ' list, and the other list is set empty. Example: two documents with
                        ' aHeadersOnly True give an empty Documents list and two headers.
                        If aHeadersOnly Then
                            Dim lInfoCardDocumentHeader = Mapper.Map(Of DocumentDTO, DocumentHeaderDTO)(lDocument)
                            lDocumentHeaders.Add(lInfoCardDocumentHeader)
                        Else
                            lDocuments.Add(lDocument)
                        End If
                    End If
                Next
            End If
            ' Both lists are sorted by Description and replace whatever the DTO held before.
            lInfoFieldDto.Documents = lDocuments.OrderBy(Function(x) x.Description).ToList()
            lInfoFieldDto.DocumentHeaders = lDocumentHeaders.OrderBy(Function(x) x.Description).ToList()
        End Sub

#Region "Helper classes"

#Region "Helper Properties"

        ''' <summary>
        ''' Created on first access and reused by this instance, so ParentType set on it persists
        ''' between calls.
        ''' </summary>
        Private ReadOnly Property SampleInfoCards As SampleInfoCards
            Get
                If mSampleInfoCards Is Nothing Then mSampleInfoCards = New SampleInfoCards(Me.Session)
                Return mSampleInfoCards
            End Get
        End Property
        ''' <summary>
        ''' The spreadsheet helper is created on first access and shared by reads, creation, copying
        ''' and updates.
        ''' </summary>
        Private ReadOnly Property SpreadSheetInfoField As SampleSpreadSheetInfoField
            Get
                If _mSampleSpreadSheetInfoField Is Nothing Then _mSampleSpreadSheetInfoField = New SampleSpreadSheetInfoField(Me.Session)
                Return _mSampleSpreadSheetInfoField
            End Get
        End Property
        ''' <summary>
        ''' The assigned-document helper works on RndvScIiDc links owned by RndvScIi fields and is
        ''' created once per instance.
        ''' </summary>
        Private ReadOnly Property AssignedDocument As AssignedDocument(Of RndvScIiDc, RndvScIi)
            Get
                If mAssignedDocument Is Nothing Then mAssignedDocument = New AssignedDocument(Of RndvScIiDc, RndvScIi)(Me.Session)
                Return mAssignedDocument
            End Get
        End Property
        ''' <summary>
        ''' Used by AttachDocuments to resolve linked documents, and created on first access.
        ''' </summary>
        Private ReadOnly Property Document As RnD.BusinessLayer.EF.Documents.Document
            Get
                If mDocument Is Nothing Then mDocument = New RnD.BusinessLayer.EF.Documents.Document(Me.Session)
                Return mDocument
            End Get
        End Property
#End Region

#End Region
    End Class
End Namespace
