' Provides paired Copy overloads for parameter-group, history, spin-range, study-condition,
' location-condition and chart-type DTOs. One overload of each pair builds a fresh instance, and
' the other writes into an instance the caller already holds. Both overloads of a pair transfer
' the same properties by plain property assignment, so what nested collection properties end up
' holding depends on their setters. The in-place overloads first pass their optional counter
' through the shared helpers HandleCounter and ShouldBreak. They give up with Nothing before
' touching the target whenever ShouldBreak returns True. A Nothing argument also yields Nothing,
' so callers must test the result before using it.
Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy




    ''' <summary>
    ''' Builds a new ParameterGroupFullDTO by assigning each listed property from source. Any
    ''' property that is not named below keeps whatever the parameterless constructor gave it. The
    ''' in-place overload repeats the same list, so a property added to the DTO has to be added to
    ''' both overloads to keep them in step.
    ''' </summary>
    Public Shared Function Copy(source As ParameterGroupFullDTO) As ParameterGroupFullDTO
        ' A Nothing source returns Nothing rather than an empty object. A caller that chains a
        ' member access onto the result of Copy for a missing group fails at its own call site,
        ' not inside this method.
        If source Is Nothing Then
            Return Nothing
        End If

        ' The new object is not visible to other code until the Return, so it is fully filled from
        ' source before anyone can read it.
        Dim target As New ParameterGroupFullDTO()
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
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
        ' SampleId, the context keys and the group fields below are taken straight from source, so
        ' the copy holds exactly the same identifying values as the original.
        target.SampleId = source.SampleId
        target.ParameterGroup = source.ParameterGroup
        target.ParameterGroupNode = source.ParameterGroupNode
        target.ParameterProfileVersion = source.ParameterProfileVersion
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.ValueF = source.ValueF
        target.ValueS = source.ValueS
        target.Unit = source.Unit
        target.StatusStyle1 = source.StatusStyle1
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.Executor = source.Executor
        target.PlannedExecutor = source.PlannedExecutor
        target.ExecutorUsername = source.ExecutorUsername
        target.PlannedExecutorUsername = source.PlannedExecutorUsername
        target.ManuallyEntered = source.ManuallyEntered
        target.AssignDate = source.AssignDate
        target.AssignedBy = source.AssignedBy
        target.AssignedByUsername = source.AssignedByUsername
        target.ManuallyAdded = source.ManuallyAdded
        target.Format = source.Format
        target.ConfirmAssign = source.ConfirmAssign
        target.AllowAnyParameter = source.AllowAnyParameter
        target.NeverCreateMethods = source.NeverCreateMethods
        target.Delay = source.Delay
        target.DelayUnits = source.DelayUnits
        target.Reanalysis = source.Reanalysis
        target.ReanalysisAllowed = source.ReanalysisAllowed
        target.LastComment = source.LastComment
        target.Comment = source.Comment
        target.ParameterGroupClass = source.ParameterGroupClass
        target.LogHistory = source.LogHistory
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.TransactionId = source.TransactionId
        target.ModifyReason = source.ModifyReason
        target.ObjectType = source.ObjectType
        target.Position = source.Position
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.AllowModify = source.AllowModify
        target.Active = source.Active
        ' Parameters, Attributes and AccessRights are each handed over in a single setter call,
        ' with no loop over their elements. Whether source and copy share these collections
        ' therefore depends on the setters, and no nested Copy overload is invoked for them.
        target.Parameters = source.Parameters
        target.Attributes = source.Attributes
        target.AccessRights = source.AccessRights
        ' The result is always the object created above and is never source itself, so assigning a
        ' property of the result writes to a different object from source.
        Return target
    End Function

    ''' <summary>
    ''' Overwrites the listed properties of an existing target and returns that same target. This
    ''' lets callers refresh an object that other code already references. The counter is a
    ''' ParamArray, so it may be omitted, and VB then passes an empty Integer array.
    ''' </summary>
    Public Shared Function Copy(source As ParameterGroupFullDTO, target As ParameterGroupFullDTO, ParamArray counter() As Integer) As ParameterGroupFullDTO
        ' The raw argument is replaced by HandleCounter's result before any other step, so
        ' ShouldBreak only ever sees the processed array. When the caller omits the counter,
        ' HandleCounter receives an array of length 0.
        counter = HandleCounter(counter)
        ' The break check runs before the null checks. If ShouldBreak returns True, the method
        ' returns Nothing even for valid source and target, and target is left exactly as it was.
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' A Nothing source or target also yields Nothing, which is the same result as a break, so
        ' the return value cannot tell the two apart. No property of a non-Nothing target has been
        ' written at this point.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' Properties that are not listed below keep the values target already had. A reused target
        ' can therefore carry values from its earlier state in any property this list leaves out.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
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
        target.SampleId = source.SampleId
        target.ParameterGroup = source.ParameterGroup
        target.ParameterGroupNode = source.ParameterGroupNode
        target.ParameterProfileVersion = source.ParameterProfileVersion
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.ValueF = source.ValueF
        target.ValueS = source.ValueS
        target.Unit = source.Unit
        target.StatusStyle1 = source.StatusStyle1
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.Executor = source.Executor
        target.PlannedExecutor = source.PlannedExecutor
        target.ExecutorUsername = source.ExecutorUsername
        target.PlannedExecutorUsername = source.PlannedExecutorUsername
        target.ManuallyEntered = source.ManuallyEntered
        target.AssignDate = source.AssignDate
        target.AssignedBy = source.AssignedBy
        target.AssignedByUsername = source.AssignedByUsername
        target.ManuallyAdded = source.ManuallyAdded
        target.Format = source.Format
        target.ConfirmAssign = source.ConfirmAssign
        target.AllowAnyParameter = source.AllowAnyParameter
        target.NeverCreateMethods = source.NeverCreateMethods
        target.Delay = source.Delay
        target.DelayUnits = source.DelayUnits
        target.Reanalysis = source.Reanalysis
        target.ReanalysisAllowed = source.ReanalysisAllowed
        target.LastComment = source.LastComment
        target.Comment = source.Comment
        target.ParameterGroupClass = source.ParameterGroupClass
        target.LogHistory = source.LogHistory
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.TransactionId = source.TransactionId
        target.ModifyReason = source.ModifyReason
        target.ObjectType = source.ObjectType
        target.Position = source.Position
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.AllowModify = source.AllowModify
        target.Active = source.Active
        ' As in the new-instance overload, each collection goes through one setter call. The
        ' counter is not forwarded to them, and no per-element copying happens here.
        target.Parameters = source.Parameters
        target.Attributes = source.Attributes
        target.AccessRights = source.AccessRights
        ' The returned reference is target itself. A Nothing result means target was not written
        ' at all, so testing for Nothing is how a caller learns whether the copy took place.
        Return target
    End Function


    ''' <summary>
    ''' Copies the same header fields as the full-group overload, through Active, and assigns
    ''' nothing after that: there is no Parameters, Attributes or AccessRights assignment. A header
    ''' copy therefore carries no collection data taken from source.
    ''' </summary>
    Public Shared Function Copy(source As ParameterGroupHeaderDTO) As ParameterGroupHeaderDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' Any property this overload does not assign keeps its constructor default on the new
        ' header.
        Dim target As New ParameterGroupHeaderDTO()
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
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
        target.SampleId = source.SampleId
        target.ParameterGroup = source.ParameterGroup
        target.ParameterGroupNode = source.ParameterGroupNode
        target.ParameterProfileVersion = source.ParameterProfileVersion
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.ValueF = source.ValueF
        target.ValueS = source.ValueS
        target.Unit = source.Unit
        target.StatusStyle1 = source.StatusStyle1
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.Executor = source.Executor
        target.PlannedExecutor = source.PlannedExecutor
        target.ExecutorUsername = source.ExecutorUsername
        target.PlannedExecutorUsername = source.PlannedExecutorUsername
        target.ManuallyEntered = source.ManuallyEntered
        target.AssignDate = source.AssignDate
        target.AssignedBy = source.AssignedBy
        target.AssignedByUsername = source.AssignedByUsername
        target.ManuallyAdded = source.ManuallyAdded
        target.Format = source.Format
        target.ConfirmAssign = source.ConfirmAssign
        target.AllowAnyParameter = source.AllowAnyParameter
        target.NeverCreateMethods = source.NeverCreateMethods
        target.Delay = source.Delay
        target.DelayUnits = source.DelayUnits
        target.Reanalysis = source.Reanalysis
        target.ReanalysisAllowed = source.ReanalysisAllowed
        target.LastComment = source.LastComment
        target.Comment = source.Comment
        target.ParameterGroupClass = source.ParameterGroupClass
        target.LogHistory = source.LogHistory
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.TransactionId = source.TransactionId
        target.ModifyReason = source.ModifyReason
        target.ObjectType = source.ObjectType
        target.Position = source.Position
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.AllowModify = source.AllowModify
        target.Active = source.Active
        ' Returns the new header, which is a different object from source.
        Return target
    End Function

    ''' <summary>
    ''' In-place header copy. It follows the same counter-first, then null-check, then assign order
    ''' as the full-group overload, and it returns the target argument on success.
    ''' </summary>
    Public Shared Function Copy(source As ParameterGroupHeaderDTO, target As ParameterGroupHeaderDTO, ParamArray counter() As Integer) As ParameterGroupHeaderDTO
        ' The counter is normalised by HandleCounter before ShouldBreak inspects it. An omitted
        ' counter arrives here as an empty array.
        counter = HandleCounter(counter)
        ' A break returns Nothing before the null checks run, so target is left untouched.
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' A Nothing source or target gives the same Nothing result as a break.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' Properties outside this list, including any collections the header type holds, keep the
        ' values target had before the call.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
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
        target.SampleId = source.SampleId
        target.ParameterGroup = source.ParameterGroup
        target.ParameterGroupNode = source.ParameterGroupNode
        target.ParameterProfileVersion = source.ParameterProfileVersion
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.ValueF = source.ValueF
        target.ValueS = source.ValueS
        target.Unit = source.Unit
        target.StatusStyle1 = source.StatusStyle1
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.Executor = source.Executor
        target.PlannedExecutor = source.PlannedExecutor
        target.ExecutorUsername = source.ExecutorUsername
        target.PlannedExecutorUsername = source.PlannedExecutorUsername
        target.ManuallyEntered = source.ManuallyEntered
        target.AssignDate = source.AssignDate
        target.AssignedBy = source.AssignedBy
        target.AssignedByUsername = source.AssignedByUsername
        target.ManuallyAdded = source.ManuallyAdded
        target.Format = source.Format
        target.ConfirmAssign = source.ConfirmAssign
        target.AllowAnyParameter = source.AllowAnyParameter
        target.NeverCreateMethods = source.NeverCreateMethods
        target.Delay = source.Delay
        target.DelayUnits = source.DelayUnits
        target.Reanalysis = source.Reanalysis
        target.ReanalysisAllowed = source.ReanalysisAllowed
        target.LastComment = source.LastComment
        target.Comment = source.Comment
        target.ParameterGroupClass = source.ParameterGroupClass
        target.LogHistory = source.LogHistory
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.TransactionId = source.TransactionId
        target.ModifyReason = source.ModifyReason
        target.ObjectType = source.ObjectType
        target.Position = source.Position
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.AllowModify = source.AllowModify
        target.Active = source.Active
        ' On success, the caller gets its own target reference back.
        Return target
    End Function


    ''' <summary>
    ''' Copies a history entry's 14 properties into a new HistoryDTO. Nothing here recomputes or
    ''' validates any of them; each value is taken as stored on source.
    ''' </summary>
    Public Shared Function Copy(source As HistoryDTO) As HistoryDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' Properties that are not assigned below keep the constructor defaults.
        Dim target As New HistoryDTO()
        target.ID = source.ID
        target.Who = source.Who
        target.WhoDescription = source.WhoDescription
        target.What = source.What
        target.WhatDescription = source.WhatDescription
        target.LogDate = source.LogDate
        target.Why = source.Why
        target.TrSeq = source.TrSeq
        target.EvSeq = source.EvSeq
        target.WindowUser = source.WindowUser
        ' DetailsTable and DetailsCount are copied independently. Nothing here recomputes the
        ' count from the table, so the copy holds whatever pair of values source held.
        target.DetailsTable = source.DetailsTable
        target.DetailsCount = source.DetailsCount
        target.LanguageId = source.LanguageId
        target.Language = source.Language
        Return target
    End Function

    ''' <summary>
    ''' In-place history copy. It normalises the counter, checks for a break, then rejects Nothing
    ''' arguments before it writes any of the 14 properties.
    ''' </summary>
    Public Shared Function Copy(source As HistoryDTO, target As HistoryDTO, ParamArray counter() As Integer) As HistoryDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' Either argument being Nothing returns Nothing, the same result as a break.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.ID = source.ID
        target.Who = source.Who
        target.WhoDescription = source.WhoDescription
        target.What = source.What
        target.WhatDescription = source.WhatDescription
        target.LogDate = source.LogDate
        target.Why = source.Why
        target.TrSeq = source.TrSeq
        target.EvSeq = source.EvSeq
        target.WindowUser = source.WindowUser
        target.DetailsTable = source.DetailsTable
        target.DetailsCount = source.DetailsCount
        target.LanguageId = source.LanguageId
        target.Language = source.Language
        ' Returns the target argument itself, now holding source's values.
        Return target
    End Function


    ''' <summary>
    ''' Copies a spin range into a new object. For example, a source with Min 0, Max 10 and SpinStep
    ''' 2 gives a copy with 0, 10 and 2. There is no check that Min is at most Max or that the step
    ''' is positive, so a source with Min 10 and Max 0 gives a copy with the same inverted range.
    ''' </summary>
    Public Shared Function Copy(source As SpinSpecificInformationDTO) As SpinSpecificInformationDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Dim target As New SpinSpecificInformationDTO()
        target.Min = source.Min
        target.Max = source.Max
        target.SpinStep = source.SpinStep
        Return target
    End Function

    ''' <summary>
    ''' For example, copying a source of (1, 5, 1) into a target of (0, 100, 10) leaves the target
    ''' at (1, 5, 1) and returns it. If ShouldBreak returns True, the target stays at (0, 100, 10)
    ''' and the result is Nothing.
    ''' </summary>
    Public Shared Function Copy(source As SpinSpecificInformationDTO, target As SpinSpecificInformationDTO, ParamArray counter() As Integer) As SpinSpecificInformationDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' All three values are written in turn with no range checks between them.
        target.Min = source.Min
        target.Max = source.Max
        target.SpinStep = source.SpinStep
        Return target
    End Function


    ''' <summary>
    ''' Builds a new StudyConditionSetConditionDTO from seven properties. ConditionShortDescription
    ''' is copied as stored and is not looked up again from Condition, so the copy keeps whatever
    ''' text source carried.
    ''' </summary>
    Public Shared Function Copy(source As StudyConditionSetConditionDTO) As StudyConditionSetConditionDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' Properties that are not assigned below keep the constructor defaults.
        Dim target As New StudyConditionSetConditionDTO()
        target.Study = source.Study
        target.ConditionSetNode = source.ConditionSetNode
        target.ConditionSet = source.ConditionSet
        target.Condition = source.Condition
        target.ConditionShortDescription = source.ConditionShortDescription
        target.ConditionSequence = source.ConditionSequence
        target.Value = source.Value
        Return target
    End Function

    ''' <summary>
    ''' In-place form: it overwrites the same seven properties on target after the counter and null
    ''' checks, and returns target.
    ''' </summary>
    Public Shared Function Copy(source As StudyConditionSetConditionDTO, target As StudyConditionSetConditionDTO, ParamArray counter() As Integer) As StudyConditionSetConditionDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' ConditionSequence is copied verbatim. Copying several conditions into targets neither
        ' renumbers them nor checks their Sequence values for clashes.
        target.Study = source.Study
        target.ConditionSetNode = source.ConditionSetNode
        target.ConditionSet = source.ConditionSet
        target.Condition = source.Condition
        target.ConditionShortDescription = source.ConditionShortDescription
        target.ConditionSequence = source.ConditionSequence
        target.Value = source.Value
        Return target
    End Function


    ''' <summary>
    ''' Builds a new LocationConditionSetDTO from Location, ConditionSet and Sequence.
    ''' </summary>
    Public Shared Function Copy(source As LocationConditionSetDTO) As LocationConditionSetDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' The new object starts from constructor defaults before its three properties are filled.
        Dim target As New LocationConditionSetDTO()
        target.Location = source.Location
        target.ConditionSet = source.ConditionSet
        target.Sequence = source.Sequence
        Return target
    End Function

    ''' <summary>
    ''' In-place form: it returns Nothing on a break or on a Nothing argument, and otherwise returns
    ''' target with its three properties replaced.
    ''' </summary>
    Public Shared Function Copy(source As LocationConditionSetDTO, target As LocationConditionSetDTO, ParamArray counter() As Integer) As LocationConditionSetDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' Sequence is taken as it stands. Nothing here renumbers values or checks whether the same
        ' Sequence already exists elsewhere.
        target.Location = source.Location
        target.ConditionSet = source.ConditionSet
        target.Sequence = source.Sequence
        Return target
    End Function


    ''' <summary>
    ''' Builds a new ChartTypeFullDTO. ID, UNIQUE_ID, ObjectVersion, IsCurrent and the EffectiveFrom
    ''' and EffectiveTill pair are copied unchanged, so the copy carries the same identity and
    ''' version values as source.
    ''' </summary>
    Public Shared Function Copy(source As ChartTypeFullDTO) As ChartTypeFullDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' Properties that are not assigned below keep the constructor defaults.
        Dim target As New ChartTypeFullDTO()
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.IsCurrent = source.IsCurrent
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Description = source.Description
        target.IsTemplate = source.IsTemplate
        target.ChartTitle = source.ChartTitle
        target.XAxisTitle = source.XAxisTitle
        target.YAxisTitle = source.YAxisTitle
        target.YAxisUnit = source.YAxisUnit
        target.XLabel = source.XLabel
        target.SortByX = source.SortByX
        target.DatapointCount = source.DatapointCount
        target.DatapointUnit = source.DatapointUnit
        target.XrMeasurements = source.XrMeasurements
        target.XrMaxCharts = source.XrMaxCharts
        target.AssignmentCustomFunction = source.AssignmentCustomFunction
        target.ValidationCustomFunction = source.ValidationCustomFunction
        target.VisualizationCustomFunction = source.VisualizationCustomFunction
        ' The seven ValidSqcRule flags are copied individually and unchanged, with no relationship
        ' among them checked here.
        target.ValidSqcRule1 = source.ValidSqcRule1
        target.ValidSqcRule2 = source.ValidSqcRule2
        target.ValidSqcRule3 = source.ValidSqcRule3
        target.ValidSqcRule4 = source.ValidSqcRule4
        target.ValidSqcRule5 = source.ValidSqcRule5
        target.ValidSqcRule6 = source.ValidSqcRule6
        target.ValidSqcRule7 = source.ValidSqcRule7
        target.ChartLifeCycleID = source.ChartLifeCycleID
        target.ChartLifeCycleVersion = source.ChartLifeCycleVersion
        target.ChartCodeMask = source.ChartCodeMask
        target.InheritAttribute = source.InheritAttribute
        target.LastComment = source.LastComment
        target.ChartTypeClass = source.ChartTypeClass
        target.LogHistory = source.LogHistory
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Sequence = source.Sequence
        target.ShortDescription = source.ShortDescription
        target.StatusStyle1 = source.StatusStyle1
        target.ModifyReason = source.ModifyReason
        target.ChartTypeContext = source.ChartTypeContext
        target.ChartTypeContextDescription = source.ChartTypeContextDescription
        target.UNIQUE_ID = source.UNIQUE_ID
        target.LifeCycle = source.LifeCycle
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        ' Attributes, AccessRights, Styles, Translations and LocalizableProperties each go through
        ' a single setter call. No nested Copy overload runs for their contents.
        target.Attributes = source.Attributes
        target.AccessRights = source.AccessRights
        target.Styles = source.Styles
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        ' Returns the new chart type, which is a different object from source.
        Return target
    End Function

    ''' <summary>
    ''' In-place chart-type copy. It uses the same counter-first order as the other in-place
    ''' overloads: a break or a Nothing argument returns Nothing and leaves target unchanged.
    ''' </summary>
    Public Shared Function Copy(source As ChartTypeFullDTO, target As ChartTypeFullDTO, ParamArray counter() As Integer) As ChartTypeFullDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' At this point target has not been modified, so a Nothing return from either check leaves
        ' it exactly as the caller passed it.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' Properties outside this list keep target's earlier values. The assignments match the
        ' new-instance overload, so both overloads need the same edits when the DTO gains a
        ' property.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.IsCurrent = source.IsCurrent
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Description = source.Description
        target.IsTemplate = source.IsTemplate
        target.ChartTitle = source.ChartTitle
        target.XAxisTitle = source.XAxisTitle
        target.YAxisTitle = source.YAxisTitle
        target.YAxisUnit = source.YAxisUnit
        target.XLabel = source.XLabel
        target.SortByX = source.SortByX
        target.DatapointCount = source.DatapointCount
        target.DatapointUnit = source.DatapointUnit
        target.XrMeasurements = source.XrMeasurements
        target.XrMaxCharts = source.XrMaxCharts
        target.AssignmentCustomFunction = source.AssignmentCustomFunction
        target.ValidationCustomFunction = source.ValidationCustomFunction
        target.VisualizationCustomFunction = source.VisualizationCustomFunction
        target.ValidSqcRule1 = source.ValidSqcRule1
        target.ValidSqcRule2 = source.ValidSqcRule2
        target.ValidSqcRule3 = source.ValidSqcRule3
        target.ValidSqcRule4 = source.ValidSqcRule4
        target.ValidSqcRule5 = source.ValidSqcRule5
        target.ValidSqcRule6 = source.ValidSqcRule6
        target.ValidSqcRule7 = source.ValidSqcRule7
        target.ChartLifeCycleID = source.ChartLifeCycleID
        target.ChartLifeCycleVersion = source.ChartLifeCycleVersion
        target.ChartCodeMask = source.ChartCodeMask
        target.InheritAttribute = source.InheritAttribute
        target.LastComment = source.LastComment
        target.ChartTypeClass = source.ChartTypeClass
        target.LogHistory = source.LogHistory
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Sequence = source.Sequence
        target.ShortDescription = source.ShortDescription
        target.StatusStyle1 = source.StatusStyle1
        target.ModifyReason = source.ModifyReason
        target.ChartTypeContext = source.ChartTypeContext
        target.ChartTypeContextDescription = source.ChartTypeContextDescription
        target.UNIQUE_ID = source.UNIQUE_ID
        target.LifeCycle = source.LifeCycle
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.Attributes = source.Attributes
        target.AccessRights = source.AccessRights
        target.Styles = source.Styles
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        ' Returns the same reference the caller passed in as target.
        Return target
    End Function


End Class
