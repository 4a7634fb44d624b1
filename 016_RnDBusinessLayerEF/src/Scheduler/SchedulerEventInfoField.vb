' Manages the info fields stored as RndvSchEvIi rows under a scheduler event's info cards.
' Creating a field builds a row from an info field definition and an info profile field, resolving
' profile overrides, the default value and the life cycle version. For linked-document fields it
' also assigns the profile's documents, then logs an event and returns a DTO. Updates compare new
' and old DTOs, write only the differing properties back onto the stored row, log the change and
' refresh localizable values, while document lists are synced separately. Reads filter rows by
' event, card and card node, and SchedulerEventInfoCards enriches the results.
Imports System.Globalization
Imports AutoMapper
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Utilities
Imports KellermanSoftware.CompareNetObjects
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Scheduler
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common.Objects

Namespace Scheduler
    Partial Public Class SchedulerEventInfoField
        Inherits RnD.BusinessLayer.EF.Base.InfoFieldBase
        Implements ISchedulerEventInfoField

#Region "Constructor"
        ''' <summary>
        ''' The session handed to the base is the one every lazily created helper below is built
        ''' with, so all reads and writes share one context.
        ''' </summary>
        Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub
#End Region

#Region "Private Property"
        ''' <summary>
        ''' Built on first access and kept for the life of this instance, sharing its Session.
        ''' </summary>
        Private mEventInfoCards As SchedulerEventInfoCards
        Private ReadOnly Property EventInfoCards As SchedulerEventInfoCards
            Get
                If mEventInfoCards Is Nothing Then
                    mEventInfoCards = New SchedulerEventInfoCards(Session)
                End If
                Return mEventInfoCards
            End Get
        End Property
        ''' <summary>
        ''' Holds the projection used by GetLazy and needs no session.
        ''' </summary>
        Private mSchedulerEventInfoCardAssembler As BusinessLayer.EF.ModelAssemblers.SchedulerEventInfoCardAssembler
        Private ReadOnly Property EventInfoCardAssembler As BusinessLayer.EF.ModelAssemblers.SchedulerEventInfoCardAssembler
            Get
                If mSchedulerEventInfoCardAssembler Is Nothing Then
                    mSchedulerEventInfoCardAssembler = New BusinessLayer.EF.ModelAssemblers.SchedulerEventInfoCardAssembler()
                End If
                Return mSchedulerEventInfoCardAssembler
            End Get
        End Property
        Private mDocument As RnD.BusinessLayer.EF.Documents.Document
        Private ReadOnly Property Document As RnD.BusinessLayer.EF.Documents.Document
            Get
                If mDocument Is Nothing Then
                    mDocument = New RnD.BusinessLayer.EF.Documents.Document(Session)
                End If
                Return mDocument
            End Get
        End Property

        ''' <summary>
        ''' Syncs document links stored as RndvSchEvIiDc rows that belong to an RndvSchEvIi row, for
        ''' the field-level add, update and remove paths.
        ''' </summary>
        Private mAssignedDocument As Documents.AssignedDocument(Of Global.RnD.Model.EF.RndvSchEvIiDc, Global.RnD.Model.EF.RndvSchEvIi)
        Private ReadOnly Property AssignedDocument As Documents.AssignedDocument(Of Global.RnD.Model.EF.RndvSchEvIiDc, Global.RnD.Model.EF.RndvSchEvIi)
            Get
                If mAssignedDocument Is Nothing Then
                    mAssignedDocument = New Documents.AssignedDocument(Of Global.RnD.Model.EF.RndvSchEvIiDc, Global.RnD.Model.EF.RndvSchEvIi)(Session)
                End If
                Return mAssignedDocument
            End Get
        End Property
#End Region

