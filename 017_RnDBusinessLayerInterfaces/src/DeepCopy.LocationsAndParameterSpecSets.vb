' Copies location, chart-type, scheduler-event and parameter-specification DTOs member by member,
' as part of the partial DeepCopy class. Most DTO types here get two shared Copy overloads. One
' builds a fresh instance from the source. The other overwrites a caller-supplied target and hands
' that same target back. The overwrite forms first route their optional counter through the
' class's HandleCounter and ShouldBreak helpers, then check both arguments for Nothing, and only
' then write any member. Each member receives whatever the source getter returns, except ChartType
' in the new-instance chart-type copy, which goes through a further Copy call.
Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

    ''' <summary>
    ''' Builds a new LocationHeaderDTO holding the source's values, and returns Nothing for a
    ''' Nothing source, so callers can pass optional children without checking first. No member is
    ''' passed through a nested Copy call, so each property of the result is exactly what the
    ''' matching source getter returns.
    ''' </summary>
    Public Shared Function Copy(source As LocationHeaderDTO) As LocationHeaderDTO
        If source Is Nothing Then Return Nothing
        ' The object initializer sets every listed property before the new instance is returned,
        ' so a caller never receives a half-filled result; if a getter or setter throws, no result
        ' is returned at all.
        Return New LocationHeaderDTO() With {
            .ID = source.ID,
            .ShortDescription = source.ShortDescription,
            .Description = source.Description,
            .LocationType = source.LocationType,
            .TimeZone = source.TimeZone,
            .EffectiveFrom = source.EffectiveFrom,
            .EffectiveTill = source.EffectiveTill,
            .LogHistory = source.LogHistory,
            .UNIQUE_ID = source.UNIQUE_ID,
            .ObjectType = source.ObjectType,
            .LifecycleVersion = source.LifecycleVersion,
            .LifeCycleDescription = source.LifeCycleDescription,
            .StatusStyle1 = source.StatusStyle1,
            .LifeCycle = source.LifeCycle,
            .Status = source.Status,
            .Active = source.Active,
            .AllowModify = source.AllowModify,
            .StatusDescription = source.StatusDescription
        }
    End Function

    ''' <summary>
    ''' Overwrites an existing target with the source's header values and returns that same target
    ''' instance, letting a caller reuse an object it already holds. A Nothing return means nothing
    ''' was written, either because the counter check asked to stop or because an argument was
    ''' missing.
    ''' </summary>
    Public Shared Function Copy(source As LocationHeaderDTO, target As LocationHeaderDTO, ParamArray counter As Integer()) As LocationHeaderDTO
        ' Callers that omit the counter argument get a zero-length array from ParamArray, never
        ' Nothing. The array HandleCounter returns replaces it before ShouldBreak inspects it.
        counter = HandleCounter(counter)
        ' This runs before the null checks, so a stop request returns Nothing even when source and
        ' target are both valid, and the target keeps its previous values untouched.
        If ShouldBreak(counter) Then Return Nothing
        ' Either argument missing ends the call before any assignment, so a target is never partly
        ' overwritten from a Nothing source.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        ' Assignments run top to bottom, so an exception from a setter partway down leaves the
        ' earlier members already overwritten and the later ones holding their old values.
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
        ' The returned reference is the target argument itself, not a new object, so the caller's
        ' variable and the return value point at the same instance.
        Return target
    End Function

    ''' <summary>
    ''' Same new-instance pattern as the header copy, extended with LocalizableProperties,
    ''' Translations and Allergens. Those three are assigned straight from the source getters with
    ''' no nested Copy call, so the result holds whatever those getters return.
    ''' </summary>
    Public Shared Function Copy(source As LocationFullDTO) As LocationFullDTO
        If source Is Nothing Then Return Nothing
        ' Nothing is returned for a Nothing source before this initializer runs, so the
        ' initializer can read source members without further checks.
        Return New LocationFullDTO() With {
            .ID = source.ID,
            .ShortDescription = source.ShortDescription,
            .Description = source.Description,
            .LocationType = source.LocationType,
            .TimeZone = source.TimeZone,
            .EffectiveFrom = source.EffectiveFrom,
            .EffectiveTill = source.EffectiveTill,
            .LogHistory = source.LogHistory,
            .UNIQUE_ID = source.UNIQUE_ID,
            .ObjectType = source.ObjectType,
            .LifecycleVersion = source.LifecycleVersion,
            .LifeCycleDescription = source.LifeCycleDescription,
            .StatusStyle1 = source.StatusStyle1,
            .LifeCycle = source.LifeCycle,
            .Status = source.Status,
            .Active = source.Active,
            .AllowModify = source.AllowModify,
            .StatusDescription = source.StatusDescription,
            .LocalizableProperties = source.LocalizableProperties,
            .Translations = source.Translations,
            .Allergens = source.Allergens
        }
    End Function

    ''' <summary>
    ''' Overwrite form for the full location DTO. It follows the same counter-then-null-check order
    ''' as the header version and returns the target it was given.
    ''' </summary>
    Public Shared Function Copy(source As LocationFullDTO, target As LocationFullDTO, ParamArray counter As Integer()) As LocationFullDTO
        ' An omitted counter reaches HandleCounter as an empty array; the result of that call is
        ' what ShouldBreak examines next.
        counter = HandleCounter(counter)
        ' A stop signal from ShouldBreak returns Nothing before either argument is examined,
        ' leaving the target exactly as the caller passed it.
        If ShouldBreak(counter) Then Return Nothing
        ' Both references must be present; otherwise the method returns Nothing without writing
        ' anything.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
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
        ' These three members are written after the header-level ones, so if one of these setters
        ' throws, all header values have already been replaced on the target.
        target.LocalizableProperties = source.LocalizableProperties
        target.Translations = source.Translations
        target.Allergens = source.Allergens
        ' Hands back the caller's own target instance, now carrying the source's values.
        Return target
    End Function

    ''' <summary>
    ''' Builds a new chart-type DTO from the source, copying the context fields, their key
    ''' descriptions and key types, and the parameter definition and chart-type identifiers. A
    ''' Nothing source yields Nothing.
    ''' </summary>
    Public Shared Function Copy(source As ParameterDefinitionChartTypeDTO) As ParameterDefinitionChartTypeDTO
        If source Is Nothing Then Return Nothing
        ' ChartType is the only member here passed through another Copy call; the compiler picks
        ' the overload from ChartType's declared type, and the new DTO receives whatever that
        ' overload returns.
        Return New ParameterDefinitionChartTypeDTO() With {
            .CONTEXT = source.CONTEXT,
            .CONTEXT_KEY1 = source.CONTEXT_KEY1,
            .CONTEXT_KEY2 = source.CONTEXT_KEY2,
            .CONTEXT_KEY3 = source.CONTEXT_KEY3,
            .CONTEXT_KEY4 = source.CONTEXT_KEY4,
            .CONTEXT_KEY5 = source.CONTEXT_KEY5,
            .ContextDescription = source.ContextDescription,
            .ContextKey1Description = source.ContextKey1Description,
            .ContextKey2Description = source.ContextKey2Description,
            .ContextKey3Description = source.ContextKey3Description,
            .ContextKey4Description = source.ContextKey4Description,
            .ContextKey5Description = source.ContextKey5Description,
            .ContextKey1Type = source.ContextKey1Type,
            .ContextKey2Type = source.ContextKey2Type,
            .ContextKey3Type = source.ContextKey3Type,
            .ContextKey4Type = source.ContextKey4Type,
            .ContextKey5Type = source.ContextKey5Type,
            .ParameterDefinition = source.ParameterDefinition,
            .Version = source.Version,
            .ChartTypeId = source.ChartTypeId,
            .ChartTypeVersion = source.ChartTypeVersion,
            .ChartType = Copy(source.ChartType)
        }
    End Function

    ''' <summary>
    ''' Overwrite form for the chart-type DTO, guarded by the same counter check and null checks as
    ''' the other overwrite overloads, returning the caller's target.
    ''' </summary>
    Public Shared Function Copy(source As ParameterDefinitionChartTypeDTO, target As ParameterDefinitionChartTypeDTO, ParamArray counter As Integer()) As ParameterDefinitionChartTypeDTO
        ' An omitted counter arrives as an empty array and is replaced by HandleCounter's result
        ' before the stop test.
        counter = HandleCounter(counter)
        ' Returning here comes before any null test, so a break request wins even when both
        ' arguments are valid.
        If ShouldBreak(counter) Then Return Nothing
        ' If either reference is Nothing, the target is not touched and Nothing comes back.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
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
        ' ParameterDefinition, Version, ChartTypeId and ChartTypeVersion are plain assignments, so
        ' the target's identifiers match the source's exactly after this point.
        target.ParameterDefinition = source.ParameterDefinition
        target.Version = source.Version
        target.ChartTypeId = source.ChartTypeId
        target.ChartTypeVersion = source.ChartTypeVersion
        ' Unlike the new-instance form, ChartType is assigned straight from the source getter
        ' here, with no Copy call in between.
        target.ChartType = source.ChartType
        ' Returns the same target object the caller supplied, so callers can either use the return
        ' value or keep their own reference.
        Return target
    End Function

    ''' <summary>
    ''' Creates a new scheduler-event header DTO and fills it with one assignment per member rather
    ''' than an object initializer. A Nothing source still yields Nothing.
    ''' </summary>
    Public Shared Function Copy(source As SchedulerEventHeaderDTO) As SchedulerEventHeaderDTO
        If source Is Nothing Then Return Nothing
        ' The new instance stays local until the return below, so an exception from any assignment
        ' leaves the caller with nothing rather than a partial copy.
        Dim result As New SchedulerEventHeaderDTO()
        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight
        result.ID = source.ID
        result.Title = source.Title
        result.StartDate = source.StartDate
        result.EndDate = source.EndDate
        result.CreatedBy = source.CreatedBy
        ' EventTemplate and EventTemplateVersion are copied as a pair, so the copy refers to the
        ' same template version as the source.
        result.EventTemplate = source.EventTemplate
        result.EventTemplateVersion = source.EventTemplateVersion
        result.IsAllDay = source.IsAllDay
        result.ScheduleID = source.ScheduleID
        result.LifeCycle = source.LifeCycle
        result.LifecycleVersion = source.LifecycleVersion
        result.LogHistory = source.LogHistory
        result.ObjectType = source.ObjectType
        ' InfoFields is assigned from the source getter without a nested Copy call, so the result
        ' holds whatever that getter returns.
        result.InfoFields = source.InfoFields
        result.AllowModify = source.AllowModify
        result.Active = source.Active
        result.Status = source.Status
        result.StatusDescription = source.StatusDescription
        ' Returns the newly built instance, which is distinct from the source.
        Return result
    End Function

    ''' <summary>
    ''' Overwrites a caller-supplied scheduler-event header with the source's values and returns
    ''' that target. A stop request from the counter helpers or a missing argument yields Nothing
    ''' with no writes.
    ''' </summary>
    Public Shared Function Copy(source As SchedulerEventHeaderDTO, target As SchedulerEventHeaderDTO, ParamArray counter As Integer()) As SchedulerEventHeaderDTO
        ' With no counter argument, ParamArray supplies an empty array; HandleCounter's return
        ' value is what the following check uses.
        counter = HandleCounter(counter)
        ' The counter check comes first, so a stop leaves the target untouched even when both
        ' references are valid.
        If ShouldBreak(counter) Then Return Nothing
        ' A missing source or target ends the call before any member is written.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.Title = source.Title
        target.StartDate = source.StartDate
        target.EndDate = source.EndDate
        target.CreatedBy = source.CreatedBy
        target.EventTemplate = source.EventTemplate
        target.EventTemplateVersion = source.EventTemplateVersion
        target.IsAllDay = source.IsAllDay
        target.ScheduleID = source.ScheduleID
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LogHistory = source.LogHistory
        target.ObjectType = source.ObjectType
        ' InfoFields on the target is replaced by the source's value, not merged with what the
        ' target held before.
        target.InfoFields = source.InfoFields
        target.AllowModify = source.AllowModify
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        ' The result is the caller's own target instance, not a new object.
        Return target
    End Function

    ''' <summary>
    ''' Builds a new full scheduler-event DTO: every header-level member plus InfoCards, TestPlan
    ''' and Attributes. It returns Nothing for a Nothing source.
    ''' </summary>
    Public Shared Function Copy(source As SchedulerEventFullDTO) As SchedulerEventFullDTO
        If source Is Nothing Then Return Nothing
        ' Held locally until fully populated, so a throwing getter or setter means no object
        ' reaches the caller.
        Dim result As New SchedulerEventFullDTO()
        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight
        result.ID = source.ID
        result.Title = source.Title
        result.StartDate = source.StartDate
        result.EndDate = source.EndDate
        result.CreatedBy = source.CreatedBy
        result.EventTemplate = source.EventTemplate
        result.EventTemplateVersion = source.EventTemplateVersion
        result.IsAllDay = source.IsAllDay
        result.ScheduleID = source.ScheduleID
        result.LifeCycle = source.LifeCycle
        result.LifecycleVersion = source.LifecycleVersion
        result.LogHistory = source.LogHistory
        result.ObjectType = source.ObjectType
        result.InfoFields = source.InfoFields
        result.AllowModify = source.AllowModify
        result.Active = source.Active
        result.Status = source.Status
        result.StatusDescription = source.StatusDescription
        ' InfoCards, TestPlan and Attributes are assigned straight from the source getters; none
        ' passes through a Copy overload.
        result.InfoCards = source.InfoCards
        result.TestPlan = source.TestPlan
        result.Attributes = source.Attributes
        Return result
    End Function

    ''' <summary>
    ''' Overwrite form for the full scheduler-event DTO, with the same counter-then-null-check guard
    ''' and same-instance return as the header version.
    ''' </summary>
    Public Shared Function Copy(source As SchedulerEventFullDTO, target As SchedulerEventFullDTO, ParamArray counter As Integer()) As SchedulerEventFullDTO
        ' An omitted counter is an empty array here; HandleCounter's result replaces it.
        counter = HandleCounter(counter)
        ' A break from ShouldBreak returns Nothing before the arguments are checked, so the target
        ' keeps its previous values.
        If ShouldBreak(counter) Then Return Nothing
        ' Either reference being Nothing stops the call before any member is written.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.Title = source.Title
        target.StartDate = source.StartDate
        target.EndDate = source.EndDate
        target.CreatedBy = source.CreatedBy
        target.EventTemplate = source.EventTemplate
        target.EventTemplateVersion = source.EventTemplateVersion
        target.IsAllDay = source.IsAllDay
        target.ScheduleID = source.ScheduleID
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LogHistory = source.LogHistory
        target.ObjectType = source.ObjectType
        target.InfoFields = source.InfoFields
        target.AllowModify = source.AllowModify
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        ' These last three members replace the target's existing values outright; anything the
        ' target held in them before is no longer referenced by it.
        target.InfoCards = source.InfoCards
        target.TestPlan = source.TestPlan
        target.Attributes = source.Attributes
        ' Returns the caller's target, now carrying the source's members.
        Return target
    End Function

    ''' <summary>
    ''' Builds a new parameter spec set DTO. It copies identity and sequence, parameter definition
    ''' and version, info card and node references, descriptive fields, and both the numeric and the
    ''' String forms of limits, specs, deviations, targets and warnings. A Nothing source yields
    ''' Nothing.
    ''' </summary>
    Public Shared Function Copy(source As ParameterSpecSetDTO) As ParameterSpecSetDTO
        If source Is Nothing Then Return Nothing
        ' Each value goes across as is, with no range or ordering check; a source whose LowLimit
        ' exceeds HighLimit produces a copy with the same ordering.
        Return New ParameterSpecSetDTO() With {
            .ID = source.ID,
            .Sequence = source.Sequence,
            .ParameterDefinition = source.ParameterDefinition,
            .ParameterDefinitionVersion = source.ParameterDefinitionVersion,
            .InfoCard = source.InfoCard,
            .InfoCardNode = source.InfoCardNode,
            .InfoFieldNode = source.InfoFieldNode,
            .OrderNumber = source.OrderNumber,
            .ShortDescription = source.ShortDescription,
            .Description = source.Description,
            .Unit = source.Unit,
            .Format = source.Format,
            .FrequencyType = source.FrequencyType,
            .ValueS = source.ValueS,
            .LowLimit = source.LowLimit,
            .HighLimit = source.HighLimit,
            .LowSpec = source.LowSpec,
            .HighSpec = source.HighSpec,
            .LowDeviation = source.LowDeviation,
            .HighDeviation = source.HighDeviation,
            .Target = source.Target,
            .RelativeLowDeviation = source.RelativeLowDeviation,
            .RelativeHighDeviation = source.RelativeHighDeviation,
            .WarningLimit = source.WarningLimit,
            .WarningSpec = source.WarningSpec,
            .WarningTarget = source.WarningTarget,
            .StringLowLimit = source.StringLowLimit,
            .StringHighLimit = source.StringHighLimit,
            .StringLowSpec = source.StringLowSpec,
            .StringHighSpec = source.StringHighSpec,
            .StringLowDeviation = source.StringLowDeviation,
            .StringHighDeviation = source.StringHighDeviation,
            .StringTarget = source.StringTarget,
            .IsNewEntity = source.IsNewEntity
        }
    End Function

    ''' <summary>
    ''' Overwrites a caller-supplied parameter spec set with the source's values. It returns the
    ''' same target, or Nothing when the counter check stops it or either argument is Nothing.
    ''' </summary>
    Public Shared Function Copy(source As ParameterSpecSetDTO, target As ParameterSpecSetDTO, ParamArray counter As Integer()) As ParameterSpecSetDTO
        ' Callers that omit the counter pass an empty array, and HandleCounter's result takes its
        ' place before the stop test.
        counter = HandleCounter(counter)
        ' Checked ahead of the null tests, so a stop signal leaves the target unchanged regardless
        ' of the arguments.
        If ShouldBreak(counter) Then Return Nothing
        ' Both source and target must be non-Nothing before any member is written.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.ID = source.ID
        target.Sequence = source.Sequence
        target.ParameterDefinition = source.ParameterDefinition
        target.ParameterDefinitionVersion = source.ParameterDefinitionVersion
        target.InfoCard = source.InfoCard
        target.InfoCardNode = source.InfoCardNode
        target.InfoFieldNode = source.InfoFieldNode
        target.OrderNumber = source.OrderNumber
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.Unit = source.Unit
        target.Format = source.Format
        target.FrequencyType = source.FrequencyType
        target.ValueS = source.ValueS
        ' Numeric limits, specs and deviations are written independently of the String versions
        ' further down, so the target's two forms agree only as far as the source's did.
        target.LowLimit = source.LowLimit
        target.HighLimit = source.HighLimit
        target.LowSpec = source.LowSpec
        target.HighSpec = source.HighSpec
        target.LowDeviation = source.LowDeviation
        target.HighDeviation = source.HighDeviation
        target.Target = source.Target
        target.RelativeLowDeviation = source.RelativeLowDeviation
        target.RelativeHighDeviation = source.RelativeHighDeviation
        target.WarningLimit = source.WarningLimit
        target.WarningSpec = source.WarningSpec
        target.WarningTarget = source.WarningTarget
        ' The String limit and spec members are copied separately from the numeric ones; no
        ' conversion between the two is attempted.
        target.StringLowLimit = source.StringLowLimit
        target.StringHighLimit = source.StringHighLimit
        target.StringLowSpec = source.StringLowSpec
        target.StringHighSpec = source.StringHighSpec
        target.StringLowDeviation = source.StringLowDeviation
        target.StringHighDeviation = source.StringHighDeviation
        target.StringTarget = source.StringTarget
        ' IsNewEntity is carried over, so the target takes on the source's flag rather than
        ' keeping its own.
        target.IsNewEntity = source.IsNewEntity
        ' Returns the caller's target instance itself.
        Return target
    End Function

    ''' <summary>
    ''' Builds a new PPSG specification DTO with every spec-set member plus Attributes,
    ''' DynamicAttributes, SP and SP_VERSION. A Nothing source yields Nothing, and IsNewEntity is
    ''' copied rather than reset.
    ''' </summary>
    Public Shared Function Copy(source As ParameterPPSGSpecificationDTO) As ParameterPPSGSpecificationDTO
        If source Is Nothing Then Return Nothing
        ' Attributes and DynamicAttributes are assigned from the source getters without a nested
        ' Copy call, so the new DTO holds whatever those getters return.
        Return New ParameterPPSGSpecificationDTO() With {
            .ID = source.ID,
            .Sequence = source.Sequence,
            .ParameterDefinition = source.ParameterDefinition,
            .ParameterDefinitionVersion = source.ParameterDefinitionVersion,
            .InfoCard = source.InfoCard,
            .InfoCardNode = source.InfoCardNode,
            .InfoFieldNode = source.InfoFieldNode,
            .OrderNumber = source.OrderNumber,
            .ShortDescription = source.ShortDescription,
            .Description = source.Description,
            .Unit = source.Unit,
            .Format = source.Format,
            .FrequencyType = source.FrequencyType,
            .ValueS = source.ValueS,
            .LowLimit = source.LowLimit,
            .HighLimit = source.HighLimit,
            .LowSpec = source.LowSpec,
            .HighSpec = source.HighSpec,
            .LowDeviation = source.LowDeviation,
            .HighDeviation = source.HighDeviation,
            .Target = source.Target,
            .RelativeLowDeviation = source.RelativeLowDeviation,
            .RelativeHighDeviation = source.RelativeHighDeviation,
            .WarningLimit = source.WarningLimit,
            .WarningSpec = source.WarningSpec,
            .WarningTarget = source.WarningTarget,
            .StringLowLimit = source.StringLowLimit,
            .StringHighLimit = source.StringHighLimit,
            .StringLowSpec = source.StringLowSpec,
            .StringHighSpec = source.StringHighSpec,
            .StringLowDeviation = source.StringLowDeviation,
            .StringHighDeviation = source.StringHighDeviation,
            .StringTarget = source.StringTarget,
            .IsNewEntity = source.IsNewEntity,
            .Attributes = source.Attributes,
            .DynamicAttributes = source.DynamicAttributes,
            .SP = source.SP,
            .SP_VERSION = source.SP_VERSION
        }
    End Function

    ''' <summary>
    ''' Overwrite form for the PPSG specification DTO: same counter-then-null-check guard as the
    ''' other overwrite overloads, then every member written onto the target, which is returned.
    ''' </summary>
    Public Shared Function Copy(source As ParameterPPSGSpecificationDTO, target As ParameterPPSGSpecificationDTO, ParamArray counter As Integer()) As ParameterPPSGSpecificationDTO
        ' An omitted counter becomes an empty array, which HandleCounter's result then replaces.
        counter = HandleCounter(counter)
        ' Returning Nothing here happens before the argument checks, so the target is left as it
        ' was.
        If ShouldBreak(counter) Then Return Nothing
        ' A missing source or target returns Nothing with no writes.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.ID = source.ID
        target.Sequence = source.Sequence
        target.ParameterDefinition = source.ParameterDefinition
        target.ParameterDefinitionVersion = source.ParameterDefinitionVersion
        target.InfoCard = source.InfoCard
        target.InfoCardNode = source.InfoCardNode
        target.InfoFieldNode = source.InfoFieldNode
        target.OrderNumber = source.OrderNumber
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.Unit = source.Unit
        target.Format = source.Format
        target.FrequencyType = source.FrequencyType
        target.ValueS = source.ValueS
        target.LowLimit = source.LowLimit
        target.HighLimit = source.HighLimit
        target.LowSpec = source.LowSpec
        target.HighSpec = source.HighSpec
        target.LowDeviation = source.LowDeviation
        target.HighDeviation = source.HighDeviation
        target.Target = source.Target
        target.RelativeLowDeviation = source.RelativeLowDeviation
        target.RelativeHighDeviation = source.RelativeHighDeviation
        target.WarningLimit = source.WarningLimit
        target.WarningSpec = source.WarningSpec
        target.WarningTarget = source.WarningTarget
        target.StringLowLimit = source.StringLowLimit
        target.StringHighLimit = source.StringHighLimit
        target.StringLowSpec = source.StringLowSpec
        target.StringHighSpec = source.StringHighSpec
        target.StringLowDeviation = source.StringLowDeviation
        target.StringHighDeviation = source.StringHighDeviation
        target.StringTarget = source.StringTarget
        target.IsNewEntity = source.IsNewEntity
        ' Attributes and DynamicAttributes on the target are replaced wholesale by the source's
        ' values, not merged.
        target.Attributes = source.Attributes
        target.DynamicAttributes = source.DynamicAttributes
        ' SP and SP_VERSION are copied as a pair, so the target ends with the source's combination
        ' of both.
        target.SP = source.SP
        target.SP_VERSION = source.SP_VERSION
        ' The caller's own target object is what comes back.
        Return target
    End Function

    ''' <summary>
    ''' Builds a new PPSG request DTO: the spec-set members, Attributes and DynamicAttributes, plus
    ''' RQ instead of the SP pair on the specification DTO. A Nothing source yields Nothing.
    ''' </summary>
    Public Shared Function Copy(source As ParameterPPSGRequestDTO) As ParameterPPSGRequestDTO
        If source Is Nothing Then Return Nothing
        ' All members, including the attribute collections and RQ, are plain assignments with no
        ' nested Copy call.
        Return New ParameterPPSGRequestDTO() With {
            .ID = source.ID,
            .Sequence = source.Sequence,
            .ParameterDefinition = source.ParameterDefinition,
            .ParameterDefinitionVersion = source.ParameterDefinitionVersion,
            .InfoCard = source.InfoCard,
            .InfoCardNode = source.InfoCardNode,
            .InfoFieldNode = source.InfoFieldNode,
            .OrderNumber = source.OrderNumber,
            .ShortDescription = source.ShortDescription,
            .Description = source.Description,
            .Unit = source.Unit,
            .Format = source.Format,
            .FrequencyType = source.FrequencyType,
            .ValueS = source.ValueS,
            .LowLimit = source.LowLimit,
            .HighLimit = source.HighLimit,
            .LowSpec = source.LowSpec,
            .HighSpec = source.HighSpec,
            .LowDeviation = source.LowDeviation,
            .HighDeviation = source.HighDeviation,
            .Target = source.Target,
            .RelativeLowDeviation = source.RelativeLowDeviation,
            .RelativeHighDeviation = source.RelativeHighDeviation,
            .WarningLimit = source.WarningLimit,
            .WarningSpec = source.WarningSpec,
            .WarningTarget = source.WarningTarget,
            .StringLowLimit = source.StringLowLimit,
            .StringHighLimit = source.StringHighLimit,
            .StringLowSpec = source.StringLowSpec,
            .StringHighSpec = source.StringHighSpec,
            .StringLowDeviation = source.StringLowDeviation,
            .StringHighDeviation = source.StringHighDeviation,
            .StringTarget = source.StringTarget,
            .IsNewEntity = source.IsNewEntity,
            .Attributes = source.Attributes,
            .DynamicAttributes = source.DynamicAttributes,
            .RQ = source.RQ
        }
    End Function

    ''' <summary>
    ''' Overwrites a caller-supplied PPSG request DTO and returns it. A stop signal or a missing
    ''' argument returns Nothing before anything is written.
    ''' </summary>
    Public Shared Function Copy(source As ParameterPPSGRequestDTO, target As ParameterPPSGRequestDTO, ParamArray counter As Integer()) As ParameterPPSGRequestDTO
        ' With no counter argument the array is empty; HandleCounter's return value is what
        ' ShouldBreak sees.
        counter = HandleCounter(counter)
        ' Evaluated before the null checks, so a break leaves a valid target untouched.
        If ShouldBreak(counter) Then Return Nothing
        ' Neither source nor target may be Nothing; otherwise the method exits without writing.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.ID = source.ID
        target.Sequence = source.Sequence
        target.ParameterDefinition = source.ParameterDefinition
        target.ParameterDefinitionVersion = source.ParameterDefinitionVersion
        target.InfoCard = source.InfoCard
        target.InfoCardNode = source.InfoCardNode
        target.InfoFieldNode = source.InfoFieldNode
        target.OrderNumber = source.OrderNumber
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.Unit = source.Unit
        target.Format = source.Format
        target.FrequencyType = source.FrequencyType
        target.ValueS = source.ValueS
        target.LowLimit = source.LowLimit
        target.HighLimit = source.HighLimit
        target.LowSpec = source.LowSpec
        target.HighSpec = source.HighSpec
        target.LowDeviation = source.LowDeviation
        target.HighDeviation = source.HighDeviation
        target.Target = source.Target
        target.RelativeLowDeviation = source.RelativeLowDeviation
        target.RelativeHighDeviation = source.RelativeHighDeviation
        target.WarningLimit = source.WarningLimit
        target.WarningSpec = source.WarningSpec
        target.WarningTarget = source.WarningTarget
        target.StringLowLimit = source.StringLowLimit
        target.StringHighLimit = source.StringHighLimit
        target.StringLowSpec = source.StringLowSpec
        target.StringHighSpec = source.StringHighSpec
        target.StringLowDeviation = source.StringLowDeviation
        target.StringHighDeviation = source.StringHighDeviation
        target.StringTarget = source.StringTarget
        target.IsNewEntity = source.IsNewEntity
        ' The attribute collections replace whatever the target previously held in them.
        target.Attributes = source.Attributes
        target.DynamicAttributes = source.DynamicAttributes
        ' RQ is the member distinguishing this request DTO from the specification DTO's SP and
        ' SP_VERSION pair.
        target.RQ = source.RQ
        ' Returns the same instance the caller passed as target.
        Return target
    End Function

    ''' <summary>
    ''' Builds a new full PPSG DTO from the spec-set members plus Attributes and DynamicAttributes;
    ''' it has neither the SP pair nor RQ. A Nothing source yields Nothing.
    ''' </summary>
    Public Shared Function Copy(source As ParameterPPSGFullDTO) As ParameterPPSGFullDTO
        If source Is Nothing Then Return Nothing
        ' Every member, including both attribute collections, is assigned straight from the source
        ' getter, so the result holds exactly what those getters return.
        Return New ParameterPPSGFullDTO() With {
            .ID = source.ID,
            .Sequence = source.Sequence,
            .ParameterDefinition = source.ParameterDefinition,
            .ParameterDefinitionVersion = source.ParameterDefinitionVersion,
            .InfoCard = source.InfoCard,
            .InfoCardNode = source.InfoCardNode,
            .InfoFieldNode = source.InfoFieldNode,
            .OrderNumber = source.OrderNumber,
            .ShortDescription = source.ShortDescription,
            .Description = source.Description,
            .Unit = source.Unit,
            .Format = source.Format,
            .FrequencyType = source.FrequencyType,
            .ValueS = source.ValueS,
            .LowLimit = source.LowLimit,
            .HighLimit = source.HighLimit,
            .LowSpec = source.LowSpec,
            .HighSpec = source.HighSpec,
            .LowDeviation = source.LowDeviation,
            .HighDeviation = source.HighDeviation,
            .Target = source.Target,
            .RelativeLowDeviation = source.RelativeLowDeviation,
            .RelativeHighDeviation = source.RelativeHighDeviation,
            .WarningLimit = source.WarningLimit,
            .WarningSpec = source.WarningSpec,
            .WarningTarget = source.WarningTarget,
            .StringLowLimit = source.StringLowLimit,
            .StringHighLimit = source.StringHighLimit,
            .StringLowSpec = source.StringLowSpec,
            .StringHighSpec = source.StringHighSpec,
            .StringLowDeviation = source.StringLowDeviation,
            .StringHighDeviation = source.StringHighDeviation,
            .StringTarget = source.StringTarget,
            .IsNewEntity = source.IsNewEntity,
            .Attributes = source.Attributes,
            .DynamicAttributes = source.DynamicAttributes
        }
    End Function

End Class
