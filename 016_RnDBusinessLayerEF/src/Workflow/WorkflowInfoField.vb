' Manages the info fields that belong to workflow info cards: reading them as DTOs, creating them
' from a layout definition plus profile settings, writing changed properties and linked documents
' back, and copying them from a source workflow. Updates all go through UpdateInternal, which
' compares the new DTO with the old one, writes only the differing properties into the RndvWfIi
' entity, syncs document links for linked-document fields and then logs an update event. When a
' changed value has a referenced object, it is pushed to matching method cells or info fields for
' each SC id linked to the workflow in RndvWfSc. Those ids are cached in a field that Update and
' UpdateInfoFields clear after each call. Helper objects are created lazily on first use and all
' share this instance's Session.
Imports System.Globalization
Imports System.Web.Security.AntiXss
Imports AutoMapper
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Documents
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.EF.ModelAssemblers
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.Worksheet
Imports RnD.BusinessLayer.Interfaces.Workflow
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Common.Model
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Workflow
    Public Class WorkflowInfoField
        Inherits InfoFieldBase
        Implements IWorkflowInfoField

        ''' <summary>
        ''' The session is handed to the base class, and every lazily created helper below is built
        ''' with the same Session, so they all work on one context.
        ''' </summary>
        Public Sub New(aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Created on first access and then kept for the life of this instance, so GetInfoFields
        ''' always reuses one WorkflowInfoCard bound to the current Session.
        ''' </summary>
        Private ReadOnly Property WorkflowInfoCard As WorkflowInfoCard
            Get
                If _mWorkflowInfoCards Is Nothing Then
                    _mWorkflowInfoCards = New WorkflowInfoCard(Session)
                End If
                Return _mWorkflowInfoCards
            End Get
        End Property

        ''' <summary>
        ''' Built without a session. It maps RndvWfIi entities to DTOs (Map(entity)) and stubs back
        ''' onto entities (Map(stub, entity)), which UpdateInfoField relies on.
        ''' </summary>
        Private ReadOnly Property WorkflowInfoFieldAssambler As WorkflowInfoFieldAssembler
            Get
                If _mWorkflowInfoFieldAssembler Is Nothing Then
                    _mWorkflowInfoFieldAssembler = New WorkflowInfoFieldAssembler
                End If

                Return _mWorkflowInfoFieldAssembler
            End Get
        End Property

        ''' <summary>
        ''' Public, unlike the other lazy helpers, but with the same create-once pattern.
        ''' CreateInfoField, CopyInfoFields and GetInfoFields use it for spreadsheet-type fields.
        ''' </summary>
        Public ReadOnly Property SpreadSheetInfoField As WorkflowSpreadSheetInfoField
            Get
                If _mWorkflowSpreadSheetInfoField Is Nothing Then
                    _mWorkflowSpreadSheetInfoField = New WorkflowSpreadSheetInfoField(Session)
                End If
                Return _mWorkflowSpreadSheetInfoField
            End Get
        End Property

        ''' <summary>
        ''' Used only when a changed value is pushed to a method cell. It is created on the first
        ''' such push.
        ''' </summary>
        Private ReadOnly Property SampleMethodCells As SampleMethodCells
            Get
                If _mSampleMethodCells Is Nothing Then
                    _mSampleMethodCells = New SampleMethodCells(Session)
                End If
                Return _mSampleMethodCells
            End Get
        End Property

        ''' <summary>
        ''' Used only when a changed value is pushed to an info field of a linked SC id.
        ''' </summary>
        Private ReadOnly Property SampleInfoField As SampleInfoField
            Get
                If _mSampleInfoField Is Nothing Then
                    _mSampleInfoField = New SampleInfoField(Session)
                End If
                Return _mSampleInfoField
            End Get
        End Property

        ''' <summary>
        ''' Used when creating a fixed-text field that references a workflow, to create the
        ''' worksheet whose id replaces the reference.
        ''' </summary>
        Private ReadOnly Property Worksheet As Worksheet.Worksheet
            Get
                If _mWorksheet Is Nothing Then
                    _mWorksheet = New Worksheet.Worksheet(Session)
                End If
                Return _mWorksheet
            End Get
        End Property

        ''' <summary>
        ''' Used by AttachDocuments to resolve each document link by document id and version.
        ''' </summary>
        Private ReadOnly Property Document As Document
            Get
                If _mDocument Is Nothing Then
                    _mDocument = New Document(Session)
                End If
                Return _mDocument
            End Get
        End Property

        ''' <summary>
        ''' Typed to RndvWfIiDc link rows owned by an RndvWfIi entity. It keeps the document links
        ''' of linked-document fields in step during create, update and copy.
        ''' </summary>
        Private ReadOnly Property AssignedDocument As AssignedDocument(Of Global.RnD.Model.EF.RndvWfIiDc, Global.RnD.Model.EF.RndvWfIi)
            Get
                If _mAssignedDocument Is Nothing Then
                    _mAssignedDocument = New AssignedDocument(Of Global.RnD.Model.EF.RndvWfIiDc, Global.RnD.Model.EF.RndvWfIi)(Session)
                End If

                Return _mAssignedDocument
            End Get
        End Property

#Region "IWorkflowInfoField members"
        ''' <summary>
        ''' No card with this node for the workflow gives an empty result.
        ''' </summary>
        Public Function GetLazy(aSpecId As Decimal, aInfoCardNodeNumber As Decimal, Optional aFetchValueList As Boolean = True) As IQueryable(Of InfoFieldFullDTO) Implements IWorkflowInfoField.GetLazy
            ' Only the workflow id and the card node number are matched, so within a workflow the
            ' node number alone picks the card. If several rows match, the first returned wins.
            Dim lSpecInfoCard = Session.Context.RndvWfIc.FirstOrDefault(Function(lSpIc) lSpIc.WF = aSpecId AndAlso lSpIc.ICNODE = aInfoCardNodeNumber)
            If lSpecInfoCard Is Nothing Then Return New List(Of InfoFieldFullDTO)().AsQueryable()
            ' GetInfoFields has already loaded the fields into a list, so this IQueryable wraps
            ' in-memory data. Any further filtering by the caller runs in memory, not in the
            ' database.
            Return GetInfoFields(lSpecInfoCard, aFetchValueList).AsQueryable()
        End Function

        Public Sub UpdateInfoFieldDocuments(aNewInfoFieldDto As InfoFieldDTO, aOldInfoFieldDto As InfoFieldDTO) Implements IWorkflowInfoField.UpdateInfoFieldDocuments
            ' The field is found by its full key: workflow, card id, card node, field id and field
            ' node. The row must exist, because its card's short description is read on the next
            ' line without a check.
            Dim lInfoField = Session.Context.RndvWfIi.FindFast(Session.Context, aNewInfoFieldDto.ParentId, aNewInfoFieldDto.InfoCard, aNewInfoFieldDto.InfoCardNodeNumber, aNewInfoFieldDto.ID, aNewInfoFieldDto.InfoFieldNodeNumber)
            Dim lParameters As New Dictionary(Of String, Object)
            ' The card's short description is passed as the only parameter to
            ' UpdateAssignedDocuments, next to the event codes.
            lParameters.Add("IC_SHORT_DESC", lInfoField.RndvWfIc.IC_SHORT_DESC)
            ' Each kind of document change (added, updated, removed) maps to the What code logged
            ' for it.
            Dim lEventMessages As New Dictionary(Of DocumentsWhatType, RnD.Common.Enums.What)
            lEventMessages.Add(DocumentsWhatType.DocumentsAdded, RnD.Common.Enums.What.DOCUMENT_ASSIGNED_TO_SPEC_INFOFIELD)
            lEventMessages.Add(DocumentsWhatType.DocumentsUpdated, RnD.Common.Enums.What.DOCUMENT_ASSIGNED_TO_SPEC_INFOFIELD_UPDATED)
            lEventMessages.Add(DocumentsWhatType.DocumentsRemoved, RnD.Common.Enums.What.DOCUMENT_ASSIGNED_TO_SPEC_INFOFIELD_DELETED)
            ' A null old DTO is treated as having no documents. Every header in the new DTO then
            ' counts as added.
            AssignedDocument.UpdateAssignedDocuments(aNewInfoFieldDto.DocumentHeaders, If(aOldInfoFieldDto IsNot Nothing, aOldInfoFieldDto.DocumentHeaders, New List(Of DocumentHeaderDTO)), lInfoField, lEventMessages, lParameters)
        End Sub
#End Region

#Region "Base members Overrides"
        Friend Overrides Sub Update(aNewInfoFieldDTO As InfoFieldDTO, aOldInfoFieldDTO As InfoFieldDTO) Implements IWorkflowInfoField.Update
            ' Clearing the cached SC ids after each update makes the next update query the
            ' workflow's links again. Links made in between are then seen.
            UpdateInternal(aNewInfoFieldDTO, aOldInfoFieldDTO)
            _mReferencedItemIds = Nothing
        End Sub

        Public Sub UpdateInfoFields(aNewInfoFields As IEnumerable(Of InfoFieldDTO), aOldInfoFields As IEnumerable(Of InfoFieldDTO)) Implements IWorkflowInfoField.UpdateInfoFields
            Dim lUpdateSuccess As Boolean = False
            If aNewInfoFields IsNot Nothing AndAlso aOldInfoFields IsNot Nothing Then
                ' New and old entries are paired by position: the first new with the first old,
                ' and so on. A new entry with no old entry at the same index is compared against
                ' Nothing. When either sequence is Nothing, no field is updated.
                For counter = 0 To aNewInfoFields.Count - 1
                    Dim lUpdateInstanceSuccess = UpdateInternal(aNewInfoFields.ElementAtOrDefault(counter), aOldInfoFields.ElementAtOrDefault(counter))
                    ' This is a running logical OR: once one field reports a change, the flag
                    ' stays True. For example, results False, True, False end as True.
                    lUpdateSuccess = If(lUpdateSuccess, True, lUpdateInstanceSuccess)
                Next
            End If

            ' This runs even when either list was Nothing, so the cache is reset on every call.
            _mReferencedItemIds = Nothing
        End Sub

        Private Function UpdateInternal(aNewInfoFieldDTO As InfoFieldDTO, aOldInfoFieldDTO As InfoFieldDTO) As Boolean
            ' The standard properties are compared and written first. Document links are handled
            ' next, and the update event is logged last.
            Dim lUpdateSuccess = UpdateInfoFieldStandardProperties(aNewInfoFieldDTO, aOldInfoFieldDTO)
            ' Documents are synced for every linked-document field, even when the property
            ' comparison found no differences. A document-only change therefore updates links but
            ' does not log WorkflowInfoFieldUpdated here.
            If aNewInfoFieldDTO.DisplayType = DisplayType.LinkedDocument Then
                UpdateInfoFieldDocuments(aNewInfoFieldDTO, aOldInfoFieldDTO)
            End If

            If lUpdateSuccess Then
                ' The entity is re-read by workflow, card node and field node. ParentId,
                ' InfoCardNodeNumber and InfoFieldNodeNumber must all have values, because .Value
                ' is read on each.
                Dim lNewInfoField = Session.Context.RndvWfIi.FirstOrDefault(Function(x) x.WF = aNewInfoFieldDTO.ParentId.Value AndAlso
                                                                                        x.ICNODE = aNewInfoFieldDTO.InfoCardNodeNumber.Value AndAlso
                                                                                        x.IINODE = aNewInfoFieldDTO.InfoFieldNodeNumber.Value)
                InsertEvent(lNewInfoField, EventType.WorkflowInfoFieldUpdated)
            End If
            Return lUpdateSuccess
        End Function

        ''' <summary>
        ''' Returns True only when the comparer reports at least one difference. If there are none,
        ''' nothing is written and nothing is propagated.
        ''' </summary>
        Private Function UpdateInfoFieldStandardProperties(aNewInfoFieldDTO As InfoFieldDTO, aOldInfoFieldDTO As InfoFieldDTO) As Boolean
            'making comparison between old and new objects properties and their new values. Returned array contains only these
            'object properties and values which were changed.
            Dim lResultDifferences = CompareObjectsUtils.GetObjectComparer(GetType(InfoFieldDTO)).Compare(aNewInfoFieldDTO, aOldInfoFieldDTO)
            If lResultDifferences.Differences.Any() Then
                Dim lInfoFieldStub As New InfoFieldStub
                ' The new DTO is copied into a stub, the input shape UpdateInfoField expects.
                ' UpdateInfoField then applies only the listed differences.
                CustomMapper.Map(aNewInfoFieldDTO, lInfoFieldStub)

                UpdateInfoField(lInfoFieldStub, lResultDifferences)
                ' Propagation happens only for fields that point at another object. The check is
                ' repeated inside PropagateValueToReferencedObject.
                If Not String.IsNullOrEmpty(aNewInfoFieldDTO.ReferencedObject) Then
                    PropagateValueToReferencedObject(aNewInfoFieldDTO, lResultDifferences)
                End If

                Return True
            End If

            Return False
        End Function

        Private Sub PropagateValueToReferencedObject(aInfoFieldDTO As InfoFieldFullDTO, aComparisonResult As ComparisonResult)
            If Not String.IsNullOrEmpty(aInfoFieldDTO.ReferencedObject) Then
                ' Only a change to InfoFieldValue is pushed on. A change to, say, the title alone
                ' propagates nothing.
                If aComparisonResult.Differences.Any(Function(d) d.PropertyName.Equals("InfoFieldValue")) Then
                    ' ParentId is the workflow id, and it must have a value. The ids come from the
                    ' per-instance cache, so all fields updated in one UpdateInfoFields call share
                    ' the first query's result.
                    Dim lItemIds = GetItemIds(aInfoFieldDTO.ParentId.Value)
                    For Each itemId In lItemIds
                        ' ReferencedObjectType picks the target. For InfoField, the reference is a
                        ' numeric field id. For MethodCell, it is matched against the cell short
                        ' description. Any other type pushes nothing.
                        Select Case aInfoFieldDTO.ReferencedObjectType
                            Case ObjectType.InfoField
                                PropagateValueToInfoField(aInfoFieldDTO.InfoFieldValue, aInfoFieldDTO.ReferencedObject, itemId)
                            Case ObjectType.MethodCell
                                PropagateValueToMethodCell(aInfoFieldDTO.InfoFieldValue, aInfoFieldDTO.ReferencedObject, itemId)
                        End Select
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' The parent id is used only when the cache is empty. A later call with a different
        ''' workflow id returns the first workflow's list until Update or UpdateInfoFields clears
        ''' it.
        ''' </summary>
        Private Function GetItemIds(aInfoFieldParentId As Decimal) As List(Of Decimal)
            If _mReferencedItemIds Is Nothing Then
                ' Distinct drops repeated SC values, so each target is updated once even when the
                ' workflow links it more than once.
                _mReferencedItemIds = (From w In Session.Context.RndvWfSc
                                       Where w.WF = aInfoFieldParentId
                                       Select s = w.SC).Distinct().ToList()
            End If

            Return _mReferencedItemIds
        End Function

        Private Sub PropagateValueToMethodCell(aValue As String, aReference As String, lItemId As Decimal)
            ' When several cells of the SC share the short description, only the one with the
            ' lowest MENODE, then the lowest CELLNODE, is updated. If none match, nothing happens.
            Dim lMethodCellEntity = Session.Context.RndvScMeCell.Where(Function(lEntity) lEntity.SC = lItemId AndAlso lEntity.CELL_SHORT_DESC.Equals(aReference)).OrderBy(Function(lEntity) lEntity.MENODE).ThenBy(Function(lEntity) lEntity.CELLNODE).Select(Function(lEntity) lEntity).FirstOrDefault
            If Not lMethodCellEntity Is Nothing Then
                Dim lMethodCell = CustomMapper.RndvScMeCell_MeCellDtoCompiled(lMethodCellEntity)
                Dim lMethod = CustomMapper.RndvScMe_DtoCompiled(lMethodCellEntity.RndvScMe)
                ' The value is formatted with the target cell's own Format. The decimal, raw and
                ' string results are stored in ValueF, Value_R and ValueS.
                Dim lFormattedValue = ValueFormatter.FormatResult(Nothing, aValue, lMethodCell.Format)
                lMethodCell.ValueF = lFormattedValue.DecimalValue
                lMethodCell.Value_R = lFormattedValue.RawValue
                lMethodCell.ValueS = lFormattedValue.StringValue
                ' Update receives the changed cell DTO and the completion flag that
                ' CheckAllCellCompleted reports for the cell's method.
                SampleMethodCells.Update(lMethodCell, SampleMethodCells.CheckAllCellCompleted(lMethod).MethodIsCompleted)
            End If
        End Sub

        Private Sub PropagateValueToInfoField(aValue As String, aReference As String, lItemId As Decimal)
            ' The reference must parse as a decimal field id in the current culture. Otherwise
            ' Parse throws, and propagation stops for this and any remaining SC ids.
            Dim lReferenceId As Decimal = Decimal.Parse(aReference)
            ' If the field occurs on several cards of the SC, only the one with the lowest ICNODE,
            ' then the lowest IINODE, is updated.
            Dim lInfoFieldEntity = Session.Context.RndvScIi.Where(Function(lEntity) lEntity.SC = lItemId AndAlso lEntity.II = lReferenceId).OrderBy(Function(lEntity) lEntity.ICNODE).ThenBy(Function(lEntity) lEntity.IINODE).Select(Function(lEntity) lEntity).FirstOrDefault

            If Not lInfoFieldEntity Is Nothing Then
                ' The entity is mapped twice. The first result receives the new value, and the
                ' second is passed unchanged to SampleInfoField.Update as the old state.
                Dim lValue = CustomMapper.RndvScIi_DtoCompiled(lInfoFieldEntity)
                Dim lOldinfoField = CustomMapper.RndvScIi_DtoCompiled(lInfoFieldEntity)
                ' Formatting uses the target field's Format. The decimal result goes to
                ' InfoFieldValueF, and the string result goes to InfoFieldValue.
                Dim lFormattedValue = ValueFormatter.FormatResult(Nothing, aValue, lValue.Format)
                lValue.InfoFieldValueF = lFormattedValue.DecimalValue

                ' Only rich-text targets get the formatted string HTML-encoded before it is
                ' stored. Every other display type stores the formatted string as is.
                If lInfoFieldEntity.DSP_TP.Equals(DisplayType.RichTextBox) Then
                    lValue.InfoFieldValue = SanitizeInfoFieldValue(lFormattedValue.StringValue)
                Else
                    lValue.InfoFieldValue = lFormattedValue.StringValue
                End If

                SampleInfoField.Update(lValue, lOldinfoField)
            End If
        End Sub

        Private Function SanitizeInfoFieldValue(aValue As String) As String
            ' Passing True makes the encoder prefer named entities, so for example "é" is written
            ' as "&eacute;" rather than as a numeric reference.
            Return AntiXssEncoder.HtmlEncode(aValue, True)
        End Function

        Friend Overrides Sub CheckCommentRequired(aInfoFields As List(Of InfoFieldFullDTO), aParentId As Decimal?)
            Throw New NotImplementedException
        End Sub

        ''' <summary>
        ''' Creates Specification info field based on it's profile info field.
        ''' </summary>
        ''' <param name="aInfoCardStub"></param>
        ''' <param name="aInfoFieldDefinition"> Info Field object from the view</param>
        ''' <param name="aInfoProfileInfoField">Info Field which is configured on the profile for the Info Card to which Info Field belongs</param>
        ''' <param name="aInfoFieldNodeNumber">InfoFieldNodeNumber under the InfoCard</param>
        ''' <param name="aInfoFieldDefinitionVersion">Info Field versionf dfine on the LAY Info Field</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Overrides Function CreateInfoField(aInfoCardStub As InfoCardStub, aInfoFieldDefinition As Global.RnD.Model.EF.RndvIe, aInfoProfileInfoField As Global.RnD.Model.EF.RndvIpIe, aInfoFieldNodeNumber As Decimal, aDefaultSettings As Global.RnD.Model.EF.RndvObjects, aInfoFieldDefinitionVersion As Decimal) As InfoFieldFullDTO
            ' A new entity is filled from the definition and the profile row, then extended below.
            ' It is added to the context near the end.
            Dim lInfoField As New Global.RnD.Model.EF.RndvWfIi
            DetermineInfoFieldEntity(lInfoField, aInfoCardStub, aInfoFieldDefinition, aInfoProfileInfoField, aInfoFieldNodeNumber, aInfoFieldDefinitionVersion)

            lInfoField.WHAT = RnD.Common.Enums.What.InfoFieldCreated.GetDescription
            lInfoField.LOG_HS = aDefaultSettings.LOG_HS
            ' The life cycle comes from the definition's SC_LC, falling back to the default
            ' settings' DEF_LC when SC_LC is null.
            lInfoField.LC = If(aInfoFieldDefinition.SC_LC, aDefaultSettings.DEF_LC)
            ' DSP_TP was copied from the definition by DetermineInfoFieldEntity. Linked-document
            ' fields get the profile's documents, and spreadsheet fields get a spreadsheet. Other
            ' display types need no extra setup here.
            Select Case lInfoField.DSP_TP
                Case DisplayType.LinkedDocument
                    Dim lDocumentsAssignedInProfile = AssignedDocument.GetDocumentsFromConfigObject(aInfoProfileInfoField.RndvIpIeDc)
                    Dim lParameters As New Dictionary(Of String, Object)

                    lParameters.Add("IC_SHORT_DESC", aInfoCardStub.ShortDescription)
                    Dim lEventMessages As New Dictionary(Of DocumentsWhatType, RnD.Common.Enums.What)
                    lEventMessages.Add(DocumentsWhatType.DocumentsAdded, RnD.Common.Enums.What.DOCUMENT_CREATED_FOR_INFOFIELD)
                    lEventMessages.Add(DocumentsWhatType.DocumentsUpdated, RnD.Common.Enums.What.DOCUMENT_ASSIGNED_TO_SPEC_INFOFIELD_UPDATED)
                    lEventMessages.Add(DocumentsWhatType.DocumentsRemoved, RnD.Common.Enums.What.DOCUMENT_ASSIGNED_TO_SPEC_INFOFIELD_DELETED)
                    ' The old list is empty, so every document configured on the profile is
                    ' treated as added and logged as DOCUMENT_CREATED_FOR_INFOFIELD.
                    AssignedDocument.UpdateAssignedDocuments(lDocumentsAssignedInProfile, New List(Of DocumentHeaderDTO), lInfoField, lEventMessages, lParameters)
                Case DisplayType.SpreadSheet
                    Dim lSpreadSheet As SpreadSheetDTO = SpreadSheetInfoField.GetConfigurationalInfoFieldObject(aInfoProfileInfoField)
                    ' A spreadsheet configured on the profile field wins. The card stub's
                    ' spreadsheet is used only when the profile gives none.
                    SpreadSheetInfoField.Create(If(lSpreadSheet Is Nothing, aInfoCardStub.SpreadSheet, lSpreadSheet), lInfoField)
            End Select

            ' The reference row is matched on the definition's own IE and VERSION, not on the
            ' aInfoFieldDefinitionVersion parameter.
            Dim lReference = Session.Context.RndvIeReference.FirstOrDefault(Function(i) i.IE = aInfoFieldDefinition.IE AndAlso i.VERSION = aInfoFieldDefinition.VERSION)
            If Not lReference Is Nothing Then
                lInfoField.REFERENCE = lReference.REFERENCE
                lInfoField.OBJECT_TYPE = lReference.OBJECT_TYPE
            End If

            ' For fixed-text fields whose reference is a Workflow, the stored workflow id is
            ' replaced by the id of a newly created worksheet. The worksheet is built from the
            ' active version of that workflow, with empty texts and no task filters.
            If lInfoField.DSP_TP = DisplayType.FixedText Then
                If ObjectType.Workflow.ToString.Equals(lInfoField.OBJECT_TYPE) AndAlso Not String.IsNullOrEmpty(lInfoField.REFERENCE) Then
                    Dim lWorkflowId As Decimal = Decimal.Parse(lInfoField.REFERENCE)
                    Dim lWorkflowVersion As Decimal = VersionValidator.GetActiveVersion(Of Global.RnD.Model.EF.RndvWt)(lWorkflowId, -1D)
                    lInfoField.REFERENCE = Worksheet.CreateWorksheet(lWorkflowId, lWorkflowVersion, String.Empty, String.Empty, New List(Of TaskFilterDTO)).ID.ToString()
                End If
            End If

            'default value is taken from Link info field
            If aInfoFieldDefinition.IEVALUEF.HasValue Then
                lInfoField.IIVALUEF = aInfoFieldDefinition.IEVALUEF
            Else
                ' Without a definition IEVALUEF, the numeric mirror is parsed from IIVALUE with
                ' the current culture. If parsing fails, IIVALUEF keeps what
                ' DetermineInfoFieldEntity set, which came from the same parse.
                Dim lValueF As Double
                If Double.TryParse(lInfoField.IIVALUE, lValueF) Then
                    lInfoField.IIVALUEF = lValueF
                End If
            End If

            ' The entity is added only after all fields, documents and the spreadsheet are set up.
            ' The creation event also records IE_VERSION as an extra key and value.
            Session.Context.RndvWfIi.AddFast(Session.Context, lInfoField)
            InsertEvent(lInfoField, RnD.Common.Enums.EventType.WorkflowInfoFieldCreated, New CustomKeyValuePair(Of String, Object)() With {.Key = "IE_VERSION", .Value = lInfoField.IE_VERSION})

            Dim lInfoFieldDTO As New InfoFieldFullDTO
            ' The returned DTO is the assembler's mapping of the new entity, after every
            ' adjustment above.
            Return WorkflowInfoFieldAssambler.Map(lInfoField)
        End Function

        ''' <summary>
        ''' Creates a new Info Field entity based on Links Iunfo Field definition 
        ''' </summary>
        ''' <param name="aInfoField"> Info Field object from the view</param>
        ''' <param name="aInfoCardStub"></param>
        ''' <param name="aInfoFieldDefinition">Info Field object which is configured on the Laylout level</param>
        ''' <param name="aInfoPofileInfoField">Info Field which is configured on the Profile leve/param>
        ''' <param name="aInfoFieldNodeNumber">InfoFieldNodeNumber under the info card</param>
        ''' <param name="aInfoFieldDefinitionVersion">Info Field version define on the LAY Info Field</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function DetermineInfoFieldEntity(aInfoField As Global.RnD.Model.EF.RndvWfIi, aInfoCardStub As InfoCardStub, aInfoFieldDefinition As Global.RnD.Model.EF.RndvIe, aInfoPofileInfoField As Global.RnD.Model.EF.RndvIpIe, aInfoFieldNodeNumber As Decimal, aInfoFieldDefinitionVersion As Decimal) As Global.RnD.Model.EF.RndvWfIi

            ' The passed entity is filled in place and the same instance is returned. Identity
            ' comes from the card stub and the node number, and II comes from the profile row's
            ' IE.
            aInfoField.IINODE = aInfoFieldNodeNumber
            aInfoField.II_SHORT_DESC = aInfoFieldDefinition.SHORT_DESC
            aInfoField.II = aInfoPofileInfoField.IE
            aInfoField.IE_VERSION = aInfoFieldDefinitionVersion
            aInfoField.WF = aInfoCardStub.ParentId
            aInfoField.IC = aInfoCardStub.ID
            aInfoField.ICNODE = aInfoCardStub.NodeNumber
            aInfoField.POS_X = aInfoPofileInfoField.POS_X
            aInfoField.POS_Y = aInfoPofileInfoField.POS_Y
            ' New fields always start modifiable and inactive, whatever the definition says.
            aInfoField.ALLOW_MODIFY = AllowModify.YES
            aInfoField.ACTIVE = NullableBool.FALSE
            ' Three-state flags take the profile value unless it is Undefined, in which case the
            ' definition's value is used. For example, profile MANDATORY Undefined with definition
            ' Yes gives Yes.
            aInfoField.IS_PROTECTED = If(aInfoPofileInfoField.IS_PROTECTED = ThreeState.Undefined, aInfoFieldDefinition.IS_PROTECTED, aInfoPofileInfoField.IS_PROTECTED)
            aInfoField.MANDATORY = If(aInfoPofileInfoField.MANDATORY = ThreeState.Undefined, aInfoFieldDefinition.MANDATORY, aInfoPofileInfoField.MANDATORY)
            aInfoField.HIDDEN = If(aInfoPofileInfoField.HIDDEN = ThreeState.Undefined, aInfoFieldDefinition.HIDDEN, aInfoPofileInfoField.HIDDEN)
            ' The profile title is used unless it is null or empty, in which case the definition's
            ' title is used.
            aInfoField.DSP_TITLE = If(String.IsNullOrEmpty(aInfoPofileInfoField.DSP_TITLE), aInfoFieldDefinition.DSP_TITLE, aInfoPofileInfoField.DSP_TITLE)
            aInfoField.COMMENT_REQUIRED = aInfoFieldDefinition.COMMENT_REQUIRED
            ' Length and row count are converted with the invariant culture, so the result does
            ' not depend on the server's locale.
            aInfoField.DSP_LEN = Convert.ToDecimal(aInfoPofileInfoField.DSP_LEN, CultureInfo.InvariantCulture)
            aInfoField.DSP_ROWS = Convert.ToDecimal(aInfoPofileInfoField.DSP_ROWS, CultureInfo.InvariantCulture)
            aInfoField.DSP_TP = aInfoFieldDefinition.DSP_TP

            ' The default value is worked out per DEF_VAL_TP. IIVALUEF is set only when that text
            ' parses as a Double in the current culture.
            aInfoField.IIVALUE = GetInfoFieldDefaultValueForSpec(aInfoFieldDefinition, aInfoCardStub.ParentId, aInfoCardStub.ParentTemplate, aInfoCardStub.ParentTemplateVersion)
            Dim lValueF As Double
            If Double.TryParse(aInfoField.IIVALUE, lValueF) Then
                aInfoField.IIVALUEF = lValueF
            End If
            aInfoField.CALC_FORMULA = aInfoPofileInfoField.CALC_FORMULA
            aInfoField.IDENTIFIER = aInfoPofileInfoField.IDENTIFIER
            aInfoField.RADIO_BUTTON_GROUP = aInfoPofileInfoField.RADIO_BUTTON_GROUP

            ' A definition missing LC or LC_VERSION stops creation with a translated
            ' BusinessException, before any life cycle lookup is made.
            If Not aInfoFieldDefinition.LC.HasValue OrElse Not aInfoFieldDefinition.LC_VERSION.HasValue Then
                Throw New BusinessException(GetTranslatedException("InfoFieldLifeCycle"))
            End If

            ' The active version is cached per SC_LC in the session cache. Creating many fields
            ' with the same life cycle then looks the version up only once.
            Dim lLifeCycleVersion As Decimal = Session.Cache.LifeCycleVersionCache.GetOrAdd(aInfoFieldDefinition.SC_LC.Value, Function() VersionValidator.GetActiveVersion(Of Global.RnD.Model.EF.RndvLc)(aInfoFieldDefinition.SC_LC, -1D))
            aInfoField.LC_VERSION = lLifeCycleVersion

            Return aInfoField
        End Function

        Protected Overrides Function GetInfoFieldDefaultValue(aInfoFieldDefinition As Global.RnD.Model.EF.RndvIe, aParentId As Decimal, aParentTemplateId As Decimal, aParentTemplateVersion As Decimal) As String
            Throw New NotImplementedException
        End Function

        ''' <summary>
        ''' The workflow is loaded by aParentId, and its WF_TP and WF_TP_VERSION give the template
        ''' used for area-level attribute defaults.
        ''' </summary>
        Protected Overloads Function GetInfoFieldDefaultValueForSpec(aInfoFieldDefinition As Global.RnD.Model.EF.RndvIe, aParentId As Decimal, aParentTemplateId As Decimal, aParentTemplateVersion As Decimal) As String
            Dim lSpec As Decimal = aParentId
            Dim lDefaultValue As String = String.Empty
            Dim lParentTemplate = Session.Context.RndvWf.FindFast(Session.Context, lSpec)
            Dim lLookupList As Decimal

            ' For attribute defaults, IEVALUE holds the attribute id. A value that is not a
            ' decimal leaves lLookupList at 0.
            If Not String.IsNullOrEmpty(aInfoFieldDefinition.IEVALUE) Then
                Decimal.TryParse(aInfoFieldDefinition.IEVALUE, lLookupList)
            End If

            Select Case aInfoFieldDefinition.DEF_VAL_TP
                Case DefaultValueType.Standard
                    ' For the Standard type, IEVALUE names a property of the workflow entity, and
                    ' that property's value becomes the default.
                    lDefaultValue = lParentTemplate.GetValueByPropertyName(aInfoFieldDefinition.IEVALUE, False)
                Case DefaultValueType.Attribute
                    ' At Area level, the first value by AUSEQ comes from the template's attribute
                    ' rows. At Workfloworrarea level, it comes from the workflow's own attribute
                    ' rows. Any other level leaves the default empty.
                    If aInfoFieldDefinition.DEF_AU_LEVEL = ObjectType.Area.GetDescription Then
                        'unique values for superuser/area.
                        Dim lDefaultValueUvf = (From lUvfrau In Session.Context.RndvWfTpAu
                                                Where lUvfrau.WF_TP = lParentTemplate.WF_TP AndAlso lUvfrau.WF_TP_VERSION = lParentTemplate.WF_TP_VERSION AndAlso lUvfrau.AU = lLookupList
                                                Order By lUvfrau.AUSEQ
                                                Select lUvfrau.VALUE).FirstOrDefault
                        ' A missing or null attribute value becomes an empty string, so formatting
                        ' always receives a non-null string.
                        lDefaultValue = If(String.IsNullOrEmpty(lDefaultValueUvf), String.Empty, lDefaultValueUvf)
                    ElseIf aInfoFieldDefinition.DEF_AU_LEVEL = ObjectType.Workfloworrarea.GetDescription Then
                        'unique values:
                        Dim lDefaultValueUvf = (From lUvspau In Session.Context.RndvWfAu
                                                Where lUvspau.WF = aParentId AndAlso lUvspau.AU = lLookupList
                                                Order By lUvspau.AUSEQ
                                                Select lUvspau.VALUE).FirstOrDefault
                        lDefaultValue = If(String.IsNullOrEmpty(lDefaultValueUvf), String.Empty, lDefaultValueUvf)
                    End If
                Case DefaultValueType.Fixed
                    ' A fixed date default is evaluated as an Oracle-style date expression. Any
                    ' other fixed value is used as the raw IEVALUE, including an empty one.
                    If aInfoFieldDefinition.DATA_TP = DataType.DateType AndAlso Not String.IsNullOrEmpty(aInfoFieldDefinition.IEVALUE) Then
                        lDefaultValue = OracleDateExpressionEvaluator.Evaluate(aInfoFieldDefinition.IEVALUE)
                    ElseIf aInfoFieldDefinition.DATA_TP = DataType.TimeType AndAlso Not String.IsNullOrEmpty(aInfoFieldDefinition.IEVALUE) Then
                        Throw New NotSupportedException
                    Else
                        lDefaultValue = aInfoFieldDefinition.IEVALUE
                    End If
                Case Else
                    ' Any other default value type stops creation with BusinessException.
                    Throw New BusinessException(BusinessError.InvalidNumber)
            End Select

            ' The result is always formatted by the definition's DATA_TP and FORMAT, even when the
            ' default is empty.
            Return FormatInfoFieldValue(aInfoFieldDefinition.DATA_TP, aInfoFieldDefinition.FORMAT, lDefaultValue)
        End Function

        Friend Overrides Function UpdateInfoField(aInfoFieldStub As InfoFieldStub, aComparisonResult As ComparisonResult) As InfoFieldDTO
            ' The field is found by the full five-part key. A missing row raises ArgumentException
            ' before anything is mapped.
            Dim lInfoField = Session.Context.RndvWfIi.FindFast(Session.Context, aInfoFieldStub.ParentId, aInfoFieldStub.InfoCard, aInfoFieldStub.InfoCardNodeNumber, aInfoFieldStub.Id, aInfoFieldStub.InfoFieldNodeNumber)
            If lInfoField Is Nothing Then
                Throw New ArgumentException(String.Format(Constants.CustomConstants.Culture, "Info Field which we want to update was not found!"))
            End If

            ' The current database state is mapped to a DTO. This DTO is the base that the
            ' differences are applied onto.
            Dim lInfoFieldDTO = WorkflowInfoFieldAssambler.Map(lInfoField)
            'we need to take original comment before map,To remove strange blank character added in oracle database.
            Dim lComment = aInfoFieldStub.Comment
            ' The value list and lookup are also captured now, because the mappings below
            ' overwrite the stub.
            Dim lValueList = aInfoFieldStub.ValueList
            Dim lLookUpPtrIe = aInfoFieldStub.LookUpPtrIe
            ' Only the properties listed as differences are copied onto the current-state DTO.
            ' Properties the user did not change keep their database values when the DTO is mapped
            ' onto the entity.
            aComparisonResult.SetObjectDifferenceOnly(lInfoFieldDTO)
            CustomMapper.Map(lInfoFieldDTO, aInfoFieldStub)
            WorkflowInfoFieldAssambler.Map(aInfoFieldStub, lInfoField)
            lInfoField.WHY = lComment
            ' Rich-text fields log RICH_TEXT_INFO_FIELD_UPDATED. Every other display type logs
            ' InfoFieldUpdated.
            lInfoField.WHAT = If(lInfoField.DSP_TP = DisplayType.RichTextBox, RnD.Common.Enums.What.RICH_TEXT_INFO_FIELD_UPDATED.GetDescription, RnD.Common.Enums.What.InfoFieldUpdated.GetDescription)

            ' The stub is mapped back into the DTO, so the returned DTO reflects what was written
            ' to the entity.
            CustomMapper.Map(aInfoFieldStub, lInfoFieldDTO)

            ' Localizable values are updated from the value list captured before mapping, with the
            ' list type derived from the captured lookup.
            InfoCardValueList.UpdateLocalizableValues(lInfoField, lInfoField.RndvIe, lValueList, InfoCardValueList.GetValueListType(lLookUpPtrIe), False)
            lInfoFieldDTO.ParentVersion = aInfoFieldStub.ParentVersion
            Return lInfoFieldDTO
        End Function

        ''' <summary>
        ''' Copy Info Fields which belongs to Info Cards which we want copy. 
        ''' </summary>
        ''' <param name="aInfoCard"></param>
        ''' <param name="aInfoCardNode"></param>
        ''' <param name="aSourceWorkflowId"></param>
        ''' <param name="aWorkflowVersion"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Overrides Function CopyInfoFields(aInfoCard As Decimal, aInfoCardNode As Decimal, aSourceWorkflowId As Decimal, aWorkflowVersion As Decimal) As IEnumerable(Of InfoFieldFullDTO)
            Dim lResult As New List(Of InfoFieldFullDTO)
            ' Source fields are loaded without change tracking, and these detached objects are
            ' reused as the rows added below.
            Dim lSpecInfoCard = Session.Context.RndvWfIi.AsNoTracking.Where(Function(lSpecInfoField) lSpecInfoField.WF = aSourceWorkflowId AndAlso lSpecInfoField.IC = aInfoCard AndAlso lSpecInfoField.ICNODE = aInfoCardNode).ToList
            For Each lInfoField In lSpecInfoCard
                Dim lSpreadSheetInfoField As SpreadSheetDTO = Nothing
                Dim lDocumentHeadersInfoField As List(Of DocumentHeaderDTO) = Nothing
                Dim lParameters As Dictionary(Of String, Object) = Nothing

                If lInfoField.DSP_TP = DisplayType.SpreadSheet Then
                    ' The spreadsheet is read before the field is added, and its ID is cleared.
                    ' The entity's SpreadSheet is also cleared, so the copy is made later, from
                    ' the DTO, by AddOrUpdate.
                    lSpreadSheetInfoField = SpreadSheetInfoField.GetSpreadSheet(lInfoField)
                    lSpreadSheetInfoField.ID = Nothing
                    lInfoField.SpreadSheet = Nothing
                ElseIf lInfoField.DSP_TP = DisplayType.LinkedDocument Then
                    ' Document links and the card's short description are read from the source
                    ' before the copy is added. The source card must exist, because FindFast's
                    ' result is read without a check.
                    Dim lSpecDocs = Session.Context.RndvWfIiDc.Where(Function(x) x.WF = aSourceWorkflowId AndAlso x.IC = aInfoCard AndAlso x.ICNODE = aInfoCardNode AndAlso x.II = lInfoField.II AndAlso x.IINODE = lInfoField.IINODE).ToList()
                    Dim lInfoCardShortDesc = Session.Context.RndvWfIc.FindFast(Session.Context, aSourceWorkflowId, aInfoCard, aInfoCardNode).IC_SHORT_DESC
                    lDocumentHeadersInfoField = AssignedDocument.GetDocumentsFromConfigObject(lSpecDocs)
                    lParameters = New Dictionary(Of String, Object)
                    lParameters.Add("IC_SHORT_DESC", lInfoCardShortDesc)
                End If

                lInfoField.SS = 1000000D
                ' The copy is logged as a creation, with IE_VERSION as an extra key and value.
                lInfoField.WHAT = RnD.Common.Enums.What.InfoFieldCreated.GetDescription
                Session.Context.RndvWfIi.AddFast(Session.Context, lInfoField)
                InsertEvent(lInfoField, EventType.WorkflowInfoFieldCreated, New CustomKeyValuePair(Of String, Object)("IE_VERSION", lInfoField.IE_VERSION))

                Dim lInfoFieldDTO As New InfoFieldFullDTO
                ' The DTO produced by the assembler replaces the empty one created on the line
                ' above.
                lInfoFieldDTO = WorkflowInfoFieldAssambler.Map(lInfoField)

                If lInfoField.DSP_TP = DisplayType.SpreadSheet Then
                    ' The spreadsheet copy is attached after the field is added, because it is
                    ' tied to the new field's DTO.
                    SpreadSheetInfoField.AddOrUpdate(lSpreadSheetInfoField, lInfoFieldDTO)
                    lInfoFieldDTO.SpreadSheet = lSpreadSheetInfoField
                ElseIf lInfoField.DSP_TP = DisplayType.LinkedDocument Then
                    Dim lEventMessages As New Dictionary(Of DocumentsWhatType, RnD.Common.Enums.What)
                    lEventMessages.Add(DocumentsWhatType.DocumentsAdded, RnD.Common.Enums.What.DOCUMENT_CREATED_FOR_INFOFIELD)
                    lEventMessages.Add(DocumentsWhatType.DocumentsUpdated, RnD.Common.Enums.What.DOCUMENT_ASSIGNED_TO_SPEC_INFOFIELD_UPDATED)
                    lEventMessages.Add(DocumentsWhatType.DocumentsRemoved, RnD.Common.Enums.What.DOCUMENT_ASSIGNED_TO_SPEC_INFOFIELD_DELETED)
                    ' The old list is empty, so every document of the source field is assigned to
                    ' the copy as added.
                    AssignedDocument.UpdateAssignedDocuments(lDocumentHeadersInfoField, New List(Of DocumentHeaderDTO), lInfoField, lEventMessages, lParameters)
                End If
                lResult.Add(lInfoFieldDTO)
            Next

            Return Lresult
        End Function
#End Region

        Friend Overrides Sub AttachDocuments(ByRef lInfoFieldDto As InfoFieldDTO, Optional aHeadersOnly As Boolean = False)
            ' Both document lists are always replaced. If the field or its links are missing, both
            ' lists end up empty.
            Dim lInfoField = Session.Context.RndvWfIi.FindFast(Session.Context, lInfoFieldDto.ParentId, lInfoFieldDto.InfoCard, lInfoFieldDto.InfoCardNodeNumber, lInfoFieldDto.ID, lInfoFieldDto.InfoFieldNodeNumber)
            Dim lDocuments As New List(Of DocumentDTO)
            Dim lDocumentHeaders As New List(Of DocumentHeaderDTO)

            If lInfoField IsNot Nothing Then
                If lInfoField.RndvWfIiDc IsNot Nothing Then
                    For Each lDc In lInfoField.RndvWfIiDc
                        ' Each link is resolved by document id and version. Links whose document
                        ' is not found are skipped silently.
                        Dim lAssignedDocument = Document.GetAssignedDocument(lDc.DC, lDc.DC_VERSION)
                        If lAssignedDocument IsNot Nothing Then
                            ' In headers-only mode, documents are mapped to headers with
                            ' AutoMapper and Documents stays empty. Otherwise DocumentHeaders
                            ' stays empty.
                            If aHeadersOnly Then
                                Dim lAssignedDocumentHeader = Mapper.Map(Of DocumentDTO, DocumentHeaderDTO)(lAssignedDocument)
                                lDocumentHeaders.Add(lAssignedDocumentHeader)
                            Else
                                lDocuments.Add(lAssignedDocument)
                            End If
                        End If
                    Next
                End If
            End If

            ' Both lists are sorted by Description, so the order does not depend on the link rows.
            lInfoFieldDto.Documents = lDocuments.OrderBy(Function(x) x.Description).ToList
            lInfoFieldDto.DocumentHeaders = lDocumentHeaders.OrderBy(Function(x) x.Description).ToList
        End Sub

        Public Function GetOverruledInfoFieldDefinition(aIpIe As Global.RnD.Model.EF.RndvIpIe, aVersion As Decimal) As Global.RnD.Model.EF.RndvIe
            ' Delegates to the base class's GetOverruledInfoField unchanged.
            Return GetOverruledInfoField(aIpIe, aVersion)
        End Function

        Friend Function GetInfoFields(aSpecInfoCard As Global.RnD.Model.EF.RndvWfIc, Optional aFetchValueList As Boolean = True) As List(Of InfoFieldFullDTO)
            ' All fields of the card are matched by workflow, card id and card node, and loaded
            ' into memory at once.
            Dim lSpecInfoFields = Session.Context.RndvWfIi.Where(Function(infoField) infoField.WF = aSpecInfoCard.WF AndAlso
                                                                                 infoField.IC = aSpecInfoCard.IC AndAlso
                                                                                 infoField.ICNODE = aSpecInfoCard.ICNODE).ToList()

            Dim lSpecInfoFieldDTOs As New List(Of InfoFieldFullDTO)
            For Each lSpecInfoField In lSpecInfoFields
                Dim lInfoFieldDto = WorkflowInfoFieldAssambler.Map(lSpecInfoField)
                ' Spreadsheet data is loaded only for spreadsheet fields. Other fields leave
                ' SpreadSheet as the assembler set it.
                If lInfoFieldDto.DisplayType = DisplayType.SpreadSheet Then
                    lInfoFieldDto.SpreadSheet = SpreadSheetInfoField.GetSpreadSheet(lSpecInfoField)
                End If
                lSpecInfoFieldDTOs.Add(lInfoFieldDto)
            Next

            ' Additional properties are filled for the whole list before value lists are filled.
            ' Passing aFetchValueList False skips the value lists only.
            WorkflowInfoCard.PopulateAdditionalInfofieldProperties(lSpecInfoFieldDTOs)

            If aFetchValueList Then
                WorkflowInfoCard.FillValueList(lSpecInfoFieldDTOs)
            End If

            Return lSpecInfoFieldDTOs
        End Function

#Region "Private properties"
        Private _mWorkflowSpreadSheetInfoField As WorkflowSpreadSheetInfoField = Nothing
        Private _mWorkflowInfoCards As WorkflowInfoCard = Nothing
        Private _mSampleMethodCells As SampleMethodCells = Nothing
        Private _mSampleInfoField As SampleInfoField = Nothing
        Private _mWorksheet As Worksheet.Worksheet = Nothing
        Private _mDocument As Document = Nothing
        Private _mWorkflowInfoFieldAssembler As WorkflowInfoFieldAssembler
        ''' <summary>
        ''' Nothing means the SC ids have not been loaded yet. Update and UpdateInfoFields reset it
        ''' after every call.
        ''' </summary>
        Private _mReferencedItemIds As List(Of Decimal)
        Private _mAssignedDocument As AssignedDocument(Of Global.RnD.Model.EF.RndvWfIiDc, Global.RnD.Model.EF.RndvWfIi)
#End Region

    End Class
End Namespace