#Region "Shared Update"
        ''' <summary>
        ''' The comparer result drives everything that follows. Only when it finds differences is
        ''' the new DTO copied into a stub and passed on, together with the comparison, so
        ''' UpdateInfoField applies just the changed properties. The document sync for
        ''' linked-document fields runs even when the comparison found nothing.
        ''' </summary>
        Friend Overrides Sub Update(ByVal aNewInfoFieldDTO As InfoFieldDTO, ByVal aOldInfoFieldDTO As InfoFieldDTO)
            Dim lcr As ComparisonResult = CompareObjectsUtils.GetObjectComparer(GetType(InfoFieldDTO)).Compare(CType(aNewInfoFieldDTO, InfoFieldDTO), CType(aOldInfoFieldDTO, InfoFieldDTO))
            If lcr.Differences.Any Then
                Dim ldlInfoFieldStub As New Stubs.InfoFieldStub()
                CustomMapper.Map(aNewInfoFieldDTO, ldlInfoFieldStub)
                UpdateInfoField(ldlInfoFieldStub, lcr)
            End If
            If aNewInfoFieldDTO.DisplayType = DisplayType.LinkedDocument Then
                UpdateInfoFieldDocuments(aNewInfoFieldDTO, aOldInfoFieldDTO)
            End If
        End Sub

        ''' <summary>
        ''' Fields are paired by position, so both lists must list the same fields in the same
        ''' order. If either list is Nothing, nothing is updated.
        ''' </summary>
        Friend Sub UpdateInfoFields(ByVal aNewInfoFields As IEnumerable(Of InfoFieldDTO), ByVal aOldInfoFields As IEnumerable(Of InfoFieldDTO))
            If aNewInfoFields IsNot Nothing AndAlso aOldInfoFields IsNot Nothing Then
                For i As Integer = 0 To aNewInfoFields.Count() - 1
                    Update(aNewInfoFields(i), aOldInfoFields(i))
                Next
            End If
        End Sub

#End Region

#Region "Function GetLazy"
        ''' <summary>
        ''' The query is materialized with ToList before the card helpers post-process the DTOs,
        ''' because that work runs in memory. AsQueryable then wraps the finished list, so any
        ''' further query runs against memory, not the database. Passing False for aFetchValueList
        ''' skips loading value lists.
        ''' </summary>
        Function GetLazy(ByVal aEventId As Decimal, ByVal aInfoCard As Decimal, ByVal aInfoCardNodeNumber As Decimal, Optional aFetchValueList As Boolean = True) As IQueryable(Of InfoFieldFullDTO) Implements ISchedulerEventInfoField.GetLazy
            Dim lInfoFields = (From infofields In Session.Context.RndvSchEvIi
                               Where infofields.EV = aEventId AndAlso
                               infofields.IC = aInfoCard AndAlso
                               infofields.ICNODE = aInfoCardNodeNumber).
                               Select(EventInfoCardAssembler.RndvSchEvIi_FullDto).OrderBy(Function(ii) ii.InfoFieldNodeNumber).ToList()
            EventInfoCards.PopulateAdditionalInfofieldProperties(lInfoFields)
            If aFetchValueList Then
                EventInfoCards.FillValueList(lInfoFields)
            End If
            Return lInfoFields.AsQueryable()
        End Function

#End Region

