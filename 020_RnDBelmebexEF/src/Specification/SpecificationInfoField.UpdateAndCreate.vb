' Reads, updates and creates the info fields of a specification version. The read methods query
' info cards and their items, map each item to a full DTO through the assembler, and then add
' component-list data with SetComponentListInformation. Update first compares the standard
' properties. It then hands the work to the bill-of-material handler and to one handler chosen by
' display type, and records an update event only if some part reported a change.
' CreateInfoFieldEntity builds a new item record from a definition and a profile entry, creates
' the children its display type needs, adds the record to the context and records a creation
' event.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Belmebex.EF.ComponentList
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods


Namespace Specification
    Partial Public Class SpecificationInfoField
        Inherits InfoFieldBase(Of SpecificationInfoCardRecord, SpecificationInfoItemRecord, SpecificationInfoItemLayoutRecord)
        Implements BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationInfoField, BusinessLayer.Interfaces.Common.IComparable

#Region "Acquire infofield(s)"
        ''' <summary>
        ''' Only items with the ComponentList display type are kept, ordered by their card's node
        ''' number, and the result is an empty list when the version has none.
        ''' </summary>
        Public Function GetComponentListInfoFields(aSpecId As Decimal, aVersion As Decimal) As IQueryable(Of InfoFieldFullDTO)
            Dim lListOfInfoFields = New List(Of InfoFieldFullDTO)
            Dim lInfoFields = From lSpIc In Session.Context.RndvSpIc.Where(Function(lSpIc) lSpIc.SP = aSpecId AndAlso lSpIc.SP_VERSION = aVersion)
                              From lSpIi In lSpIc.RndvSpIis
                              Where lSpIi.DSP_TP = DisplayType.ComponentList
                              Order By lSpIc.ICNODE
                              Select lSpIc, lSpIi

            ' ToList runs the query once, so the assembler and SetComponentListInformation below
            ' work on loaded records rather than inside the database query.
            Dim lInfoFieldsDto = lInfoFields.Select(Function(lInfoField) New With {.InfoField = lInfoField.lSpIi, .InfoCard = lInfoField.lSpIc}).ToList()
            If lInfoFieldsDto IsNot Nothing AndAlso lInfoFieldsDto.Any() Then
                For Each lInfoField In lInfoFieldsDto
                    Dim lInfoFieldDto = SpecificationInfoFieldAssambler.Map(lInfoField.InfoField)
                    SetComponentListInformation(lInfoFieldDto, lInfoField.InfoCard, lInfoField.InfoField)
                    lListOfInfoFields.Add(lInfoFieldDto)
                Next
            End If

            ' AsQueryable wraps the in-memory list, so any further LINQ a caller applies runs in
            ' memory, not in the database.
            Return lListOfInfoFields.AsQueryable()
        End Function

        ''' <summary>
        ''' Finds the card by its full key, then the item on that card by node number and id, and
        ''' returns Nothing if either is missing; the item's display type is not checked here.
        ''' </summary>
        Public Function GetComponentListInfoField(aSpecId As Decimal, aVersion As Decimal, aInfoFieldId As Decimal, aInfoFieldNode As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal) As InfoFieldFullDTO Implements RnD.BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationInfoField.GetComponentListInfoField
            Dim lInfoCard As SpecificationInfoCardRecord = Session.Context.RndvSpIc.FindFast(Session.Context, aSpecId, aVersion, aInfoCardId, aInfoCardNode)
            If lInfoCard Is Nothing Then Return Nothing
            Dim lInfoField As SpecificationInfoItemRecord = lInfoCard.RndvSpIis.FirstOrDefault(Function(lField) lField.IINODE = aInfoFieldNode AndAlso lField.II = aInfoFieldId)
            If lInfoField IsNot Nothing Then
                Dim lInfoFieldFullDto = SpecificationInfoFieldAssambler.Map(lInfoField)
                SetComponentListInformation(lInfoFieldFullDto, lInfoCard, lInfoField)
                Return lInfoFieldFullDto
            End If
            Return Nothing
        End Function

#End Region

