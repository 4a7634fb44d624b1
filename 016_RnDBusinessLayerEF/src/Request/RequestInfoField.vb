' Manages the info fields that sit on info cards of requests. It creates them from an info profile
' and a field definition, copies them between requests, applies edited DTOs to stored rows, reads
' them for display and checks required comments. The class specializes InfoFieldBase for the
' request entity types and supplies the request-specific lookups, mappings and creation steps
' through its overrides. Data that depends on the display type (parameter grids and formulas,
' spreadsheets, linked documents) goes to helper objects. Each helper is created lazily on first
' use and shares this instance's Session.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Interfaces
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports RnD.BusinessLayer.EF.Documents
Imports RnD.BusinessLayer.EF.ModelAssemblers
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Utilities

Namespace Request
''' <summary>
''' Request version of the info field logic: the overrides below give InfoFieldBase its lookups and
''' mappings for request cards (RndvRqIc), request fields (RndvRqIi) and grid layouts (RndvRqIiLy).
''' </summary>
Public Class RequestInfoField
    Inherits InfoFieldBase(Of RndvRqIc, RndvRqIi, RndvRqIiLy)
    Implements IRequestInfoField

#Region "Fields"
    ''' <summary>
    ''' Each of these helpers is created on first access by its property below and then reused for
    ''' the life of this instance, all built on the same Session.
    ''' </summary>
    Private mDocuments As Document
    Private mAssignedDocument As AssignedDocument(Of RndvRqIiDc, RndvRqIi)
    Private mRequestInfoCards As RequestInfoCards
    Private _mRequestSpreadSheetInfoField As RequestSpreadSheetInfoField
    Private _mRequestPPSG As RequestPPSG
    Private mAssembler As ParameterSpecSetAssembler = Nothing
    Private _mInfoFieldFormulas As RequestInfoFieldFormulas = Nothing
#End Region

#Region "Constructors"
    Public Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Get InfoFields for the InfoCard with the passed id as <see cref=" InfoFieldFullDTO"></see>.
    ''' </summary>
    ''' <param name="aRequestId">The id of the request you wish the information field from</param>
    ''' <param name="aInfoCard"></param>
    ''' <param name="aInfoCardNodeNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLazy(ByVal aRequestId As Decimal, ByVal aInfoCard As Decimal, ByVal aInfoCardNodeNumber As Decimal,
                            Optional ByVal aFetchValueList As Boolean = True) As IQueryable(Of InfoFieldFullDTO) Implements IRequestInfoField.GetLazy
        ' Looks up the card by request id, card id and card node; an unknown card gives an empty
        ' result rather than an error.
        Dim lInfoCard As RndvRqIc = Session.Context.RndvRqIc.FindFast(Session.Context, aRequestId, aInfoCard, aInfoCardNodeNumber)
        If lInfoCard Is Nothing Then Return New List(Of InfoFieldFullDTO)().AsQueryable()

        ' aFetchValueList is passed on to the base, which builds the DTOs; the result is wrapped
        ' as a queryable to match the interface.
        Return MyBase.GetInfoFields(lInfoCard, aFetchValueList).AsQueryable()
    End Function
#End Region

#Region "Documents"
    ''' <summary>
    ''' Gets an instance of Documents.
    ''' </summary>
    ''' <value>The documents.</value>
    ''' <remarks>Used to ensure you only have one instance of Document.</remarks>
    Friend ReadOnly Property Documents As Document
        Get
            If mDocuments Is Nothing Then
                mDocuments = New Document(Session)
            End If
            Return mDocuments
        End Get
    End Property

    ''' <summary>
    ''' Gets an instance of AssignedDocument.
    ''' </summary>
    ''' <value>The documents.</value>
    ''' <remarks></remarks>
    Friend ReadOnly Property AssignedDocument As AssignedDocument(Of RndvRqIiDc, RndvRqIi)
        Get
            If mAssignedDocument Is Nothing Then
                mAssignedDocument = New AssignedDocument(Of RndvRqIiDc, RndvRqIi)(Session)
            End If
            Return mAssignedDocument
        End Get
    End Property

#End Region

#Region "RequestInfoCards"
    ''' <summary>
    ''' Gets an instance of RequestInfoCards.
    ''' </summary>
    ''' <value>An instance of RequestInfoCards.</value>
    ''' <remarks>Used to ensure you only have one instance of RequestInfoCards.</remarks>
    Friend ReadOnly Property RequestInfoCards As RequestInfoCards
        Get
            If mRequestInfoCards Is Nothing Then
                mRequestInfoCards = New RequestInfoCards(Session)
            End If
            Return mRequestInfoCards
        End Get
    End Property

#End Region

#Region "RequestSpreadSheetInfoField"
    ''' <summary>
    ''' Unlike the Friend helpers above, this property, RequestPPSG and InfoFieldFormulas are
    ''' public, so outside callers reach the same lazily created instance.
    ''' </summary>
    Public ReadOnly Property SpreadSheetInfoField As RequestSpreadSheetInfoField
        Get
            If _mRequestSpreadSheetInfoField Is Nothing Then
                _mRequestSpreadSheetInfoField = New RequestSpreadSheetInfoField(Session)
            End If
            Return _mRequestSpreadSheetInfoField
        End Get
    End Property
#End Region

#Region "RequestPPSG"
    Public ReadOnly Property RequestPPSG As RequestPPSG
        Get
            If _mRequestPPSG Is Nothing Then
                _mRequestPPSG = New RequestPPSG(Session)
            End If
            Return _mRequestPPSG
        End Get
    End Property
#End Region

#Region "ParameterAssembler"

    ''' <summary>
    ''' Gets an instance of ParameterSpecSetAssembler.
    ''' </summary>
    ''' <value>The ParameterSpecSetAssembler.</value>
    ''' <remarks>Used to ensure you only have one instance of ParameterSpecSetAssembler.</remarks>
    Private ReadOnly Property ParameterAssembler As ParameterSpecSetAssembler
        Get
            If (mAssembler Is Nothing) Then
                ' The assembler is built without a Session, unlike the other helpers.
                mAssembler = New ParameterSpecSetAssembler()
            End If
            Return Me.mAssembler
        End Get
    End Property