#Region "Update Information"

        ''' <summary>
        ''' The row is found by its full key of event, card, card node and field node. The card's
        ''' short description goes along as IC_SHORT_DESC for the audit description. The converter
        ''' maps each kind of document change to the What code that is logged. A missing old DTO
        ''' counts as an empty header list, so every new header is treated as added.
        ''' </summary>
        Sub UpdateInfoFieldDocuments(ByVal aNewInfoFieldDto As InfoFieldDTO, ByVal aOldInfoFieldDto As InfoFieldDTO) Implements ISchedulerEventInfoField.UpdateInfoFieldDocuments
            Dim lInfoField = Session.Context.RndvSchEvIi.FindFast(Session.Context, aNewInfoFieldDto.ParentId, aNewInfoFieldDto.InfoCard, aNewInfoFieldDto.InfoCardNodeNumber, aNewInfoFieldDto.InfoFieldNodeNumber)
            Dim lAdditionalConfigObjectDescKeyValues As New Dictionary(Of String, Object)() From {
                {"IC_SHORT_DESC", lInfoField.RndvSchEvIc.IC_SHORT_DESC}
            }
            Dim lWhatConverter As New Dictionary(Of DocumentsWhatType, What)() From
                {
                    {DocumentsWhatType.DocumentsAdded, What.InfoProfileIiDcConfig},
                    {DocumentsWhatType.DocumentsUpdated, What.InfoFieldDocumentsConfig},
                    {DocumentsWhatType.DocumentsRemoved, What.InfoFieldDcConfig}
                }
            AssignedDocument.UpdateAssignedDocuments(aNewInfoFieldDto.DocumentHeaders, If(aOldInfoFieldDto IsNot Nothing, aOldInfoFieldDto.DocumentHeaders, New List(Of DocumentHeaderDTO)), lInfoField, lWhatConverter, lAdditionalConfigObjectDescKeyValues)
        End Sub

        ''' <summary>
        ''' Returns the ID, node number and raw stored value of every field row of the event across
        ''' all its cards, in the order the query yields them, without the enrichment GetLazy
        ''' applies.
        ''' </summary>
        Function GetSchedulerEventInfoFields(ByVal aEventId As Decimal) As List(Of InfoFieldForSchedulerEventsDTO) Implements ISchedulerEventInfoField.GetSchedulerEventInfoFields
            Dim schedEvIis = (From schevIi In Session.Context.RndvSchEvIi
                             Where schevIi.EV = aEventId).Select(Function(schevIi) schevIi)
            Dim eventIis As New List(Of InfoFieldForSchedulerEventsDTO)
            For Each schevIi In schedEvIis
                Dim eventIi = New InfoFieldForSchedulerEventsDTO With {
                    .ID = schevIi.II,
                    .InfoFieldNodeNumber = schevIi.IINODE,
                    .InfoFieldValue = schevIi.IIVALUE
                }
                eventIis.Add(eventIi)
            Next
            Return eventIis
        End Function

#End Region

#Region "Check Required Fields"
        ''' <summary>
        ''' aEventId must have a value, because .Value is read unconditionally. The event's rows are
        ''' loaded untracked, since they are only compared. Each field with a blank comment is
        ''' matched to its stored row by card, card node, field and field node. SingleOrDefault
        ''' throws if that key matches more than one row. For example, a stored "10", a new value
        ''' "12" and a blank comment on a comment-required row raise the error.
        ''' </summary>
        Friend Overrides Sub CheckCommentRequired(ByVal aInfoFields As List(Of InfoFieldFullDTO), ByVal aEventId As Decimal?)
            Dim lInfoFieldIIs = Session.Context.RndvSchEvIi.Where(Function(x) x.EV = aEventId.Value).AsNoTracking.ToList()
            Dim lNotValidInfoFields = aInfoFields.Where(Function(mIi)
                                                            Return String.IsNullOrWhiteSpace(mIi.Comment)
                                                        End Function).Select(Function(mIi) New With {.mIi = mIi, .lScIi = lInfoFieldIIs.SingleOrDefault(Function(x) x.IC = mIi.InfoCard.Value AndAlso x.ICNODE = mIi.InfoCardNodeNumber.Value AndAlso x.II = mIi.ID.Value AndAlso x.IINODE = mIi.InfoFieldNodeNumber.Value)}).Where(Function(a)
                                                                                                                                                                                                                                                                                                                             ' A stored value that is empty never demands a
                                                                                                                                                                                                                                                                                                                             ' comment, so filling a field for the first time
                                                                                                                                                                                                                                                                                                                             ' passes. Only a change away from a non-blank stored
                                                                                                                                                                                                                                                                                                                             ' value on a row whose COMMENT_REQUIRED is
                                                                                                                                                                                                                                                                                                                             ' NullableBool.True is rejected.
                                                                                                                                                                                                                                                                                                                             Return (a.lScIi.COMMENT_REQUIRED = NullableBool.True AndAlso Not String.IsNullOrWhiteSpace(a.lScIi.IIVALUE) AndAlso a.lScIi.IIVALUE <> a.mIi.InfoFieldValue)
                                                                                                                                                                                                                                                                                                                         End Function).Select(Function(a) a.mIi)
            ' The query runs lazily here, and the first offending field throws, so the message
            ' names only that field's short description.
            For Each mIi In lNotValidInfoFields
                Throw New BusinessException(String.Format(GetTranslatedException("InfoFieldComment"), mIi.ShortDescription))
            Next

        End Sub

