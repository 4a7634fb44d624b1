' Creates, updates, validates and loads worksheet info field rows (RndvWsIi) for a session's
' context, working from DTOs and stubs. New rows are built from an info field definition (RndvIe)
' and an info profile entry (RndvIpIe). Display types with extra data are handed to helpers:
' spreadsheet fields go to WorksheetSpreadSheetInfoField, and linked-document fields go to
' AssignedDocument. Those helpers, together with Document and WorksheetInfoCards, are created
' lazily on first use and share this object's Session. Update compares the new and old DTOs and
' dispatches by display type. Only when differences exist does it reach UpdateInfoField, which
' writes onto the tracked row, sets WHY/WHAT and inserts an event.
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports AutoMapper
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Documents
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Worksheet
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Worksheet

    Public Class WorksheetInfoField
        Inherits InfoFieldBase 'in the base class there should be only .net specific methods.
        Implements IWorksheetInfoField

        ''' <summary>
        ''' Backing field for the lazy WorksheetInfoCards helper; it stays Nothing until the
        ''' property is first read and is then reused for the life of this object.
        ''' </summary>
        Private mWorksheetInfoCards As WorksheetInfoCards
        Friend ReadOnly Property WorksheetInfoCards() As WorksheetInfoCards
            Get
                If mWorksheetInfoCards Is Nothing Then
                    mWorksheetInfoCards = New WorksheetInfoCards(Session)
                End If
                Return mWorksheetInfoCards
            End Get
        End Property

        ''' <summary>
        ''' Backing field for the spreadsheet helper, created once on first read with the same
        ''' Session so its context changes land in the same unit of work.
        ''' </summary>
        Private _mWorksheetSpreadSheetInfoField As WorksheetSpreadSheetInfoField = Nothing
        Public ReadOnly Property SpreadSheetInfoField As WorksheetSpreadSheetInfoField
            Get
                If _mWorksheetSpreadSheetInfoField Is Nothing Then
                    _mWorksheetSpreadSheetInfoField = New WorksheetSpreadSheetInfoField(Session)
                End If

                Return _mWorksheetSpreadSheetInfoField
            End Get
        End Property

        Public Sub New(aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Backing field for the document reader used by AttachDocuments to resolve each linked
        ''' document by number and version.
        ''' </summary>
        Private mDocument As Document
        Public ReadOnly Property Document() As Document
            Get
                If mDocument Is Nothing Then
                    mDocument = New Document(Session)
                End If
                Return mDocument
            End Get
        End Property

        ''' <summary>
        ''' Backing field for the document-link helper typed to worksheet info field document rows
        ''' and worksheet info field rows; CreateInfoField and UpdateInfoFieldDocuments both go
        ''' through it.
        ''' </summary>
        Private mAssignedDocument As AssignedDocument(Of RndvWsIiDc, RndvWsIi)
        Public ReadOnly Property AssignedDocument() As AssignedDocument(Of RndvWsIiDc, RndvWsIi)
            Get
                If mAssignedDocument Is Nothing Then
                    mAssignedDocument = New AssignedDocument(Of RndvWsIiDc, RndvWsIi)(Session)
                End If
                Return mAssignedDocument
            End Get
        End Property

        Friend Overrides Sub Update(aNewInfoFieldDTO As InfoFieldDTO, aOldInfoFieldDTO As InfoFieldDTO)
            ' The comparison is taken first, but the spreadsheet and linked-document branches
            ' below run whether or not it found differences; only the generic field update waits
            ' on the result.
            Dim lComparisonResult As ComparisonResult = CompareObjectsUtils.GetObjectComparer(GetType(InfoFieldDTO)).Compare(aNewInfoFieldDTO, aOldInfoFieldDTO)

            If aNewInfoFieldDTO.DisplayType = DisplayType.SpreadSheet Then
                SpreadSheetInfoField.AddOrUpdate(aNewInfoFieldDTO.SpreadSheet, aNewInfoFieldDTO)
            ElseIf aNewInfoFieldDTO.DisplayType = DisplayType.LinkedDocument Then
                UpdateInfoFieldDocuments(aNewInfoFieldDTO, aOldInfoFieldDTO)
            End If

            If lComparisonResult.Differences.Any Then
                'Need to store info field in local variable because InsertEvent uses Session.Context and the changes from Rich domains are not persisted in DB
                Dim lInfoFieldClient As New InfoFieldStub
                ' The DTO is copied onto a fresh stub, which UpdateInfoField later overwrites with
                ' old values, so the caller's DTO is left untouched.
                CustomMapper.Map(aNewInfoFieldDTO, lInfoFieldClient)

                UpdateInfoField(lInfoFieldClient, lComparisonResult)
            End If
        End Sub

        ''' <summary>
        ''' A field is rejected only when its comment is blank, its stored value is non-empty, the
        ''' stored value differs from the new one, and the stored COMMENT_REQUIRED equals
        ''' NullableBool.TRUE. An empty stored value never needs a comment. The first match throws,
        ''' so only one field is named per call.
        ''' </summary>
        Friend Overloads Overrides Sub CheckCommentRequired(aInfoFields As List(Of InfoFieldFullDTO), aWorkSheetId As Decimal?)
            ' Stored rows are read untracked, so the comparison uses database values rather than
            ' entity instances the context may already have modified; aWorkSheetId must have a
            ' value.
            Dim lOldInfoFieldValues = Session.Context.RndvWsIi.Where(Function(x) x.WS = aWorkSheetId.Value).AsNoTracking().ToList

            ' Each field with a blank comment is matched to its stored row by the four keys IC,
            ' ICNODE, II and IINODE and needs exactly one such row; for example stored "10", new
            ' "12", blank comment and COMMENT_REQUIRED TRUE throws.
            For Each lInfoField In (From mIi In aInfoFields
                                    Where String.IsNullOrWhiteSpace(mIi.Comment)
                                    Let lWsIi = lOldInfoFieldValues.SingleOrDefault(Function(x) x.IC = mIi.InfoCard.Value AndAlso
                                                                                               x.ICNODE = mIi.InfoCardNodeNumber.Value AndAlso
                                                                                               x.II = mIi.ID.Value AndAlso
                                                                                               x.IINODE = mIi.InfoFieldNodeNumber.Value)
                                    Where lWsIi.COMMENT_REQUIRED = NullableBool.TRUE AndAlso
                                          Not String.IsNullOrWhiteSpace(lWsIi.IIVALUE) AndAlso
                                          lWsIi.IIVALUE <> mIi.InfoFieldValue
                                    Select mIi)

                ' The translated InfoFieldComment template receives the field's ShortDescription
                ' as its first placeholder.
                Throw New BusinessException(String.Format(GetTranslatedException("InfoFieldComment"), lInfoField.ShortDescription))
            Next
        End Sub

        Friend Overloads Overrides Function CreateInfoField(aInfoCardStub As InfoCardStub, aInfoFieldDefinition As RndvIe, aInfoProfileInfoField As RndvIpIe, aInfoFieldNodeNumber As Decimal,
                                                            aDefaultSettings As RndvObjects, aInfoFieldDefinitionVersion As Decimal) As InfoFieldFullDTO
            'Primary key and foreign keys must be filled 
            Dim lNewObject = New RndvWsIi With {.IINODE = aInfoFieldNodeNumber, .II_SHORT_DESC = aInfoFieldDefinition.SHORT_DESC, .LOG_HS = aDefaultSettings.LOG_HS,
                                                .LC = If(Not aInfoFieldDefinition.SC_LC.HasValue, aDefaultSettings.DEF_LC, aInfoFieldDefinition.SC_LC),
                                                .II = aInfoProfileInfoField.IE, .IE_VERSION = aInfoFieldDefinitionVersion, .WS = aInfoCardStub.ParentId, .IC = aInfoCardStub.ID,
                                                .ICNODE = aInfoCardStub.NodeNumber,
                                                .POS_X = aInfoProfileInfoField.POS_X, .POS_Y = aInfoProfileInfoField.POS_Y, .ALLOW_MODIFY = AllowModify.Yes,
                                                .ACTIVE = NullableBool.TRUE, .COMMENT_REQUIRED = aInfoFieldDefinition.COMMENT_REQUIRED,
                                                .IS_PROTECTED = If(aInfoProfileInfoField.IS_PROTECTED = ThreeState.NotSpecified, aInfoFieldDefinition.IS_PROTECTED, aInfoProfileInfoField.IS_PROTECTED),
                                                .MANDATORY = If(aInfoProfileInfoField.MANDATORY = ThreeState.NotSpecified, aInfoFieldDefinition.MANDATORY, aInfoProfileInfoField.MANDATORY),
                                                .HIDDEN = If(aInfoProfileInfoField.HIDDEN = ThreeState.NotSpecified, aInfoFieldDefinition.HIDDEN, aInfoProfileInfoField.HIDDEN),
                                                .DSP_TITLE = If(String.IsNullOrEmpty(aInfoProfileInfoField.DSP_TITLE), aInfoFieldDefinition.DSP_TITLE, aInfoProfileInfoField.DSP_TITLE),
                                                .DSP_LEN = Convert.ToDecimal(aInfoProfileInfoField.DSP_LEN, CultureInfo.InvariantCulture),
                                                .DSP_ROWS = Convert.ToDecimal(aInfoProfileInfoField.DSP_ROWS, CultureInfo.InvariantCulture),
                                                .DSP_TP = aInfoFieldDefinition.DSP_TP, .IIVALUE = GetInfoFieldDefaultValue(aInfoFieldDefinition, aInfoCardStub.ParentId, aInfoCardStub.ParentTemplate, aInfoCardStub.ParentTemplateVersion),
                                                 .IDENTIFIER = aInfoProfileInfoField.IDENTIFIER, .CALC_FORMULA = aInfoProfileInfoField.CALC_FORMULA,
                                                 .RADIO_BUTTON_GROUP = If(String.IsNullOrEmpty(aInfoProfileInfoField.RADIO_BUTTON_GROUP), aInfoFieldDefinition.RADIO_BUTTON_GROUP, aInfoProfileInfoField.RADIO_BUTTON_GROUP)}

            ' The numeric shadow IIVALUEF comes from the definition when it has one; otherwise it
            ' comes from parsing the default text with the current culture, and text that does not
            ' parse leaves it unset.
            If aInfoFieldDefinition.IEVALUEF.HasValue Then
                lNewObject.IIVALUEF = aInfoFieldDefinition.IEVALUEF
            Else
                Dim lResultF As Double

                If Double.TryParse(lNewObject.IIVALUE, lResultF) Then
                    lNewObject.IIVALUEF = lResultF
                End If
            End If

            ' The definition itself must carry both a lifecycle and a lifecycle version, even
            ' though the row's LC may have come from SC_LC or DEF_LC; the check comes before the
            ' row is added, so nothing is added on failure.
            If Not aInfoFieldDefinition.LC.HasValue OrElse Not aInfoFieldDefinition.LC_VERSION.HasValue Then
                Throw New BusinessException(GetTranslatedException("InfoFieldLifeCycle"))
            End If

            Dim lLifecycleActiveVersion As Decimal = (VersionValidator.GetActiveVersion(Of RndvLc)(CDec(lNewObject.LC), -1D))

            ' The row's LC_VERSION is replaced by the active version of its lifecycle, not copied
            ' from the definition.
            lNewObject.LC_VERSION = lLifecycleActiveVersion
            lNewObject.WHAT = What.WRKSH_INF.GetDescription()
            ' The profile entry is kept on the row as its overridable parent view for code that
            ' reads it later.
            lNewObject.OverridableParentView = aInfoProfileInfoField

            ' The row is added before the helpers run, because the spreadsheet and document
            ' helpers receive it as their parent.
            Session.Context.RndvWsIi.AddFast(Session.Context, lNewObject)

            If lNewObject.DSP_TP = DisplayType.SpreadSheet Then
                Dim lSpreadSheetDTO = SpreadSheetInfoField.GetConfigurationalInfoFieldObject(aInfoProfileInfoField)

                ' A spreadsheet configured on the profile entry is preferred; only when there is
                ' none is the info card stub's spreadsheet used.
                SpreadSheetInfoField.Create(If(lSpreadSheetDTO Is Nothing, aInfoCardStub.SpreadSheet, lSpreadSheetDTO), lNewObject)
            End If

            If lNewObject.DSP_TP = DisplayType.LinkedDocument Then
                Dim lDocumentDTOs As List(Of DocumentHeaderDTO) = AssignedDocument.GetDocumentsFromConfigObject(aInfoProfileInfoField.RndvIpIeDc)
                Dim lCustomColumns = New Dictionary(Of String, Object)() From {{"IC_SHORT_DESC", aInfoCardStub.ShortDescription}}
                Dim lDocumentWhatTypes = New Dictionary(Of DocumentsWhatType, What) From {{DocumentsWhatType.DocumentsAdded, What.WRKSH_REP},
                                                                                          {DocumentsWhatType.DocumentsUpdated, What.WRKSH_WL_UPD},
                                                                                          {DocumentsWhatType.DocumentsRemoved, What.WRKSH_ATTCH_UPD}}
                ' The old list is empty, so every document configured on the profile entry is
                ' treated as added and logged with WRKSH_REP, whereas UpdateInfoFieldDocuments
                ' logs additions with WRKSH_REP_UPD.
                AssignedDocument.UpdateAssignedDocuments(lDocumentDTOs, New List(Of DocumentHeaderDTO), lNewObject, lDocumentWhatTypes, lCustomColumns)
            End If

            ' The creation event records the definition version the row was built from.
            InsertEvent(lNewObject, EventType.InfoFieldCreated,
                        New CustomKeyValuePair(Of String, Object)() {
                            New CustomKeyValuePair(Of String, Object) With {.Key = "IE_VERSION", .Value = lNewObject.IE_VERSION}})


            'Return the newly created infofield
            Dim lNewInfoField = New InfoFieldFullDTO
            ' The returned DTO is mapped from the new row, so it reflects the resolved defaults
            ' and lifecycle version.
            CustomMapper.Map(lNewObject, lNewInfoField)
            Return lNewInfoField
        End Function

        Friend Overloads Overrides Function UpdateInfoField(aInfoFieldStub As InfoFieldStub, aComparisonResult As ComparisonResult) As InfoFieldDTO
            ' The row is looked up by its five-part key: worksheet, info card, card node, info
            ' field and field node.
            Dim lInfoField As RndvWsIi = Session.Context.RndvWsIi.FindFast(Session.Context, aInfoFieldStub.ParentId, aInfoFieldStub.InfoCard, aInfoFieldStub.InfoCardNodeNumber,
                                                  aInfoFieldStub.Id,
                                                  aInfoFieldStub.InfoFieldNodeNumber)

            If lInfoField Is Nothing Then
                Throw New ArgumentException(String.Format(CustomConstants.Culture, "Info field which we want to update was not found!"))
            End If

            Dim lInfoFieldModel As New RndvWsIi()

            'Valuelist 
            Dim lInfoFieldValueList As ValueList(Of ValueListBaseDTO) = aInfoFieldStub.ValueList
            ' The value list and its type are captured from the stub before the stub is
            ' overwritten with old values below, and are used at the end for the localizable
            ' values.
            Dim lValueListType As ValueListType = InfoCardValueList.GetValueListType(aInfoFieldStub.LookUpPtrIe)

            'Mapping the new data to a temp model class.
            Dim lComment = aInfoFieldStub.Comment
            CustomMapper.Map(aInfoFieldStub, lInfoFieldModel)

            'Insert events based on object difference
            Dim lOldInfoField = New InfoFieldDTO()

            ' The stored row is copied into an old-value DTO. The comparison result is applied to
            ' that DTO, which is mapped onto the stub; the stub is then mapped onto the tracked
            ' row, so the order of these four mappings decides the row's final values.
            CustomMapper.Map(lInfoField, lOldInfoField)
            aComparisonResult.SetObjectDifferenceOnly(lOldInfoField)

            CustomMapper.Map(lOldInfoField, aInfoFieldStub)

            'Updating old object's values based on the new values
            CustomMapper.Map(aInfoFieldStub, lInfoField)

            lInfoField.WHY = lComment

            ' Translation-type fields are logged under a separate WHAT from ordinary value
            ' updates.
            If lInfoField.DSP_TP = DisplayType.SPECIFIC_VALUE_TRANS Then
                lInfoField.WHAT = What.WRKSH_INF_TRANSLATION.GetDescription()
            Else
                lInfoField.WHAT = What.WRKSH_INF_UPD.GetDescription()
            End If

            InsertEvent(lInfoField, EventType.InfoFieldUpdated, New CustomKeyValuePair(Of String, Object)("IE_VERSION", lInfoField.IE_VERSION))

            ' Localizable values are updated after the event, using the value list taken from the
            ' incoming stub.
            InfoCardValueList.UpdateLocalizableValues(lInfoField, lInfoField.RndvIe, lInfoFieldValueList, lValueListType, False)

            ' The caller receives the old-value DTO, not the updated row.
            Return lOldInfoField
        End Function

        ''' <summary>
        ''' DEF_VAL_TP picks the source. Standard reads the parent worksheet property named by
        ''' IEVALUE. Attribute treats IEVALUE as an attribute number. Fixed uses IEVALUE itself, and
        ''' any other type throws NoDefValue. Whatever is found is passed through
        ''' FormatInfoFieldValue with the definition's data type and format.
        ''' </summary>
        Protected Overrides Function GetInfoFieldDefaultValue(aInfoFieldDefinition As RndvIe, aParentId As Decimal, aParentTemplateId As Decimal, aParentTemplateVersion As Decimal) As String
            Dim lDefaultValue As String = String.Empty
            Dim lParentObject As RndvWs = Session.Context.RndvWs.FindFast(Session.Context, aParentId)
            ' Default Text Value
            Dim lAuTextValue As Decimal
            If Not String.IsNullOrEmpty(aInfoFieldDefinition.IEVALUE) Then
                ' The current culture is used for the parse, and text that is not a number leaves
                ' the attribute number at zero.
                Decimal.TryParse(aInfoFieldDefinition.IEVALUE, lAuTextValue)
            End If

            ' Default List Value
            Select Case aInfoFieldDefinition.DEF_VAL_TP
                Case DefaultValueType.Standard 'Display information from an other field
                    lDefaultValue = lParentObject.GetValueByPropertyName(aInfoFieldDefinition.IEVALUE, False)
                Case DefaultValueType.Attribute
                    Dim lValue As String
                    ' At worksheet-type level the value comes from the parent's type and type
                    ' version; at worksheet level it comes from the worksheet's own attributes. In
                    ' both cases the lowest AUSEQ wins: for IEVALUE "42" at worksheet level, the
                    ' first value of attribute 42 by AUSEQ is used. Any other level leaves the
                    ' default empty.
                    If aInfoFieldDefinition.DEF_AU_LEVEL = ObjectType.WorksheetType.GetDescription() Then
                        lValue = (From lUvwtau As RndvWtAu In Session.Context.RndvWtAu
                                            Where lUvwtau.WT = lParentObject.WT _
                                             AndAlso lUvwtau.VERSION = lParentObject.WT_VERSION _
                                             AndAlso lUvwtau.AU = lAuTextValue
                                            Order By lUvwtau.AUSEQ
                                            Select lUvwtau.VALUE).FirstOrDefault()

                        lDefaultValue = If(String.IsNullOrEmpty(lValue), String.Empty, lValue)

                    ElseIf aInfoFieldDefinition.DEF_AU_LEVEL = ObjectType.Worksheet.GetDescription() Then
                        lValue = (From lUvwsau As RndvWsAu In Session.Context.RndvWsAu
                                                 Where lUvwsau.WS = aParentId _
                                                 AndAlso lUvwsau.AU = lAuTextValue
                                                 Order By lUvwsau.AUSEQ
                                                 Select lUvwsau.VALUE).FirstOrDefault
                        lDefaultValue = If(String.IsNullOrEmpty(lValue), String.Empty, lValue)
                    End If

                Case DefaultValueType.Fixed
                    ' Non-empty date defaults are evaluated as date expressions, non-empty time
                    ' defaults throw NotSupportedException, and every other fixed value is used as
                    ' stored.
                    If aInfoFieldDefinition.DATA_TP = DataType.DateType AndAlso Not String.IsNullOrEmpty(aInfoFieldDefinition.IEVALUE) Then
                        'Convert dates default values
                        lDefaultValue = OracleDateExpressionEvaluator.Evaluate(aInfoFieldDefinition.IEVALUE)
                    ElseIf aInfoFieldDefinition.DATA_TP = DataType.TimeType AndAlso Not String.IsNullOrEmpty(aInfoFieldDefinition.IEVALUE) Then
                        Throw New NotSupportedException
                    Else
                        lDefaultValue = aInfoFieldDefinition.IEVALUE
                    End If
                Case Else
                    Throw New BusinessException(BusinessError.NoDefValue)
            End Select

            Return FormatInfoFieldValue(aInfoFieldDefinition.DATA_TP, aInfoFieldDefinition.FORMAT, lDefaultValue)
        End Function

        Friend Overrides Function CopyInfoFields(aInfoCard As Decimal, aInfoCardNode As Decimal, aSourceWorksheetId As Decimal, aDestinationWorksheetId As Decimal) As IEnumerable(Of InfoFieldFullDTO)
            Return New List(Of InfoFieldFullDTO)
        End Function

        Friend Overrides Sub AttachDocuments(ByRef lInfoFieldDto As InfoFieldDTO, Optional aHeadersOnly As Boolean = False)

            ' The row is found by its five-part key; when it is missing or has no document links,
            ' both lists end up empty.
            Dim lViewInfoField As RndvWsIi = Session.Context.RndvWsIi.FindFast(Session.Context, lInfoFieldDto.ParentId, lInfoFieldDto.InfoCard, lInfoFieldDto.InfoCardNodeNumber, lInfoFieldDto.ID, lInfoFieldDto.InfoFieldNodeNumber)
            Dim lDocumentDTOs As New List(Of DocumentDTO)
            Dim lDocumentHeaderDTOs As New List(Of DocumentHeaderDTO)
            Dim lDocumentDTO As DocumentDTO
            If lViewInfoField IsNot Nothing AndAlso lViewInfoField.RndvWsIiDc IsNot Nothing Then
                For Each lViewDocument In lViewInfoField.RndvWsIiDc
                    ' A link whose document cannot be resolved is skipped instead of failing the
                    ' whole load.
                    lDocumentDTO = Document.GetAssignedDocument(lViewDocument.DC, lViewDocument.DC_VERSION)
                    If lDocumentDTO IsNot Nothing Then
                        ' aHeadersOnly picks which list is filled, so one of the two assigned
                        ' lists is always empty.
                        If aHeadersOnly Then
                            Dim lDocumentHeaderDTO = Mapper.Map(Of DocumentDTO, DocumentHeaderDTO)(lDocumentDTO)
                            lDocumentHeaderDTOs.Add(lDocumentHeaderDTO)
                        Else
                            lDocumentDTOs.Add(lDocumentDTO)
                        End If
                    End If

                Next
            End If
            ' Both properties are reassigned on every call, sorted by description, replacing
            ' whatever the DTO held before.
            lInfoFieldDto.Documents = lDocumentDTOs.OrderBy(Function(x) x.Description).ToList
            lInfoFieldDto.DocumentHeaders = lDocumentHeaderDTOs.OrderBy(Function(x) x.Description).ToList
        End Sub

        ''' <summary>
        ''' Update InfoFields Values multiple
        ''' </summary>
        Public Sub UpdateInfoFields(aNewInfoFields As IEnumerable(Of InfoFieldDTO), aOldInfoFields As IEnumerable(Of InfoFieldDTO)) Implements IWorksheetInfoField.UpdateInfoFields
            ' If either sequence is Nothing, nothing is updated at all.
            If aNewInfoFields Is Nothing OrElse aOldInfoFields Is Nothing Then
                Return
            End If

            ' New and old fields are paired by position: with three new and two old, the third new
            ' field is updated with Nothing as its old value. Each ElementAtOrDefault may walk the
            ' sequence again.
            For lIte As Integer = 0 To aNewInfoFields.Count - 1
                Update(aNewInfoFields.ElementAtOrDefault(lIte), aOldInfoFields.ElementAtOrDefault(lIte))
            Next

        End Sub

        Public Function GetLazy(aWorksheetId As Decimal, aInfoCard As Decimal, aInfoCardNodeNumber As Decimal) As IQueryable(Of InfoFieldFullDTO) Implements IWorksheetInfoField.GetLazy
            ' The query runs at once through ToList, so the IQueryable returned at the end wraps
            ' an in-memory list and later operators do not reach the database.
            Dim lInfoFields = (From lRndvWsIis In Session.Context.RndvWsIi
                                  Where lRndvWsIis.WS = aWorksheetId AndAlso lRndvWsIis.IC = aInfoCard AndAlso lRndvWsIis.ICNODE = aInfoCardNodeNumber
                                  Select lRndvWsIis).Select(CustomMapper.RndvWsIi_FullDto).ToList

            ' Shared properties are filled first, before the per-field enrichment below.
            WorksheetInfoCards.PopulateAdditionalInfofieldProperties(lInfoFields)

            lInfoFields.ForEach(Sub(x)
                                    Dim lRndvWsIi As RndvWsIi
                                    ' Spreadsheet fields reload their row to build the
                                    ' spreadsheet. All other fields get an empty value list, and
                                    ' SQL lookups additionally receive their metadata.
                                    If x.DisplayType = DisplayType.SpreadSheet Then
                                        lRndvWsIi = Session.Context.RndvWsIi.FindFast(Session.Context, x.ParentId, x.InfoCard, x.InfoCardNodeNumber, x.ID, x.InfoFieldNodeNumber)
                                        x.SpreadSheet = SpreadSheetInfoField.GetSpreadSheet(lRndvWsIi)
                                    Else
                                        x.ValueList = New ValueList(Of ValueListBaseDTO)

                                        If x.LookUpPtr = LookUpPtrIE.SQL Then
                                            WorksheetInfoCards.FillSqlMetadata(x, Nothing)
                                        End If
                                    End If
                                End Sub)


            Return lInfoFields.AsQueryable()
        End Function

        Public Sub UpdateInfoFieldDocuments(aNewInfoFieldDto As InfoFieldDTO, aOldInfoFieldDto As InfoFieldDTO)
            ' The row must exist, because its info card's IC_SHORT_DESC is read from the RndvWsIc
            ' navigation for the document log columns.
            Dim lInfoField As RndvWsIi = Session.Context.RndvWsIi.FindFast(Session.Context, aNewInfoFieldDto.ParentId, aNewInfoFieldDto.InfoCard, aNewInfoFieldDto.InfoCardNodeNumber, aNewInfoFieldDto.ID, aNewInfoFieldDto.InfoFieldNodeNumber)
            Dim lCustomColumns = New Dictionary(Of String, Object)() From {{"IC_SHORT_DESC", lInfoField.RndvWsIc.IC_SHORT_DESC}}
            Dim lDocumentWhatTypes = New Dictionary(Of DocumentsWhatType, What) From {{DocumentsWhatType.DocumentsAdded, What.WRKSH_REP_UPD},
                                                                                      {DocumentsWhatType.DocumentsUpdated, What.WRKSH_WL_UPD},
                                                                                      {DocumentsWhatType.DocumentsRemoved, What.WRKSH_ATTCH_UPD}}

            ' A Nothing old DTO turns into an empty old list, so every new header counts as added.
            AssignedDocument.UpdateAssignedDocuments(aNewInfoFieldDto.DocumentHeaders, If(aOldInfoFieldDto IsNot Nothing, aOldInfoFieldDto.DocumentHeaders, New List(Of DocumentHeaderDTO)), lInfoField, lDocumentWhatTypes, lCustomColumns)
        End Sub

    End Class
End Namespace