#End Region

#Region "Info Field Formulas"
    Public ReadOnly Property InfoFieldFormulas As RequestInfoFieldFormulas
        Get
            If _mInfoFieldFormulas Is Nothing Then
                _mInfoFieldFormulas = New RequestInfoFieldFormulas(Session)
            End If
            Return Me._mInfoFieldFormulas
        End Get
    End Property
#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Builds the request row for one field of an info profile being placed on a request card, adds
    ''' it to the context, creates its display-type child data, records an event and returns the
    ''' mapped DTO. Where the profile field (aInfoProfileInfoField) gives a value it overrides the
    ''' field definition's value.
    ''' </summary>
    Friend Overrides Function CreateInfoField(ByVal aInfoCardStub As Stubs.InfoCardStub, ByVal aInfoFieldDefinition As RndvIe,
                                              ByVal aInfoProfileInfoField As RndvIpIe, ByVal aInfoFieldNodeNumber As Decimal,
                                              ByVal aDefaultSettings As RndvObjects, ByVal aInfoFieldDefinitionVersion As Decimal) As InfoFieldFullDTO

        Dim lNewRequestInfoField As RndvRqIi = New RndvRqIi
        lNewRequestInfoField.IINODE = aInfoFieldNodeNumber
        lNewRequestInfoField.LOG_HS = aDefaultSettings.LOG_HS
        lNewRequestInfoField.II_SHORT_DESC = aInfoFieldDefinition.SHORT_DESC
        ' The field takes the definition's SC_LC life cycle when set, otherwise DEF_LC from
        ' aDefaultSettings; the check further down requires one of the two to be present.
        lNewRequestInfoField.LC = If(aInfoFieldDefinition.SC_LC.HasValue, aInfoFieldDefinition.SC_LC,
                                     aDefaultSettings.DEF_LC)
        ' The field id comes from the profile field's IE, while IE_VERSION is the definition
        ' version passed in.
        lNewRequestInfoField.II = aInfoProfileInfoField.IE
        lNewRequestInfoField.IE_VERSION = aInfoFieldDefinitionVersion
        ' Request id, card id and card node come from the stub, which puts the new row under that
        ' card.
        lNewRequestInfoField.RQ = aInfoCardStub.ParentId
        lNewRequestInfoField.IC = aInfoCardStub.ID
        lNewRequestInfoField.ICNODE = aInfoCardStub.NodeNumber
        lNewRequestInfoField.POS_X = aInfoProfileInfoField.POS_X
        lNewRequestInfoField.POS_Y = aInfoProfileInfoField.POS_Y
        lNewRequestInfoField.ALLOW_MODIFY = AllowModify.Yes
        lNewRequestInfoField.ACTIVE = NullableBool.False
        ' Same SS value that CopyInfoFields gives to copied fields.
        lNewRequestInfoField.SS = 1000000D
        ' A ThreeState flag falls back to the definition only when the profile says NotSpecified.
        ' For example, profile MANDATORY NotSpecified with definition Yes gives Yes, while profile
        ' No with definition Yes gives No.
        lNewRequestInfoField.IS_PROTECTED = If(aInfoProfileInfoField.IS_PROTECTED = ThreeState.NotSpecified,
                                               aInfoFieldDefinition.IS_PROTECTED, aInfoProfileInfoField.IS_PROTECTED)
        lNewRequestInfoField.MANDATORY = If(aInfoProfileInfoField.MANDATORY = ThreeState.NotSpecified,
                                            aInfoFieldDefinition.MANDATORY, aInfoProfileInfoField.MANDATORY)
        lNewRequestInfoField.HIDDEN = If(aInfoProfileInfoField.HIDDEN = ThreeState.NotSpecified,
                                         aInfoFieldDefinition.HIDDEN, aInfoProfileInfoField.HIDDEN)
        lNewRequestInfoField.COMMENT_REQUIRED = aInfoFieldDefinition.COMMENT_REQUIRED
        ' Text overrides fall back when the profile's text is null or empty; the numeric display
        ' sizes below fall back when the profile's value is not set.
        lNewRequestInfoField.DSP_TITLE = If(String.IsNullOrEmpty(aInfoProfileInfoField.DSP_TITLE),
                                            aInfoFieldDefinition.DSP_TITLE, aInfoProfileInfoField.DSP_TITLE)
        lNewRequestInfoField.DSP_LEN = If(aInfoProfileInfoField.DSP_LEN.HasValue, aInfoProfileInfoField.DSP_LEN.Value,
                                          aInfoFieldDefinition.DSP_LEN)
        lNewRequestInfoField.DSP_ROWS = If(aInfoProfileInfoField.DSP_ROWS.HasValue, aInfoProfileInfoField.DSP_ROWS.Value,
                                           aInfoFieldDefinition.DSP_ROWS)
        lNewRequestInfoField.DSP_TP = aInfoFieldDefinition.DSP_TP
        ' The text default depends on the definition's default value type and may read the parent
        ' request or its template; see GetInfoFieldDefaultValue.
        lNewRequestInfoField.IIVALUE = GetInfoFieldDefaultValue(aInfoFieldDefinition, aInfoCardStub.ParentId,
                                                                aInfoCardStub.ParentTemplate,
                                                                aInfoCardStub.ParentTemplateVersion)
        ' Numeric copy of the value: the definition's IEVALUEF wins; otherwise the text default is
        ' parsed, so "2.5e+3" gives 2500 and non-numeric text leaves IIVALUEF unset.
        If (aInfoFieldDefinition.IEVALUEF.HasValue) Then
            lNewRequestInfoField.IIVALUEF = aInfoFieldDefinition.IEVALUEF
        Else
            Dim lDoubleValue As Double
            If (Double.TryParse(lNewRequestInfoField.IIVALUE, lDoubleValue)) Then
                ' Note: We cannot use Decimal.TryParse because it cannot parse numbers written in 
                ' scientific notation. E.g. 1.000000000000000e+50. 
                lNewRequestInfoField.IIVALUEF = lDoubleValue
            End If
        End If

        ' Identifier and calculation formula come only from the profile field, with no fallback to
        ' the definition.
        lNewRequestInfoField.IDENTIFIER = aInfoProfileInfoField.IDENTIFIER
        lNewRequestInfoField.CALC_FORMULA = aInfoProfileInfoField.CALC_FORMULA
        lNewRequestInfoField.WHAT =
            What.AssignedInfoFieldToInfoCard.GetDescription()
        lNewRequestInfoField.RADIO_BUTTON_GROUP = If(String.IsNullOrEmpty(aInfoProfileInfoField.RADIO_BUTTON_GROUP),
                                                     aInfoFieldDefinition.RADIO_BUTTON_GROUP, aInfoProfileInfoField.RADIO_BUTTON_GROUP)
        ' Throws before the field is added to the context, so a definition or field without a
        ' life cycle leaves nothing tracked.
        If aInfoFieldDefinition.LC.HasValue = False OrElse aInfoFieldDefinition.LC_VERSION.HasValue = False OrElse
                lNewRequestInfoField.LC.HasValue = False Then
            Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("InfoFieldLifeCycle"))
        End If
        ' The stored life-cycle version is the version active at creation time for the chosen life
        ' cycle, not a version taken from the definition.
        Dim lInfoFieldLifeCycleVersion As Decimal =
                VersionValidator.GetActiveVersion(Of RndvLc)(lNewRequestInfoField.LC.Value, -1D)
        lNewRequestInfoField.LC_VERSION = lInfoFieldLifeCycleVersion
        lNewRequestInfoField.OverridableParentView = aInfoProfileInfoField

        ' The field is put into the context before the child data below is created from it.
        Session.Context.RndvRqIi.AddFast(Session.Context, lNewRequestInfoField)

        ' Only these three display types get child data; every other type needs only the row
        ' itself.
        Select Case lNewRequestInfoField.DSP_TP
            Case DisplayType.ParameterProfileGrid
                ' Grid fields get both their parameter grid and their calculation formulas from
                ' the profile field.
                RequestPPSG.Create(aInfoProfileInfoField, lNewRequestInfoField)
                InfoFieldFormulas.CreateInfoFieldFormulas(aInfoProfileInfoField, lNewRequestInfoField)
            Case DisplayType.SpreadSheet
                ' A spreadsheet configured on the profile field wins; without one the card stub's
                ' spreadsheet is used.
                Dim lSpreadSheet = SpreadSheetInfoField.GetConfigurationalInfoFieldObject(aInfoProfileInfoField)

                SpreadSheetInfoField.Create(If(lSpreadSheet Is Nothing, aInfoCardStub.SpreadSheet, lSpreadSheet),
                                            lNewRequestInfoField)

            Case DisplayType.LinkedDocument
                ' Documents configured on the profile field are compared with an empty old list,
                ' so every one of them counts as added.
                Dim lAssignedDcToCardDefs As List(Of DocumentHeaderDTO) =
                        AssignedDocument.GetDocumentsFromConfigObject(aInfoProfileInfoField.RndvIpIeDc)
                Dim lParameters As New Dictionary(Of String, Object)() From
                    {{"IC_SHORT_DESC", aInfoCardStub.ShortDescription}}

                ' Maps each kind of document change to the What text recorded for it, while
                ' lParameters supplies the card's short description under IC_SHORT_DESC.
                Dim lReplacer As Dictionary(Of DocumentsWhatType, What) =
                    New Dictionary(Of DocumentsWhatType, What)() From
                    {
                        {DocumentsWhatType.DocumentsAdded, What.AssignedDocumentToInfoField},
                        {DocumentsWhatType.DocumentsUpdated, What.AttachedDocumentToInfoField},
                        {DocumentsWhatType.DocumentsRemoved, What.DeletedDocumentFromInfoField}
                    }

                AssignedDocument.UpdateAssignedDocuments(lAssignedDcToCardDefs, New List(Of DocumentHeaderDTO),
                                                         lNewRequestInfoField, lReplacer, lParameters)
        End Select

        ' Records the creation with the definition version attached as an extra key-value pair.
        InsertEvent(lNewRequestInfoField, EventType.InfoFieldRevisionCreated,
                    New CustomKeyValuePair(Of String, Object)("IE_VERSION", lNewRequestInfoField.IE_VERSION))
        ' The DTO is mapped from the entity after all the steps above, so it holds the final
        ' values.
        Dim lInfoFieldDTO As New InfoFieldFullDTO
        CustomMapper.Map(lNewRequestInfoField, lInfoFieldDTO)
        Return lInfoFieldDTO

    End Function

    ''' <summary>
    ''' Saves the updated information fields. <see cref="Update"></see>
    ''' </summary>
    ''' <param name="aNewInfoFields"></param>
    ''' <param name="aOldInfoFields"></param>
    ''' <remarks>Consider prefering the use of Update</remarks>
    Friend Sub UpdateInfoFields(ByVal aNewInfoFields As IEnumerable(Of InfoFieldDTO),
                                ByVal aOldInfoFields As IEnumerable(Of InfoFieldDTO))
        ' If either list is missing, nothing is done.
        If aNewInfoFields Is Nothing OrElse aOldInfoFields Is Nothing Then
            Return
        End If
        ' Pairs entries by position: the i-th new DTO is compared with the i-th old one. With 3
        ' new and 2 old entries, the third field is updated against Nothing because
        ' ElementAtOrDefault runs past the end; extra old entries are ignored.
        For i As Integer = 0 To aNewInfoFields.Count - 1
            Update(aNewInfoFields.ElementAtOrDefault(i), aOldInfoFields.ElementAtOrDefault(i))
        Next
    End Sub

    ''' <summary>
    ''' Explicit interface implementation that forwards to the Friend method, so interface callers
    ''' and code in this assembly run the same logic.
    ''' </summary>
    Private Sub IRequestInfoField_UpdateInfoFields(ByVal aNewInfoFields As IEnumerable(Of InfoFieldDTO), ByVal aOldInfoFields As IEnumerable(Of InfoFieldDTO)) Implements IRequestInfoField.UpdateInfoFields
        UpdateInfoFields(aNewInfoFields, aOldInfoFields)
    End Sub

    ''' <summary>
    ''' Finds the stored field by the DTO's full key (request, card, card node, field, field node),
    ''' so the document links are attached to that entity.
    ''' </summary>
    Friend Sub UpdateInfoFieldDocuments(ByVal aNewInfoFieldDto As InfoFieldDTO, ByVal aOldInfoFieldDto As InfoFieldDTO)
        Dim lNewInfoField As RndvRqIi = Session.Context.RndvRqIi.FindFast(Session.Context, aNewInfoFieldDto.ParentId, aNewInfoFieldDto.InfoCard,
                                                                  aNewInfoFieldDto.InfoCardNodeNumber,
                                                                  aNewInfoFieldDto.ID,
                                                                  aNewInfoFieldDto.InfoFieldNodeNumber)

        ' The card's short description is read from the stored card, not from the DTO.
        Dim lParameters As New Dictionary(Of String, Object)() From
            {{"IC_SHORT_DESC", lNewInfoField.RndvRqIc.IC_SHORT_DESC}}

        ' Unlike creation and copying, additions here are recorded with the ForReq form of the
        ' added-document What.
        Dim lReplacer As Dictionary(Of DocumentsWhatType, What) =
            New Dictionary(Of DocumentsWhatType, What)() From
            {
                {DocumentsWhatType.DocumentsAdded, What.AssignedDocumentToInfoFieldForReq},
                {DocumentsWhatType.DocumentsUpdated, What.AttachedDocumentToInfoField},
                {DocumentsWhatType.DocumentsRemoved, What.DeletedDocumentFromInfoField}
            }

        ' With no old DTO the old list is empty, so every header on the new DTO counts as added.
        AssignedDocument.UpdateAssignedDocuments(aNewInfoFieldDto.DocumentHeaders, If(aOldInfoFieldDto IsNot Nothing, aOldInfoFieldDto.DocumentHeaders, New List(Of DocumentHeaderDTO)),
                                                 lNewInfoField, lReplacer, lParameters)

    End Sub

    ''' <summary>
    ''' Same forwarding pattern as IRequestInfoField_UpdateInfoFields.
    ''' </summary>
    Private Sub IRequestInfoField_UpdateInfoFieldDocuments(ByVal aNewInfoFieldDto As InfoFieldDTO, ByVal aOldInfoFieldDto As InfoFieldDTO) Implements IRequestInfoField.UpdateInfoFieldDocuments
        UpdateInfoFieldDocuments(aNewInfoFieldDto, aOldInfoFieldDto)
    End Sub

    ''' <summary>
    ''' Applies an edited field, given as a stub, to the stored entity and returns a DTO of the
    ''' result. The stub's comment, value list and lookup pointer are captured first because the
    ''' mappings below overwrite the stub.
    ''' </summary>
    Friend Overrides Function UpdateInfoField(ByVal aInfoFieldStub As Stubs.InfoFieldStub,
                                              ByVal aComparisonResult As KellermanSoftware.CompareNetObjects.ComparisonResult) As InfoFieldDTO

        Dim lCurrentInfoField As RndvRqIi = Session.Context.RndvRqIi.FindFast(Session.Context, aInfoFieldStub.ParentId, aInfoFieldStub.InfoCard,
                                                                      aInfoFieldStub.InfoCardNodeNumber,
                                                                      aInfoFieldStub.Id,
                                                                      aInfoFieldStub.InfoFieldNodeNumber)
        ' A field that cannot be found is reported as an ArgumentException with a translated
        ' message.
        If lCurrentInfoField Is Nothing Then
            Throw New ArgumentException(GetTranslatedException("InfoFieldUpdateFailed"))
        End If


        Dim lInfoFieldFullDto As New InfoFieldDTO
        Dim lOldInfoFieldComment As String = aInfoFieldStub.Comment
        Dim lOldValuelist As ValueList(Of ValueListBaseDTO) = aInfoFieldStub.ValueList
        Dim lOldLookupPtr As LookUpPtrIE = aInfoFieldStub.LookUpPtrIe

        ' The DTO starts out holding the stored values.
        CustomMapper.Map(lCurrentInfoField, lInfoFieldFullDto)

        ' The chain runs entity to DTO, DTO through the comparison result, DTO to stub, then stub
        ' to entity; each step feeds the next, so the order cannot be changed.
        aComparisonResult.SetObjectDifferenceOnly(lInfoFieldFullDto)
        'Map to stub (which includes edited value list) in order to update the value list
        CustomMapper.Map(lInfoFieldFullDto, aInfoFieldStub)

        CustomMapper.Map(aInfoFieldStub, lCurrentInfoField)
        ' The change reason stored on the entity is the comment captured from the stub before the
        ' mappings.
        lCurrentInfoField.WHY = lOldInfoFieldComment

        ' Troubleshooting fields record a different What text than other overruled fields; both
        ' cases then insert the same event type.
        If lCurrentInfoField.DSP_TP = DisplayType.Troubleshooting Then
            lCurrentInfoField.WHAT =
                    What.InfoFieldOverruledByTroubleshooting.GetDescription()
        Else
            lCurrentInfoField.WHAT = What.InfoFieldOverruledByInfoCard.GetDescription()
        End If
        InsertEvent(lCurrentInfoField, EventType.InfoFieldOverruledInfoCard,
                    New CustomKeyValuePair(Of String, Object)("IE_VERSION", lCurrentInfoField.IE_VERSION))

        ' The returned DTO is refreshed from the stub after the entity has been updated.
        CustomMapper.Map(aInfoFieldStub, lInfoFieldFullDto)

        ' Localizable values are updated using the value list and value-list type captured from
        ' the stub before mapping, that is, the edited list.
        InfoCardValueList.UpdateLocalizableValues(lCurrentInfoField, lCurrentInfoField.RndvIe, lOldValuelist,
                                                  InfoCardValueList.GetValueListType(lOldLookupPtr), False)
        Return lInfoFieldFullDto

    End Function

    ''' <summary>
    ''' Entry point for saving one edited field: compares the new DTO with the old one, updates the
    ''' display-type child data, then updates the field row only if the DTOs differ.
    ''' </summary>
    Friend Overrides Sub Update(ByVal aNewInfoFieldDTO As InfoFieldDTO, ByVal aOldInfoFieldDTO As InfoFieldDTO) Implements IRequestInfoField.Update
        ' The comparer is built for InfoFieldDTO; its Differences decide whether the row itself is
        ' touched.
        Dim lPropertiesToUpdate As KellermanSoftware.CompareNetObjects.ComparisonResult =
                Utilities.CompareObjectsUtils.GetObjectComparer(GetType(InfoFieldDTO)) _
                    .Compare(aNewInfoFieldDTO, aOldInfoFieldDTO)
        ' Grid updates need the old DTO's grid to compare against, so they are skipped without an
        ' old DTO; spreadsheet and document updates run with or without one.
        If aNewInfoFieldDTO.DisplayType = DisplayType.ParameterProfileGrid AndAlso aOldInfoFieldDTO IsNot Nothing Then
            RequestPPSG.Update(aNewInfoFieldDTO.ParameterSpecSetGrid, aOldInfoFieldDTO.ParameterSpecSetGrid,
                               aNewInfoFieldDTO)
        ElseIf aNewInfoFieldDTO.DisplayType = DisplayType.SpreadSheet Then
            SpreadSheetInfoField.AddOrUpdate(aNewInfoFieldDTO.SpreadSheet, aNewInfoFieldDTO)
        ElseIf aNewInfoFieldDTO.DisplayType = DisplayType.LinkedDocument Then
            UpdateInfoFieldDocuments(aNewInfoFieldDTO, aOldInfoFieldDTO)
        End If

        ' Child data is handled above even when no property differs; the row is rewritten only
        ' when at least one difference exists.
        If lPropertiesToUpdate.Differences.Any Then
            ' The DTO is copied into a stub because UpdateInfoField works on stubs.
            Dim lInfoFieldStub As New Stubs.InfoFieldStub
            CustomMapper.Map(aNewInfoFieldDTO, lInfoFieldStub)
            UpdateInfoField(lInfoFieldStub, lPropertiesToUpdate)
        End If
    End Sub

    ''' <summary>
    ''' Throws for the first submitted field whose comment is blank while its stored counterpart
    ''' requires a comment, has a non-blank stored value and differs from the submitted value.
    ''' aRequestId must have a value.
    ''' </summary>
    Friend Overrides Sub CheckCommentRequired(ByVal aInfoFields As List(Of InfoFieldFullDTO), ByVal aRequestId As Decimal?)
        ' All fields of the request are loaded once, without tracking, and each submitted DTO is
        ' then matched in memory against these stored values.
        Dim lRequestInfoFields As List(Of RndvRqIi) =
                Session.Context.RndvRqIi.Where(Function(x) x.RQ = aRequestId.Value).AsNoTracking().ToList()
        ' Example: stored IIVALUE "5" with COMMENT_REQUIRED True and a submitted value "7" with an
        ' empty comment throws. The same edit with any comment passes, and a field whose stored
        ' value was blank never needs one. SingleOrDefault throws if two stored rows share the
        ' same card, card node, field and field node.
        For Each lIi In (From mIi In aInfoFields
                         Where String.IsNullOrWhiteSpace(mIi.Comment)
                         Let lScIi = lRequestInfoFields.SingleOrDefault(Function(x) x.IC = mIi.InfoCard.Value _
                                                                            AndAlso x.ICNODE = mIi.InfoCardNodeNumber.Value _
                                                                            AndAlso x.II = mIi.ID.Value _
                                                                            AndAlso x.IINODE = mIi.InfoFieldNodeNumber.Value)
                         Where lScIi IsNot Nothing _
                         AndAlso lScIi.COMMENT_REQUIRED = NullableBool.True _
                         AndAlso Not String.IsNullOrWhiteSpace(lScIi.IIVALUE) _
                         AndAlso lScIi.IIVALUE <> mIi.InfoFieldValue
                         Select mIi)
            ' The throw ends the loop, so only the first offending field is reported, named by its
            ' short description.
            Throw New RnD.Common.Exceptions.BusinessException(
                       String.Format(GetTranslatedException("InfoFieldComment"), lIi.ShortDescription))
        Next
    End Sub

    ''' <summary>
    ''' Copies display overrides from the profile field onto the given definition and returns that
    ''' same object, so the caller's definition changes in place. A blank title, an unset length or
    ''' row count and an Undefined display type keep the definition's values.
    ''' </summary>
    Friend Overrides Function OverruleAdditionalInfoFieldValues(ByVal aIpIe As RndvIpIe, ByVal aInfoField As RndvIe) As RndvIe
        If Not String.IsNullOrEmpty(aIpIe.DSP_TITLE) Then
            aInfoField.DSP_TITLE = aIpIe.DSP_TITLE
        End If

        If aIpIe.DSP_LEN.HasValue Then
            ' Converted with the invariant culture into the decimal the definition holds.
            aInfoField.DSP_LEN = Convert.ToDecimal(aIpIe.DSP_LEN, System.Globalization.CultureInfo.InvariantCulture)
        End If

        If aIpIe.DSP_ROWS.HasValue Then
            aInfoField.DSP_ROWS = Convert.ToDecimal(aIpIe.DSP_ROWS, System.Globalization.CultureInfo.InvariantCulture)
        End If

        If Not aIpIe.DSP_TP = DisplayType.Undefined Then
            aInfoField.DSP_TP = aIpIe.DSP_TP
        End If
        Return aInfoField
    End Function

    ''' <summary>
    ''' Returns the default value that should be filled in when a info card is assigned to a request.
    ''' </summary>
    ''' <param name="aInfoFieldDefinition">RndvIE</param>
    ''' <param name="aParentId">The id of the parent request. Use when value should be gotten from the parent request when  "Default value type" is request's attribute.</param>
    ''' <param name="aParentTemplateId"></param>
    ''' <param name="aParentTemplateVersion"></param>
    ''' <returns>The default infofield value, unformatted</returns>
    ''' <remarks>Default values that are copied from the field on the infocard (look up DefaultValueType) are not formatted at this time.</remarks>
    Protected Overrides Function GetInfoFieldDefaultValue(ByVal aInfoFieldDefinition As RndvIe,
                                                          ByVal aParentId As Decimal, ByVal aParentTemplateId As Decimal,
                                                          ByVal aParentTemplateVersion As Decimal) As String
        Dim lDefaultValue As String = String.Empty
        Dim lRequest As RequestRecord = Nothing

        ' A definition without IEVALUE gives an empty string before the request is loaded and
        ' without formatting.
        If aInfoFieldDefinition.IEVALUE Is Nothing Then
            'Return an empty string to avoid a null reference exception when using the string IEVALUE
            Return String.Empty
        Else
            ' The parent request is loaded here; the Standard case reads from it.
            lRequest = Session.Context.RndvRq.FindFast(Session.Context, aParentId)

            Select Case aInfoFieldDefinition.DEF_VAL_TP

                ' For Standard, IEVALUE names a property of the request record, and that
                ' property's value becomes the default.
                Case DefaultValueType.Standard
                    lDefaultValue =
                        lRequest.GetValueByPropertyName(aInfoFieldDefinition.IEVALUE, False)

                Case DefaultValueType.Attribute
                    ' For Attribute, IEVALUE holds the attribute id as a number; Decimal.Parse
                    ' throws on text that is not a number.
                    Dim lLookUpDefaultValue As Decimal = Decimal.Parse(aInfoFieldDefinition.IEVALUE)
                    ' DEF_AU_LEVEL decides where the attribute value is read: the template's
                    ' attributes for the given template version, or the request's own attributes.
                    ' Any other level leaves the default empty before formatting.
                    Select Case aInfoFieldDefinition.DEF_AU_LEVEL

                        Case ObjectType.c_RT.GetDescription()
                            Dim lRtAttribute = Session.Context.RndvRtAu.Where(Function(lRtau) lRtau.RT = aParentTemplateId _
                                                                                          AndAlso lRtau.VERSION = aParentTemplateVersion _
                                                                                          AndAlso lRtau.AU = lLookUpDefaultValue).FirstOrDefault()
                            ' A missing attribute returns an empty string at once, without
                            ' formatting.
                            If lRtAttribute Is Nothing Then
                                Return String.Empty
                            End If
                            lDefaultValue = lRtAttribute.VALUE

                        Case ObjectType.c_RQ.GetDescription()
                            Dim lRqAttribute = Session.Context.RndvRqAu.Where(Function(lRqau) lRqau.RQ = aParentId _
                                                                                          AndAlso lRqau.AU = lLookUpDefaultValue).FirstOrDefault()
                            If lRqAttribute Is Nothing Then
                                Return String.Empty
                            End If
                            lDefaultValue = lRqAttribute.VALUE

                    End Select
                ' For Fixed, IEVALUE is the value itself, except that data types R and U with a
                ' non-empty IEVALUE keep an empty default. For example, DATA_TP R with IEVALUE "3"
                ' yields a formatted empty string, while a text type with IEVALUE "abc" yields
                ' "abc".
                Case DefaultValueType.Fixed
                    If (Not (aInfoFieldDefinition.DATA_TP = DataType.R OrElse
                         aInfoFieldDefinition.DATA_TP = DataType.U) OrElse
                         String.IsNullOrEmpty(aInfoFieldDefinition.IEVALUE)) Then
                        ' Document fields take their default from Documents, Object fields are
                        ' rejected, and any other type takes IEVALUE as it is.
                        If aInfoFieldDefinition.DATA_TP = DataType.DocumentBlobType Then
                            lDefaultValue = Documents.GetDocumentDefaultValue(aInfoFieldDefinition)
                        ElseIf aInfoFieldDefinition.DATA_TP = DataType.Object Then
                            Throw New NotSupportedException()
                        Else
                            lDefaultValue = aInfoFieldDefinition.IEVALUE

                        End If
                    End If
                ' Any default value type other than Standard, Attribute and Fixed is rejected with
                ' an invalid-value error.
                Case Else
                    'Se review comments for DAC: DefaultValueType.DefinedByInfoCard
                    Throw New RnD.Common.Exceptions.BusinessException(RnD.Common.Exceptions.BusinessError.InvalidValue)
            End Select

            ' Every value that reaches this point is formatted by data type and FORMAT; the early
            ' returns above skip this step.
            Return FormatInfoFieldValue(aInfoFieldDefinition.DATA_TP, aInfoFieldDefinition.FORMAT, lDefaultValue)
        End If
    End Function

    ''' <summary>
    ''' Copies every field of one card, found by card id and card node, from the source request to
    ''' the destination request, including grid, spreadsheet and document data, and returns DTOs of
    ''' the copies.
    ''' </summary>
    Friend Overrides Function CopyInfoFields(ByVal aInfoCard As Decimal, ByVal aInfoCardNode As Decimal,
                                             ByVal aSourceRequestId As Decimal,
                                             ByVal aDestinationRequestId As Decimal) As IEnumerable(Of InfoFieldFullDTO)
        Dim lCopiedInfoFields As New List(Of InfoFieldFullDTO)
        ' Loaded without tracking, so the entities are detached and can be re-keyed and added as
        ' new rows for the destination without touching the source rows.
        Dim lSampleInfoFields As List(Of RndvRqIi) =
                (From lSampleInfoField In Session.Context.RndvRqIi.AsNoTracking()
                 Where _
                     lSampleInfoField.RQ = aSourceRequestId AndAlso
                     lSampleInfoField.IC = aInfoCard AndAlso
                     lSampleInfoField.ICNODE = aInfoCardNode
                 Select lSampleInfoField).ToList()

        For Each lSampleInfoField As RndvRqIi In lSampleInfoFields
            Dim lSpreadSheet As Global.RnD.BusinessLayer.Interfaces.Model.SpreadSheet.SpreadSheetDTO = Nothing
            Dim lAssignedDcToCardDefs As List(Of DocumentHeaderDTO) = Nothing
            Dim lParameters As Dictionary(Of String, Object) = Nothing
            ' Spreadsheet and document data are read here, while the entity still carries the
            ' source request id, because the entity is re-keyed further down.
            If lSampleInfoField.DSP_TP = DisplayType.SpreadSheet Then
                lSpreadSheet = SpreadSheetInfoField.GetSpreadSheet(lSampleInfoField)
                ' The spreadsheet's id and the entity's SpreadSheet reference are cleared so the
                ' copy is not tied to the source spreadsheet.
                lSpreadSheet.ID = Nothing
                lSampleInfoField.SpreadSheet = Nothing
            ElseIf lSampleInfoField.DSP_TP = DisplayType.LinkedDocument Then
                ' Document links of the source field are read by its full key from the source
                ' request, together with the source card's short description.
                Dim lSampleInfoFieldDcList As List(Of RndvRqIiDc) =
                        Session.Context.RndvRqIiDc.Where(Function(x) x.RQ = aSourceRequestId AndAlso x.IC = aInfoCard AndAlso
                                                             x.ICNODE = aInfoCardNode AndAlso x.II = lSampleInfoField.II AndAlso
                                                             x.IINODE = lSampleInfoField.IINODE).ToList()
                Dim lInfoCardShortDesc As String
                lInfoCardShortDesc =
                    Session.Context.RndvRqIc.FindFast(Session.Context, aSourceRequestId, aInfoCard, aInfoCardNode).IC_SHORT_DESC
                lAssignedDcToCardDefs = AssignedDocument.GetDocumentsFromConfigObject(lSampleInfoFieldDcList)
                lParameters = New Dictionary(Of String, Object)() From {{"IC_SHORT_DESC", lInfoCardShortDesc}}
            End If

            ' Re-keys to the destination request; card, card node, field and field node stay the
            ' same.
            lSampleInfoField.RQ = aDestinationRequestId
            lSampleInfoField.WHAT = What.AssignedInfoFieldToInfoCard.GetDescription()
            lSampleInfoField.SS = 1000000D
            ' The active life-cycle version is taken from the session cache keyed by life-cycle
            ' id, with GetActiveVersion as the factory for that key; LC must have a value here.
            lSampleInfoField.LC_VERSION =
                Session.Cache.LifeCycleVersionCache.GetOrAdd(lSampleInfoField.LC.Value,
                                                             Function()
                                                                 Return VersionValidator.GetActiveVersion(Of RndvLc)(
                                                                     lSampleInfoField.LC.Value, -1D)
                                                             End Function)
            ' The re-keyed entity is added as a new row, and the copy's DTO is then mapped from
            ' it.
            Session.Context.RndvRqIi.AddFast(Session.Context, lSampleInfoField)
            Dim lCopiedInfoField As New InfoFieldFullDTO()
            CustomMapper.Map(lSampleInfoField, lCopiedInfoField)

            If lSampleInfoField.DSP_TP = DisplayType.ParameterProfileGrid Then
                ' Grid data is copied from the source request to the destination request by card,
                ' card node and field node.
                RequestPPSG.CopyPpsgInfoField(lSampleInfoField.IC, lSampleInfoField.ICNODE, lSampleInfoField.IINODE,
                                              aSourceRequestId, aDestinationRequestId)
            ElseIf lSampleInfoField.DSP_TP = DisplayType.SpreadSheet Then
                ' The spreadsheet read from the source is stored for the copied field and also
                ' placed on the returned DTO.
                SpreadSheetInfoField.AddOrUpdate(lSpreadSheet, lCopiedInfoField)
                lCopiedInfoField.SpreadSheet = lSpreadSheet
            ElseIf lSampleInfoField.DSP_TP = DisplayType.LinkedDocument Then

                Dim lReplacer As Dictionary(Of DocumentsWhatType, What) =
                    New Dictionary(Of DocumentsWhatType, What)() From
                    {
                        {DocumentsWhatType.DocumentsAdded, What.AssignedDocumentToInfoField},
                        {DocumentsWhatType.DocumentsUpdated, What.AttachedDocumentToInfoField},
                        {DocumentsWhatType.DocumentsRemoved, What.DeletedDocumentFromInfoField}
                    }

                ' Every source document is treated as added to the copy, compared against an empty
                ' old list.
                AssignedDocument.UpdateAssignedDocuments(lAssignedDcToCardDefs, New List(Of DocumentHeaderDTO),
                                                         lSampleInfoField, lReplacer, lParameters)


            End If
            lCopiedInfoFields.Add(lCopiedInfoField)
        Next

        Return lCopiedInfoFields
    End Function

    ''' <summary>
    ''' Gets the infofields for a specific InfoCard
    ''' </summary>
    ''' <param name="aInfoCard">The InfoCard</param>
    ''' <returns>A list with infofields</returns>
    ''' <remarks></remarks>
    Protected Overrides Function GetInfoFieldsForInfoCard(ByVal aInfoCard As RndvRqIc) As List(Of RndvRqIi)
        ' Returns all stored fields of the card, matched by request, card id and card node, loaded
        ' with tracking.
        Return Session.Context.RndvRqIi.Where(Function(infoField) infoField.RQ.Equals(aInfoCard.RQ) _
                AndAlso infoField.IC.Equals(aInfoCard.IC) AndAlso
                infoField.ICNODE.Equals(aInfoCard.ICNODE)).ToList()

    End Function

    Protected Overrides Function GetPpsgLayout(ByVal aInfoField As RndvRqIi) As RndvRqIiLy
        ' Returns the first layout row that matches the field's request, card node and field node,
        ' or Nothing if there is none.
        Return Session.Context.RndvRqIiLy.FirstOrDefault(Function(x) x.RQ = aInfoField.RQ AndAlso x.ICNODE = aInfoField.ICNODE _
                                                             AndAlso x.IINODE = aInfoField.IINODE)
    End Function


    ''' <summary>
    ''' Gets the InfoCardFullDTO from an infofield entity
    ''' </summary>
    ''' <param name="aInfoField">The infofield needed to get the dto for</param>
    ''' <returns>InfoCardFullDTO</returns>
    ''' <remarks></remarks>
    Protected Overrides Function MapToDTO(ByVal aInfoField As RndvRqIi) As InfoFieldFullDTO
        ' Compiles the RndvRqIi_FullDto mapping expression and runs it on one entity in memory.
        Return CustomMapper.RndvRqIi_FullDto.Compile().Invoke(aInfoField)
    End Function

    ''' <summary>
    ''' Gets the PPSGLayout from a parameter as DTO
    ''' </summary>
    ''' <param name="aInfoField">The infofield needed to get the dto for</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function GetParameterSpecSet(ByVal aInfoField As InfoFieldFullDTO) As List(Of ParameterPPSGFullDTO)
        ' Reads the grid rows for the field's grid on its parent request; ParentId must be set.
        Return RequestPPSG.GetAll(aInfoField.ParameterSpecSetGrid, aInfoField.ParentId.Value, False).ToList()
    End Function

    ''' <summary>
    ''' Maps the parameterspecset of an infofield to a ppsg dto layout
    ''' </summary>
    ''' <param name="aInfoField"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function MapInfoFieldToPpsgGrid(ByVal aInfoField As RndvRqIi) As RnD.BusinessLayer.Interfaces.Model.PPSGGridFullDTO
        ' Uses the lazily created assembler, which is shared by all calls on this instance.
        Return ParameterAssembler.Map(aInfoField)
    End Function

    ''' <summary>
    ''' Gets the spreadsheet of an infofield as DTO
    ''' </summary>
    ''' <param name="aInfoField"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function GetSpreadSheet(ByVal aInfoField As RndvRqIi) As Global.RnD.BusinessLayer.Interfaces.Model.SpreadSheet.SpreadSheetDTO
        Return SpreadSheetInfoField.GetSpreadSheet(aInfoField)
    End Function

    Protected Overrides Sub PopulateAdditionalInfoFieldProperties(ByVal aInfoFieldList As List(Of InfoFieldFullDTO))
        ' The request card helper adds the extra DTO properties for the whole list at once.
        RequestInfoCards.PopulateAdditionalInfofieldProperties(aInfoFieldList)
    End Sub

    ''' <summary>
    ''' Fills the valuelist of an infofield  dto if required
    ''' </summary>
    ''' <param name="aInfoFieldList"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub FillValueList(ByVal aInfoFieldList As List(Of InfoFieldFullDTO))
        ' ParentType is set before each call because the RequestInfoCards instance is shared; this
        ' makes value lists fill for requests.
        RequestInfoCards.ParentType = HasInfoCardsAndAttributesImplementations.Request
        RequestInfoCards.FillValueList(aInfoFieldList)
    End Sub

    Protected Overrides Function GetCalculationFormulas(ByVal aInfoFieldDTO As InfoFieldFullDTO) As List(Of CalculationFormulaDTO)
        ' Formulas come from the shared formula helper and are materialized into a list.
        Return InfoFieldFormulas.GetAll(aInfoFieldDTO).ToList()
    End Function

    ''' <summary>
    ''' Dummy method for IC201507 to comply this logic in IC201509.
    ''' </summary>
    ''' <param name="aInfoFieldDTO"></param>
    ''' <param name="aInfoCard"></param>
    ''' <param name="aInfoField"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub SetComponentListInformation(ByRef aInfoFieldDTO As InfoFieldFullDTO,
                                                        ByVal aInfoCard As RndvRqIc, ByVal aInfoField As RndvRqIi)
    End Sub

    ''' <summary>
    ''' Dummy method for IC201507 to comply this logic in IC201509.
    ''' </summary>
    ''' <param name="aInfoFieldDTO"></param>
    ''' <param name="aInfoCard"></param>
    ''' <param name="aInfoField"></param>
    ''' <param name="aFetchValueList"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub SetBomInformation(ByRef aInfoFieldDTO As InfoFieldFullDTO,
                                              ByVal aInfoCard As RndvRqIc, ByVal aInfoField As RndvRqIi,
                                              Optional ByVal aFetchValueList As Boolean = True)
    End Sub

#End Region

#Region "Documents"
    ''' <summary>
    ''' Set documents on an infofield.
    ''' </summary>
    ''' <param name="lInfoFieldDto">The infofield dto.</param>
    Friend Overrides Sub AttachDocuments(ByRef lInfoFieldDto As InfoFieldDTO, Optional ByVal aHeadersOnly As Boolean = False)
        ' Finds the stored field by the DTO's full key; if it is missing or has no document links,
        ' the DTO gets two empty lists.
        Dim lInfoField As RndvRqIi = Session.Context.RndvRqIi.FindFast(Session.Context, lInfoFieldDto.ParentId, lInfoFieldDto.InfoCard,
                                                               lInfoFieldDto.InfoCardNodeNumber, lInfoFieldDto.ID,
                                                               lInfoFieldDto.InfoFieldNodeNumber)
        Dim lDocuments As New List(Of DocumentDTO)
        Dim lDocumentHeaders As New List(Of DocumentHeaderDTO)
        If lInfoField IsNot Nothing AndAlso lInfoField.RndvRqIiDc IsNot Nothing Then

            For Each lLinkedDc In lInfoField.RndvRqIiDc
                ' Each link names a document and a version; links whose document comes back as
                ' Nothing are skipped.
                Dim lDocument As DocumentDTO = Documents.GetAssignedDocument(lLinkedDc.DC,
                                                                             lLinkedDc.DC_VERSION)
                If lDocument IsNot Nothing Then
                    ' aHeadersOnly decides which list is filled: headers mapped with AutoMapper,
                    ' or full documents. The other list stays empty.
                    If aHeadersOnly Then
                        Dim lDocumentHeader = AutoMapper.Mapper.Map(Of DocumentDTO, DocumentHeaderDTO)(lDocument)
                        lDocumentHeaders.Add(lDocumentHeader)
                    Else
                        lDocuments.Add(lDocument)
                    End If
                End If
            Next
        End If
        ' Both lists are always replaced and sorted by description ascending, so any documents
        ' already on the DTO are discarded.
        lInfoFieldDto.Documents = (From doc In lDocuments Order By doc.Description Ascending).ToList()
        lInfoFieldDto.DocumentHeaders = (From doc In lDocumentHeaders Order By doc.Description Ascending).ToList()
    End Sub

#End Region


End Class
End Namespace