#End Region

#Region "Create, Update Info Field"
        ''' <summary>
        ''' Builds the new row's key from the stub: SCH from ParentParentId, EV from ParentId, and
        ''' IC and ICNODE from the card itself. For the ThreeState flags and the text settings, a
        ''' profile value of NotSpecified or an empty string falls back to the definition.
        ''' </summary>
        Friend Overrides Function CreateInfoField(aInfoCardStub As Stubs.InfoCardStub, aInfoFieldDefinition As Global.RnD.Model.EF.RndvIe, aInfoProfileInfoField As Global.RnD.Model.EF.RndvIpIe, aInfoFieldNodeNumber As Decimal, aDefaultSettings As Global.RnD.Model.EF.RndvObjects, aInfoFieldDefinitionVersion As Decimal) As InfoFieldFullDTO
            Dim ldlRndvSchEvIi = New Global.RnD.Model.EF.RndvSchEvIi()
            With ldlRndvSchEvIi
                .SCH = aInfoCardStub.ParentParentId
                .IINODE = aInfoFieldNodeNumber
                .II_SHORT_DESC = aInfoFieldDefinition.SHORT_DESC
                .LOG_HS = aDefaultSettings.LOG_HS
                ' The definition's SC_LC wins; the default settings' DEF_LC is used only when
                ' SC_LC is empty.
                .LC = If(Not aInfoFieldDefinition.SC_LC.HasValue, aDefaultSettings.DEF_LC, aInfoFieldDefinition.SC_LC)
                .II = aInfoProfileInfoField.IE
                .IE_VERSION = aInfoFieldDefinitionVersion
                .EV = aInfoCardStub.ParentId
                .IC = aInfoCardStub.ID
                .ICNODE = aInfoCardStub.NodeNumber
                .POS_X = aInfoProfileInfoField.POS_X
                .POS_Y = aInfoProfileInfoField.POS_Y
                .ALLOW_MODIFY = AllowModify.Yes
                .ACTIVE = NullableBool.True
                .IS_PROTECTED = If(aInfoProfileInfoField.IS_PROTECTED = RnD.Common.Enums.ThreeState.NotSpecified, aInfoFieldDefinition.IS_PROTECTED, aInfoProfileInfoField.IS_PROTECTED)
                .MANDATORY = If(aInfoProfileInfoField.MANDATORY = RnD.Common.Enums.ThreeState.NotSpecified, aInfoFieldDefinition.MANDATORY, aInfoProfileInfoField.MANDATORY)
                .HIDDEN = If(aInfoProfileInfoField.HIDDEN = RnD.Common.Enums.ThreeState.NotSpecified, aInfoFieldDefinition.HIDDEN, aInfoProfileInfoField.HIDDEN)
                .DSP_TITLE = If(String.IsNullOrEmpty(aInfoProfileInfoField.DSP_TITLE), aInfoFieldDefinition.DSP_TITLE, aInfoProfileInfoField.DSP_TITLE)
                .COMMENT_REQUIRED = aInfoFieldDefinition.COMMENT_REQUIRED
                .DSP_LEN = Convert.ToDecimal(aInfoProfileInfoField.DSP_LEN, CultureInfo.InvariantCulture)
                .DSP_ROWS = Convert.ToDecimal(aInfoProfileInfoField.DSP_ROWS, CultureInfo.InvariantCulture)
                .DSP_TP = aInfoFieldDefinition.DSP_TP
                ' The text value comes from the definition's default rule, evaluated against the
                ' parent event; see GetInfoFieldDefaultValue.
                .IIVALUE = GetInfoFieldDefaultValue(aInfoFieldDefinition, aInfoCardStub.ParentId, aInfoCardStub.ParentTemplate, aInfoCardStub.ParentTemplateVersion)
                ' IIVALUEF keeps a numeric copy of the value. The definition's IEVALUEF is used
                ' when present; otherwise the text value is parsed with the current culture. Text
                ' such as "12" gives 12, and text that does not parse leaves IIVALUEF unset.
                If aInfoFieldDefinition.IEVALUEF.HasValue Then
                    .IIVALUEF = aInfoFieldDefinition.IEVALUEF
                Else
                    Dim ldlTmpVal As Double
                    If Double.TryParse(.IIVALUE, ldlTmpVal) Then
                        .IIVALUEF = ldlTmpVal
                    End If
                End If
                .CALC_FORMULA = aInfoProfileInfoField.CALC_FORMULA
                .IDENTIFIER = aInfoProfileInfoField.IDENTIFIER
                .RADIO_BUTTON_GROUP = If(String.IsNullOrEmpty(aInfoProfileInfoField.RADIO_BUTTON_GROUP), aInfoFieldDefinition.RADIO_BUTTON_GROUP, aInfoProfileInfoField.RADIO_BUTTON_GROUP)
                ' This check runs before the row is added, so a definition missing LC or
                ' LC_VERSION throws without adding anything to the context.
                If Not aInfoFieldDefinition.LC.HasValue OrElse Not aInfoFieldDefinition.LC_VERSION.HasValue Then
                    Throw New BusinessException(GetTranslatedException("InfoFieldLifeCycle"))
                End If
                ' The version is cached per life cycle id in the session cache. Only a cache miss
                ' asks VersionValidator for the active version, so later fields with the same life
                ' cycle reuse it.
                .LC_VERSION = Session.Cache.LifeCycleVersionCache.GetOrAdd(.LC.Value, Function(value) VersionValidator.GetActiveVersion(Of Global.RnD.Model.EF.RndvLc)(.LC.Value, -1D))
                .WHAT = What.SchedulerEventInfoFieldCreated.GetDescription
                .OverridableParentView = aInfoProfileInfoField
            End With

            ' The row is added before the documents are linked, so the document links can refer to
            ' it.
            Session.Context.RndvSchEvIi.AddFast(Session.Context, ldlRndvSchEvIi)
            If ldlRndvSchEvIi.DSP_TP = DisplayType.LinkedDocument Then
                ' The documents configured on the info profile field are copied onto the new
                ' field. The old list is empty, so all of them count as added and are logged as
                ' CardClassInfoFieldDcConfig.
                Dim lDocuments As List(Of DocumentHeaderDTO) = AssignedDocument.GetDocumentsFromConfigObject(aInfoProfileInfoField.RndvIpIeDc)
                Dim lAdditionalConfigObjectDescKeyValues As New Dictionary(Of String, Object)() From {
                    {"IC_SHORT_DESC", aInfoCardStub.ShortDescription}
                }
                Dim lWhatConverter As New Dictionary(Of DocumentsWhatType, What)() From
                {
                    {DocumentsWhatType.DocumentsAdded, What.CardClassInfoFieldDcConfig},
                    {DocumentsWhatType.DocumentsUpdated, What.InfoFieldDocumentsConfig},
                    {DocumentsWhatType.DocumentsRemoved, What.InfoFieldDcConfig}
                }
                AssignedDocument.UpdateAssignedDocuments(lDocuments, New List(Of DocumentHeaderDTO)(), ldlRndvSchEvIi, lWhatConverter, lAdditionalConfigObjectDescKeyValues)
            End If
            ' The creation event records the definition version the field was built from.
            InsertEvent(ldlRndvSchEvIi, EventType.InfoFieldCreated, New CustomKeyValuePair(Of String, Object)() {New CustomKeyValuePair(Of String, Object)() With {.Key = "IE_VERSION", .Value = ldlRndvSchEvIi.IE_VERSION}})
            Dim ldlSchedulerEventInfoFieldDTO = New InfoFieldFullDTO()
            ' The returned DTO reflects the row as built, including the resolved overrides and
            ' default value.
            ModelAssemblers.SchedulerEventInfoCardAssembler.Map(ldlRndvSchEvIi, ldlSchedulerEventInfoFieldDTO)
            Return ldlSchedulerEventInfoFieldDTO
        End Function

        ''' <summary>
        ''' A missing row raises ArgumentException, not BusinessException.
        ''' </summary>
        Friend Overrides Function UpdateInfoField(aInfoFieldStub As Stubs.InfoFieldStub, aComparisonResult As ComparisonResult) As InfoFieldDTO
            Dim lInfoField = Session.Context.RndvSchEvIi.FindFast(Session.Context, aInfoFieldStub.ParentId, aInfoFieldStub.InfoCard, aInfoFieldStub.InfoCardNodeNumber, aInfoFieldStub.InfoFieldNodeNumber)
            If lInfoField Is Nothing Then
                Throw New ArgumentException(String.Format(CustomConstants.Culture, "Info field which we want to update was not found!"))
            End If
            Dim lNewInfoFieldDto = New InfoFieldDTO()

            ' The comment, value list and lookup pointer are captured before the mappings below
            ' overwrite the stub. The comment becomes the change reason, and the other two feed
            ' the localizable-value update.
            Dim lOldComment As String = aInfoFieldStub.Comment
            Dim lOldValueList As ValueList(Of ValueListBaseDTO) = aInfoFieldStub.ValueList
            Dim lOldLookUpPtr As LookUpPtrIE = aInfoFieldStub.LookUpPtrIe

            ' Starts the merge from the row as stored.
            CustomMapper.Map(lInfoField, lNewInfoFieldDto)

            ' Copies onto that DTO only the properties the comparison found different, so
            ' unchanged properties keep their stored values.
            aComparisonResult.SetObjectDifferenceOnly(lNewInfoFieldDto)

            ' Moving the merged DTO into the stub and then the stub into the row writes the
            ' changes to the tracked entity.
            CustomMapper.Map(lNewInfoFieldDto, aInfoFieldStub)

            CustomMapper.Map(aInfoFieldStub, lInfoField)

            lInfoField.WHY = lOldComment
            ' Section rows and ordinary fields are logged under different What codes.
            If lInfoField.DSP_TP = DisplayType.schedulerEventInfoCardSection Then
                lInfoField.WHAT = What.SchedulerEventInfoCardSectionUpdated.GetDescription()
            Else
                lInfoField.WHAT = What.SchedulerEventInfoFieldUpdated.GetDescription()
            End If
            InsertEvent(lInfoField, EventType.InfoFieldUpdated, New CustomKeyValuePair(Of String, Object)() {New CustomKeyValuePair(Of String, Object)("IE_VERSION", lInfoField.IE_VERSION)})

            ' The returned DTO is rebuilt from the merged stub.
            CustomMapper.Map(aInfoFieldStub, lNewInfoFieldDto)

            ' Localizable values are updated from the pre-update value list, typed by the old
            ' lookup pointer.
            Call InfoCardValueList.UpdateLocalizableValues(lInfoField, lInfoField.RndvIe, lOldValueList, InfoCardValueList.GetValueListType(lOldLookUpPtr), False)

            Return lNewInfoFieldDto
        End Function