#Region "Update infofield(s)"

        Friend Overrides Sub Update(aNewInfoFieldDTO As InfoFieldDTO, aOldInfoFieldDTO As InfoFieldDTO) Implements RnD.BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationInfoField.Update
            Dim lIsAnyPropertyChanged = False
            ' The flag starts from the standard-property comparison, and each later step can only
            ' turn it on, never off.
            lIsAnyPropertyChanged = Me.UpdateInfoFieldStandardProperties(aNewInfoFieldDTO, aOldInfoFieldDTO)

            ' Update bill of material 
            If aNewInfoFieldDTO IsNot Nothing AndAlso aOldInfoFieldDTO IsNot Nothing Then
                ' The bill of material is updated for every display type whenever both DTOs are
                ' present.
                Dim lBomPropertiesChanged = Me.BoM.UpdateBillOfMaterial(aNewInfoFieldDTO.BillOfMaterial, aOldInfoFieldDTO.BillOfMaterial)
                lIsAnyPropertyChanged = If(lIsAnyPropertyChanged = True, True, lBomPropertiesChanged)
            End If

            ' At most one of these branches runs, chosen by the new display type. The parameter
            ' and component-list branches need the old DTO, while the spreadsheet and document
            ' branches also run when it is Nothing.
            If aNewInfoFieldDTO.DisplayType = DisplayType.ParameterProfileGrid AndAlso aOldInfoFieldDTO IsNot Nothing Then
                Dim lParameterSpecSetPropertiesChanged As Boolean = Me.SpecificationParameterSpecSet.Update(aNewInfoFieldDTO.ParameterSpecSetGrid, aOldInfoFieldDTO.ParameterSpecSetGrid, aNewInfoFieldDTO)
                lIsAnyPropertyChanged = lIsAnyPropertyChanged Or lParameterSpecSetPropertiesChanged
            ElseIf aNewInfoFieldDTO.DisplayType = DisplayType.ComponentList AndAlso aOldInfoFieldDTO IsNot Nothing Then
                Dim lComponentListChenged = Me.InfoFieldComponentList.UpdateComponents(aNewInfoFieldDTO, aNewInfoFieldDTO.ComponentList, aOldInfoFieldDTO.ComponentList)
                lIsAnyPropertyChanged = lIsAnyPropertyChanged Or lComponentListChenged
            ElseIf aNewInfoFieldDTO.DisplayType = DisplayType.SpreadSheet Then
                ' AddOrUpdate is always called, but OrElse skips CheckIfSpreadsheetWasUpdated once
                ' an earlier step has already set the flag.
                Me.SpreadSheetInfoField.AddOrUpdate(aNewInfoFieldDTO.SpreadSheet, aNewInfoFieldDTO, Nothing)
                lIsAnyPropertyChanged = lIsAnyPropertyChanged OrElse Me.CheckIfSpreadsheetWasUpdated(aNewInfoFieldDTO)

            ElseIf aNewInfoFieldDTO.DisplayType = DisplayType.DocumentListView Then
                Dim lDocumentsPropertiesChanged As Boolean = Me.UpdateInfoFieldDocuments(aNewInfoFieldDTO, aOldInfoFieldDTO)
                lIsAnyPropertyChanged = If(lIsAnyPropertyChanged = True, True, lDocumentsPropertiesChanged)
            End If

            ' The event is tied to the stored item found by parent id, version, card, card node
            ' and field node; each of these nullable values must be set, because .Value throws
            ' otherwise.
            If lIsAnyPropertyChanged Then
                Dim lEntity = Me.Session.Context.RndvSpIi.FindFast(Me.Session.Context, aNewInfoFieldDTO.ParentId.Value, aNewInfoFieldDTO.ParentVersion.Value, aNewInfoFieldDTO.InfoCard.Value, aNewInfoFieldDTO.InfoCardNodeNumber.Value, aNewInfoFieldDTO.InfoFieldNodeNumber.Value)
                Me.InsertEvent(lEntity, EventType.SpecificationInfoFieldUpdated)
            End If
        End Sub

        ''' <summary>
        ''' New and old fields are paired by position. For example, with three new and two old
        ''' fields, the third new field is updated against an old value of Nothing, and old fields
        ''' beyond the count of new fields are ignored.
        ''' </summary>
        Public Sub UpdateInfoFields(aNewInfoFields As IEnumerable(Of InfoFieldDTO), aOldInfoFields As IEnumerable(Of InfoFieldDTO)) Implements RnD.BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationInfoField.UpdateInfoFields
            If aNewInfoFields IsNot Nothing AndAlso aOldInfoFields IsNot Nothing Then
                For i As Integer = 0 To aNewInfoFields.Count - 1
                    Me.Update(aNewInfoFields.ElementAtOrDefault(i), aOldInfoFields.ElementAtOrDefault(i))
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns True only when the comparer finds a difference. In that case the new values are
        ''' copied into a stub, and the comparison result is passed on so that UpdateInfoField gets
        ''' the list of differences.
        ''' </summary>
        Private Function UpdateInfoFieldStandardProperties(aNewInfoFieldDTO As InfoFieldDTO, aOldInfoFieldDTO As InfoFieldDTO) As Boolean
            Dim lComparer = CompareObjectsUtils.GetObjectComparer(GetType(InfoFieldDTO))
            Dim lComparisonResult = lComparer.Compare(aNewInfoFieldDTO, aOldInfoFieldDTO)

            ' Update standard properties
            If lComparisonResult.Differences.Any() Then
                Dim lInfoField As New InfoFieldStub()
                CustomMapper.Map(aNewInfoFieldDTO, lInfoField)
                ' ParentVersion is set from the DTO explicitly after mapping; .Value throws if the
                ' new DTO has no version.
                lInfoField.ParentVersion = aNewInfoFieldDTO.ParentVersion.Value
                UpdateInfoField(lInfoField, lComparisonResult)
                Return True
            End If

            Return False
        End Function

