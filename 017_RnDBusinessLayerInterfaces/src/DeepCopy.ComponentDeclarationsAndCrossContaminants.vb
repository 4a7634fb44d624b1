' Makes property-by-property copies of workflow-header, material-location, life-cycle,
' task-filter, value-list, condition, scheduler test-plan, component-declaration and
' cross-contaminant DTOs. Each type has a one-argument Copy that builds and fills a new instance.
' Most types also have a two-argument Copy that overwrites an existing target and returns it. That
' form first passes its ParamArray counter through HandleCounter and asks ShouldBreak whether to
' stop, and only then checks for null arguments. Properties are copied by plain assignment, so a
' reference-typed value is shared between source and copy. Only Item and InfoCard of the
' bill-of-material parameters go through Copy again, and Option Strict Off lets the assignments
' compile with implicit narrowing and late binding.
Option Strict Off

Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy
    ''' <summary>
    ''' Returns a new WorkflowHeaderDTO filled from source. The copy is separate only at the top
    ''' level, because each property is assigned rather than cloned.
    ''' </summary>
    Public Shared Function Copy(source As WorkflowHeaderDTO) As WorkflowHeaderDTO
        ' A null source gives Nothing instead of an exception, so callers can pass optional child
        ' objects straight through without checking them first.
        If source Is Nothing Then
            Return Nothing
        End If

        ' The parameterless constructor runs first and the properties are assigned after it. Any
        ' WorkflowHeaderDTO property not listed below keeps the constructor's default, so a
        ' property added to the DTO must also be added here and in the target overload.
        Dim copiedObject As New WorkflowHeaderDTO()
        copiedObject.AllowModify = source.AllowModify
        copiedObject.AccessRight = source.AccessRight
        copiedObject.ID = source.ID
        copiedObject.ShortDescription = source.ShortDescription
        copiedObject.Description = source.Description
        copiedObject.CreatedOn = source.CreatedOn
        copiedObject.StatusStyle1 = source.StatusStyle1
        copiedObject.CreatedBy = source.CreatedBy
        copiedObject.CreatedByUsername = source.CreatedByUsername
        copiedObject.ExecutionStartDate = source.ExecutionStartDate
        copiedObject.ExecutionEndDate = source.ExecutionEndDate
        copiedObject.LogHistory = source.LogHistory
        copiedObject.WorkflowTemplate = source.WorkflowTemplate
        copiedObject.WorkflowTemplateVersion = source.WorkflowTemplateVersion
        copiedObject.WorkflowTemplateShortDescription = source.WorkflowTemplateShortDescription
        copiedObject.ModifyReason = source.ModifyReason
        copiedObject.LifeCycleDescription = source.LifeCycleDescription
        copiedObject.ObjectType = source.ObjectType
        copiedObject.LifeCycle = source.LifeCycle
        copiedObject.AllowModify = source.AllowModify
        copiedObject.StatusDescription = source.StatusDescription
        copiedObject.Active = source.Active
        copiedObject.Status = source.Status
        copiedObject.LifecycleVersion = source.LifecycleVersion
        copiedObject.UNIQUE_ID = source.UNIQUE_ID
        Return copiedObject
    End Function
    ''' <summary>
    ''' Overwrites target with source's values and returns that same target instance, so the call
    ''' can be used inline. On every early exit, target is left untouched and Nothing is returned.
    ''' </summary>
    Public Shared Function Copy(source As WorkflowHeaderDTO, target As WorkflowHeaderDTO, ParamArray counter As Integer()) As WorkflowHeaderDTO
        ' counter is replaced by whatever HandleCounter returns before it is tested. When a caller
        ' leaves out the ParamArray, Visual Basic passes a zero-length array here, not Nothing.
        counter = HandleCounter(counter)
        ' This guard comes before the null checks, so when ShouldBreak is true the result is
        ' Nothing even for valid arguments. From the return value alone, callers cannot tell this
        ' case apart from a null argument.
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' If either argument is Nothing, the method stops before any assignment. A null argument
        ' therefore never leaves target half overwritten.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' This assignment list mirrors the one-argument overload property for property. The two
        ' overloads stay in step only if they are edited together.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.CreatedOn = source.CreatedOn
        target.StatusStyle1 = source.StatusStyle1
        target.CreatedBy = source.CreatedBy
        target.CreatedByUsername = source.CreatedByUsername
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.LogHistory = source.LogHistory
        target.WorkflowTemplate = source.WorkflowTemplate
        target.WorkflowTemplateVersion = source.WorkflowTemplateVersion
        target.WorkflowTemplateShortDescription = source.WorkflowTemplateShortDescription
        target.ModifyReason = source.ModifyReason
        target.LifeCycleDescription = source.LifeCycleDescription
        target.ObjectType = source.ObjectType
        target.LifeCycle = source.LifeCycle
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.Active = source.Active
        target.Status = source.Status
        target.LifecycleVersion = source.LifecycleVersion
        target.UNIQUE_ID = source.UNIQUE_ID
        Return target
    End Function


    ''' <summary>
    ''' Copies the identity, validity-date, status, scrap, lead-time, discontinuation and
    ''' planned/actual status properties of a MaterialLocationFullDTO into a new instance.
    ''' </summary>
    Public Shared Function Copy(source As MaterialLocationFullDTO) As MaterialLocationFullDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' The object initializer sets all 32 properties after the parameterless constructor runs
        ' and before the reference is returned. Callers therefore never see a half-filled copy,
        ' and the member order matches the target overload below.
        Return New MaterialLocationFullDTO With {.ID = source.ID, .ShortDescription = source.ShortDescription, .Description = source.Description, .LocationType = source.LocationType, .TimeZone = source.TimeZone, .EffectiveFrom = source.EffectiveFrom, .EffectiveTill = source.EffectiveTill, .LogHistory = source.LogHistory, .UNIQUE_ID = source.UNIQUE_ID, .ObjectType = source.ObjectType, .LifecycleVersion = source.LifecycleVersion, .LifeCycleDescription = source.LifeCycleDescription, .StatusStyle1 = source.StatusStyle1, .LifeCycle = source.LifeCycle, .Status = source.Status, .Active = source.Active, .AllowModify = source.AllowModify, .StatusDescription = source.StatusDescription, .IssueUOM = source.IssueUOM, .AssemblyScrap = source.AssemblyScrap, .ComponentScrap = source.ComponentScrap, .LeadTimeOffset = source.LeadTimeOffset, .RelevencyToCosting = source.RelevencyToCosting, .BulkMaterial = source.BulkMaterial, .ItemCategory = source.ItemCategory, .IssueLocation = source.IssueLocation, .DiscontinuationIndicator = source.DiscontinuationIndicator, .DiscontinuationDate = source.DiscontinuationDate, .OperationalStep = source.OperationalStep, .ComponentScrapSync = source.ComponentScrapSync, .ActualStatus = source.ActualStatus, .PlannedStatus = source.PlannedStatus}
    End Function
    ''' <summary>
    ''' Uses the same guard order as the workflow-header overload: the counter check first, then the
    ''' null check, then a full overwrite of the same 32 properties on target.
    ''' </summary>
    Public Shared Function Copy(source As MaterialLocationFullDTO, target As MaterialLocationFullDTO, ParamArray counter As Integer()) As MaterialLocationFullDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.LocationType = source.LocationType
        target.TimeZone = source.TimeZone
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.LogHistory = source.LogHistory
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.StatusStyle1 = source.StatusStyle1
        target.LifeCycle = source.LifeCycle
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.IssueUOM = source.IssueUOM
        target.AssemblyScrap = source.AssemblyScrap
        ' ComponentScrap and ComponentScrapSync are taken as stored values. Nothing here works one
        ' out from the other, so the copy keeps whatever pair the source held.
        target.ComponentScrap = source.ComponentScrap
        target.LeadTimeOffset = source.LeadTimeOffset
        target.RelevencyToCosting = source.RelevencyToCosting
        target.BulkMaterial = source.BulkMaterial
        target.ItemCategory = source.ItemCategory
        target.IssueLocation = source.IssueLocation
        target.DiscontinuationIndicator = source.DiscontinuationIndicator
        target.DiscontinuationDate = source.DiscontinuationDate
        target.OperationalStep = source.OperationalStep
        target.ComponentScrapSync = source.ComponentScrapSync
        target.ActualStatus = source.ActualStatus
        target.PlannedStatus = source.PlannedStatus
        ' Returning target instead of a new object lets a caller keep the reference it already
        ' holds and refresh that object's contents in place.
        Return target
    End Function

    ''' <summary>
    ''' LifeCycleTypeDTO carries four properties, and all of them are copied. A null source returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function Copy(source As LifeCycleTypeDTO) As LifeCycleTypeDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Return New LifeCycleTypeDTO With {.ID = source.ID, .LifeCycleType = source.LifeCycleType, .LifeCycleTypeDescription = source.LifeCycleTypeDescription, .UNIQUE_ID = source.UNIQUE_ID}
    End Function
    ''' <summary>
    ''' UNIQUE_ID is overwritten along with the other three properties. After a successful call,
    ''' target carries source's identifying values instead of its own.
    ''' </summary>
    Public Shared Function Copy(source As LifeCycleTypeDTO, target As LifeCycleTypeDTO, ParamArray counter As Integer()) As LifeCycleTypeDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.ID = source.ID
        target.LifeCycleType = source.LifeCycleType
        target.LifeCycleTypeDescription = source.LifeCycleTypeDescription
        target.UNIQUE_ID = source.UNIQUE_ID
        Return target
    End Function

    ''' <summary>
    ''' All nine filter-row properties, including Sequence, are copied unchanged. No renumbering
    ''' happens, so a copy placed in the same list has the same Sequence value as its source.
    ''' </summary>
    Public Shared Function Copy(source As TaskFilterDTO) As TaskFilterDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Return New TaskFilterDTO With {.TaskId = source.TaskId, .ColumnID = source.ColumnID, .ColumnType = source.ColumnType, .Sequence = source.Sequence, .Operator = source.Operator, .Logic = source.Logic, .Value = source.Value, .Field = source.Field, .ValueType = source.ValueType}
    End Function
    ''' <summary>
    ''' The guard and null handling work as in the other target overloads. On success, all nine
    ''' filter properties of target are replaced and target itself is returned.
    ''' </summary>
    Public Shared Function Copy(source As TaskFilterDTO, target As TaskFilterDTO, ParamArray counter As Integer()) As TaskFilterDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.TaskId = source.TaskId
        target.ColumnID = source.ColumnID
        target.ColumnType = source.ColumnType
        target.Sequence = source.Sequence
        target.Operator = source.Operator
        target.Logic = source.Logic
        target.Value = source.Value
        target.Field = source.Field
        target.ValueType = source.ValueType
        Return target
    End Function

    ''' <summary>
    ''' Copies Sequence, Value_F, Value_S and LocalizedValues into a new value-list entry.
    ''' </summary>
    Public Shared Function Copy(source As ValueListBaseDTO) As ValueListBaseDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' LocalizedValues is assigned, not cloned. If it holds a collection object, copy and
        ' source share it, and a later change through either one is seen by both.
        Return New ValueListBaseDTO With {.Sequence = source.Sequence, .Value_F = source.Value_F, .Value_S = source.Value_S, .LocalizedValues = source.LocalizedValues}
    End Function
    ''' <summary>
    ''' Overwrites the four value-list properties of target after the counter and null guards.
    ''' </summary>
    Public Shared Function Copy(source As ValueListBaseDTO, target As ValueListBaseDTO, ParamArray counter As Integer()) As ValueListBaseDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.Sequence = source.Sequence
        target.Value_F = source.Value_F
        target.Value_S = source.Value_S
        ' The same sharing applies here. Afterwards target refers to source's LocalizedValues, and
        ' target no longer refers to whatever it held before.
        target.LocalizedValues = source.LocalizedValues
        Return target
    End Function

    ''' <summary>
    ''' Copies the five condition-set properties, including ConditionSequence and Value, unchanged
    ''' into a new instance.
    ''' </summary>
    Public Shared Function Copy(source As ConditionSetConditionDTO) As ConditionSetConditionDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Return New ConditionSetConditionDTO With {.ConditionSet = source.ConditionSet, .Condition = source.Condition, .ConditionShortDescription = source.ConditionShortDescription, .ConditionSequence = source.ConditionSequence, .Value = source.Value}
    End Function
    ''' <summary>
    ''' Overwrites the five condition properties of target after the counter and null guards, then
    ''' returns target itself.
    ''' </summary>
    Public Shared Function Copy(source As ConditionSetConditionDTO, target As ConditionSetConditionDTO, ParamArray counter As Integer()) As ConditionSetConditionDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.ConditionSet = source.ConditionSet
        target.Condition = source.Condition
        target.ConditionShortDescription = source.ConditionShortDescription
        target.ConditionSequence = source.ConditionSequence
        target.Value = source.Value
        Return target
    End Function

    ''' <summary>
    ''' Copies a scheduler test-plan node, with its identifiers, descriptions, object reference and
    ''' context keys, plus its tree and state flags.
    ''' </summary>
    Public Shared Function Copy(source As SchedulerEventTestPlanDTO) As SchedulerEventTestPlanDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' All 19 properties are copied as they are, from ID and ParentId through the five
        ' ObjectContextKey slots to HasChildren, IsDefintion, AssignmentState and Loaded. State
        ' flags are not reset on the new instance.
        Return New SchedulerEventTestPlanDTO With {.ID = source.ID, .ParentId = source.ParentId, .EventId = source.EventId, .ShortDescription = source.ShortDescription, .Description = source.Description, .ObjectType = source.ObjectType, .ObjectId = source.ObjectId, .ObjectVersion = source.ObjectVersion, .ObjectNode = source.ObjectNode, .ObjectContext = source.ObjectContext, .ObjectContextKey1 = source.ObjectContextKey1, .ObjectContextKey2 = source.ObjectContextKey2, .ObjectContextKey3 = source.ObjectContextKey3, .ObjectContextKey4 = source.ObjectContextKey4, .ObjectContextKey5 = source.ObjectContextKey5, .HasChildren = source.HasChildren, .IsDefintion = source.IsDefintion, .AssignmentState = source.AssignmentState, .Loaded = source.Loaded}
    End Function
    ''' <summary>
    ''' After the counter and null guards, this replaces all 19 test-plan properties on target.
    ''' </summary>
    Public Shared Function Copy(source As SchedulerEventTestPlanDTO, target As SchedulerEventTestPlanDTO, ParamArray counter As Integer()) As SchedulerEventTestPlanDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.ID = source.ID
        target.ParentId = source.ParentId
        target.EventId = source.EventId
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.ObjectType = source.ObjectType
        target.ObjectId = source.ObjectId
        target.ObjectVersion = source.ObjectVersion
        target.ObjectNode = source.ObjectNode
        target.ObjectContext = source.ObjectContext
        target.ObjectContextKey1 = source.ObjectContextKey1
        target.ObjectContextKey2 = source.ObjectContextKey2
        target.ObjectContextKey3 = source.ObjectContextKey3
        target.ObjectContextKey4 = source.ObjectContextKey4
        target.ObjectContextKey5 = source.ObjectContextKey5
        ' HasChildren and Loaded come from source, so target ends up with source's child and load
        ' state no matter what target had itself before the call.
        target.HasChildren = source.HasChildren
        target.IsDefintion = source.IsDefintion
        target.AssignmentState = source.AssignmentState
        target.Loaded = source.Loaded
        Return target
    End Function

    ''' <summary>
    ''' Copies a component declaration's explosion root, validity and roll-up flags, merged
    ''' components, cross contaminants and level into a new instance.
    ''' </summary>
    Public Shared Function Copy(source As ComponentDeclarationDTO) As ComponentDeclarationDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' MergedComponents and CrossContaminants are assigned directly rather than passed through
        ' Copy. Any collection object held there is shared between source and copy.
        Return New ComponentDeclarationDTO With {.ExplosionRoot = source.ExplosionRoot, .ExplosionIsValid = source.ExplosionIsValid, .IsPartialRollUp = source.IsPartialRollUp, .MergedComponents = source.MergedComponents, .CrossContaminants = source.CrossContaminants, .ComponentLevel = source.ComponentLevel}
    End Function
    ''' <summary>
    ''' Overwrites the six declaration properties of target after the counter and null guards.
    ''' </summary>
    Public Shared Function Copy(source As ComponentDeclarationDTO, target As ComponentDeclarationDTO, ParamArray counter As Integer()) As ComponentDeclarationDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.ExplosionRoot = source.ExplosionRoot
        target.ExplosionIsValid = source.ExplosionIsValid
        target.IsPartialRollUp = source.IsPartialRollUp
        ' After this assignment, target points at source's MergedComponents and CrossContaminants
        ' values. Adding to or removing from them through target also changes source when they are
        ' shared objects.
        target.MergedComponents = source.MergedComponents
        target.CrossContaminants = source.CrossContaminants
        target.ComponentLevel = source.ComponentLevel
        Return target
    End Function

    ''' <summary>
    ''' Only ShortDescription and MayContain are copied for this DTO.
    ''' </summary>
    Public Shared Function Copy(source As CrossContaminantDTO) As CrossContaminantDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Return New CrossContaminantDTO With {.ShortDescription = source.ShortDescription, .MayContain = source.MayContain}
    End Function
    ''' <summary>
    ''' Overwrites both cross-contaminant properties of target after the counter and null guards.
    ''' </summary>
    Public Shared Function Copy(source As CrossContaminantDTO, target As CrossContaminantDTO, ParamArray counter As Integer()) As CrossContaminantDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.ShortDescription = source.ShortDescription
        target.MayContain = source.MayContain
        Return target
    End Function

    ''' <summary>
    ''' Copies the cross-contaminant fields plus ParameterDefinition, which is assigned directly
    ''' like the others.
    ''' </summary>
    Public Shared Function Copy(source As CrossContaminantParameterDTO) As CrossContaminantParameterDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Return New CrossContaminantParameterDTO With {.ShortDescription = source.ShortDescription, .MayContain = source.MayContain, .ParameterDefinition = source.ParameterDefinition}
    End Function
    ''' <summary>
    ''' Overwrites the three parameter-level cross-contaminant properties of target after the
    ''' counter and null guards.
    ''' </summary>
    Public Shared Function Copy(source As CrossContaminantParameterDTO, target As CrossContaminantParameterDTO, ParamArray counter As Integer()) As CrossContaminantParameterDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.ShortDescription = source.ShortDescription
        target.MayContain = source.MayContain
        target.ParameterDefinition = source.ParameterDefinition
        Return target
    End Function

    ''' <summary>
    ''' Copies the full cross-contaminant record, including its description and localisation data.
    ''' </summary>
    Public Shared Function Copy(source As CrossContaminantFullDTO) As CrossContaminantFullDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' Translations and LocalizableProperties are assigned, so the copy shares any objects they
        ' hold with source.
        Return New CrossContaminantFullDTO With {.ShortDescription = source.ShortDescription, .MayContain = source.MayContain, .Description = source.Description, .Translations = source.Translations, .LocalizableProperties = source.LocalizableProperties}
    End Function
    ''' <summary>
    ''' Overwrites the five full cross-contaminant properties of target after the counter and null
    ''' guards.
    ''' </summary>
    Public Shared Function Copy(source As CrossContaminantFullDTO, target As CrossContaminantFullDTO, ParamArray counter As Integer()) As CrossContaminantFullDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.ShortDescription = source.ShortDescription
        target.MayContain = source.MayContain
        target.Description = source.Description
        ' target takes source's Translations value as it stands. If that is a shared object,
        ' editing translations through target afterwards also changes source.
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        Return target
    End Function

    ''' <summary>
    ''' Copies the six request parameters, including CheckForCrossContaminants and CalculationDate,
    ''' into a new instance.
    ''' </summary>
    Public Shared Function Copy(source As ComponentDeclarationParametersDTO) As ComponentDeclarationParametersDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Return New ComponentDeclarationParametersDTO With {.SpecId = source.SpecId, .SpecVersion = source.SpecVersion, .ComponentLevel = source.ComponentLevel, .Format = source.Format, .CalculationDate = source.CalculationDate, .CheckForCrossContaminants = source.CheckForCrossContaminants}
    End Function
    ''' <summary>
    ''' Overwrites the six parameters of target after the counter and null guards.
    ''' </summary>
    Public Shared Function Copy(source As ComponentDeclarationParametersDTO, target As ComponentDeclarationParametersDTO, ParamArray counter As Integer()) As ComponentDeclarationParametersDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.SpecId = source.SpecId
        target.SpecVersion = source.SpecVersion
        target.ComponentLevel = source.ComponentLevel
        target.Format = source.Format
        target.CalculationDate = source.CalculationDate
        target.CheckForCrossContaminants = source.CheckForCrossContaminants
        Return target
    End Function

    ''' <summary>
    ''' This parameter set has no CheckForCrossContaminants, so only the five shared spec, level,
    ''' format and date properties are copied.
    ''' </summary>
    Public Shared Function Copy(source As ComponentDeclarationBillOfMaterialParametersDTO) As ComponentDeclarationBillOfMaterialParametersDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Return New ComponentDeclarationBillOfMaterialParametersDTO With {.SpecId = source.SpecId, .SpecVersion = source.SpecVersion, .ComponentLevel = source.ComponentLevel, .Format = source.Format, .CalculationDate = source.CalculationDate}
    End Function
    ''' <summary>
    ''' Overwrites those five properties of target after the counter and null guards.
    ''' </summary>
    Public Shared Function Copy(source As ComponentDeclarationBillOfMaterialParametersDTO, target As ComponentDeclarationBillOfMaterialParametersDTO, ParamArray counter As Integer()) As ComponentDeclarationBillOfMaterialParametersDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.SpecId = source.SpecId
        target.SpecVersion = source.SpecVersion
        target.ComponentLevel = source.ComponentLevel
        target.Format = source.Format
        target.CalculationDate = source.CalculationDate
        Return target
    End Function

    ''' <summary>
    ''' Unlike the other one-argument overloads, this one calls Copy again for its nested Item and
    ''' InfoCard values.
    ''' </summary>
    Public Shared Function Copy(source As ComponentDeclarationFromBillOfMaterialParametersDTO) As ComponentDeclarationFromBillOfMaterialParametersDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' The scalar parameters are assigned directly. Item and InfoCard are each passed to the
        ' Copy overload chosen by their type, so the result holds what those calls return instead
        ' of the values read from source.
        Return New ComponentDeclarationFromBillOfMaterialParametersDTO With {.SpecId = source.SpecId, .SpecVersion = source.SpecVersion, .ComponentLevel = source.ComponentLevel, .Format = source.Format, .CalculationDate = source.CalculationDate, .CheckForCrossContaminants = source.CheckForCrossContaminants, .Item = Copy(source.Item), .InfoCard = Copy(source.InfoCard)}
    End Function
    ''' <summary>
    ''' Overwrites the eight bill-of-material parameters of target after the counter and null
    ''' guards.
    ''' </summary>
    Public Shared Function Copy(source As ComponentDeclarationFromBillOfMaterialParametersDTO, target As ComponentDeclarationFromBillOfMaterialParametersDTO, ParamArray counter As Integer()) As ComponentDeclarationFromBillOfMaterialParametersDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.SpecId = source.SpecId
        target.SpecVersion = source.SpecVersion
        target.ComponentLevel = source.ComponentLevel
        target.Format = source.Format
        target.CalculationDate = source.CalculationDate
        target.CheckForCrossContaminants = source.CheckForCrossContaminants
        ' Item and InfoCard are assigned directly here, not passed through Copy. After the call,
        ' target refers to the same nested objects as source, unlike the result of the
        ' one-argument overload above.
        target.Item = source.Item
        target.InfoCard = source.InfoCard
        Return target
    End Function

    ''' <summary>
    ''' Copies a full task definition into a new instance: descriptions, type, validity dates,
    ''' SqlValue, status and life-cycle data, user and personal-task flags, and its related
    ''' collections.
    ''' </summary>
    Public Shared Function Copy(source As TaskDefinitionFullDTO) As TaskDefinitionFullDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' All 31 listed members are assigned, so any reference-typed member is shared with source.
        ' This includes TaskKeys, Translations, Preferences, DefaultPreferenceValues, Reports,
        ' Expression and RqClassesLayouts.
        Return New TaskDefinitionFullDTO With {.ShortDescription = source.ShortDescription, .TaskType = source.TaskType, .TaskTypeDescription = source.TaskTypeDescription, .ID = source.ID, .ObjectVersion = source.ObjectVersion, .Description = source.Description, .EffectiveFrom = source.EffectiveFrom, .EffectiveTill = source.EffectiveTill, .SqlValue = source.SqlValue, .HasTaskOfTypeRqClass = source.HasTaskOfTypeRqClass, .Active = source.Active, .AllowModify = source.AllowModify, .OverridenIsEnabled = source.OverridenIsEnabled, .LifecycleVersion = source.LifecycleVersion, .LifeCycle = source.LifeCycle, .LifeCycleDescription = source.LifeCycleDescription, .Status = source.Status, .StatusDescription = source.StatusDescription, .StatusStyle1 = source.StatusStyle1, .LogHistory = source.LogHistory, .UNIQUE_ID = source.UNIQUE_ID, .UserId = source.UserId, .IsPersonalTask = source.IsPersonalTask, .TaskKeys = source.TaskKeys, .Translations = source.Translations, .LocalizableProperties = source.LocalizableProperties, .Preferences = source.Preferences, .DefaultPreferenceValues = source.DefaultPreferenceValues, .Reports = source.Reports, .Expression = source.Expression, .RqClassesLayouts = source.RqClassesLayouts}
    End Function

End Class
