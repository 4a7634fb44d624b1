Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.WorkspaceManagement.Model
Imports RnD.BusinessLayer.Interfaces.Model.Launchpad
Imports RnD.BusinessLayer.Interfaces.Model.SiteManagement
Imports RnD.BusinessLayer.Interfaces.SCC.Model
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model.ParameterGroup

Partial Public Class DeepCopy

#Region "Copy"
	''' <summary>
	''' Copies the specified source.
	''' </summary>
	''' <param name="source">The source.</param>
	''' <param name="target">The target.</param>
	''' <returns>IBaseDTO.</returns>
	Public Shared Function Copy(ByVal source As Global.RnD.Common.Interfaces.IBaseDTO, ByVal target As Global.RnD.Common.Interfaces.IBaseDTO) As Global.RnD.Common.Interfaces.IBaseDTO
		' Sends source to the Copy overload for its runtime type. Each branch casts to a
		' concrete type, and that static type picks the overload at compile time. The
		' overload's result is returned as IBaseDTO. A null source and a source of a type not
		' listed here both return Nothing, so a caller cannot tell those two cases apart from
		' the result.
		If source Is Nothing Then Return Nothing
		' This is the runtime type, not the declared IBaseDTO, so a subclass passed as
		' IBaseDTO is still matched. It is read once and reused by every test below.
		Dim sourceType As Type = source.GetType()
		' IsAssignableFrom is true for the type itself, for any class derived from it, and for
		' any class implementing it if it is an interface. So the first matching branch wins
		' and order is part of the rule. A type listed below another type it derives from or
		' implements can never reach its own branch. For example, if some class X derived from
		' RequestFullDTO and had its own branch further down, an X source would still be
		' copied here by the RequestFullDTO routine.
		If GetType(Model.RequestFullDTO).IsAssignableFrom(sourceType) Then
			' DirectCast of a null target gives Nothing, so a call with no target is allowed.
			' A non-null target of a different type throws InvalidCastException. That check
			' happens only after source has matched, so mismatched pairs fail here rather than
			' returning Nothing. A new empty Integer array is built on every call, so no call
			' shares that argument with another.
			Return Copy(DirectCast(source, Model.RequestFullDTO), DirectCast(target, Model.RequestFullDTO), New Integer() {})
		ElseIf GetType(Model.RequestHeaderDTO).IsAssignableFrom(sourceType) Then
			' Because three arguments are passed, overload resolution can only pick a Copy
			' overload that has a third parameter. So this call can never bind back to this
			' two-parameter IBaseDTO dispatcher and loop, and the same holds for every branch
			' below. An Integer array given to a ParamArray parameter is passed as the array
			' itself, not wrapped in an outer array.
			Return Copy(DirectCast(source, Model.RequestHeaderDTO), DirectCast(target, Model.RequestHeaderDTO), New Integer() {})
		ElseIf GetType(Model.RequestGridRowDTO).IsAssignableFrom(sourceType) Then
			' The three Request tests run Full, Header, GridRow. A source that passes more than
			' one of them is always taken by the earliest, so reordering these three changes which
			' overload copies it.
			Return Copy(DirectCast(source, Model.RequestGridRowDTO), DirectCast(target, Model.RequestGridRowDTO), New Integer() {})
		ElseIf GetType(Model.ProtocolConditionSetDTO).IsAssignableFrom(sourceType) Then
			' Only the relative order of types that are assignable to one another affects the
			' result. ProtocolConditionSetDTO and ProtocolConditionSetConditionDTO, which is
			' tested near the end, matter to each other only if one is assignable to the other.
			Return Copy(DirectCast(source, Model.ProtocolConditionSetDTO), DirectCast(target, Model.ProtocolConditionSetDTO), New Integer() {})
		ElseIf GetType(Model.HistoryDetailsDTO).IsAssignableFrom(sourceType) Then
			' HistoryDetailsDTO is tested long before HistoryDTO. The gap between two tests has no
			' effect of its own; only which of two related types comes first decides the routine.
			Return Copy(DirectCast(source, Model.HistoryDetailsDTO), DirectCast(target, Model.HistoryDetailsDTO), New Integer() {})
		ElseIf GetType(Model.EquipmentTypeLinkDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.EquipmentTypeLinkDTO), DirectCast(target, Model.EquipmentTypeLinkDTO), New Integer() {})
		ElseIf GetType(Model.RequestClassHierarchyDTO).IsAssignableFrom(sourceType) Then
			' Each test calls IsAssignableFrom on a fixed Type against the same sourceType. The
			' cost of a call therefore grows with how far down its type is listed, since every
			' earlier test runs and fails first.
			Return Copy(DirectCast(source, Model.RequestClassHierarchyDTO), DirectCast(target, Model.RequestClassHierarchyDTO), New Integer() {})
		ElseIf GetType(Model.EventTemplateFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.EventTemplateFullDTO), DirectCast(target, Model.EventTemplateFullDTO), New Integer() {})
		ElseIf GetType(Model.EventTemplateHeaderDTO).IsAssignableFrom(sourceType) Then
			' For event templates the Full test precedes the Header test, as it does for requests.
			Return Copy(DirectCast(source, Model.EventTemplateHeaderDTO), DirectCast(target, Model.EventTemplateHeaderDTO), New Integer() {})
		ElseIf GetType(Model.CustomFunctionDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.CustomFunctionDTO), DirectCast(target, Model.CustomFunctionDTO), New Integer() {})
		ElseIf GetType(Model.StudyHeaderDTO).IsAssignableFrom(sourceType) Then
			' For studies the Header test comes before the Full test, the reverse of the Request
			' and EventTemplate pairs above. Check the order of each pair on its own when editing
			' rather than assuming one pattern holds throughout.
			Return Copy(DirectCast(source, Model.StudyHeaderDTO), DirectCast(target, Model.StudyHeaderDTO), New Integer() {})
		ElseIf GetType(Model.StudyFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.StudyFullDTO), DirectCast(target, Model.StudyFullDTO), New Integer() {})
		ElseIf GetType(Model.ProtocolCellInfoProfileDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ProtocolCellInfoProfileDTO), DirectCast(target, Model.ProtocolCellInfoProfileDTO), New Integer() {})
		ElseIf GetType(Model.FileTypeDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.FileTypeDTO), DirectCast(target, Model.FileTypeDTO), New Integer() {})
		ElseIf GetType(Model.WorkflowTemplateHeaderDTO).IsAssignableFrom(sourceType) Then
			' WorkflowTemplate types are tested Header then Full. The WorkflowTemplateInfoProfile
			' types appear only at the very end of the chain.
			Return Copy(DirectCast(source, Model.WorkflowTemplateHeaderDTO), DirectCast(target, Model.WorkflowTemplateHeaderDTO), New Integer() {})
		ElseIf GetType(Model.WorkflowTemplateFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.WorkflowTemplateFullDTO), DirectCast(target, Model.WorkflowTemplateFullDTO), New Integer() {})
		ElseIf GetType(Model.WellDTO).IsAssignableFrom(sourceType) Then
			' WellDTO is tested before the PlateTypeWell types and long before WellTypeDTO and
			' PlateWellDto. Each of those is a separate test with its own overload.
			Return Copy(DirectCast(source, Model.WellDTO), DirectCast(target, Model.WellDTO), New Integer() {})
		ElseIf GetType(Model.PlateTypeWellDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.PlateTypeWellDTO), DirectCast(target, Model.PlateTypeWellDTO), New Integer() {})
		ElseIf GetType(Model.PlateTypeWellCellDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.PlateTypeWellCellDTO), DirectCast(target, Model.PlateTypeWellCellDTO), New Integer() {})
		ElseIf GetType(Model.ParameterSpecSetGridDTO).IsAssignableFrom(sourceType) Then
			' ParameterSpecSetGridDTO is tested well before ParameterSpecSetDTO. If the grid type
			' were assignable to the other, this earlier test would be the one that catches it.
			Return Copy(DirectCast(source, Model.ParameterSpecSetGridDTO), DirectCast(target, Model.ParameterSpecSetGridDTO), New Integer() {})
		ElseIf GetType(Model.PPSGGridSpecificationDTO).IsAssignableFrom(sourceType) Then
			' The three PPSGGrid types are tested Specification, Request, Full. The ParameterPPSG
			' types further down keep that same order.
			Return Copy(DirectCast(source, Model.PPSGGridSpecificationDTO), DirectCast(target, Model.PPSGGridSpecificationDTO), New Integer() {})
		ElseIf GetType(Model.PPSGGridRequestDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.PPSGGridRequestDTO), DirectCast(target, Model.PPSGGridRequestDTO), New Integer() {})
		ElseIf GetType(Model.PPSGGridFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.PPSGGridFullDTO), DirectCast(target, Model.PPSGGridFullDTO), New Integer() {})
		ElseIf GetType(Model.ComponentListFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ComponentListFullDTO), DirectCast(target, Model.ComponentListFullDTO), New Integer() {})
		ElseIf GetType(Model.BillOfMaterialImplosionItemDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.BillOfMaterialImplosionItemDTO), DirectCast(target, Model.BillOfMaterialImplosionItemDTO), New Integer() {})
		ElseIf GetType(Model.SampleFullDTO).IsAssignableFrom(sourceType) Then
			' Sample types are tested Full, GridRow, Header, so the Header test is the last of the
			' three to be tried.
			Return Copy(DirectCast(source, Model.SampleFullDTO), DirectCast(target, Model.SampleFullDTO), New Integer() {})
		ElseIf GetType(Model.SampleGridRowDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.SampleGridRowDTO), DirectCast(target, Model.SampleGridRowDTO), New Integer() {})
		ElseIf GetType(Model.SampleHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.SampleHeaderDTO), DirectCast(target, Model.SampleHeaderDTO), New Integer() {})
		ElseIf GetType(Model.AttributeDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.AttributeDTO), DirectCast(target, Model.AttributeDTO), New Integer() {})
		ElseIf GetType(Model.ParameterHeaderDTO).IsAssignableFrom(sourceType) Then
			' Parameter types are tested Header then Full, the reverse of the Sample order just
			' above.
			Return Copy(DirectCast(source, Model.ParameterHeaderDTO), DirectCast(target, Model.ParameterHeaderDTO), New Integer() {})
		ElseIf GetType(Model.ParameterFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ParameterFullDTO), DirectCast(target, Model.ParameterFullDTO), New Integer() {})
		ElseIf GetType(Model.DocumentHeaderDTO).IsAssignableFrom(sourceType) Then
			' Document types are tested Header, then DocumentDTO, then AssignedDocumentDTO.
			' ParameterDocumentDTO and the DocumentType tests come later as separate branches.
			Return Copy(DirectCast(source, Model.DocumentHeaderDTO), DirectCast(target, Model.DocumentHeaderDTO), New Integer() {})
		ElseIf GetType(Model.DocumentDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.DocumentDTO), DirectCast(target, Model.DocumentDTO), New Integer() {})
		ElseIf GetType(Model.AssignedDocumentDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.AssignedDocumentDTO), DirectCast(target, Model.AssignedDocumentDTO), New Integer() {})
		ElseIf GetType(Model.InputOutputIdentifierDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.InputOutputIdentifierDTO), DirectCast(target, Model.InputOutputIdentifierDTO), New Integer() {})
		ElseIf GetType(Model.WorkspaceHeaderDTO).IsAssignableFrom(sourceType) Then
			' WorkspaceHeaderDTO is tested here, while WorkspaceFullDTO is tested much further
			' down and WorkspaceObjectDTO almost at the end. Each needs its own matching overload.
			Return Copy(DirectCast(source, Model.WorkspaceHeaderDTO), DirectCast(target, Model.WorkspaceHeaderDTO), New Integer() {})
		ElseIf GetType(Model.WorksheetHeaderDTO).IsAssignableFrom(sourceType) Then
			' Worksheet types run Header, Full, GridRow, DetailsRow. The WorksheetType types are
			' separate tests further down.
			Return Copy(DirectCast(source, Model.WorksheetHeaderDTO), DirectCast(target, Model.WorksheetHeaderDTO), New Integer() {})
		ElseIf GetType(Model.WorksheetFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.WorksheetFullDTO), DirectCast(target, Model.WorksheetFullDTO), New Integer() {})
		ElseIf GetType(Model.WorksheetGridRowDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.WorksheetGridRowDTO), DirectCast(target, Model.WorksheetGridRowDTO), New Integer() {})
		ElseIf GetType(Model.WorksheetDetailsRowDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.WorksheetDetailsRowDTO), DirectCast(target, Model.WorksheetDetailsRowDTO), New Integer() {})
		ElseIf GetType(Model.BarcodeScanWorksheetSelectionReponseDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.BarcodeScanWorksheetSelectionReponseDTO), DirectCast(target, Model.BarcodeScanWorksheetSelectionReponseDTO), New Integer() {})
		ElseIf GetType(Model.MethodDefinitionMethodCellDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.MethodDefinitionMethodCellDTO), DirectCast(target, Model.MethodDefinitionMethodCellDTO), New Integer() {})
		ElseIf GetType(Model.ParameterDocumentDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ParameterDocumentDTO), DirectCast(target, Model.ParameterDocumentDTO), New Integer() {})
		ElseIf GetType(Model.FileTypeExtensionDTO).IsAssignableFrom(sourceType) Then
			' FileTypeExtensionDTO is tested well after FileTypeDTO, and DocumentTypeFileTypeDTO
			' after both.
			Return Copy(DirectCast(source, Model.FileTypeExtensionDTO), DirectCast(target, Model.FileTypeExtensionDTO), New Integer() {})
		ElseIf GetType(Model.DocumentTypeDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.DocumentTypeDTO), DirectCast(target, Model.DocumentTypeDTO), New Integer() {})
		ElseIf GetType(Model.EquipmentConstantDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.EquipmentConstantDTO), DirectCast(target, Model.EquipmentConstantDTO), New Integer() {})
		ElseIf GetType(Model.ContextKeysDTO).IsAssignableFrom(sourceType) Then
			' ContextKeysDTO is tested directly before ContextKeysWithAllowModifyDTO. So the next
			' branch is reached only by a source that this test rejected.
			Return Copy(DirectCast(source, Model.ContextKeysDTO), DirectCast(target, Model.ContextKeysDTO), New Integer() {})
		ElseIf GetType(Model.ContextKeysWithAllowModifyDTO).IsAssignableFrom(sourceType) Then
			' The overload reached here is defined below in this file and sets nineteen members.
			' It needs target to be a ContextKeysWithAllowModifyDTO or Nothing, or the cast
			' throws.
			Return Copy(DirectCast(source, Model.ContextKeysWithAllowModifyDTO), DirectCast(target, Model.ContextKeysWithAllowModifyDTO), New Integer() {})
		ElseIf GetType(Model.LifeCycleDTO).IsAssignableFrom(sourceType) Then
			' LifeCycleDTO is tested before LifeCycleFullDTO, and LifeCycleStatusDTO and
			' LifeCycleTypeDTO come much later. Each is matched on its own.
			Return Copy(DirectCast(source, Model.LifeCycleDTO), DirectCast(target, Model.LifeCycleDTO), New Integer() {})
		ElseIf GetType(Model.LifeCycleFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.LifeCycleFullDTO), DirectCast(target, Model.LifeCycleFullDTO), New Integer() {})
		ElseIf GetType(Model.SampleTypeInfoProfileHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.SampleTypeInfoProfileHeaderDTO), DirectCast(target, Model.SampleTypeInfoProfileHeaderDTO), New Integer() {})
		ElseIf GetType(Model.SampleTypeInfoProfileFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.SampleTypeInfoProfileFullDTO), DirectCast(target, Model.SampleTypeInfoProfileFullDTO), New Integer() {})
		ElseIf GetType(Model.StudyTimePointDTO).IsAssignableFrom(sourceType) Then
			' This reaches the three-parameter StudyTimePointDTO overload, which overwrites target
			' in place, not the one-parameter overload that builds a new object. So a null target
			' yields Nothing here instead of a fresh copy.
			Return Copy(DirectCast(source, Model.StudyTimePointDTO), DirectCast(target, Model.StudyTimePointDTO), New Integer() {})
		ElseIf GetType(Model.DocumentTypeFileTypeDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.DocumentTypeFileTypeDTO), DirectCast(target, Model.DocumentTypeFileTypeDTO), New Integer() {})
		ElseIf GetType(Model.CreationCounterDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.CreationCounterDTO), DirectCast(target, Model.CreationCounterDTO), New Integer() {})
		ElseIf GetType(Model.BillOfMaterialExplosionItemDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.BillOfMaterialExplosionItemDTO), DirectCast(target, Model.BillOfMaterialExplosionItemDTO), New Integer() {})
		ElseIf GetType(Model.SpecSetDTO).IsAssignableFrom(sourceType) Then
			' SpecSetDTO and ParameterSpecSetDTO are different tests with different overloads,
			' although the names are alike.
			Return Copy(DirectCast(source, Model.SpecSetDTO), DirectCast(target, Model.SpecSetDTO), New Integer() {})
		ElseIf GetType(Model.MethodDefinitionHeaderDTO).IsAssignableFrom(sourceType) Then
			' MethodDefinition types are tested Header then Full. MethodDefinitionMethodCellDTO
			' was tested earlier as its own branch.
			Return Copy(DirectCast(source, Model.MethodDefinitionHeaderDTO), DirectCast(target, Model.MethodDefinitionHeaderDTO), New Integer() {})
		ElseIf GetType(Model.MethodDefinitionFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.MethodDefinitionFullDTO), DirectCast(target, Model.MethodDefinitionFullDTO), New Integer() {})
		ElseIf GetType(Model.MixedMethodDTO).IsAssignableFrom(sourceType) Then
			' The overload for this type is defined below. It sets sixteen members, starting with
			' AllowModify and AccessRight, and returns target.
			Return Copy(DirectCast(source, Model.MixedMethodDTO), DirectCast(target, Model.MixedMethodDTO), New Integer() {})
		ElseIf GetType(Model.SampleTypeParameterProfileHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.SampleTypeParameterProfileHeaderDTO), DirectCast(target, Model.SampleTypeParameterProfileHeaderDTO), New Integer() {})
		ElseIf GetType(Model.SampleTypeParameterProfileFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.SampleTypeParameterProfileFullDTO), DirectCast(target, Model.SampleTypeParameterProfileFullDTO), New Integer() {})
		ElseIf GetType(Model.Launchpad.LaunchpadDTO).IsAssignableFrom(sourceType) Then
			' The Launchpad types are written with the Model.Launchpad prefix and tested
			' LaunchpadDTO, WidgetDTO, TaskShortcutWidgetDTO. WidgetDTO is tried before
			' TaskShortcutWidgetDTO.
			Return Copy(DirectCast(source, Model.Launchpad.LaunchpadDTO), DirectCast(target, Model.Launchpad.LaunchpadDTO), New Integer() {})
		ElseIf GetType(Model.Launchpad.WidgetDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.Launchpad.WidgetDTO), DirectCast(target, Model.Launchpad.WidgetDTO), New Integer() {})
		ElseIf GetType(Model.Launchpad.TaskShortcutWidgetDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.Launchpad.TaskShortcutWidgetDTO), DirectCast(target, Model.Launchpad.TaskShortcutWidgetDTO), New Integer() {})
		ElseIf GetType(Model.WorksheetTypeHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.WorksheetTypeHeaderDTO), DirectCast(target, Model.WorksheetTypeHeaderDTO), New Integer() {})
		ElseIf GetType(Model.WorksheetTypeFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.WorksheetTypeFullDTO), DirectCast(target, Model.WorksheetTypeFullDTO), New Integer() {})
		ElseIf GetType(Model.ProtocolTimePointDTO).IsAssignableFrom(sourceType) Then
			' ProtocolTimePointDTO is a separate test from StudyTimePointDTO above, and each goes
			' to its own overload.
			Return Copy(DirectCast(source, Model.ProtocolTimePointDTO), DirectCast(target, Model.ProtocolTimePointDTO), New Integer() {})
		ElseIf GetType(Model.ProtocolInfoProfileDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ProtocolInfoProfileDTO), DirectCast(target, Model.ProtocolInfoProfileDTO), New Integer() {})
		ElseIf GetType(Model.ConditionDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ConditionDTO), DirectCast(target, Model.ConditionDTO), New Integer() {})
		ElseIf GetType(Model.CategoryDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.CategoryDTO), DirectCast(target, Model.CategoryDTO), New Integer() {})
		ElseIf GetType(Model.TranslationDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.TranslationDTO), DirectCast(target, Model.TranslationDTO), New Integer() {})
		ElseIf GetType(Model.BillOfMaterialItemFullSubstitutionDTO).IsAssignableFrom(sourceType) Then
			' Bill of material item types run FullSubstitution, Full, BillOfMaterialItem, Header.
			' The most specific-sounding name is tried first, but only actual assignability
			' decides what matches.
			Return Copy(DirectCast(source, Model.BillOfMaterialItemFullSubstitutionDTO), DirectCast(target, Model.BillOfMaterialItemFullSubstitutionDTO), New Integer() {})
		ElseIf GetType(Model.BillOfMaterialItemFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.BillOfMaterialItemFullDTO), DirectCast(target, Model.BillOfMaterialItemFullDTO), New Integer() {})
		ElseIf GetType(Model.BillOfMaterialItem).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.BillOfMaterialItem), DirectCast(target, Model.BillOfMaterialItem), New Integer() {})
		ElseIf GetType(Model.BillOfMaterialItemHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.BillOfMaterialItemHeaderDTO), DirectCast(target, Model.BillOfMaterialItemHeaderDTO), New Integer() {})
		ElseIf GetType(Model.StatusTransitionDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.StatusTransitionDTO), DirectCast(target, Model.StatusTransitionDTO), New Integer() {})
		ElseIf GetType(Model.TransitionActionDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.TransitionActionDTO), DirectCast(target, Model.TransitionActionDTO), New Integer() {})
		ElseIf GetType(Model.TransitionAuthorizationDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.TransitionAuthorizationDTO), DirectCast(target, Model.TransitionAuthorizationDTO), New Integer() {})
		ElseIf GetType(Model.HasComputedAllowModify).IsAssignableFrom(sourceType) Then
			' The overload chosen here sets only AllowModify and AccessRight. Any type tested
			' further down that derives from HasComputedAllowModify, or implements it if it is an
			' interface, is copied by this branch with just those two members, since its later
			' test is never reached.
			Return Copy(DirectCast(source, Model.HasComputedAllowModify), DirectCast(target, Model.HasComputedAllowModify), New Integer() {})
		ElseIf GetType(Model.StyleDto).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.StyleDto), DirectCast(target, Model.StyleDto), New Integer() {})
		ElseIf GetType(Model.ObjectDocumentTypeDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ObjectDocumentTypeDTO), DirectCast(target, Model.ObjectDocumentTypeDTO), New Integer() {})
		ElseIf GetType(Model.ContextDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ContextDTO), DirectCast(target, Model.ContextDTO), New Integer() {})
		ElseIf GetType(Model.ConditionSetHeaderDTO).IsAssignableFrom(sourceType) Then
			' ConditionSet types are tested Header then Full. ConditionSetConditionDTO,
			' StudyConditionSet and LocationConditionSet types are separate tests elsewhere in the
			' chain.
			Return Copy(DirectCast(source, Model.ConditionSetHeaderDTO), DirectCast(target, Model.ConditionSetHeaderDTO), New Integer() {})
		ElseIf GetType(Model.ConditionSetFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ConditionSetFullDTO), DirectCast(target, Model.ConditionSetFullDTO), New Integer() {})
		ElseIf GetType(Model.TrainingTemplateDetailsDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.TrainingTemplateDetailsDTO), DirectCast(target, Model.TrainingTemplateDetailsDTO), New Integer() {})
		ElseIf GetType(Model.UserFullDTO).IsAssignableFrom(sourceType) Then
			' User types run Full, Header, Identification. The UserProfile types further down keep
			' the same order.
			Return Copy(DirectCast(source, Model.UserFullDTO), DirectCast(target, Model.UserFullDTO), New Integer() {})
		ElseIf GetType(Model.UserHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.UserHeaderDTO), DirectCast(target, Model.UserHeaderDTO), New Integer() {})
		ElseIf GetType(Model.UserIdentificationDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.UserIdentificationDTO), DirectCast(target, Model.UserIdentificationDTO), New Integer() {})
		ElseIf GetType(Model.RequestTemplateSampleTypeHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.RequestTemplateSampleTypeHeaderDTO), DirectCast(target, Model.RequestTemplateSampleTypeHeaderDTO), New Integer() {})
		ElseIf GetType(Model.RequestTemplateSampleTypeFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.RequestTemplateSampleTypeFullDTO), DirectCast(target, Model.RequestTemplateSampleTypeFullDTO), New Integer() {})
		ElseIf GetType(Model.StudyInfoFieldDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.StudyInfoFieldDTO), DirectCast(target, Model.StudyInfoFieldDTO), New Integer() {})
		ElseIf GetType(Model.StudyConditionSetDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.StudyConditionSetDTO), DirectCast(target, Model.StudyConditionSetDTO), New Integer() {})
		ElseIf GetType(Model.LocationHeaderDTO).IsAssignableFrom(sourceType) Then
			' Location types are tested Header then Full. LocationTypeDTO and
			' LocationConditionSetDTO come much later.
			Return Copy(DirectCast(source, Model.LocationHeaderDTO), DirectCast(target, Model.LocationHeaderDTO), New Integer() {})
		ElseIf GetType(Model.LocationFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.LocationFullDTO), DirectCast(target, Model.LocationFullDTO), New Integer() {})
		ElseIf GetType(Model.ParameterDefinitionChartTypeDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ParameterDefinitionChartTypeDTO), DirectCast(target, Model.ParameterDefinitionChartTypeDTO), New Integer() {})
		ElseIf GetType(Model.SchedulerEventHeaderDTO).IsAssignableFrom(sourceType) Then
			' SchedulerEvent types are tested Header then Full, with SchedulerEventTestPlanDTO
			' tested later on its own.
			Return Copy(DirectCast(source, Model.SchedulerEventHeaderDTO), DirectCast(target, Model.SchedulerEventHeaderDTO), New Integer() {})
		ElseIf GetType(Model.SchedulerEventFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.SchedulerEventFullDTO), DirectCast(target, Model.SchedulerEventFullDTO), New Integer() {})
		ElseIf GetType(Model.ParameterSpecSetDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ParameterSpecSetDTO), DirectCast(target, Model.ParameterSpecSetDTO), New Integer() {})
		ElseIf GetType(Model.ParameterPPSGSpecificationDTO).IsAssignableFrom(sourceType) Then
			' ParameterPPSG types are tested Specification, Request, Full, matching the PPSGGrid
			' order above.
			Return Copy(DirectCast(source, Model.ParameterPPSGSpecificationDTO), DirectCast(target, Model.ParameterPPSGSpecificationDTO), New Integer() {})
		ElseIf GetType(Model.ParameterPPSGRequestDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ParameterPPSGRequestDTO), DirectCast(target, Model.ParameterPPSGRequestDTO), New Integer() {})
		ElseIf GetType(Model.ParameterPPSGFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ParameterPPSGFullDTO), DirectCast(target, Model.ParameterPPSGFullDTO), New Integer() {})
		ElseIf GetType(Model.SampleTypeFullDTO).IsAssignableFrom(sourceType) Then
			' Sample types run Full then Header, followed by Assigned and Assignable sample types.
			Return Copy(DirectCast(source, Model.SampleTypeFullDTO), DirectCast(target, Model.SampleTypeFullDTO), New Integer() {})
		ElseIf GetType(Model.SampleTypeHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.SampleTypeHeaderDTO), DirectCast(target, Model.SampleTypeHeaderDTO), New Integer() {})
		ElseIf GetType(Model.AssignedSampleTypeDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.AssignedSampleTypeDTO), DirectCast(target, Model.AssignedSampleTypeDTO), New Integer() {})
		ElseIf GetType(Model.AssignableSampleTypeDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.AssignableSampleTypeDTO), DirectCast(target, Model.AssignableSampleTypeDTO), New Integer() {})
		ElseIf GetType(Model.BaseStatusDTO).IsAssignableFrom(sourceType) Then
			' BaseStatusDTO is tested before StatusTypeDTO, StatusDTO, LifeCycleStatusDTO and
			' StatusInfoDTO. Any of those that derives from it is copied by this branch.
			Return Copy(DirectCast(source, Model.BaseStatusDTO), DirectCast(target, Model.BaseStatusDTO), New Integer() {})
		ElseIf GetType(Model.StatusTypeDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.StatusTypeDTO), DirectCast(target, Model.StatusTypeDTO), New Integer() {})
		ElseIf GetType(Model.StatusDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.StatusDTO), DirectCast(target, Model.StatusDTO), New Integer() {})
		ElseIf GetType(Model.LifeCycleStatusDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.LifeCycleStatusDTO), DirectCast(target, Model.LifeCycleStatusDTO), New Integer() {})
		ElseIf GetType(Model.StatusInfoDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.StatusInfoDTO), DirectCast(target, Model.StatusInfoDTO), New Integer() {})
		ElseIf GetType(Model.ReportHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ReportHeaderDTO), DirectCast(target, Model.ReportHeaderDTO), New Integer() {})
		ElseIf GetType(Model.StudyInfoCardDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.StudyInfoCardDTO), DirectCast(target, Model.StudyInfoCardDTO), New Integer() {})
		ElseIf GetType(Model.StudyCellSampleDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.StudyCellSampleDTO), DirectCast(target, Model.StudyCellSampleDTO), New Integer() {})
		ElseIf GetType(Model.ProtocolHeaderDTO).IsAssignableFrom(sourceType) Then
			' Protocol types are tested Header then Full. The ProtocolCell, ProtocolRow and
			' ProtocolConditionSet types are separate tests.
			Return Copy(DirectCast(source, Model.ProtocolHeaderDTO), DirectCast(target, Model.ProtocolHeaderDTO), New Integer() {})
		ElseIf GetType(Model.ProtocolFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ProtocolFullDTO), DirectCast(target, Model.ProtocolFullDTO), New Integer() {})
		ElseIf GetType(Model.EmailDataDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.EmailDataDTO), DirectCast(target, Model.EmailDataDTO), New Integer() {})
		ElseIf GetType(Model.EquipmentTypeFullDTO).IsAssignableFrom(sourceType) Then
			' EquipmentType and Equipment types are each tested Full then Header.
			' EquipmentTypeLinkDTO and EquipmentConstantDTO were tested earlier.
			Return Copy(DirectCast(source, Model.EquipmentTypeFullDTO), DirectCast(target, Model.EquipmentTypeFullDTO), New Integer() {})
		ElseIf GetType(Model.EquipmentTypeHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.EquipmentTypeHeaderDTO), DirectCast(target, Model.EquipmentTypeHeaderDTO), New Integer() {})
		ElseIf GetType(Model.EquipmentFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.EquipmentFullDTO), DirectCast(target, Model.EquipmentFullDTO), New Integer() {})
		ElseIf GetType(Model.EquipmentHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.EquipmentHeaderDTO), DirectCast(target, Model.EquipmentHeaderDTO), New Integer() {})
		ElseIf GetType(Model.WorksheetTypeRowFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.WorksheetTypeRowFullDTO), DirectCast(target, Model.WorksheetTypeRowFullDTO), New Integer() {})
		ElseIf GetType(Model.TestPlanItemDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.TestPlanItemDTO), DirectCast(target, Model.TestPlanItemDTO), New Integer() {})
		ElseIf GetType(Model.InfoCardHeaderDTO).IsAssignableFrom(sourceType) Then
			' The six InfoCardHeader types for specification, sample, request, worksheet, plate
			' and workflow are tested after this general InfoCardHeaderDTO test. Whether they
			' reach their own branches follows the first-match rule above.
			Return Copy(DirectCast(source, Model.InfoCardHeaderDTO), DirectCast(target, Model.InfoCardHeaderDTO), New Integer() {})
		ElseIf GetType(Model.InfoCardFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.InfoCardFullDTO), DirectCast(target, Model.InfoCardFullDTO), New Integer() {})
		ElseIf GetType(Model.SpecificationInfoCardHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.SpecificationInfoCardHeaderDTO), DirectCast(target, Model.SpecificationInfoCardHeaderDTO), New Integer() {})
		ElseIf GetType(Model.SampleInfoCardHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.SampleInfoCardHeaderDTO), DirectCast(target, Model.SampleInfoCardHeaderDTO), New Integer() {})
		ElseIf GetType(Model.RequestInfoCardHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.RequestInfoCardHeaderDTO), DirectCast(target, Model.RequestInfoCardHeaderDTO), New Integer() {})
		ElseIf GetType(Model.WorkSheetInfoCardHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.WorkSheetInfoCardHeaderDTO), DirectCast(target, Model.WorkSheetInfoCardHeaderDTO), New Integer() {})
		ElseIf GetType(Model.PlateInfoCardHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.PlateInfoCardHeaderDTO), DirectCast(target, Model.PlateInfoCardHeaderDTO), New Integer() {})
		ElseIf GetType(Model.WorkflowInfoCardHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.WorkflowInfoCardHeaderDTO), DirectCast(target, Model.WorkflowInfoCardHeaderDTO), New Integer() {})
		ElseIf GetType(Model.ParameterProfileParameterDefinitionHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ParameterProfileParameterDefinitionHeaderDTO), DirectCast(target, Model.ParameterProfileParameterDefinitionHeaderDTO), New Integer() {})
		ElseIf GetType(Model.ParameterProfileParameterDefinitionFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ParameterProfileParameterDefinitionFullDTO), DirectCast(target, Model.ParameterProfileParameterDefinitionFullDTO), New Integer() {})
		ElseIf GetType(Model.StudySampleDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.StudySampleDTO), DirectCast(target, Model.StudySampleDTO), New Integer() {})
		ElseIf GetType(Model.ProtocolRowDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ProtocolRowDTO), DirectCast(target, Model.ProtocolRowDTO), New Integer() {})
		ElseIf GetType(Model.WorkflowFullDTO).IsAssignableFrom(sourceType) Then
			' Workflow types are tested Full then Header, the reverse of the WorkflowTemplate
			' order.
			Return Copy(DirectCast(source, Model.WorkflowFullDTO), DirectCast(target, Model.WorkflowFullDTO), New Integer() {})
		ElseIf GetType(Model.WorkflowHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.WorkflowHeaderDTO), DirectCast(target, Model.WorkflowHeaderDTO), New Integer() {})
		ElseIf GetType(Model.MaterialLocationFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.MaterialLocationFullDTO), DirectCast(target, Model.MaterialLocationFullDTO), New Integer() {})
		ElseIf GetType(Model.LifeCycleTypeDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.LifeCycleTypeDTO), DirectCast(target, Model.LifeCycleTypeDTO), New Integer() {})
		ElseIf GetType(Model.TaskFilterDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.TaskFilterDTO), DirectCast(target, Model.TaskFilterDTO), New Integer() {})
		ElseIf GetType(Model.ValueListBaseDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ValueListBaseDTO), DirectCast(target, Model.ValueListBaseDTO), New Integer() {})
		ElseIf GetType(Model.ConditionSetConditionDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ConditionSetConditionDTO), DirectCast(target, Model.ConditionSetConditionDTO), New Integer() {})
		ElseIf GetType(Model.SchedulerEventTestPlanDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.SchedulerEventTestPlanDTO), DirectCast(target, Model.SchedulerEventTestPlanDTO), New Integer() {})
		ElseIf GetType(Model.ComponentDeclarationDTO).IsAssignableFrom(sourceType) Then
			' ComponentDeclaration types run the base type, then Parameters,
			' BillOfMaterialParameters and FromBillOfMaterialParameters.
			Return Copy(DirectCast(source, Model.ComponentDeclarationDTO), DirectCast(target, Model.ComponentDeclarationDTO), New Integer() {})
		ElseIf GetType(Model.CrossContaminantDTO).IsAssignableFrom(sourceType) Then
			' CrossContaminant types run the base type, then Parameter, then Full.
			Return Copy(DirectCast(source, Model.CrossContaminantDTO), DirectCast(target, Model.CrossContaminantDTO), New Integer() {})
		ElseIf GetType(Model.CrossContaminantParameterDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.CrossContaminantParameterDTO), DirectCast(target, Model.CrossContaminantParameterDTO), New Integer() {})
		ElseIf GetType(Model.CrossContaminantFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.CrossContaminantFullDTO), DirectCast(target, Model.CrossContaminantFullDTO), New Integer() {})
		ElseIf GetType(Model.ComponentDeclarationParametersDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ComponentDeclarationParametersDTO), DirectCast(target, Model.ComponentDeclarationParametersDTO), New Integer() {})
		ElseIf GetType(Model.ComponentDeclarationBillOfMaterialParametersDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ComponentDeclarationBillOfMaterialParametersDTO), DirectCast(target, Model.ComponentDeclarationBillOfMaterialParametersDTO), New Integer() {})
		ElseIf GetType(Model.ComponentDeclarationFromBillOfMaterialParametersDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ComponentDeclarationFromBillOfMaterialParametersDTO), DirectCast(target, Model.ComponentDeclarationFromBillOfMaterialParametersDTO), New Integer() {})
		ElseIf GetType(Model.TaskDefinitionFullDTO).IsAssignableFrom(sourceType) Then
			' TaskDefinition types are tested Full then Header. TaskTypeDTO, TaskFilterDTO and
			' TaskKeyDTO are separate tests.
			Return Copy(DirectCast(source, Model.TaskDefinitionFullDTO), DirectCast(target, Model.TaskDefinitionFullDTO), New Integer() {})
		ElseIf GetType(Model.TaskDefinitionHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.TaskDefinitionHeaderDTO), DirectCast(target, Model.TaskDefinitionHeaderDTO), New Integer() {})
		ElseIf GetType(Model.TaskTypeDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.TaskTypeDTO), DirectCast(target, Model.TaskTypeDTO), New Integer() {})
		ElseIf GetType(Model.InfoProfileInfoFieldDefinitionHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.InfoProfileInfoFieldDefinitionHeaderDTO), DirectCast(target, Model.InfoProfileInfoFieldDefinitionHeaderDTO), New Integer() {})
		ElseIf GetType(Model.InfoProfileInfoFieldDefinitionFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.InfoProfileInfoFieldDefinitionFullDTO), DirectCast(target, Model.InfoProfileInfoFieldDefinitionFullDTO), New Integer() {})
		ElseIf GetType(Model.FunctionalAccessRightDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.FunctionalAccessRightDTO), DirectCast(target, Model.FunctionalAccessRightDTO), New Integer() {})
		ElseIf GetType(Model.ContactFullDTO).IsAssignableFrom(sourceType) Then
			' Contact types are tested Full then Header. ContactImageDTO comes much later as its
			' own branch.
			Return Copy(DirectCast(source, Model.ContactFullDTO), DirectCast(target, Model.ContactFullDTO), New Integer() {})
		ElseIf GetType(Model.ContactHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ContactHeaderDTO), DirectCast(target, Model.ContactHeaderDTO), New Integer() {})
		ElseIf GetType(Model.ContextKeyDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ContextKeyDTO), DirectCast(target, Model.ContextKeyDTO), New Integer() {})
		ElseIf GetType(Model.NutritionalGridConfigurationDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.NutritionalGridConfigurationDTO), DirectCast(target, Model.NutritionalGridConfigurationDTO), New Integer() {})
		ElseIf GetType(Model.LocationTypeDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.LocationTypeDTO), DirectCast(target, Model.LocationTypeDTO), New Integer() {})
		ElseIf GetType(Model.BillOfMaterialImplosionDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.BillOfMaterialImplosionDTO), DirectCast(target, Model.BillOfMaterialImplosionDTO), New Integer() {})
		ElseIf GetType(Model.ParameterProfileHeaderDTO).IsAssignableFrom(sourceType) Then
			' ParameterProfile types are tested Header then Full, while ParameterGroup types just
			' below are tested Full then Header.
			Return Copy(DirectCast(source, Model.ParameterProfileHeaderDTO), DirectCast(target, Model.ParameterProfileHeaderDTO), New Integer() {})
		ElseIf GetType(Model.ParameterProfileFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ParameterProfileFullDTO), DirectCast(target, Model.ParameterProfileFullDTO), New Integer() {})
		ElseIf GetType(Model.MixedParameterGroupDTO).IsAssignableFrom(sourceType) Then
			' The overload below sets thirty members, including the context keys and Parameters.
			' So whether a source reaches this branch or an earlier one changes how much of it is
			' copied.
			Return Copy(DirectCast(source, Model.MixedParameterGroupDTO), DirectCast(target, Model.MixedParameterGroupDTO), New Integer() {})
		ElseIf GetType(Model.InfoFieldDTO).IsAssignableFrom(sourceType) Then
			' InfoFieldDTO is tested before InfoFieldFullDTO. InfoFieldMetadataDTO is a separate
			' test much further on.
			Return Copy(DirectCast(source, Model.InfoFieldDTO), DirectCast(target, Model.InfoFieldDTO), New Integer() {})
		ElseIf GetType(Model.InfoFieldFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.InfoFieldFullDTO), DirectCast(target, Model.InfoFieldFullDTO), New Integer() {})
		ElseIf GetType(Model.ParameterGroupFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ParameterGroupFullDTO), DirectCast(target, Model.ParameterGroupFullDTO), New Integer() {})
		ElseIf GetType(Model.ParameterGroupHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ParameterGroupHeaderDTO), DirectCast(target, Model.ParameterGroupHeaderDTO), New Integer() {})
		ElseIf GetType(Model.HistoryDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.HistoryDTO), DirectCast(target, Model.HistoryDTO), New Integer() {})
		ElseIf GetType(Model.SpinSpecificInformationDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.SpinSpecificInformationDTO), DirectCast(target, Model.SpinSpecificInformationDTO), New Integer() {})
		ElseIf GetType(Model.StudyConditionSetConditionDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.StudyConditionSetConditionDTO), DirectCast(target, Model.StudyConditionSetConditionDTO), New Integer() {})
		ElseIf GetType(Model.LocationConditionSetDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.LocationConditionSetDTO), DirectCast(target, Model.LocationConditionSetDTO), New Integer() {})
		ElseIf GetType(Model.ChartTypeFullDTO).IsAssignableFrom(sourceType) Then
			' ChartType and Chart types are each tested Full then Header. ChartDataPointDTO and
			' ChartDataPointParameterDTO come later.
			Return Copy(DirectCast(source, Model.ChartTypeFullDTO), DirectCast(target, Model.ChartTypeFullDTO), New Integer() {})
		ElseIf GetType(Model.ChartTypeHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ChartTypeHeaderDTO), DirectCast(target, Model.ChartTypeHeaderDTO), New Integer() {})
		ElseIf GetType(Model.ChartFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ChartFullDTO), DirectCast(target, Model.ChartFullDTO), New Integer() {})
		ElseIf GetType(Model.ChartHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ChartHeaderDTO), DirectCast(target, Model.ChartHeaderDTO), New Integer() {})
		ElseIf GetType(Model.PlateHeaderDTO).IsAssignableFrom(sourceType) Then
			' Plate types run Header, Full, GridRow. The PlateDetails and PlateWell types are
			' tested later.
			Return Copy(DirectCast(source, Model.PlateHeaderDTO), DirectCast(target, Model.PlateHeaderDTO), New Integer() {})
		ElseIf GetType(Model.PlateFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.PlateFullDTO), DirectCast(target, Model.PlateFullDTO), New Integer() {})
		ElseIf GetType(Model.PlateGridRowDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.PlateGridRowDTO), DirectCast(target, Model.PlateGridRowDTO), New Integer() {})
		ElseIf GetType(Model.MeasurementRangesDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.MeasurementRangesDTO), DirectCast(target, Model.MeasurementRangesDTO), New Integer() {})
		ElseIf GetType(Model.ComponentDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ComponentDTO), DirectCast(target, Model.ComponentDTO), New Integer() {})
		ElseIf GetType(Model.ContactImageDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ContactImageDTO), DirectCast(target, Model.ContactImageDTO), New Integer() {})
		ElseIf GetType(Model.LayoutDetailDTO).IsAssignableFrom(sourceType) Then
			' Layout types run LayoutDetailDTO, BomHeaderLayoutDetailDTO, LayoutHeaderDTO,
			' LayoutFullDTO, LayoutTypeDTO. LayoutConfigurationDTO is tested further down.
			Return Copy(DirectCast(source, Model.LayoutDetailDTO), DirectCast(target, Model.LayoutDetailDTO), New Integer() {})
		ElseIf GetType(Model.BomHeaderLayoutDetailDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.BomHeaderLayoutDetailDTO), DirectCast(target, Model.BomHeaderLayoutDetailDTO), New Integer() {})
		ElseIf GetType(Model.LayoutHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.LayoutHeaderDTO), DirectCast(target, Model.LayoutHeaderDTO), New Integer() {})
		ElseIf GetType(Model.LayoutFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.LayoutFullDTO), DirectCast(target, Model.LayoutFullDTO), New Integer() {})
		ElseIf GetType(Model.LayoutTypeDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.LayoutTypeDTO), DirectCast(target, Model.LayoutTypeDTO), New Integer() {})
		ElseIf GetType(Model.ProtocolCellParameterProfileDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ProtocolCellParameterProfileDTO), DirectCast(target, Model.ProtocolCellParameterProfileDTO), New Integer() {})
		ElseIf GetType(Model.ChartDataPointDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ChartDataPointDTO), DirectCast(target, Model.ChartDataPointDTO), New Integer() {})
		ElseIf GetType(Model.SchedulerTemplateFullDTO).IsAssignableFrom(sourceType) Then
			' SchedulerTemplate and Scheduler types are each tested Full then Header.
			Return Copy(DirectCast(source, Model.SchedulerTemplateFullDTO), DirectCast(target, Model.SchedulerTemplateFullDTO), New Integer() {})
		ElseIf GetType(Model.SchedulerTemplateHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.SchedulerTemplateHeaderDTO), DirectCast(target, Model.SchedulerTemplateHeaderDTO), New Integer() {})
		ElseIf GetType(Model.SchedulerFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.SchedulerFullDTO), DirectCast(target, Model.SchedulerFullDTO), New Integer() {})
		ElseIf GetType(Model.SchedulerHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.SchedulerHeaderDTO), DirectCast(target, Model.SchedulerHeaderDTO), New Integer() {})
		ElseIf GetType(Model.PriceHeaderDTO).IsAssignableFrom(sourceType) Then
			' The PriceHeaderDTO and PriceFullDTO overloads below set the same thirty-five members
			' in the same order. The branch that matches still decides the type target is cast to,
			' and target must be castable to it.
			Return Copy(DirectCast(source, Model.PriceHeaderDTO), DirectCast(target, Model.PriceHeaderDTO), New Integer() {})
		ElseIf GetType(Model.PriceFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.PriceFullDTO), DirectCast(target, Model.PriceFullDTO), New Integer() {})
		ElseIf GetType(Model.PlateTypeHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.PlateTypeHeaderDTO), DirectCast(target, Model.PlateTypeHeaderDTO), New Integer() {})
		ElseIf GetType(Model.PlateTypeFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.PlateTypeFullDTO), DirectCast(target, Model.PlateTypeFullDTO), New Integer() {})
		ElseIf GetType(Model.RequestTemplateFullDTO).IsAssignableFrom(sourceType) Then
			' RequestTemplate types are tested Full then Header, then Assignable and Assigned.
			Return Copy(DirectCast(source, Model.RequestTemplateFullDTO), DirectCast(target, Model.RequestTemplateFullDTO), New Integer() {})
		ElseIf GetType(Model.RequestTemplateHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.RequestTemplateHeaderDTO), DirectCast(target, Model.RequestTemplateHeaderDTO), New Integer() {})
		ElseIf GetType(Model.AssignableRequestTemplateDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.AssignableRequestTemplateDTO), DirectCast(target, Model.AssignableRequestTemplateDTO), New Integer() {})
		ElseIf GetType(Model.AssignedRequestTemplateDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.AssignedRequestTemplateDTO), DirectCast(target, Model.AssignedRequestTemplateDTO), New Integer() {})
		ElseIf GetType(Model.MethodCellHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.MethodCellHeaderDTO), DirectCast(target, Model.MethodCellHeaderDTO), New Integer() {})
		ElseIf GetType(Model.WorkspaceFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.WorkspaceFullDTO), DirectCast(target, Model.WorkspaceFullDTO), New Integer() {})
		ElseIf GetType(Model.PropertyMetadataDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.PropertyMetadataDTO), DirectCast(target, Model.PropertyMetadataDTO), New Integer() {})
		ElseIf GetType(Model.InfoFieldMetadataDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.InfoFieldMetadataDTO), DirectCast(target, Model.InfoFieldMetadataDTO), New Integer() {})
		ElseIf GetType(Model.LayoutConfigurationDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.LayoutConfigurationDTO), DirectCast(target, Model.LayoutConfigurationDTO), New Integer() {})
		ElseIf GetType(Model.WellTypeDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.WellTypeDTO), DirectCast(target, Model.WellTypeDTO), New Integer() {})
		ElseIf GetType(Model.PlateDetailsDataDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.PlateDetailsDataDTO), DirectCast(target, Model.PlateDetailsDataDTO), New Integer() {})
		ElseIf GetType(Model.PlateDetailsRowDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.PlateDetailsRowDTO), DirectCast(target, Model.PlateDetailsRowDTO), New Integer() {})
		ElseIf GetType(Model.PlateWellDto).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.PlateWellDto), DirectCast(target, Model.PlateWellDto), New Integer() {})
		ElseIf GetType(Model.NutritionalCalculationResultDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.NutritionalCalculationResultDTO), DirectCast(target, Model.NutritionalCalculationResultDTO), New Integer() {})
		ElseIf GetType(Model.NutritionalParameterDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.NutritionalParameterDTO), DirectCast(target, Model.NutritionalParameterDTO), New Integer() {})
		ElseIf GetType(Model.NutritionalContextDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.NutritionalContextDTO), DirectCast(target, Model.NutritionalContextDTO), New Integer() {})
		ElseIf GetType(Model.NutritionalCalculationParametersDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.NutritionalCalculationParametersDTO), DirectCast(target, Model.NutritionalCalculationParametersDTO), New Integer() {})
		ElseIf GetType(Model.PivotTableDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.PivotTableDTO), DirectCast(target, Model.PivotTableDTO), New Integer() {})
		ElseIf GetType(Model.MethodHeaderDTO).IsAssignableFrom(sourceType) Then
			' Method types are tested Header then Full. WorklistMethodDTO is tested right after
			' them.
			Return Copy(DirectCast(source, Model.MethodHeaderDTO), DirectCast(target, Model.MethodHeaderDTO), New Integer() {})
		ElseIf GetType(Model.MethodFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.MethodFullDTO), DirectCast(target, Model.MethodFullDTO), New Integer() {})
		ElseIf GetType(Model.WorklistMethodDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.WorklistMethodDTO), DirectCast(target, Model.WorklistMethodDTO), New Integer() {})
		ElseIf GetType(Model.ProtocolCellSampleTypeHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ProtocolCellSampleTypeHeaderDTO), DirectCast(target, Model.ProtocolCellSampleTypeHeaderDTO), New Integer() {})
		ElseIf GetType(Model.ProtocolCellSampleTypeFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ProtocolCellSampleTypeFullDTO), DirectCast(target, Model.ProtocolCellSampleTypeFullDTO), New Integer() {})
		ElseIf GetType(Model.BillOfMaterialFullDTO).IsAssignableFrom(sourceType) Then
			' BillOfMaterial header types run Full, HeaderKey, ExplosionParameters, HeaderKeyDTO,
			' HeaderDTO. BillOfMaterialHeaderKey and BillOfMaterialHeaderKeyDTO are two distinct
			' tests.
			Return Copy(DirectCast(source, Model.BillOfMaterialFullDTO), DirectCast(target, Model.BillOfMaterialFullDTO), New Integer() {})
		ElseIf GetType(Model.BillOfMaterialHeaderKey).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.BillOfMaterialHeaderKey), DirectCast(target, Model.BillOfMaterialHeaderKey), New Integer() {})
		ElseIf GetType(Model.BillOfMaterialExplosionParametersDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.BillOfMaterialExplosionParametersDTO), DirectCast(target, Model.BillOfMaterialExplosionParametersDTO), New Integer() {})
		ElseIf GetType(Model.BillOfMaterialHeaderKeyDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.BillOfMaterialHeaderKeyDTO), DirectCast(target, Model.BillOfMaterialHeaderKeyDTO), New Integer() {})
		ElseIf GetType(Model.BillOfMaterialHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.BillOfMaterialHeaderDTO), DirectCast(target, Model.BillOfMaterialHeaderDTO), New Integer() {})
		ElseIf GetType(Model.RequestClassDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.RequestClassDTO), DirectCast(target, Model.RequestClassDTO), New Integer() {})
		ElseIf GetType(Model.LookUpDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.LookUpDTO), DirectCast(target, Model.LookUpDTO), New Integer() {})
		ElseIf GetType(Model.UserProfileFullDTO).IsAssignableFrom(sourceType) Then
			' UserProfile types run Full, Header, Identification, the same order as the User
			' types.
			Return Copy(DirectCast(source, Model.UserProfileFullDTO), DirectCast(target, Model.UserProfileFullDTO), New Integer() {})
		ElseIf GetType(Model.UserProfileHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.UserProfileHeaderDTO), DirectCast(target, Model.UserProfileHeaderDTO), New Integer() {})
		ElseIf GetType(Model.UserProfileIdentificationDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.UserProfileIdentificationDTO), DirectCast(target, Model.UserProfileIdentificationDTO), New Integer() {})
		ElseIf GetType(Model.ProtocolConditionSetConditionDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ProtocolConditionSetConditionDTO), DirectCast(target, Model.ProtocolConditionSetConditionDTO), New Integer() {})
		ElseIf GetType(Model.PlateTypeWellGridCellDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.PlateTypeWellGridCellDTO), DirectCast(target, Model.PlateTypeWellGridCellDTO), New Integer() {})
		ElseIf GetType(Model.TaskKeyDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.TaskKeyDTO), DirectCast(target, Model.TaskKeyDTO), New Integer() {})
		ElseIf GetType(Model.ParameterDefinitionFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ParameterDefinitionFullDTO), DirectCast(target, Model.ParameterDefinitionFullDTO), New Integer() {})
		ElseIf GetType(Model.ParameterDefinitionHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ParameterDefinitionHeaderDTO), DirectCast(target, Model.ParameterDefinitionHeaderDTO), New Integer() {})
		ElseIf GetType(Model.MixedParameterDTO).IsAssignableFrom(sourceType) Then
			' The overload below sets seventeen members and ends with Methods.
			Return Copy(DirectCast(source, Model.MixedParameterDTO), DirectCast(target, Model.MixedParameterDTO), New Integer() {})
		ElseIf GetType(Model.AccessRightKeyDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.AccessRightKeyDTO), DirectCast(target, Model.AccessRightKeyDTO), New Integer() {})
		ElseIf GetType(Model.AccessRightDTO).IsAssignableFrom(sourceType) Then
			' AccessRightKeyDTO is tested before AccessRightDTO. FunctionalAccessRightDTO and
			' UserProfileFunctionalAccessRightDTO are separate tests elsewhere.
			Return Copy(DirectCast(source, Model.AccessRightDTO), DirectCast(target, Model.AccessRightDTO), New Integer() {})
		ElseIf GetType(Model.CommentDTO).IsAssignableFrom(sourceType) Then
			' CommentDTO is tested before SingleCommentDTO and MultipleCommentDTO. A type derived
			' from CommentDTO would be copied here.
			Return Copy(DirectCast(source, Model.CommentDTO), DirectCast(target, Model.CommentDTO), New Integer() {})
		ElseIf GetType(Model.SingleCommentDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.SingleCommentDTO), DirectCast(target, Model.SingleCommentDTO), New Integer() {})
		ElseIf GetType(Model.MultipleCommentDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.MultipleCommentDTO), DirectCast(target, Model.MultipleCommentDTO), New Integer() {})
		ElseIf GetType(Model.ChartDataPointParameterDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.ChartDataPointParameterDTO), DirectCast(target, Model.ChartDataPointParameterDTO), New Integer() {})
		ElseIf GetType(Model.CompetenceFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.CompetenceFullDTO), DirectCast(target, Model.CompetenceFullDTO), New Integer() {})
		ElseIf GetType(Model.CompetenceHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.CompetenceHeaderDTO), DirectCast(target, Model.CompetenceHeaderDTO), New Integer() {})
		ElseIf GetType(Model.BarcodeScanInDetailsTabResponseDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Model.BarcodeScanInDetailsTabResponseDTO), DirectCast(target, Model.BarcodeScanInDetailsTabResponseDTO), New Integer() {})
		ElseIf GetType(InfoProfileHeaderDTO).IsAssignableFrom(sourceType) Then
			' From here on, several types are named without a namespace prefix. They are found
			' through the Imports list at the top of the file, and a name declared in two of the
			' imported namespaces would not compile here.
			Return Copy(DirectCast(source, InfoProfileHeaderDTO), DirectCast(target, InfoProfileHeaderDTO), New Integer() {})
		ElseIf GetType(InfoProfileFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, InfoProfileFullDTO), DirectCast(target, InfoProfileFullDTO), New Integer() {})
		ElseIf GetType(InterventionDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, InterventionDTO), DirectCast(target, InterventionDTO), New Integer() {})
		ElseIf GetType(SCC.Model.EnquiryFullDTO).IsAssignableFrom(sourceType) Then
			' The SCC.Model Enquiry types are tested Full then Header.
			Return Copy(DirectCast(source, SCC.Model.EnquiryFullDTO), DirectCast(target, SCC.Model.EnquiryFullDTO), New Integer() {})
		ElseIf GetType(SCC.Model.EnquiryHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, SCC.Model.EnquiryHeaderDTO), DirectCast(target, SCC.Model.EnquiryHeaderDTO), New Integer() {})
		ElseIf GetType(SampleTypeSampleTypeHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, SampleTypeSampleTypeHeaderDTO), DirectCast(target, SampleTypeSampleTypeHeaderDTO), New Integer() {})
		ElseIf GetType(SampleTypeSampleTypeFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, SampleTypeSampleTypeFullDTO), DirectCast(target, SampleTypeSampleTypeFullDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationPriceDTO).IsAssignableFrom(sourceType) Then
			' The FWB.Model formulation types are tested as a block. None of them is a Model type,
			' so none can be taken by the Model tests above unless it derives from or implements
			' one of them.
			Return Copy(DirectCast(source, FWB.Model.FormulationPriceDTO), DirectCast(target, FWB.Model.FormulationPriceDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationPriceValuesDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationPriceValuesDTO), DirectCast(target, FWB.Model.FormulationPriceValuesDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationMaterialDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationMaterialDTO), DirectCast(target, FWB.Model.FormulationMaterialDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationMaterialHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationMaterialHeaderDTO), DirectCast(target, FWB.Model.FormulationMaterialHeaderDTO), New Integer() {})
		ElseIf GetType(FWB.Model.SpecItemsValueDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.SpecItemsValueDTO), DirectCast(target, FWB.Model.SpecItemsValueDTO), New Integer() {})
		ElseIf GetType(FWB.Model.AssignedFormulationTypeLayoutDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.AssignedFormulationTypeLayoutDTO), DirectCast(target, FWB.Model.AssignedFormulationTypeLayoutDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationBomHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationBomHeaderDTO), DirectCast(target, FWB.Model.FormulationBomHeaderDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationParameterHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationParameterHeaderDTO), DirectCast(target, FWB.Model.FormulationParameterHeaderDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationParameterDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationParameterDTO), DirectCast(target, FWB.Model.FormulationParameterDTO), New Integer() {})
		ElseIf GetType(FWB.Model.SelectedParameter).IsAssignableFrom(sourceType) Then
			' SelectedParameter and FormulationBuilderQuantitiesAndIdentifiers are dispatched like
			' the DTO types. All the chain needs is the type test and a matching Copy overload.
			Return Copy(DirectCast(source, FWB.Model.SelectedParameter), DirectCast(target, FWB.Model.SelectedParameter), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationCalculatedParameterDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationCalculatedParameterDTO), DirectCast(target, FWB.Model.FormulationCalculatedParameterDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationComponentHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationComponentHeaderDTO), DirectCast(target, FWB.Model.FormulationComponentHeaderDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationComponentDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationComponentDTO), DirectCast(target, FWB.Model.FormulationComponentDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationRolledupComponentDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationRolledupComponentDTO), DirectCast(target, FWB.Model.FormulationRolledupComponentDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationBuilderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationBuilderDTO), DirectCast(target, FWB.Model.FormulationBuilderDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationBuilderQuantitiesAndIdentifiers).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationBuilderQuantitiesAndIdentifiers), DirectCast(target, FWB.Model.FormulationBuilderQuantitiesAndIdentifiers), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationBuilderColumnDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationBuilderColumnDTO), DirectCast(target, FWB.Model.FormulationBuilderColumnDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationBuilderRowCellDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationBuilderRowCellDTO), DirectCast(target, FWB.Model.FormulationBuilderRowCellDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationBuilderRowDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationBuilderRowDTO), DirectCast(target, FWB.Model.FormulationBuilderRowDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationLayoutDTO).IsAssignableFrom(sourceType) Then
			' FormulationLayoutDTO is tested before FormulationLayoutHeaderDTO and
			' FormulationLayoutDetailDTO.
			Return Copy(DirectCast(source, FWB.Model.FormulationLayoutDTO), DirectCast(target, FWB.Model.FormulationLayoutDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationLayoutHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationLayoutHeaderDTO), DirectCast(target, FWB.Model.FormulationLayoutHeaderDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationLayoutDetailDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationLayoutDetailDTO), DirectCast(target, FWB.Model.FormulationLayoutDetailDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationAttributeDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationAttributeDTO), DirectCast(target, FWB.Model.FormulationAttributeDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulationAttributeHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulationAttributeHeaderDTO), DirectCast(target, FWB.Model.FormulationAttributeHeaderDTO), New Integer() {})
		ElseIf GetType(FWB.Model.FormulaWorkbenchDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FWB.Model.FormulaWorkbenchDTO), DirectCast(target, FWB.Model.FormulaWorkbenchDTO), New Integer() {})
		ElseIf GetType(RequestTemplateInfoProfileHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, RequestTemplateInfoProfileHeaderDTO), DirectCast(target, RequestTemplateInfoProfileHeaderDTO), New Integer() {})
		ElseIf GetType(RequestTemplateInfoProfileFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, RequestTemplateInfoProfileFullDTO), DirectCast(target, RequestTemplateInfoProfileFullDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.FrameInfoProfileFullDTO).IsAssignableFrom(sourceType) Then
			' The Belmebex.Model types are tested as a block, with FrameInfoProfile tested Full
			' then Header.
			Return Copy(DirectCast(source, Belmebex.Model.FrameInfoProfileFullDTO), DirectCast(target, Belmebex.Model.FrameInfoProfileFullDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.FrameInfoProfileHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.FrameInfoProfileHeaderDTO), DirectCast(target, Belmebex.Model.FrameInfoProfileHeaderDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.ComponentGroupDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.ComponentGroupDTO), DirectCast(target, Belmebex.Model.ComponentGroupDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.FrameSectionDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.FrameSectionDTO), DirectCast(target, Belmebex.Model.FrameSectionDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.RegulationDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.RegulationDTO), DirectCast(target, Belmebex.Model.RegulationDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.UnitDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.UnitDTO), DirectCast(target, Belmebex.Model.UnitDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.ComponentFunctionDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.ComponentFunctionDTO), DirectCast(target, Belmebex.Model.ComponentFunctionDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.ExplodeComponentDataContextDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.ExplodeComponentDataContextDTO), DirectCast(target, Belmebex.Model.ExplodeComponentDataContextDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.ComponentListDataContextDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.ComponentListDataContextDTO), DirectCast(target, Belmebex.Model.ComponentListDataContextDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.ReconstitutionContextDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.ReconstitutionContextDTO), DirectCast(target, Belmebex.Model.ReconstitutionContextDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.ReconstitutionValidationResultDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.ReconstitutionValidationResultDTO), DirectCast(target, Belmebex.Model.ReconstitutionValidationResultDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.SourceComponentDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.SourceComponentDTO), DirectCast(target, Belmebex.Model.SourceComponentDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.ReconstitutionComponentDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.ReconstitutionComponentDTO), DirectCast(target, Belmebex.Model.ReconstitutionComponentDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.ComponentListComponentsDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.ComponentListComponentsDTO), DirectCast(target, Belmebex.Model.ComponentListComponentsDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.FrameFullDTO).IsAssignableFrom(sourceType) Then
			' Frame, Component, Synonym and Specification types in this block are each tested Full
			' then Header.
			Return Copy(DirectCast(source, Belmebex.Model.FrameFullDTO), DirectCast(target, Belmebex.Model.FrameFullDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.FrameHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.FrameHeaderDTO), DirectCast(target, Belmebex.Model.FrameHeaderDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.ComponentFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.ComponentFullDTO), DirectCast(target, Belmebex.Model.ComponentFullDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.ComponentHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.ComponentHeaderDTO), DirectCast(target, Belmebex.Model.ComponentHeaderDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.SynonymFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.SynonymFullDTO), DirectCast(target, Belmebex.Model.SynonymFullDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.SynonymHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.SynonymHeaderDTO), DirectCast(target, Belmebex.Model.SynonymHeaderDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.SpecificationFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.SpecificationFullDTO), DirectCast(target, Belmebex.Model.SpecificationFullDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.SpecificationHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.SpecificationHeaderDTO), DirectCast(target, Belmebex.Model.SpecificationHeaderDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.AssignedSpecificationDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.AssignedSpecificationDTO), DirectCast(target, Belmebex.Model.AssignedSpecificationDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.AssignedPhantomSpecificationDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.AssignedPhantomSpecificationDTO), DirectCast(target, Belmebex.Model.AssignedPhantomSpecificationDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.SpecificationGridRowDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.SpecificationGridRowDTO), DirectCast(target, Belmebex.Model.SpecificationGridRowDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.SpecificationTypeDTO).IsAssignableFrom(sourceType) Then
			' SpecificationTypeDTO is tested before SpecificationTypeFullDTO.
			Return Copy(DirectCast(source, Belmebex.Model.SpecificationTypeDTO), DirectCast(target, Belmebex.Model.SpecificationTypeDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.SpecificationTypeFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.SpecificationTypeFullDTO), DirectCast(target, Belmebex.Model.SpecificationTypeFullDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.AllergenDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.AllergenDTO), DirectCast(target, Belmebex.Model.AllergenDTO), New Integer() {})
		ElseIf GetType(Belmebex.Model.MaterialDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, Belmebex.Model.MaterialDTO), DirectCast(target, Belmebex.Model.MaterialDTO), New Integer() {})
		ElseIf GetType(ParameterDefinitionMethodDefinitionHeaderDTO).IsAssignableFrom(sourceType) Then
			' The unqualified names in this tail resolve through the Imports list, as above. Their
			' Header and Full pairs are tested Header first, except
			' SchedulerTemplateEventTemplate, which runs Full first.
			Return Copy(DirectCast(source, ParameterDefinitionMethodDefinitionHeaderDTO), DirectCast(target, ParameterDefinitionMethodDefinitionHeaderDTO), New Integer() {})
		ElseIf GetType(ParameterDefinitionMethodDefinitionFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, ParameterDefinitionMethodDefinitionFullDTO), DirectCast(target, ParameterDefinitionMethodDefinitionFullDTO), New Integer() {})
		ElseIf GetType(WorksheetTypeInfoProfileHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, WorksheetTypeInfoProfileHeaderDTO), DirectCast(target, WorksheetTypeInfoProfileHeaderDTO), New Integer() {})
		ElseIf GetType(WorksheetTypeInfoProfileFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, WorksheetTypeInfoProfileFullDTO), DirectCast(target, WorksheetTypeInfoProfileFullDTO), New Integer() {})
		ElseIf GetType(UserProfileFunctionalAccessRightDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, UserProfileFunctionalAccessRightDTO), DirectCast(target, UserProfileFunctionalAccessRightDTO), New Integer() {})
		ElseIf GetType(SchedulerTemplateInfoProfileHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, SchedulerTemplateInfoProfileHeaderDTO), DirectCast(target, SchedulerTemplateInfoProfileHeaderDTO), New Integer() {})
		ElseIf GetType(RequestTemplateRequestTemplateHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, RequestTemplateRequestTemplateHeaderDTO), DirectCast(target, RequestTemplateRequestTemplateHeaderDTO), New Integer() {})
		ElseIf GetType(RequestTemplateRequestTemplateFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, RequestTemplateRequestTemplateFullDTO), DirectCast(target, RequestTemplateRequestTemplateFullDTO), New Integer() {})
		ElseIf GetType(FormulationFavoriteDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FormulationFavoriteDTO), DirectCast(target, FormulationFavoriteDTO), New Integer() {})
		ElseIf GetType(PlateTypeInfoProfileHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, PlateTypeInfoProfileHeaderDTO), DirectCast(target, PlateTypeInfoProfileHeaderDTO), New Integer() {})
		ElseIf GetType(PlateTypeInfoProfileFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, PlateTypeInfoProfileFullDTO), DirectCast(target, PlateTypeInfoProfileFullDTO), New Integer() {})
		ElseIf GetType(SchedulerTemplateEventTemplateFullDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, SchedulerTemplateEventTemplateFullDTO), DirectCast(target, SchedulerTemplateEventTemplateFullDTO), New Integer() {})
		ElseIf GetType(SchedulerTemplateEventTemplateDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, SchedulerTemplateEventTemplateDTO), DirectCast(target, SchedulerTemplateEventTemplateDTO), New Integer() {})
		ElseIf GetType(WorkspaceObjectDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, WorkspaceObjectDTO), DirectCast(target, WorkspaceObjectDTO), New Integer() {})
		ElseIf GetType(FrameSelectionDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, FrameSelectionDTO), DirectCast(target, FrameSelectionDTO), New Integer() {})
		ElseIf GetType(WorkflowTemplateInfoProfileHeaderDTO).IsAssignableFrom(sourceType) Then
			Return Copy(DirectCast(source, WorkflowTemplateInfoProfileHeaderDTO), DirectCast(target, WorkflowTemplateInfoProfileHeaderDTO), New Integer() {})
		ElseIf GetType(WorkflowTemplateInfoProfileFullDTO).IsAssignableFrom(sourceType) Then
			' This is the last of 326 type tests. A WorkflowTemplateInfoProfileFullDTO source runs
			' all 326 before matching, and an unlisted type also runs all 326 before falling
			' through.
			Return Copy(DirectCast(source, WorkflowTemplateInfoProfileFullDTO), DirectCast(target, WorkflowTemplateInfoProfileFullDTO), New Integer() {})
		Else
			' Reaching here copies nothing and leaves target untouched. An IBaseDTO type becomes
			' copyable through this dispatcher only by getting a branch above, placed where no
			' earlier test catches it, plus its own Copy overload.
			Return Nothing
		End If
	End Function