#End Region

#Region "UTILITY METHODS"

        ''' <summary>
        ''' Specification info fields do not support this check, and any call throws
        ''' NotImplementedException.
        ''' </summary>
        Friend Overrides Sub CheckCommentRequired(aInfoFields As List(Of InfoFieldFullDTO), aParentId As Decimal?)
            Throw New NotImplementedException
        End Sub


#End Region

#Region "Add Info Field"

        Friend Overrides Function CreateInfoField(aInfoCardStub As InfoCardStub, aInfoFieldDefinition As RndvIe, aInfoProfileInfoField As RndvIpIe, aInfoFieldNodeNumber As Decimal, aDefaultSettings As RndvObjects, aInfoFieldDefinitionVersion As Decimal) As InfoFieldFullDTO
            ' Creating the entity already adds it to the context and records the creation event,
            ' so this method only maps the stored record to a DTO.
            Dim lInfoFieldEntity As SpecificationInfoItemRecord = CreateInfoFieldEntity(aInfoCardStub, aInfoFieldDefinition, aInfoProfileInfoField, aInfoFieldNodeNumber, aDefaultSettings, aInfoFieldDefinitionVersion)
            Dim lInfoField = New InfoFieldFullDTO()
            lInfoField = SpecificationInfoFieldAssambler.Map(lInfoFieldEntity)
            Return lInfoField
        End Function

        ''' <summary>
        ''' The record gets its base values from DetermineInfoFieldEntity, then the defaults and
        ''' type-specific children below, and is added to the context before the bill-of-material
        ''' layout and the event.
        ''' </summary>
        Public Function CreateInfoFieldEntity(aInfoCardStub As InfoCardStub, aInfoFieldDefinition As RndvIe, aInfoProfileInfoField As RndvIpIe, aInfoFieldNodeNumber As Decimal, aDefaultSettings As RndvObjects, aInfoFieldDefinitionVersion As Decimal) As SpecificationInfoItemRecord
            Dim lInfoField = New SpecificationInfoItemRecord()

            Me.DetermineInfoFieldEntity(lInfoField, aInfoCardStub, aInfoFieldDefinition, aInfoProfileInfoField, aInfoFieldNodeNumber, aInfoFieldDefinitionVersion, True)
            lInfoField.WHAT = What.SpecificationInfoField.GetDescription()
            lInfoField.LOG_HS = aDefaultSettings.LOG_HS
            ' The definition's SC_LC wins when it has a value, and the default setting's DEF_LC is
            ' used otherwise.
            lInfoField.LC = If(Not aInfoFieldDefinition.SC_LC.HasValue, aDefaultSettings.DEF_LC, aInfoFieldDefinition.SC_LC)

            ' Link the overridable view from the profile
            lInfoField.OverridableParentView = aInfoProfileInfoField

            ' The display type set by DetermineInfoFieldEntity decides which child data is created
            ' from the profile entry.
            Select Case lInfoField.DSP_TP
                Case DisplayType.ParameterProfileGrid
                    Me.SpecificationParameterSpecSet.CreateInfoFieldParameterSpecSet(aInfoProfileInfoField, lInfoField)
                Case DisplayType.SpreadSheet
                    Dim lConfigurableSpreadSheet = SpreadSheetInfoField.GetConfigurationalInfoFieldObject(aInfoProfileInfoField)
                    ' A spreadsheet configured on the profile entry is preferred, and the info
                    ' card stub's spreadsheet is the fallback.
                    SpreadSheetInfoField.Create(If(lConfigurableSpreadSheet Is Nothing, aInfoCardStub.SpreadSheet, lConfigurableSpreadSheet), lInfoField)

                Case DisplayType.DocumentListView
                    ' Documents configured on the profile entry are assigned to the new field,
                    ' with an empty list as the second collection. Each document kind is mapped to
                    ' its What value, and the card's short description is supplied as the
                    ' IC_SHORT_DESC constant.
                    Dim lAssignedDocuments = Me.AssignedDocument.GetDocumentsFromConfigObject(aInfoProfileInfoField.RndvIpIeDc)
                    Dim lConstants = New Dictionary(Of String, Object)() From {
                        {"IC_SHORT_DESC", aInfoCardStub.ShortDescription}
                    }
                    Dim lWhats = New Dictionary(Of DocumentsWhatType, What)() From {
                                {DocumentsWhatType.ATTACHEDDOCUMENT, What.InfoFieldAttachedDocument},
                                {DocumentsWhatType.ESNOUTPUTDOCUMENTS, What.EsnMergedDocument},
                                {DocumentsWhatType.SIMPLEDOCUMENTS, What.InfoFieldSimpleDocument}
                            }
                    Me.AssignedDocument.UpdateAssignedDocuments(lAssignedDocuments, New List(Of DocumentHeaderDTO)(), lInfoField, lWhats, lConstants)
            End Select

            ' Both bill-of-material and parameter-grid fields get formulas from the profile entry,
            ' so a parameter grid gets its spec set and its formulas.
            If lInfoField.DSP_TP = DisplayType.BillOfMaterial Or lInfoField.DSP_TP = DisplayType.ParameterProfileGrid Then
                Me.InfoFieldFormulas.CreateInfoFieldFormulas(aInfoProfileInfoField, lInfoField)
            End If

            Dim lTryParse As Double

            ' The numeric value comes from the definition's IEVALUEF when set; otherwise IIVALUE
            ' is parsed with the current culture, so "12.5" gives 12.5 under an invariant-style
            ' culture, and text that does not parse leaves IIVALUEF unset.
            If aInfoFieldDefinition.IEVALUEF.HasValue Then
                lInfoField.IIVALUEF = aInfoFieldDefinition.IEVALUEF
            ElseIf Double.TryParse(lInfoField.IIVALUE, lTryParse) Then
                lInfoField.IIVALUEF = lTryParse
            End If

            Session.Context.RndvSpIi.AddFast(Session.Context, lInfoField)

            ' Layout and width for bill-of-material fields are set only after the record has been
            ' added to the context.
            If lInfoField.DSP_TP = DisplayType.BillOfMaterial Then
                SetBomInfoFieldLayoutAndWidth(lInfoField)
            End If

            ' The creation event carries the definition version as IE_VERSION.
            InsertEvent(lInfoField, EventType.SpecificationInfoFieldCreated, {New CustomKeyValuePair(Of String, Object) With {.Key = "IE_VERSION", .Value = lInfoField.IE_VERSION}})
            Return lInfoField
        End Function

#End Region

    End Class

End Namespace
