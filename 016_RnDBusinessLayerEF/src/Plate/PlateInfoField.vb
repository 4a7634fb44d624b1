' Maintains the info fields held on plates, stored as RndvPlIi rows keyed by plate, info card,
' card node, field and field node. CreateInfoField builds a new row by merging a profile entry
' with the field definition, computes its default value through GetInfoFieldDefaultValue, and then
' creates spreadsheet or linked-document children according to the display type. UpdateInfoFields
' pairs new and old DTOs by position and hands each pair to Update. Update sends spreadsheet and
' document changes to their helpers, and it writes the field row through UpdateInfoField only when
' the comparison finds differences. The helper objects are created lazily on the shared Session,
' so every query and write here runs against the same context.
Imports System.Data.Entity.SqlServer
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Documents
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Stubs
Imports PostSharp.Patterns.Diagnostics
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.Interfaces.Plate
Imports System.Globalization
Imports AutoMapper

Namespace Plate

    Public Class PlateInfoField
        Inherits InfoFieldBase
        Implements IPlateInfoField

        ''' <summary>
        ''' The session passed to the base class becomes the Session that every helper and query in
        ''' this class uses.
        ''' </summary>
        Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Each helper is built on first access with this instance's Session and then cached, so
        ''' repeated calls reuse one helper object.
        ''' </summary>
        Private mPlateInfoCards As PlateInfoCards
        Friend ReadOnly Property PlateInfoCards() As PlateInfoCards
            Get
                If mPlateInfoCards Is Nothing Then
                    mPlateInfoCards = New PlateInfoCards(Session)
                End If
                Return mPlateInfoCards
            End Get
        End Property


        Dim _mPlateSpreadSheetInfoField As PlateSpreadSheetInfoField = Nothing
        Public ReadOnly Property SpreadSheetInfoField As PlateSpreadSheetInfoField
            Get
                If _mPlateSpreadSheetInfoField Is Nothing Then
                    _mPlateSpreadSheetInfoField = New PlateSpreadSheetInfoField(Session)
                End If
                Return _mPlateSpreadSheetInfoField
            End Get
        End Property

        Private mDocument As Documents.Document
        Public ReadOnly Property Document() As Documents.Document
            Get
                If mDocument Is Nothing Then
                    mDocument = New Documents.Document(Session)
                End If
                Return mDocument
            End Get
        End Property

        Private mAssignedDocument As Documents.AssignedDocument(Of RndvPlIiDc, RndvPlIi)
        Public ReadOnly Property AssignedDocument() As AssignedDocument(Of RndvPlIiDc, RndvPlIi)
            Get
                If mAssignedDocument Is Nothing Then
                    mAssignedDocument = New Documents.AssignedDocument(Of RndvPlIiDc, RndvPlIi)(Session)
                End If
                Return mAssignedDocument
            End Get
        End Property

        ''' <summary>
        ''' The comparison runs first, before the spreadsheet or document helpers act. Spreadsheet
        ''' and linked-document changes are always pushed. The field row itself is rewritten only
        ''' when the DTOs differ.
        ''' </summary>
        Friend Overrides Sub Update(aNewInfoFieldDTO As InfoFieldDTO, aOldInfoFieldDTO As InfoFieldDTO)
            Dim lComparisonResult = CompareObjectsUtils.GetObjectComparer(GetType(InfoFieldDTO)).Compare(aNewInfoFieldDTO, aOldInfoFieldDTO)

            If aNewInfoFieldDTO.DisplayType = DisplayType.Spreadsheet Then
                SpreadSheetInfoField.AddOrUpdate(aNewInfoFieldDTO.SpreadSheet, aNewInfoFieldDTO)
            ElseIf aNewInfoFieldDTO.DisplayType = DisplayType.LinkedDocument Then
                UpdateInfoFieldDocuments(aNewInfoFieldDTO, aOldInfoFieldDTO)
            End If

            ' If there are no differences, nothing is written to the RndvPlIi row and no update
            ' event is logged.
            If lComparisonResult.Differences.Any() Then
                Dim lInfoFieldStub = New InfoFieldStub
                CustomMapper.Map(aNewInfoFieldDTO, lInfoFieldStub)
                UpdateInfoField(lInfoFieldStub, lComparisonResult)
            End If
        End Sub

        ''' <summary>
        ''' aPlateId must have a value, because .Value is read inside the query.
        ''' </summary>
        Friend Overrides Sub CheckCommentRequired(aInfoFields As List(Of InfoFieldFullDTO), aPlateId As Decimal?)
            Dim lResult = Session.Context.RndvPlIi.Where(Function(x) x.PL = aPlateId.Value).AsNoTracking().ToList()
            ' The query keeps fields that have a blank comment, COMMENT_REQUIRED set on the stored
            ' row, a non-empty stored value, and an incoming value that differs from the stored
            ' one. For example, stored "5" and incoming "7" with no comment is caught. A field
            ' whose stored value is empty needs no comment.
            Dim mIiNoComment = aInfoFields.Where(Function(mIi) String.IsNullOrWhiteSpace(mIi.Comment)).Select(Function(mIi) New With {.mIi = mIi, .lPlIi = lResult.SingleOrDefault(Function(x) x.IC = mIi.InfoCard.Value AndAlso x.ICNODE = mIi.InfoCardNodeNumber.Value AndAlso x.II = mIi.ID.Value AndAlso x.IINODE = mIi.InfoFieldNodeNumber.Value)}).Where(Function(a) a.lPlIi.COMMENT_REQUIRED = NullableBool.True AndAlso Not String.IsNullOrWhiteSpace(a.lPlIi.IIVALUE) AndAlso a.lPlIi.IIVALUE <> a.mIi.InfoFieldValue).Select(Function(a) a.mIi)

            ' The query is only run here, and the first match throws, so only one field is named
            ' in the error even when several lack comments.
            For Each lInfoFieldWithoutComment In mIiNoComment
                Throw New BusinessException(String.Format(GetTranslatedException("InfoFieldComment"), lInfoFieldWithoutComment.ShortDescription))
            Next

        End Sub

        ''' <summary>
        ''' Builds the new RndvPlIi row, adds it, creates its children, logs the creation event and
        ''' returns the row mapped to a full DTO.
        ''' </summary>
        Friend Overrides Function CreateInfoField(aInfoCardStub As InfoCardStub, aInfoFieldDefinition As RndvIe, aInfoProfileInfoField As RndvIpIe, aInfoFieldNodeNumber As Decimal, aDefaultSettings As RndvObjects, aInfoFieldDefinitionVersion As Decimal) As InfoFieldFullDTO

            Dim lInfoField As New RndvPlIi
            lInfoField.IINODE = aInfoFieldNodeNumber
            lInfoField.II_SHORT_DESC = aInfoFieldDefinition.SHORT_DESC
            lInfoField.LOG_HS = aDefaultSettings.LOG_HS
            ' The definition's SC_LC wins. When it is empty, the default life cycle from the
            ' object settings is used.
            lInfoField.LC = If(Not aInfoFieldDefinition.SC_LC.HasValue, aDefaultSettings.DEF_LC, aInfoFieldDefinition.SC_LC)
            lInfoField.II = aInfoProfileInfoField.IE
            lInfoField.IE_VERSION = aInfoFieldDefinitionVersion
            lInfoField.PL = aInfoCardStub.ParentId
            lInfoField.IC = aInfoCardStub.ID
            lInfoField.ICNODE = aInfoCardStub.NodeNumber
            lInfoField.POS_X = aInfoProfileInfoField.POS_X
            lInfoField.POS_Y = aInfoProfileInfoField.POS_Y
            lInfoField.ALLOW_MODIFY = AllowModify.Yes
            lInfoField.ACTIVE = NullableBool.False
            lInfoField.COMMENT_REQUIRED = aInfoFieldDefinition.COMMENT_REQUIRED
            ' ThreeState.Undefined on the profile entry means the definition's setting is inherited.
            ' The same applies to MANDATORY and HIDDEN.
            lInfoField.IS_PROTECTED = If(aInfoProfileInfoField.IS_PROTECTED = ThreeState.Undefined, aInfoFieldDefinition.IS_PROTECTED, aInfoProfileInfoField.IS_PROTECTED)
            ' For example, a profile MANDATORY of Undefined with a definition MANDATORY of Yes
            ' gives Yes. A profile value of No overrides the definition and gives No.
            lInfoField.MANDATORY = If(aInfoProfileInfoField.MANDATORY = ThreeState.Undefined, aInfoFieldDefinition.MANDATORY, aInfoProfileInfoField.MANDATORY)
            lInfoField.HIDDEN = If(aInfoProfileInfoField.HIDDEN = ThreeState.Undefined, aInfoFieldDefinition.HIDDEN, aInfoProfileInfoField.HIDDEN)
            ' An empty profile title falls back to the definition's title. RADIO_BUTTON_GROUP
            ' below follows the same rule.
            lInfoField.DSP_TITLE = If(String.IsNullOrEmpty(aInfoProfileInfoField.DSP_TITLE), aInfoFieldDefinition.DSP_TITLE, aInfoProfileInfoField.DSP_TITLE)
            ' The display length and row count are converted with the invariant culture, so the
            ' result does not depend on the server's locale.
            lInfoField.DSP_LEN = Convert.ToDecimal(aInfoProfileInfoField.DSP_LEN, CultureInfo.InvariantCulture)
            lInfoField.DSP_ROWS = Convert.ToDecimal(aInfoProfileInfoField.DSP_ROWS, CultureInfo.InvariantCulture)
            lInfoField.DSP_TP = aInfoFieldDefinition.DSP_TP
            lInfoField.IIVALUE = GetInfoFieldDefaultValue(aInfoFieldDefinition, aInfoCardStub.ParentId, aInfoCardStub.ParentTemplate, aInfoCardStub.ParentTemplateVersion)
            ' A numeric default from the definition takes precedence. Otherwise the text value is
            ' parsed with the current culture, so "3.5" gives 3.5 and non-numeric text leaves
            ' IIVALUEF unset.
            If aInfoFieldDefinition.IEVALUEF.HasValue Then
                lInfoField.IIVALUEF = aInfoFieldDefinition.IEVALUEF
            Else
                Dim lDoubleValue As Double
                If Double.TryParse(lInfoField.IIVALUE, lDoubleValue) Then
                    lInfoField.IIVALUEF = lDoubleValue
                End If
            End If
            lInfoField.IDENTIFIER = aInfoProfileInfoField.IDENTIFIER
            lInfoField.CALC_FORMULA = aInfoProfileInfoField.CALC_FORMULA
            lInfoField.RADIO_BUTTON_GROUP = If(String.IsNullOrEmpty(aInfoProfileInfoField.RADIO_BUTTON_GROUP), aInfoFieldDefinition.RADIO_BUTTON_GROUP, aInfoProfileInfoField.RADIO_BUTTON_GROUP)

            ' The definition must carry a life cycle and version, even though the version stored
            ' here is taken from the life cycle chosen above.
            If Not aInfoFieldDefinition.LC.HasValue OrElse Not aInfoFieldDefinition.LC_VERSION.HasValue Then
                Throw New BusinessException(GetTranslatedException("InfoFieldLifeCycle"))
            End If
            ' Looks up the active version of the life cycle chosen above, which may be the
            ' definition's SC_LC or the default rather than the definition's LC.
            Dim lLifeCycleVersion = VersionValidator.GetActiveVersion(Of RndvLc)(lInfoField.LC.Value, -1D)
            lInfoField.LC_VERSION = lLifeCycleVersion
            lInfoField.WHAT = What.EventRnDIiCreated.GetDescription()

            lInfoField.OverridableParentView = aInfoProfileInfoField

            ' The row is added to the context before the spreadsheet and document steps, which
            ' receive it as their owner.
            Session.Context.RndvPlIi.AddFast(Session.Context, lInfoField)

            If lInfoField.DSP_TP = DisplayType.Spreadsheet Then
                Dim lConfigSpreadSheetDto = SpreadSheetInfoField.GetConfigurationalInfoFieldObject(aInfoProfileInfoField)
                ' A spreadsheet configured on the profile entry wins. When none is configured, the
                ' spreadsheet carried by the info card stub is used.
                SpreadSheetInfoField.Create(If((lConfigSpreadSheetDto Is Nothing), aInfoCardStub.SpreadSheet, lConfigSpreadSheetDto), lInfoField)
            End If
            If lInfoField.DSP_TP = DisplayType.LinkedDocument Then
                ' The documents configured on the profile entry become the initial attachments for
                ' the new field.
                Dim lDocumentsFromConfigObject As List(Of DocumentHeaderDTO) = AssignedDocument.GetDocumentsFromConfigObject(aInfoProfileInfoField.RndvIpIeDc)

                Dim lParametersValues As New Dictionary(Of String, Object) From {
                        {"IC_SHORT_DESC", aInfoCardStub.ShortDescription}
                    }

                ' Chooses which What code is logged for each kind of document change.
                Dim lWhatTypesAndWhatValues = New Dictionary(Of DocumentsWhatType, What)() From {
                       {DocumentsWhatType.DocumentsUpdated, What.EventLCURLAttached},
                       {DocumentsWhatType.DocumentsRemoved, What.EventIIDocumentLost},
                       {DocumentsWhatType.DocumentsAdded, What.EventIIDocumentAttached}
                    }

                ' The old list is empty, so every configured document is treated as added.
                AssignedDocument.UpdateAssignedDocuments(lDocumentsFromConfigObject, New List(Of DocumentHeaderDTO), lInfoField, lWhatTypesAndWhatValues, lParametersValues)
            End If

            ' The event records the definition version the field was created from.
            InsertEvent(lInfoField, EventType.InfoFieldCreated, New CustomKeyValuePair(Of String, Object) With {.Key = "IE_VERSION", .Value = lInfoField.IE_VERSION})

            Dim lFullDto = New InfoFieldFullDTO
            CustomMapper.Map(lInfoField, lFullDto)
            Return lFullDto
        End Function

        ''' <summary>
        ''' Loads the tracked row by its five-part key and throws ArgumentException if it is absent.
        ''' The value list and its type are read from the stub before any mapping overwrites it.
        ''' </summary>
        Friend Overrides Function UpdateInfoField(aInfoFieldStub As InfoFieldStub, aComparisonResult As KellermanSoftware.CompareNetObjects.ComparisonResult) As InfoFieldDTO

            Dim lInfoField As RndvPlIi = Session.Context.RndvPlIi.FindFast(Session.Context, aInfoFieldStub.ParentId, aInfoFieldStub.InfoCard, aInfoFieldStub.InfoCardNodeNumber, aInfoFieldStub.Id, aInfoFieldStub.InfoFieldNodeNumber)

            If lInfoField Is Nothing Then
                Throw New ArgumentException(String.Format(CustomConstants.Culture, "Info field which we want to update was not found!"))
            End If

            Dim lRawInfoFieldItem = New RndvPlIi()
            Dim lValueList As ValueList(Of ValueListBaseDTO) = aInfoFieldStub.ValueList
            Dim lValueListType = InfoCardValueList.GetValueListType(aInfoFieldStub.LookUpPtrIe)

            CustomMapper.Map(aInfoFieldStub, lRawInfoFieldItem)

            Dim lInfoFieldDTO As New InfoFieldDTO
            ' The stored row is mapped to a DTO, and that DTO is passed to SetObjectDifferenceOnly
            ' with the comparison result. It then flows back through the stub onto the tracked
            ' entity, so the entity receives the DTO's values after that call.
            CustomMapper.Map(lInfoField, lInfoFieldDTO)

            aComparisonResult.SetObjectDifferenceOnly(lInfoFieldDTO)

            CustomMapper.Map(lInfoFieldDTO, aInfoFieldStub)
            CustomMapper.Map(aInfoFieldStub, lInfoField)

            ' Matrix-view fields log a separate update event code from all other display types.
            If lInfoField.DSP_TP = DisplayType.FWBMatrixView Then
                lInfoField.WHAT = What.EventRnDMtrxIiUpdated.GetDescription()
            Else
                lInfoField.WHAT = What.EventRnDIiUpdated.GetDescription()
            End If

            InsertEvent(lInfoField, EventType.InfoFieldUpdated, New CustomKeyValuePair(Of String, Object)("IE_VERSION", lInfoField.IE_VERSION))
            ' Localizable value-list entries are saved last, against the row after it has been
            ' updated.
            InfoCardValueList.UpdateLocalizableValues(lInfoField, lInfoField.RndvIe, lValueList, lValueListType, False)
            ' The caller receives the merged DTO, not the stub it passed in.
            Return lInfoFieldDTO
        End Function

        ''' <summary>
        ''' Resolves the default text for a new field from the definition's default value type, then
        ''' formats it by data type and format.
        ''' </summary>
        Protected Overrides Function GetInfoFieldDefaultValue(aInfoFieldDefinition As RndvIe, aParentId As Decimal, aParentTemplateId As Decimal, aParentTemplateVersion As Decimal) As String

            Dim lDefaultValueAsAu As Decimal
            Dim lDefaultValueString = String.Empty

            ' The plate row is loaded before the type switch, because the Standard and Attribute
            ' cases read from it.
            Dim lPlate = Session.Context.RndvPl.FindFast(Session.Context, aParentId)
            ' For attribute defaults, IEVALUE holds the attribute id. If it does not parse, the id
            ' stays 0.
            If Not String.IsNullOrEmpty(aInfoFieldDefinition.IEVALUE) Then
                Decimal.TryParse(aInfoFieldDefinition.IEVALUE, lDefaultValueAsAu)
            End If

            Select Case aInfoFieldDefinition.DEF_VAL_TP
                Case DefaultValueType.Standard
                    ' IEVALUE names a property of the plate whose value becomes the default.
                    lDefaultValueString = lPlate.GetValueByPropertyName(aInfoFieldDefinition.IEVALUE, False)
                Case DefaultValueType.Attribute
                    ' At the objects level, the attribute is read from the plate's template and
                    ' template version, taken from the plate row rather than from the template
                    ' parameters. When several rows match, the one with the lowest AUSEQ wins.
                    If aInfoFieldDefinition.DEF_AU_LEVEL = ObjectType.Objects.GetDescription() Then
                        lDefaultValueString = (From lUvpltau In Session.Context.RndvPltAu
                                               Where lUvpltau.PT = lPlate.PT AndAlso lUvpltau.VERSION = lPlate.PT_VERSION AndAlso lUvpltau.AU = lDefaultValueAsAu
                                               Order By lUvpltau.AUSEQ).Select(Function(lUvpltau) lUvpltau.VALUE).FirstOrDefault()

                        ' A missing attribute value becomes an empty string. This case, like the
                        ' plate-level case below, never returns Nothing.
                        lDefaultValueString = If(String.IsNullOrEmpty(lDefaultValueString), String.Empty, lDefaultValueString)
                    ElseIf aInfoFieldDefinition.DEF_AU_LEVEL = ObjectType.Plate.GetDescription() Then
                        Dim lDefaultPlateValue = (From lUvplau In Session.Context.RndvPlAu
                                                  Where lUvplau.PL = aParentId AndAlso lUvplau.AU = lDefaultValueAsAu
                                                  Order By lUvplau.AUSEQ).Select(Function(lUvplau) lUvplau.VALUE).FirstOrDefault()

                        lDefaultValueString = If(String.IsNullOrEmpty(lDefaultPlateValue), String.Empty, lDefaultPlateValue)
                    End If
                Case DefaultValueType.Fixed
                    ' A fixed date default is evaluated as an expression through
                    ' OracleDateExpressionEvaluator. A fixed time default with a value is
                    ' rejected, and any other fixed value is used unchanged.
                    If aInfoFieldDefinition.DATA_TP = DataType.DateType AndAlso Not String.IsNullOrEmpty(aInfoFieldDefinition.IEVALUE) Then
                        lDefaultValueString = OracleDateExpressionEvaluator.Evaluate(aInfoFieldDefinition.IEVALUE)
                    ElseIf aInfoFieldDefinition.DATA_TP = DataType.TimeType AndAlso Not String.IsNullOrEmpty(aInfoFieldDefinition.IEVALUE) Then
                        Throw New NotSupportedException()
                    Else
                        lDefaultValueString = aInfoFieldDefinition.IEVALUE
                    End If
                ' Any default value type other than Standard, Attribute or Fixed is a business
                ' error.
                Case Else
                    Throw New BusinessException(BusinessError.DefValueTp)
            End Select

            Return FormatInfoFieldValue(aInfoFieldDefinition.DATA_TP, aInfoFieldDefinition.FORMAT, lDefaultValueString)

        End Function

        Friend Overrides Function CopyInfoFields(aInfoCard As Decimal, aInfoCardNode As Decimal, aSourcePlateId As Decimal, aDestinationPlateId As Decimal) As IEnumerable(Of InfoFieldFullDTO)
            ' Returns a new empty list for any arguments, without reading from the context.
            Return New List(Of InfoFieldFullDTO)()
        End Function

        ''' <summary>
        ''' Fills both document lists on the DTO. In headers-only mode the full list stays empty,
        ''' and otherwise the header list stays empty.
        ''' </summary>
        Friend Overrides Sub AttachDocuments(ByRef lInfoFieldDto As InfoFieldDTO, Optional aHeadersOnly As Boolean = False)
            Dim lInfoField = Session.Context.RndvPlIi.FindFast(Session.Context, lInfoFieldDto.ParentId, lInfoFieldDto.InfoCard, lInfoFieldDto.InfoCardNodeNumber, lInfoFieldDto.ID, lInfoFieldDto.InfoFieldNodeNumber)

            Dim lInfoFieldDocuments As New List(Of DocumentDTO)
            Dim lInfoFieldDocumentHeaders As New List(Of DocumentHeaderDTO)

            If lInfoField IsNot Nothing AndAlso lInfoField.RndvPlIiDc IsNot Nothing Then

                For Each lRndvPlIiDc In lInfoField.RndvPlIiDc
                    ' Each link is resolved by document id and version. Links whose document
                    ' cannot be found are skipped without error.
                    Dim lDocument = Document.GetAssignedDocument(lRndvPlIiDc.DC, lRndvPlIiDc.DC_VERSION)
                    If lDocument IsNot Nothing Then
                        If aHeadersOnly Then
                            Dim lDocumentHeaderDto = Mapper.Map(Of DocumentDTO, DocumentHeaderDTO)(lDocument)
                            lInfoFieldDocumentHeaders.Add(lDocumentHeaderDto)
                        Else
                            lInfoFieldDocuments.Add(lDocument)
                        End If
                    End If
                Next

            End If
            ' Both lists are always assigned, even when the row or its links are missing, and both
            ' are sorted by description.
            lInfoFieldDto.Documents = lInfoFieldDocuments.OrderBy(Function(x) x.Description).ToList()
            lInfoFieldDto.DocumentHeaders = lInfoFieldDocumentHeaders.OrderBy(Function(x) x.Description).ToList()
        End Sub

        ''' <summary>
        ''' New and old fields are matched by position, so both sequences must list the same fields
        ''' in the same order. Nothing happens if either is Nothing.
        ''' </summary>
        Sub UpdateInfoFields(aNewInfoFields As IEnumerable(Of InfoFieldDTO), aOldInfoFields As IEnumerable(Of InfoFieldDTO)) Implements IPlateInfoField.UpdateInfoFields
            If Not aNewInfoFields Is Nothing AndAlso Not aOldInfoFields Is Nothing Then
                For lInfoFieldIndex = 0 To aNewInfoFields.Count - 1
                    Dim lNewInfoField = aNewInfoFields(lInfoFieldIndex)
                    Dim lOldInfoField = aOldInfoFields(lInfoFieldIndex)
                    Update(lNewInfoField, lOldInfoField)
                Next
            End If
        End Sub

        Public Function GetLazy(aPlateId As Decimal, aInfoCard As Decimal, aInfoCardNodeNumber As Decimal) As IQueryable(Of InfoFieldFullDTO) Implements IPlateInfoField.GetLazy
            ' The query runs immediately. The returned IQueryable wraps an in-memory list, so
            ' further operators on it run in memory rather than in the database.
            Dim res = Session.Context.RndvPlIi.Where(Function(lRndvPlIis) lRndvPlIis.PL = aPlateId AndAlso lRndvPlIis.IC = aInfoCard AndAlso lRndvPlIis.ICNODE = aInfoCardNodeNumber).Select(CustomMapper.RndvPlIi_FullDto).ToList()

            ' Extra properties and value lists are filled before the spreadsheet step, and they
            ' apply to the whole list at once.
            PlateInfoCards.PopulateAdditionalInfofieldProperties(res)
            PlateInfoCards.FillValueList(res)

            ' Each spreadsheet field needs its tracked row looked up again, because the projection
            ' produced DTOs rather than entities.
            For Each item In res.Where(Function(i) i.DisplayType = DisplayType.Spreadsheet)
                Dim itemIi = Session.Context.RndvPlIi.FindFast(Session.Context, item.ParentId, item.InfoCard, item.InfoCardNodeNumber, item.ID, item.InfoFieldNodeNumber)
                item.SpreadSheet = SpreadSheetInfoField.GetSpreadSheet(itemIi)
            Next

            Return res.AsQueryable()
        End Function

        Public Sub UpdateInfoFieldDocuments(aNewInfoFieldDto As InfoFieldDTO, aOldInfoFieldDto As InfoFieldDTO) Implements IPlateInfoField.UpdateInfoFieldDocuments
            ' The row is found with the new DTO's key. Its parent info card supplies IC_SHORT_DESC
            ' for the event message parameters.
            Dim lPlateInfoField = Session.Context.RndvPlIi.FindFast(Session.Context, aNewInfoFieldDto.ParentId, aNewInfoFieldDto.InfoCard, aNewInfoFieldDto.InfoCardNodeNumber, aNewInfoFieldDto.ID, aNewInfoFieldDto.InfoFieldNodeNumber)

            Dim lParametersValues As New Dictionary(Of String, Object) From {
                        {"IC_SHORT_DESC", lPlateInfoField.RndvPlIc.IC_SHORT_DESC}
                    }

            Dim lWhatTypesAndWhatValues = New Dictionary(Of DocumentsWhatType, What)() From {
                       {DocumentsWhatType.DocumentsUpdated, What.EventIIURLAttached},
                       {DocumentsWhatType.DocumentsRemoved, What.EventIIDocumentLost},
                       {DocumentsWhatType.DocumentsAdded, What.EventIIDocumentAttached}
                    }
            ' The new and old header lists are compared to decide which documents were added,
            ' removed or updated. The What codes mapped above are used for the resulting events.
            AssignedDocument.UpdateAssignedDocuments(aNewInfoFieldDto.DocumentHeaders, aOldInfoFieldDto.DocumentHeaders, lPlateInfoField, lWhatTypesAndWhatValues, lParametersValues)
        End Sub

    End Class

End Namespace