#End Region

#Region "Copy overloads the dispatcher above calls"

	''' <summary>
	''' Overwrites target's members with source's, as the other two-argument overloads do.
	''' </summary>
	Public Shared Function Copy(source As Model.ContextKeysWithAllowModifyDTO, target As Model.ContextKeysWithAllowModifyDTO, ParamArray counter() As Integer) As Model.ContextKeysWithAllowModifyDTO
		' HandleCounter's return value replaces the ParamArray for the rest of the method. From
		' the dispatcher the incoming array is always the fresh empty one it builds.
		counter = HandleCounter(counter)
		' When ShouldBreak is true the method leaves before the null test. Target keeps all its
		' old values and the caller gets Nothing, the same result as a null source or target.
		If ShouldBreak(counter) Then Return Nothing
		' Because the counter steps run first, they happen even for a null source or target. A
		' null target that the dispatcher let through its cast ends the copy here.
		If source Is Nothing OrElse target Is Nothing Then Return Nothing
		' Nineteen members are set: AllowModify and AccessRight, then seventeen context members.
		' Those first two are the same pair the HasComputedAllowModify overload sets.
		target.AllowModify = source.AllowModify
		target.AccessRight = source.AccessRight
		' CONTEXT and the five numbered keys are copied together. Each key from 1 to 5 then gets
		' its description and its type below, so every numbered key ends up with value,
		' description and type from the same source.
		target.CONTEXT = source.CONTEXT
		target.CONTEXT_KEY1 = source.CONTEXT_KEY1
		target.CONTEXT_KEY2 = source.CONTEXT_KEY2
		target.CONTEXT_KEY3 = source.CONTEXT_KEY3
		target.CONTEXT_KEY4 = source.CONTEXT_KEY4
		target.CONTEXT_KEY5 = source.CONTEXT_KEY5
		' ContextDescription is set before the numbered key descriptions. It belongs to CONTEXT
		' itself, not to any numbered key.
		target.ContextDescription = source.ContextDescription
		target.ContextKey1Description = source.ContextKey1Description
		target.ContextKey2Description = source.ContextKey2Description
		target.ContextKey3Description = source.ContextKey3Description
		target.ContextKey4Description = source.ContextKey4Description
		target.ContextKey5Description = source.ContextKey5Description
		' The five key types complete the context block. With them, the context members here match
		' the set the MixedParameterGroupDTO overload copies.
		target.ContextKey1Type = source.ContextKey1Type
		target.ContextKey2Type = source.ContextKey2Type
		target.ContextKey3Type = source.ContextKey3Type
		target.ContextKey4Type = source.ContextKey4Type
		target.ContextKey5Type = source.ContextKey5Type
		' Target itself is returned, so the dispatcher gives the caller back the instance it
		' passed in, now updated. A non-Nothing result means the copy ran to its end.
		Return target
	End Function

	''' <summary>
	''' Overwrites target's members with source's, as the other two-argument overloads do.
	''' </summary>
	Public Shared Function Copy(source As Model.MixedMethodDTO, target As Model.MixedMethodDTO, ParamArray counter() As Integer) As Model.MixedMethodDTO
		' Same counter handling as the other overloads: the array is replaced, then checked,
		' before any member is read or written.
		counter = HandleCounter(counter)
		If ShouldBreak(counter) Then Return Nothing
		' A null source or target returns Nothing with no member written, which is what the
		' dispatcher returns for a call with no target.
		If source Is Nothing OrElse target Is Nothing Then Return Nothing
		' Sixteen members are set. Unlike the context-key overloads, no CONTEXT or CONTEXT_KEY
		' member is touched here.
		target.AllowModify = source.AllowModify
		target.AccessRight = source.AccessRight
		' Sample, ParameterGroup and ParameterGroupNode are copied in the same order as in the
		' MixedParameterGroupDTO and MixedParameterDTO overloads.
		target.Sample = source.Sample
		target.ParameterGroup = source.ParameterGroup
		target.ParameterGroupNode = source.ParameterGroupNode
		' Each item and its node value are set back to back, Parameter with ParameterNode and
		' Method with MethodNode, so both come from the same source.
		target.Parameter = source.Parameter
		target.ParameterNode = source.ParameterNode
		target.Method = source.Method
		target.MethodNode = source.MethodNode
		target.Sequence = source.Sequence
		target.ShortDescription = source.ShortDescription
		' MethodDefinition and MethodDefinitionVersion are set one after the other from the same
		' source object.
		target.MethodDefinition = source.MethodDefinition
		target.MethodDefinitionVersion = source.MethodDefinitionVersion
		target.Description = source.Description
		' StatusStyle1 is copied here and in both other Mixed overloads.
		target.StatusStyle1 = source.StatusStyle1
		target.Position = source.Position
		' Returns the caller's target instance, not a new object.
		Return target
	End Function

	''' <summary>
	''' Overwrites target's members with source's, as the other two-argument overloads do.
	''' </summary>
	Public Shared Function Copy(source As Model.HasComputedAllowModify, target As Model.HasComputedAllowModify, ParamArray counter() As Integer) As Model.HasComputedAllowModify
		' Counter handling runs before anything else, as in the other overloads.
		counter = HandleCounter(counter)
		If ShouldBreak(counter) Then Return Nothing
		' Nothing is written when source or target is Nothing.
		If source Is Nothing OrElse target Is Nothing Then Return Nothing
		' Only these two members are written. Anything else the runtime object carries is left as
		' it was in target, because the method sees both objects only through
		' HasComputedAllowModify.
		target.AllowModify = source.AllowModify
		target.AccessRight = source.AccessRight
		' The returned reference is target, so the dispatcher passes the caller's own object back.
		Return target
	End Function

	''' <summary>
	''' Overwrites target's members with source's, as the other two-argument overloads do.
	''' </summary>
	Public Shared Function Copy(source As Model.MixedParameterGroupDTO, target As Model.MixedParameterGroupDTO, ParamArray counter() As Integer) As Model.MixedParameterGroupDTO
		' The counter array is normalised and checked before the null test, as elsewhere.
		counter = HandleCounter(counter)
		If ShouldBreak(counter) Then Return Nothing
		If source Is Nothing OrElse target Is Nothing Then Return Nothing
		' Thirty assignments are made: the two access members, the seventeen context members laid
		' out as in ContextKeysWithAllowModifyDTO, then eleven group members ending with
		' Parameters.
		target.AllowModify = source.AllowModify
		target.AccessRight = source.AccessRight
		' The context block copies CONTEXT, the five keys, their descriptions and their types, in
		' the same order as the ContextKeysWithAllowModifyDTO overload.
		target.CONTEXT = source.CONTEXT
		target.CONTEXT_KEY1 = source.CONTEXT_KEY1
		target.CONTEXT_KEY2 = source.CONTEXT_KEY2
		target.CONTEXT_KEY3 = source.CONTEXT_KEY3
		target.CONTEXT_KEY4 = source.CONTEXT_KEY4
		target.CONTEXT_KEY5 = source.CONTEXT_KEY5
		target.ContextDescription = source.ContextDescription
		target.ContextKey1Description = source.ContextKey1Description
		target.ContextKey2Description = source.ContextKey2Description
		target.ContextKey3Description = source.ContextKey3Description
		target.ContextKey4Description = source.ContextKey4Description
		target.ContextKey5Description = source.ContextKey5Description
		target.ContextKey1Type = source.ContextKey1Type
		target.ContextKey2Type = source.ContextKey2Type
		target.ContextKey3Type = source.ContextKey3Type
		target.ContextKey4Type = source.ContextKey4Type
		target.ContextKey5Type = source.ContextKey5Type
		' The group members start with the same three identity members the MixedMethodDTO overload
		' sets.
		target.Sample = source.Sample
		target.ParameterGroup = source.ParameterGroup
		target.ParameterGroupNode = source.ParameterGroupNode
		' ParameterProfileId and ParameterProfileVersion are copied together, so target's profile
		' and version come from the same source.
		target.ParameterProfileId = source.ParameterProfileId
		target.ParameterProfileVersion = source.ParameterProfileVersion
		target.Position = source.Position
		' ConfirmAssign is also set by the MixedParameterDTO overload, but not by the
		' MixedMethodDTO one.
		target.ConfirmAssign = source.ConfirmAssign
		target.StatusStyle1 = source.StatusStyle1
		target.Description = source.Description
		target.ShortDescription = source.ShortDescription
		' Parameters is handed to target's setter as it is. Nothing here copies its contents item
		' by item, so target receives the same value source holds.
		target.Parameters = source.Parameters
		' Target is returned once all thirty members are set.
		Return target
	End Function

	''' <summary>
	''' Overwrites target's members with source's, as the other two-argument overloads do.
	''' </summary>
	Public Shared Function Copy(source As Model.PriceHeaderDTO, target As Model.PriceHeaderDTO, ParamArray counter() As Integer) As Model.PriceHeaderDTO
		' Same counter steps as the other overloads, run before the null test.
		counter = HandleCounter(counter)
		If ShouldBreak(counter) Then Return Nothing
		If source Is Nothing OrElse target Is Nothing Then Return Nothing
		' Only AccessRight is set here, not AllowModify, unlike the Mixed and context-key
		' overloads.
		target.AccessRight = source.AccessRight
		' ID is overwritten too, so after the call target carries source's ID as well as its data.
		target.ID = source.ID
		target.PriceableObjectId = source.PriceableObjectId
		target.PriceableObjectType = source.PriceableObjectType
		target.PriceableObjectDescription = source.PriceableObjectDescription
		' PlantContext and PlantLO are copied side by side from source.
		target.PlantContext = source.PlantContext
		target.PlantLO = source.PlantLO
		target.PriceableObjectShortDescription = source.PriceableObjectShortDescription
		' The four price values are copied as stored. DiscountedPrice is not recomputed from Price
		' and Discount here, so target shows whatever source held, consistent or not.
		target.Price = source.Price
		target.Discount = source.Discount
		target.DiscountString = source.DiscountString
		target.DiscountedPrice = source.DiscountedPrice
		' IsDiscountRelative is copied along with the discount values.
		target.IsDiscountRelative = source.IsDiscountRelative
		' EffectiveFrom and EffectiveTill are copied with no range check, and
		' IsEffectiveTillEditable follows as stored.
		target.EffectiveFrom = source.EffectiveFrom
		target.EffectiveTill = source.EffectiveTill
		target.IsEffectiveTillEditable = source.IsEffectiveTillEditable
		' PriceType, PriceBehaviour and PriceTypeDescription are copied as a group.
		target.PriceType = source.PriceType
		target.PriceBehaviour = source.PriceBehaviour
		target.PriceTypeDescription = source.PriceTypeDescription
		' The price overloads use a Context member and five CONTEXT_KEY values with their
		' descriptions. They have no ContextKeyNType or ContextDescription assignments, unlike the
		' context-key overloads.
		target.Context = source.Context
		target.CONTEXT_KEY1 = source.CONTEXT_KEY1
		target.CONTEXT_KEY2 = source.CONTEXT_KEY2
		target.CONTEXT_KEY3 = source.CONTEXT_KEY3
		target.CONTEXT_KEY4 = source.CONTEXT_KEY4
		target.CONTEXT_KEY5 = source.CONTEXT_KEY5
		target.ContextKey1Description = source.ContextKey1Description
		target.ContextKey2Description = source.ContextKey2Description
		target.ContextKey3Description = source.ContextKey3Description
		target.ContextKey4Description = source.ContextKey4Description
		target.ContextKey5Description = source.ContextKey5Description
		' PriceContextDescription, ObjectType and PriceableObjectTypeDescription are copied as
		' stored in source.
		target.PriceContextDescription = source.PriceContextDescription
		target.ObjectType = source.ObjectType
		target.PriceableObjectTypeDescription = source.PriceableObjectTypeDescription
		' PriceDetails and Attributes go through plain assignment. This method does not copy their
		' contents.
		target.PriceDetails = source.PriceDetails
		target.Attributes = source.Attributes
		' Target is returned after thirty-five assignments.
		Return target
	End Function

	''' <summary>
	''' Overwrites target's members with source's, as the other two-argument overloads do.
	''' </summary>
	Public Shared Function Copy(source As Model.PriceFullDTO, target As Model.PriceFullDTO, ParamArray counter() As Integer) As Model.PriceFullDTO
		' Counter handling as above; a break returns Nothing before target is touched.
		counter = HandleCounter(counter)
		If ShouldBreak(counter) Then Return Nothing
		If source Is Nothing OrElse target Is Nothing Then Return Nothing
		' These are the same thirty-five members in the same order as the PriceHeaderDTO overload.
		' Neither overload calls the other, so the two lists stay in step only if both are edited
		' together.
		target.AccessRight = source.AccessRight
		target.ID = source.ID
		target.PriceableObjectId = source.PriceableObjectId
		target.PriceableObjectType = source.PriceableObjectType
		target.PriceableObjectDescription = source.PriceableObjectDescription
		target.PlantContext = source.PlantContext
		target.PlantLO = source.PlantLO
		target.PriceableObjectShortDescription = source.PriceableObjectShortDescription
		' Price, Discount, DiscountString and DiscountedPrice are copied independently, with
		' nothing derived from one another.
		target.Price = source.Price
		target.Discount = source.Discount
		target.DiscountString = source.DiscountString
		target.DiscountedPrice = source.DiscountedPrice
		target.IsDiscountRelative = source.IsDiscountRelative
		' The effective dates are copied as stored, with no check that EffectiveFrom precedes
		' EffectiveTill.
		target.EffectiveFrom = source.EffectiveFrom
		target.EffectiveTill = source.EffectiveTill
		target.IsEffectiveTillEditable = source.IsEffectiveTillEditable
		target.PriceType = source.PriceType
		target.PriceBehaviour = source.PriceBehaviour
		target.PriceTypeDescription = source.PriceTypeDescription
		' The context members are copied in the same pattern as in the PriceHeaderDTO overload:
		' Context, then five keys, then five descriptions.
		target.Context = source.Context
		target.CONTEXT_KEY1 = source.CONTEXT_KEY1
		target.CONTEXT_KEY2 = source.CONTEXT_KEY2
		target.CONTEXT_KEY3 = source.CONTEXT_KEY3
		target.CONTEXT_KEY4 = source.CONTEXT_KEY4
		target.CONTEXT_KEY5 = source.CONTEXT_KEY5
		target.ContextKey1Description = source.ContextKey1Description
		target.ContextKey2Description = source.ContextKey2Description
		target.ContextKey3Description = source.ContextKey3Description
		target.ContextKey4Description = source.ContextKey4Description
		target.ContextKey5Description = source.ContextKey5Description
		target.PriceContextDescription = source.PriceContextDescription
		target.ObjectType = source.ObjectType
		target.PriceableObjectTypeDescription = source.PriceableObjectTypeDescription
		' As in the header overload, PriceDetails and Attributes are passed to target's setters
		' with no copy made here.
		target.PriceDetails = source.PriceDetails
		target.Attributes = source.Attributes
		' Returns the caller's target.
		Return target
	End Function

	''' <summary>
	''' Overwrites target's members with source's, as the other two-argument overloads do.
	''' </summary>
	Public Shared Function Copy(source As Model.MixedParameterDTO, target As Model.MixedParameterDTO, ParamArray counter() As Integer) As Model.MixedParameterDTO
		' The counter array is handled before the null test.
		counter = HandleCounter(counter)
		If ShouldBreak(counter) Then Return Nothing
		If source Is Nothing OrElse target Is Nothing Then Return Nothing
		' Seventeen members are set: the access pair, group identity, parameter identity with its
		' definition version and sequence, display members, ConfirmAssign and Methods.
		target.AllowModify = source.AllowModify
		target.AccessRight = source.AccessRight
		target.Sample = source.Sample
		target.ParameterGroup = source.ParameterGroup
		target.ParameterGroupNode = source.ParameterGroupNode
		' Parameter and ParameterNode are set together, as in the MixedMethodDTO overload.
		target.Parameter = source.Parameter
		target.ParameterNode = source.ParameterNode
		' ParameterSequence and ParameterDefinitionSequence are two separate members, and both are
		' copied.
		target.ParameterSequence = source.ParameterSequence
		target.Description = source.Description
		target.ShortDescription = source.ShortDescription
		' ParameterDefinition and its version are set one after the other from the same source.
		target.ParameterDefinition = source.ParameterDefinition
		target.ParameterDefinitionVersion = source.ParameterDefinitionVersion
		target.ParameterDefinitionSequence = source.ParameterDefinitionSequence
		target.StatusStyle1 = source.StatusStyle1
		target.Position = source.Position
		' ConfirmAssign is copied here as in the MixedParameterGroupDTO overload.
		target.ConfirmAssign = source.ConfirmAssign
		' Methods is handed to target's setter as it is, with no copy of its contents.
		target.Methods = source.Methods
		' Target is returned after all seventeen assignments.
		Return target
	End Function

#End Region

End Class