#End Region

#Region "Protected Methode"

        ''' <summary>
        ''' The parent event is loaded so that Standard defaults can read one of its properties.
        ''' </summary>
        Protected Overrides Function GetInfoFieldDefaultValue(aInfoFieldDefinition As Global.RnD.Model.EF.RndvIe, aParentId As Decimal, aParentTemplateId As Decimal, aParentTemplateVersion As Decimal) As String
            Dim lAppliedDefaultValue As String = String.Empty
            Dim lCurrentEvent = Session.Context.RndvSchEv.FindFast(Session.Context, aParentId)
            If Not String.IsNullOrEmpty(aInfoFieldDefinition.IEVALUE) Then
                Dim ldlTmpConstNr As Decimal
                Decimal.TryParse(aInfoFieldDefinition.IEVALUE, ldlTmpConstNr)
            End If
            ' Standard reads the event property named by IEVALUE. Fixed uses IEVALUE literally,
            ' except that date types are evaluated as an Oracle date expression and time types
            ' with a value throw NotSupportedException. Undefined leaves the empty string, and any
            ' other type throws BusinessException. The chosen text is then formatted by data type
            ' and format.
            Select Case aInfoFieldDefinition.DEF_VAL_TP
                Case DefaultValueType.Standard
                    lAppliedDefaultValue = lCurrentEvent.GetValueByPropertyName(aInfoFieldDefinition.IEVALUE, False)

                Case DefaultValueType.Fixed
                    If aInfoFieldDefinition.DATA_TP = DataType.DateType AndAlso Not String.IsNullOrEmpty(aInfoFieldDefinition.IEVALUE) Then
                        lAppliedDefaultValue = OracleDateExpressionEvaluator.Evaluate(aInfoFieldDefinition.IEVALUE)
                    ElseIf aInfoFieldDefinition.DATA_TP = DataType.TimeType AndAlso Not String.IsNullOrEmpty(aInfoFieldDefinition.IEVALUE) Then
                        Throw New NotSupportedException()
                    Else
                        lAppliedDefaultValue = aInfoFieldDefinition.IEVALUE
                    End If

                Case DefaultValueType.Undefined

                Case Else
                    Throw New BusinessException(BusinessError.DefValueTp)
            End Select
            Return FormatInfoFieldValue(aInfoFieldDefinition.DATA_TP, aInfoFieldDefinition.FORMAT, lAppliedDefaultValue)
        End Function
#End Region

        ''' <summary>
        ''' Fills the DTO's document lists from the row's linked documents, resolving each by
        ''' document id and version. Links that resolve to Nothing are skipped. When aHeadersOnly is
        ''' set only DocumentHeaders is filled, otherwise only Documents, and the other list is
        ''' replaced by an empty one. Both lists are sorted by Description, and both are empty when
        ''' the row does not exist.
        ''' </summary>
        Friend Overrides Sub AttachDocuments(ByRef lInfoFieldDto As InfoFieldDTO, Optional aHeadersOnly As Boolean = False)
            Dim lRndvSchEvIi As Global.RnD.Model.EF.RndvSchEvIi = Session.Context.RndvSchEvIi.FindFast(Session.Context, lInfoFieldDto.ParentId, lInfoFieldDto.InfoCard, lInfoFieldDto.InfoCardNodeNumber, lInfoFieldDto.InfoFieldNodeNumber)
            Dim lDocuments As List(Of DocumentDTO) = New List(Of DocumentDTO)()
            Dim lDocumentHeaders As List(Of DocumentHeaderDTO) = New List(Of DocumentHeaderDTO)()
            If lRndvSchEvIi IsNot Nothing Then
                If (lRndvSchEvIi.RndvSchEvIiDc IsNot Nothing) Then
                    For Each lRndvSchEvIiDc As Global.RnD.Model.EF.RndvSchEvIiDc In lRndvSchEvIi.RndvSchEvIiDc
                        Dim lDocument As DocumentDTO = Document.GetAssignedDocument(lRndvSchEvIiDc.DC, lRndvSchEvIiDc.DC_VERSION)
                        If lDocument IsNot Nothing Then
                            If aHeadersOnly Then
                                ' Headers are mapped from the full DTO with AutoMapper, so the
                                ' full document is still fetched.
                                Dim lDocumentHeaderDto = Mapper.Map(Of DocumentDTO, DocumentHeaderDTO)(lDocument)
                                lDocumentHeaders.Add(lDocumentHeaderDto)
                            Else
                                lDocuments.Add(lDocument)
                            End If
                        End If
                    Next
                End If
            End If
            ' Both properties are reassigned on every call, so earlier contents of either list are
            ' discarded.
            lInfoFieldDto.Documents = lDocuments.OrderBy(Function(x) x.Description).ToList()
            lInfoFieldDto.DocumentHeaders = lDocumentHeaders.OrderBy(Function(x) x.Description).ToList()
        End Sub
    End Class

End Namespace
