' Gathers, behind one disposable object, a read-only repository property for each entity type the
' model layer works with, together with the operations that act across them: naming the database
' connection, exposing the session and a transaction id, drawing sequence values, saving changes
' with a reason and writing lifecycle events. Each repository is typed IRepository(Of T) for a
' concrete entity. GetRepository, AddToDbSet and RemoveFromDbSet serve callers that hold the
' entity type only as a type parameter or as a runtime Type. Because it inherits IDisposable, the
' object has a lifetime that the caller ends with Dispose or a Using block.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF

Namespace Interfaces

    ''' <summary>
    ''' To add an entity type, declare a property here and implement it in every class that
    ''' implements this interface, since Visual Basic requires each interface member to be
    ''' implemented. Removing a property breaks every caller that reads it.
    ''' </summary>
    Public Interface IUnitOfWork
        Inherits IDisposable

        ''' <summary>
        ''' The method takes no arguments, so the name it returns comes from the instance itself and
        ''' not from anything the caller supplies.
        ''' </summary>
        Function GetDatabaseConnectionName() As String

        ''' <summary>
        ''' Every repository member is ReadOnly, so callers can use a repository but cannot replace
        ''' it. Whether a property returns the same instance on each read is left to the
        ''' implementation, so callers should not rely on either behaviour.
        ''' </summary>
        ReadOnly Property AttributeDefinitionRepository As IRepository(Of RndvAu)
        ReadOnly Property AttributeHistoryRepository As IRepository(Of RndvAuHs)
        ReadOnly Property AttributeDefinitionListTypeRepository As IRepository(Of RndvAuList)
        ReadOnly Property AttributeDefinitionSqlTypeRepository As IRepository(Of RndvAuSql)

        ''' <summary>
        ''' Some names in this group carry the Repository suffix and some do not
        ''' (InfoProfileAccessRights has none). The suffix carries no meaning: every member here is
        ''' an IRepository(Of T) and is used the same way.
        ''' </summary>
        ReadOnly Property InfoProfileRepository As IRepository(Of RndvIp)
        ReadOnly Property InfoProfileHistoryRepository As IRepository(Of RndvIpHs)
        ReadOnly Property InfoProfileAttributesRepository As IRepository(Of RndvIpAu)
        ReadOnly Property InfoProfileInfoFieldsRepository As IRepository(Of RndvIpIe)
        ReadOnly Property InfoProfileInfoFieldsFormulasRepository As IRepository(Of RndvIpIeFormula)
        ReadOnly Property InfoProfileInfoFieldsPsRepository As IRepository(Of RndvIpIePs)
        ReadOnly Property InfoProfileInfoFieldsSpreadsheetRepository As IRepository(Of RndvIpIeSpreadSheet)
        ReadOnly Property InfoProfileInfoFieldAttributesRepository As IRepository(Of RndvIpIeAu)
        ReadOnly Property InfoProfileInfoFieldParameterAttributesRepository As IRepository(Of RndvIpIePsAu)
        ReadOnly Property InfoProfileInfoFieldParameterDynamicAttributesRepository As IRepository(Of RndvIpIePsDa)
        ReadOnly Property InfoProfileAccessRights As IRepository(Of RndvIpAc)
        ReadOnly Property InfoProfileInfoFieldSpreadSheetCellRepository As IRepository(Of RndvIpIeSpreadSheetCell)

        ReadOnly Property InfoFieldDefinitionRepository As IRepository(Of RndvIe)
        ReadOnly Property InfoFieldDefinitionListTypeRepository As IRepository(Of RndvIeList)
        ReadOnly Property InfoFieldDefinitionSpinTypeRepository As IRepository(Of RndvIeSpin)
        ReadOnly Property InfoFieldLayoutRepository As IRepository(Of RndvIeLy)
        ReadOnly Property InfoFieldParameterProfileRepository As IRepository(Of RndvIePp)
        ReadOnly Property InfoFieldDefinitionSqlTypeRepository As IRepository(Of RndvIeSql)
        ReadOnly Property InfoFieldDefinitionHistoryRepository As IRepository(Of RndvIeHs)
        ReadOnly Property InfoFieldAttributesRepository As IRepository(Of RndvIeAu)
        ReadOnly Property InfoFieldDefinitionAccessRights As IRepository(Of RndvIeAc)

        ReadOnly Property MethodDefinitionRepository As IRepository(Of RndvMt)
        ReadOnly Property MethodDefinitionHistoryRepository As IRepository(Of RndvMtHs)
        ReadOnly Property MethodDefinitionCellRepository As IRepository(Of RndvMtCell)
        ReadOnly Property MethodDefinitionMeasurementRangesRepository As IRepository(Of RndvMtMr)

        ''' <summary>
        ''' ComponentRepository is typed on RndvCp, which is a different entity from the RndvComp
        ''' used by SpecificationComponentRepository further down. Do not swap the two names when
        ''' moving code between them.
        ''' </summary>
        ReadOnly Property ComponentRepository As IRepository(Of RndvCp)
        ReadOnly Property MethodDefinitionCellListRepository As IRepository(Of RndvMtCellList)
        ReadOnly Property MethodDefinitionCellSpinRepository As IRepository(Of RndvMtCellSpin)
        ReadOnly Property MethodDefinitionCellSqlRepository As IRepository(Of RndvMtCellSql)
        ReadOnly Property MethodDefinitionAttributesRepository As IRepository(Of RndvMtAu)
        ReadOnly Property MethodDefinitionAccessRights As IRepository(Of RndvMtAc)
        ReadOnly Property MethodDefinitionCellSpreadSheet As IRepository(Of RndvMtCellSpreadSheet)
        ReadOnly Property MethodDefinitionCellSpreadSheetCell As IRepository(Of RndvMtCellSpreadSheetCell)
        ReadOnly Property MethodDefinitionEquipmentTypes As IRepository(Of RndvMtEqTp)
        ReadOnly Property MethodDefinitionCellEquipmentTypes As IRepository(Of RndvMtCellEqTp)

        ReadOnly Property ParameterDefinitionRepository As IRepository(Of RndvPr)
        ReadOnly Property ParameterDefinitionHistoryRepository As IRepository(Of RndvPrHs)

        ReadOnly Property ParameterDefinitionAttributes As IRepository(Of RndvPrAu)
        ReadOnly Property ParameterDefinitionMethods As IRepository(Of RndvPrMt)
        ReadOnly Property ParameterDefinitionChartTypes As IRepository(Of RndvPrCy)

        ReadOnly Property ParameterDefinitionMethodAttributes As IRepository(Of RndvPrMtAu)
        ReadOnly Property ParameterDefinitionAccessRights As IRepository(Of RndvPrAc)

        ReadOnly Property ParameterProfileRepository As IRepository(Of RndvPp)
        ReadOnly Property ParameterProfileHistoryRepository As IRepository(Of RndvPpHs)

        ReadOnly Property ParameterProfileAttributes As IRepository(Of RndvPpAu)
        ReadOnly Property ParameterProfileParameters As IRepository(Of RndvPpPr)
        ReadOnly Property ParameterProfileParameterAttributes As IRepository(Of RndvPpPrAu)
        ReadOnly Property ParameterProfileAccessRights As IRepository(Of RndvPpAc)

        ''' <summary>
        ''' Context and ContextDetails are entity repositories like the rest even though they lack
        ''' the suffix. Context here is an IRepository(Of RndvContext), not a data context or a
        ''' connection.
        ''' </summary>
        ReadOnly Property Context As IRepository(Of RndvContext)
        ReadOnly Property ContextDetails As IRepository(Of RndvContextDetails)

        ''' <summary>
        ''' These three members differ only in their entity types, RndvPpSpa, RndvPpSpb and
        ''' RndvPpSpc, so each is a separate repository and they cannot be used in place of one
        ''' another.
        ''' </summary>
        ReadOnly Property ParameterProfileSpa As IRepository(Of RndvPpSpa)
        ReadOnly Property ParameterProfileSpb As IRepository(Of RndvPpSpb)
        ReadOnly Property ParameterProfileSpc As IRepository(Of RndvPpSpc)

        ReadOnly Property SampleTypeRepository As IRepository(Of RndvSt)
        ReadOnly Property SampleTypeHistoryRepository As IRepository(Of RndvStHs)
        ReadOnly Property SampleTypeAttributes As IRepository(Of RndvStAu)
        ReadOnly Property SampleTypeParameterProfiles As IRepository(Of RndvStPp)
        ReadOnly Property SampleTypeParameterProfileAttributes As IRepository(Of RndvStPpAu)
        ReadOnly Property SampleTypeInfoProfiles As IRepository(Of RndvStIp)
        ReadOnly Property SampleTypeInfoProfileAttributes As IRepository(Of RndvStIpAu)
        ReadOnly Property SampleTypeSampleTypes As IRepository(Of RndvStSt)
        ReadOnly Property SampleTypeAccessRights As IRepository(Of RndvStAc)
        ReadOnly Property SampleTypeLocations As IRepository(Of RndvStLo)

        ReadOnly Property RequestTypeRepository As IRepository(Of RndvRt)
        ReadOnly Property RequestTypeHistoryRepository As IRepository(Of RndvRtHs)
        ReadOnly Property RequestTypeAttributes As IRepository(Of RndvRtAu)
        ReadOnly Property RequestTypeSampleTypes As IRepository(Of RndvRtSt)
        ReadOnly Property RequestTypeSampleTypeAttributes As IRepository(Of RndvRtStAu)
        ReadOnly Property RequestTypeInfoProfiles As IRepository(Of RndvRtIp)
        ReadOnly Property RequestTypeInfoProfileAttributes As IRepository(Of RndvRtIpAu)
        ReadOnly Property RequestTypeRequests As IRepository(Of RndvRtRt)
        ReadOnly Property RequestTypeRequestAttributes As IRepository(Of RndvRtRtAu)
        ReadOnly Property RequestTypeClass As IRepository(Of RndvRtCl)
        ReadOnly Property RequestTypeAccessRights As IRepository(Of RndvRtAc)
        ReadOnly Property RequestTypeLocations As IRepository(Of RndvRtLo)

        ReadOnly Property LayoutRepository As IRepository(Of RndvLy)
        ReadOnly Property LayoutDetailsRepository As IRepository(Of RndvLyDetails)
        ReadOnly Property LayoutBomHeaderDetailsRepository As IRepository(Of RndvLyBomHeaderDetails)
        ReadOnly Property LayoutHistoryRepository As IRepository(Of RndvLyHs)
        ReadOnly Property LayoutPreferencesRepository As IRepository(Of RndvLyPref)

        ReadOnly Property WorksheetTypeRepository As IRepository(Of RndvWt)
        ReadOnly Property WorksheetTypeHistoryRepository As IRepository(Of RndvWtHs)
        ReadOnly Property WorksheetTypeAttributes As IRepository(Of RndvWtAu)
        ReadOnly Property WorksheetTypeInfoProfiles As IRepository(Of RndvWtIp)
        ReadOnly Property WorksheetTypeInfoProfileAttributes As IRepository(Of RndvWtIpAu)
        ReadOnly Property WorksheetTypeRows As IRepository(Of RndvWtRows)
        ReadOnly Property WorksheetTypeAccessRights As IRepository(Of RndvWtAc)

        ReadOnly Property FrameRepository As IRepository(Of RndvFr)
        ReadOnly Property FrameHistoryRepository As IRepository(Of RndvFrHs)
        ReadOnly Property FrameAccessRights As IRepository(Of RndvFrAc)
        ReadOnly Property FrameAttributes As IRepository(Of RndvFrAu)
        ReadOnly Property FrameInfoProfiles As IRepository(Of RndvFrIp)
        ReadOnly Property FrameInfoProfileAttributes As IRepository(Of RndvFrIpAu)

        ReadOnly Property PlateTypeRepository As IRepository(Of RndvPlt)
        ReadOnly Property PlateTypeHistoryRepository As IRepository(Of RndvPltHs)
        ReadOnly Property PlateTypeAttributes As IRepository(Of RndvPltAu)
        ReadOnly Property PlateTypeInfoProfiles As IRepository(Of RndvPltIp)
        ReadOnly Property PlateTypeInfoProfileAttributes As IRepository(Of RndvPltIpAu)
        ReadOnly Property PlateTypeWells As IRepository(Of RndvPltWell)
        ReadOnly Property PlateTypeAccessRights As IRepository(Of RndvPltAc)

        ReadOnly Property TaskRepository As IRepository(Of RndvTk)
        ReadOnly Property TaskHistoryRepository As IRepository(Of RndvTkHs)
        ReadOnly Property TaskDetailsRepository As IRepository(Of RndvTkDetails)
        ReadOnly Property TaskDetailsSqlRepository As IRepository(Of RndvTkDetailsSql)
        ReadOnly Property TaskPreferences As IRepository(Of RndvTkPref)

        ReadOnly Property LifeCycleRepository As IRepository(Of RndvLc)
        ReadOnly Property LifeCycleHistoryRepository As IRepository(Of RndvLcHs)
        ReadOnly Property LifeCycleTransitionsRepository As IRepository(Of RndvLcTr)
        ReadOnly Property LifeCycleTransitionActionFunctionsRepository As IRepository(Of RndvLcAf)
        ReadOnly Property LifeCycleTransitionFAsRepository As IRepository(Of RndvLcFa)
        ReadOnly Property LifeCycleTransitionFAUPsRepository As IRepository(Of RndvLcFaUp)
        ReadOnly Property LifeCycleTransitionFAUSsRepository As IRepository(Of RndvLcFaUs)
        ReadOnly Property LifeCycleStatusesRepository As IRepository(Of RndvLcSs)
        ReadOnly Property LifeCycleLifeCycleTypesRepository As IRepository(Of RndvLcLcType)

        ''' <summary>
        ''' StatusesRepository and StatusRepository further down share the type IRepository(Of
        ''' RndvSs). The interface does not say whether both return the same repository, so code
        ''' that compares or caches them by reference should not assume either way.
        ''' </summary>
        ReadOnly Property StatusesRepository As IRepository(Of RndvSs)

        ReadOnly Property LifeCycleTypeRepository As IRepository(Of RndvLcType)

        ReadOnly Property UserRepository As IRepository(Of RndvUs)
        ReadOnly Property UserProfileRepository As IRepository(Of RndvUp)
        ReadOnly Property UserProfileUsersRepository As IRepository(Of RndvUpUs)

        ''' <summary>
        ''' Among the properties, Session and TransactionId are the only two that are not entity
        ''' repositories. Session is typed on RnDConnection, not on an entity type.
        ''' </summary>
        ReadOnly Property Session As ISession(Of RnDConnection)

        ''' <summary>
        ''' The value is exposed once on the unit of work rather than on each repository, and
        ''' callers can read it but not set it.
        ''' </summary>
        ReadOnly Property TransactionId As Long

        ReadOnly Property PreferencesRepository As IRepository(Of RndvPref)
        ReadOnly Property LanguagesRepository As IRepository(Of RndvLang)

        ReadOnly Property ChartTypeRepository As IRepository(Of RndvCy)
        ReadOnly Property ChartTypeStyleRepository As IRepository(Of RndvCyStyle)
        ReadOnly Property ChartTypeAttributesRepository As IRepository(Of RndvCyAu)
        ReadOnly Property ChartTypeHistoryRepository As IRepository(Of RndvCyHs)
        ReadOnly Property ChartTypeAccessRights As IRepository(Of RndvCyAc)

        ReadOnly Property EventTemplateRepository As IRepository(Of RndvEt)
        ReadOnly Property EventTemplateAttributesRepository As IRepository(Of RndvEtAu)
        ReadOnly Property EventTemplateHistoryRepository As IRepository(Of RndvEtHs)
        ReadOnly Property EventTemplateAccessRights As IRepository(Of RndvEtAc)

        ReadOnly Property LocationTypeRepository As IRepository(Of RndvLoType)
        ReadOnly Property LocationTypeHistoryRepository As IRepository(Of RndvLoTypeHs)

        ReadOnly Property LocationRepository As IRepository(Of RndvLo)
        ReadOnly Property LocationHistoryRepository As IRepository(Of RndvLoHs)
        ReadOnly Property LocationAllergensRepository As IRepository(Of RndvLoAl)

        ReadOnly Property StatusRepository As IRepository(Of RndvSs)
        ReadOnly Property StatusHistoryRepository As IRepository(Of RndvSsHs)

        ReadOnly Property AllergenRepository As IRepository(Of RndvAl)
        ReadOnly Property AllergenHistoryRepository As IRepository(Of RndvAlHs)

        ReadOnly Property ComponentFunctionRepository As IRepository(Of RndvFn)
        ReadOnly Property ComponentFunctionHistoryRepository As IRepository(Of RndvFnHs)

        ReadOnly Property ComponentGroupRepository As IRepository(Of RndvGr)
        ReadOnly Property ComponentGroupHistoryRepository As IRepository(Of RndvGrHs)

        ReadOnly Property RegulationRepository As IRepository(Of RndvReg)
        ReadOnly Property RegulationHistoryRepository As IRepository(Of RndvRegHs)
        ReadOnly Property SynonymRepository As IRepository(Of RndvSyn)
        ReadOnly Property SynonymHistoryRepository As IRepository(Of RndvSynHs)
        ReadOnly Property SynonymRegulations As IRepository(Of RndvRegSyn)

        ReadOnly Property SpecificationTypeRepository As IRepository(Of RndvStype)
        ReadOnly Property SpecificationTypeHistoryRepository As IRepository(Of RndvStypeHs)
        ReadOnly Property SpecificationTypeApprovalsRepository As IRepository(Of RndvStypeApproval)

        ReadOnly Property CompetenceRepository As IRepository(Of RndvCm)
        ReadOnly Property CompetenceHistoryRepository As IRepository(Of RndvCmHs)
        ReadOnly Property CompetenceDocumentRepository As IRepository(Of RndvCmDc)
        ReadOnly Property CompetenceTrainingsRepository As IRepository(Of RndvCmRt)

        ReadOnly Property DocumentsRepository As IRepository(Of RndvDc)

        ReadOnly Property SpecificationComponentRepository As IRepository(Of RndvComp)
        ReadOnly Property SpecificationComponentHistoryRepository As IRepository(Of RndvCompHs)
        ReadOnly Property SpecificationComponentAttributesRepository As IRepository(Of RndvCompAu)
        ReadOnly Property SpecificationComponentAllergensRepository As IRepository(Of RndvCompAl)
        ReadOnly Property SpecificationComponentSynonymsRepository As IRepository(Of RndvCompSyn)
        ReadOnly Property SpecificationComponentGroupsRepository As IRepository(Of RndvCompGr)
        ReadOnly Property SpecificationComponentFunctionsRepository As IRepository(Of RndvCompFn)

        ReadOnly Property SchedulerTemplateRepository As IRepository(Of RndvScht)
        ReadOnly Property SchedulerTemplateHistoryRepository As IRepository(Of RndvSchtHs)
        ReadOnly Property SchedulerTemplateAttributes As IRepository(Of RndvSchtAu)
        ReadOnly Property SchedulerTemplateAccessRights As IRepository(Of RndvSchtAc)
        ReadOnly Property SchedulerTemplateEventTemplates As IRepository(Of RndvSchtEt)

        ReadOnly Property SpreadSheetCoRepository As IRepository(Of RndvSpreadSheetCo)
        ReadOnly Property SpreadSheetCoCellValidationRepository As IRepository(Of RndvSpreadSheetCoCellValidation)
        ReadOnly Property SpreadSheetCoColumnRepository As IRepository(Of RndvSpreadSheetCoColumn)
        ReadOnly Property SpreadSheetCoNameRepository As IRepository(Of RndvSpreadSheetCoName)
        ReadOnly Property SpreadSheetCoRowRepository As IRepository(Of RndvSpreadSheetCoRow)
        ReadOnly Property SpreadSheetCoWsRepository As IRepository(Of RndvSpreadSheetCoWs)
        ''' <summary>
        ''' EquipmentTypeRepository sits at the end of the spreadsheet members but is typed on an
        ''' equipment entity, RndvEqTp. Its position has no effect, because the order of interface
        ''' members matters neither to callers nor to implementers.
        ''' </summary>
        ReadOnly Property EquipmentTypeRepository As IRepository(Of RndvEqTp)

        ReadOnly Property EquipmentRepository As IRepository(Of RndvEq)
        ReadOnly Property EquipmentHistoryRepository As IRepository(Of RndvEqHs)
        ReadOnly Property EquipmentAccessRights As IRepository(Of RndvEqAc)
        ReadOnly Property EquipmentAttributesRepository As IRepository(Of RndvEqAu)
        ReadOnly Property EquipmentMeasurementRanges As IRepository(Of RndvEqMr)
        ReadOnly Property EquipmentConstants As IRepository(Of RndvEqCt)
        ReadOnly Property EquipmentCategories As IRepository(Of RndvEqCat)
        ReadOnly Property EquipmentEquipmentsRepository As IRepository(Of RndvEqEq)
        ReadOnly Property EquipmentEquipmentTypes As IRepository(Of RndvEqEqTp)
        ReadOnly Property EquipmentInterventions As IRepository(Of RndvEqInt)

        ReadOnly Property SystemRepository As IRepository(Of RndvSystem)

        ''' <summary>
        ''' The type argument selects which sequence the value comes from. The IHasSequence
        ''' constraint rejects, at compile time, any type that does not implement it. The result is
        ''' a Decimal, not a Long, so callers that store it in an integer key must convert it, and
        ''' the conversion fails for values outside the target type's range.
        ''' </summary>
        Function GetSequence(Of T As IHasSequence)() As Decimal

        ''' <summary>
        ''' The repository of any entity type, for callers that hold the type only as a type parameter
        ''' (the glossary synchronisation's transfer objects).
        ''' </summary>
        Function GetRepository(Of T As {Class, IEntity})() As IRepository(Of T)

        ''' <summary>
        ''' The reason is passed once per call, not per entity. Changes that need different reasons
        ''' must therefore be saved in separate calls.
        ''' </summary>
        Sub SaveChanges(ByVal aReason As String)

        ''' <summary>
        ''' aEventDetails is a ParamArray, so callers may list zero or more key/value pairs inline
        ''' or pass an array. With no details listed the method receives an empty array of length
        ''' zero, and it receives Nothing only when Nothing is passed explicitly.
        ''' </summary>
        Sub InsertEvent(ByVal aEntityWithLifecycle As IEntityWithLifecycle,
                        ByVal aEventType As EventType,
                        ByVal ParamArray aEventDetails() As CustomKeyValuePair(Of String, Object))

        ''' <summary>
        ''' This method takes exactly the same parameters as InsertEvent, so a call switches between
        ''' the two by name alone. The name marks this one as using a new transaction, and the
        ''' signature shows no other difference.
        ''' </summary>
        Sub InsertEventInNewTransaction(ByVal aEntityWithLifecycle As IEntityWithLifecycle,
                        ByVal aEventType As EventType,
                        ByVal ParamArray aEventDetails() As CustomKeyValuePair(Of String, Object))

        ''' <summary>
        ''' The entity type is taken as a runtime Type instead of a type parameter, for callers that
        ''' cannot name T at compile time. Nothing in the signature checks that aEntityToAdd is an
        ''' instance of aEntityType, so the caller must pass values that match.
        ''' </summary>
        Sub AddToDbSet(ByVal aEntityType As Type, ByVal aEntityToAdd As IEntity)
        ''' <summary>
        ''' This method mirrors AddToDbSet with the same two parameters, and the same rule applies:
        ''' aEntityType and the entity passed must match, because the signature does not enforce it.
        ''' </summary>
        Sub RemoveFromDbSet(ByVal aEntityType As Type, ByVal aEntityToAdd As IEntity)

    End Interface

End Namespace
