' Copies parameter and document DTOs in two forms for each type: one builds a new instance from
' the source, and the other overwrites an existing target and hands it back. The new-instance
' forms return Nothing for a Nothing source. The in-place forms first run the optional counter
' through HandleCounter and ShouldBreak, then check both arguments for Nothing, and only then
' write any values. Most members are assigned directly from the source. A few nested members
' (Specs, DocumentType, FileType) are routed through another Copy overload in the new-instance
' forms, but are assigned directly in the in-place forms. VB picks each overload from the declared
' type of its argument.
Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

#Region "Model"
    ' Deep copy of ParameterHeaderDTO

    Public Shared Function Copy(source As ParameterHeaderDTO) As ParameterHeaderDTO

        ' A Nothing source returns Nothing and no instance is created, so callers can pass a
        ' possibly absent DTO without checking it first.
        If source Is Nothing Then Return Nothing

        ' The copy starts from a default-constructed ParameterHeaderDTO, and each line below
        ' overwrites one default. Any property missing from this list keeps whatever the
        ' parameterless constructor gives it, not the source's value. A property added to the DTO
        ' therefore needs a line here and a matching line in the in-place overload below.
        Dim result = New ParameterHeaderDTO()

        'Simple properties
        result.AllowModify = source.AllowModify

        ' Values are read from source and written to result one at a time, in the order listed.
        ' Value types and strings behave as independent values on result. For any reference-type
        ' member, result and source hold the same object afterwards.
        result.AccessRight = source.AccessRight
        result.SampleId = source.SampleId
        result.ParameterGroup = source.ParameterGroup
        result.ParameterGroupNode = source.ParameterGroupNode
        result.Parameter = source.Parameter
        result.Version = source.Version
        result.ParameterNode = source.ParameterNode
        result.ConfirmUid = source.ConfirmUid
        result.ShortDescription = source.ShortDescription
        result.ParameterGroupShortDescription = source.ParameterGroupShortDescription
        result.Description = source.Description
        result.Comment = source.Comment
        result.Executor = source.Executor
        result.PlannedExecutor = source.PlannedExecutor
        result.ExecutorUsername = source.ExecutorUsername
        result.PlannedExecutorUsername = source.PlannedExecutorUsername
        result.ExecutionEndDate = source.ExecutionEndDate
        result.ExecutionStartDate = source.ExecutionStartDate
        result.ValueF = source.ValueF
        result.ValueS = source.ValueS
        result.ValidSpecsA = source.ValidSpecsA
        result.ValidSpecsB = source.ValidSpecsB
        result.ValidSpecsC = source.ValidSpecsC
        result.ValidLimitsA = source.ValidLimitsA
        result.ValidLimitsB = source.ValidLimitsB
        result.ValidLimitsC = source.ValidLimitsC
        result.ValidTargetA = source.ValidTargetA
        result.ValidTargetB = source.ValidTargetB
        result.ValidTargetC = source.ValidTargetC
        result.WarningLimitA = source.WarningLimitA
        result.WarningSpecA = source.WarningSpecA
        result.WarningTargetA = source.WarningTargetA
        result.WarningLimitB = source.WarningLimitB
        result.WarningSpecB = source.WarningSpecB
        result.WarningTargetB = source.WarningTargetB
        result.WarningLimitC = source.WarningLimitC
        result.WarningSpecC = source.WarningSpecC
        result.WarningTargetC = source.WarningTargetC
        result.StatusStyle1 = source.StatusStyle1
        result.Unit = source.Unit
        result.AllowAnyMethod = source.AllowAnyMethod
        result.ManuallyEntered = source.ManuallyEntered
        result.ManuallyAdded = source.ManuallyAdded
        result.MinimumNrOfResults = source.MinimumNrOfResults
        result.AssignDate = source.AssignDate
        result.AssignedBy = source.AssignedBy
        result.AssignedByUsername = source.AssignedByUsername
        result.IsChanged = source.IsChanged
        result.Format = source.Format
        result.LifeCycle = source.LifeCycle
        result.LifecycleVersion = source.LifecycleVersion
        result.LifeCycleDescription = source.LifeCycleDescription
        result.Reanalysis = source.Reanalysis
        result.ReanalysisAllowed = source.ReanalysisAllowed
        result.CalculationMethod = source.CalculationMethod
        result.CalculationFunction = source.CalculationFunction
        result.LogHistory = source.LogHistory
        result.AlarmOrder = source.AlarmOrder
        result.LastComment = source.LastComment
        result.ObjectType = source.ObjectType
        result.TransactionId = source.TransactionId
        result.Position = source.Position
        result.StatusDescription = source.StatusDescription
        result.Active = source.Active
        ' AllowModify is written a second time with the same source value, so result ends with the
        ' value it already received at the top of the list.
        result.AllowModify = source.AllowModify
        result.Status = source.Status

        'Complex objects
        result.LowLimitA = source.LowLimitA
        ' The limit, spec, deviation and target members from here down are assigned directly, not
        ' through a Copy overload. If one of them is a reference type, a change made through that
        ' member object on result also shows on source, and the other way round.
        result.HighLimitA = source.HighLimitA
        result.LowSpecA = source.LowSpecA
        result.HighSpecA = source.HighSpecA
        result.LowDeviationA = source.LowDeviationA
        result.HighDeviationA = source.HighDeviationA
        result.RelativeLowDeviationA = source.RelativeLowDeviationA
        result.RelativeHighDeviationA = source.RelativeHighDeviationA
        result.LowLimitB = source.LowLimitB
        result.HighLimitB = source.HighLimitB
        result.LowSpecB = source.LowSpecB
        result.HighSpecB = source.HighSpecB
        result.LowDeviationB = source.LowDeviationB
        result.HighDeviationB = source.HighDeviationB
        result.RelativeLowDeviationB = source.RelativeLowDeviationB
        result.RelativeHighDeviationB = source.RelativeHighDeviationB
        result.LowLimitC = source.LowLimitC
        result.HighLimitC = source.HighLimitC
        result.LowSpecC = source.LowSpecC
        result.HighSpecC = source.HighSpecC
        result.LowDeviationC = source.LowDeviationC
        result.HighDeviationC = source.HighDeviationC
        result.RelativeLowDeviationC = source.RelativeLowDeviationC
        result.RelativeHighDeviationC = source.RelativeHighDeviationC
        ' A, B and C each have parallel lines in the spec, limit, warning and target groups.
        ' Keeping the three groups alike depends on editing all of them here and in every other
        ' parameter overload in this file.
        result.TargetA = source.TargetA
        result.TargetB = source.TargetB
        result.TargetC = source.TargetC

        ' Source is only read, never written, so the caller's original DTO is the same after the
        ' call as before it.
        Return result
    End Function
    ''' <summary>
    ''' Writes the source values onto an existing target in place, using the same property list
    ''' as the overload above, and returns target.
    ''' </summary>
    Public Shared Function Copy(source As ParameterHeaderDTO, target As ParameterHeaderDTO, ParamArray counter() As Integer) As ParameterHeaderDTO

        ' The counter is replaced by what HandleCounter returns before it is used, so ShouldBreak
        ' sees that value and not the raw ParamArray. A caller who passes no counter arguments
        ' still gets an empty array from VB, not Nothing.
        counter = HandleCounter(counter)
        ' If ShouldBreak returns True, the method returns Nothing before the null check and before
        ' any write, so target keeps all its previous values.
        If ShouldBreak(counter) Then Return Nothing
        ' If either argument is Nothing, the method also returns Nothing and writes nothing. For
        ' example, Copy(header, Nothing) returns Nothing and leaves header as it was. The counter
        ' break returns the same Nothing, so the return value alone cannot tell a caller which
        ' case happened.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        'Simple properties
        target.AllowModify = source.AllowModify

        ' Target keeps its identity here, unlike in the new-instance overload. Any other code
        ' holding a reference to target sees each value as soon as it is written. If a setter
        ' throws partway through, target is left with some new values and some old ones.
        target.AccessRight = source.AccessRight
        target.SampleId = source.SampleId
        target.ParameterGroup = source.ParameterGroup
        target.ParameterGroupNode = source.ParameterGroupNode
        target.Parameter = source.Parameter
        target.Version = source.Version
        target.ParameterNode = source.ParameterNode
        target.ConfirmUid = source.ConfirmUid
        target.ShortDescription = source.ShortDescription
        target.ParameterGroupShortDescription = source.ParameterGroupShortDescription
        target.Description = source.Description
        target.Comment = source.Comment
        target.Executor = source.Executor
        target.PlannedExecutor = source.PlannedExecutor
        target.ExecutorUsername = source.ExecutorUsername
        target.PlannedExecutorUsername = source.PlannedExecutorUsername
        target.ExecutionEndDate = source.ExecutionEndDate
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ValueF = source.ValueF
        target.ValueS = source.ValueS
        target.ValidSpecsA = source.ValidSpecsA
        target.ValidSpecsB = source.ValidSpecsB
        target.ValidSpecsC = source.ValidSpecsC
        target.ValidLimitsA = source.ValidLimitsA
        target.ValidLimitsB = source.ValidLimitsB
        target.ValidLimitsC = source.ValidLimitsC
        target.ValidTargetA = source.ValidTargetA
        target.ValidTargetB = source.ValidTargetB
        target.ValidTargetC = source.ValidTargetC
        target.WarningLimitA = source.WarningLimitA
        target.WarningSpecA = source.WarningSpecA
        target.WarningTargetA = source.WarningTargetA
        target.WarningLimitB = source.WarningLimitB
        target.WarningSpecB = source.WarningSpecB
        target.WarningTargetB = source.WarningTargetB
        target.WarningLimitC = source.WarningLimitC
        target.WarningSpecC = source.WarningSpecC
        target.WarningTargetC = source.WarningTargetC
        target.StatusStyle1 = source.StatusStyle1
        target.Unit = source.Unit
        target.AllowAnyMethod = source.AllowAnyMethod
        target.ManuallyEntered = source.ManuallyEntered
        target.ManuallyAdded = source.ManuallyAdded
        target.MinimumNrOfResults = source.MinimumNrOfResults
        target.AssignDate = source.AssignDate
        target.AssignedBy = source.AssignedBy
        target.AssignedByUsername = source.AssignedByUsername
        ' IsChanged is taken from source and is neither reset nor forced. After the call, target
        ' reports the same flag source had, whatever target reported before.
        target.IsChanged = source.IsChanged
        target.Format = source.Format
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Reanalysis = source.Reanalysis
        target.ReanalysisAllowed = source.ReanalysisAllowed
        target.CalculationMethod = source.CalculationMethod
        target.CalculationFunction = source.CalculationFunction
        target.LogHistory = source.LogHistory
        target.AlarmOrder = source.AlarmOrder
        target.LastComment = source.LastComment
        target.ObjectType = source.ObjectType
        target.TransactionId = source.TransactionId
        target.Position = source.Position
        target.StatusDescription = source.StatusDescription
        target.Active = source.Active
        ' This repeat writes the same AllowModify value that target received at the start of the
        ' list.
        target.AllowModify = source.AllowModify
        target.Status = source.Status

        'Complex objects
        target.LowLimitA = source.LowLimitA
        ' This is the same direct list as the new-instance overload. For a reference-type member,
        ' target and source share the object afterwards, and target's previous object is no longer
        ' referenced by target.
        target.HighLimitA = source.HighLimitA
        target.LowSpecA = source.LowSpecA
        target.HighSpecA = source.HighSpecA
        target.LowDeviationA = source.LowDeviationA
        target.HighDeviationA = source.HighDeviationA
        target.RelativeLowDeviationA = source.RelativeLowDeviationA
        target.RelativeHighDeviationA = source.RelativeHighDeviationA
        target.LowLimitB = source.LowLimitB
        target.HighLimitB = source.HighLimitB
        target.LowSpecB = source.LowSpecB
        target.HighSpecB = source.HighSpecB
        target.LowDeviationB = source.LowDeviationB
        target.HighDeviationB = source.HighDeviationB
        target.RelativeLowDeviationB = source.RelativeLowDeviationB
        target.RelativeHighDeviationB = source.RelativeHighDeviationB
        target.LowLimitC = source.LowLimitC
        target.HighLimitC = source.HighLimitC
        target.LowSpecC = source.LowSpecC
        target.HighSpecC = source.HighSpecC
        target.LowDeviationC = source.LowDeviationC
        target.HighDeviationC = source.HighDeviationC
        target.RelativeLowDeviationC = source.RelativeLowDeviationC
        target.RelativeHighDeviationC = source.RelativeHighDeviationC
        target.TargetA = source.TargetA
        target.TargetB = source.TargetB
        target.TargetC = source.TargetC

        ' Returning target itself, rather than a new object, lets the call be used inline while
        ' the caller's instance is still the one changed.
        Return target
    End Function

    ' Deep copy of ParameterFullDTO

    Public Shared Function Copy(source As ParameterFullDTO) As ParameterFullDTO

        ' As with the header type, a Nothing source gives Nothing, and no ParameterFullDTO is
        ' constructed.
        If source Is Nothing Then Return Nothing

        ' The list that follows starts with the same properties, in the same order, as the
        ' ParameterHeaderDTO overloads. A property added to both types must be added in all four
        ' parameter overloads to keep the copies in step.
        Dim result = New ParameterFullDTO()

        'Simple properties
        result.AllowModify = source.AllowModify

        ' Each value is read from source and written once, apart from AllowModify, which is
        ' written twice below with the same value.
        result.AccessRight = source.AccessRight
        result.SampleId = source.SampleId
        result.ParameterGroup = source.ParameterGroup
        result.ParameterGroupNode = source.ParameterGroupNode
        result.Parameter = source.Parameter
        result.Version = source.Version
        result.ParameterNode = source.ParameterNode
        result.ConfirmUid = source.ConfirmUid
        result.ShortDescription = source.ShortDescription
        result.ParameterGroupShortDescription = source.ParameterGroupShortDescription
        result.Description = source.Description
        result.Comment = source.Comment
        result.Executor = source.Executor
        result.PlannedExecutor = source.PlannedExecutor
        result.ExecutorUsername = source.ExecutorUsername
        result.PlannedExecutorUsername = source.PlannedExecutorUsername
        result.ExecutionEndDate = source.ExecutionEndDate
        result.ExecutionStartDate = source.ExecutionStartDate
        result.ValueF = source.ValueF
        result.ValueS = source.ValueS
        result.ValidSpecsA = source.ValidSpecsA
        result.ValidSpecsB = source.ValidSpecsB
        result.ValidSpecsC = source.ValidSpecsC
        result.ValidLimitsA = source.ValidLimitsA
        result.ValidLimitsB = source.ValidLimitsB
        result.ValidLimitsC = source.ValidLimitsC
        result.ValidTargetA = source.ValidTargetA
        result.ValidTargetB = source.ValidTargetB
        result.ValidTargetC = source.ValidTargetC
        result.WarningLimitA = source.WarningLimitA
        result.WarningSpecA = source.WarningSpecA
        result.WarningTargetA = source.WarningTargetA
        result.WarningLimitB = source.WarningLimitB
        result.WarningSpecB = source.WarningSpecB
        result.WarningTargetB = source.WarningTargetB
        result.WarningLimitC = source.WarningLimitC
        result.WarningSpecC = source.WarningSpecC
        result.WarningTargetC = source.WarningTargetC
        result.StatusStyle1 = source.StatusStyle1
        result.Unit = source.Unit
        result.AllowAnyMethod = source.AllowAnyMethod
        result.ManuallyEntered = source.ManuallyEntered
        result.ManuallyAdded = source.ManuallyAdded
        result.MinimumNrOfResults = source.MinimumNrOfResults
        result.AssignDate = source.AssignDate
        result.AssignedBy = source.AssignedBy
        result.AssignedByUsername = source.AssignedByUsername
        result.IsChanged = source.IsChanged
        result.Format = source.Format
        result.LifeCycle = source.LifeCycle
        result.LifecycleVersion = source.LifecycleVersion
        result.LifeCycleDescription = source.LifeCycleDescription
        result.Reanalysis = source.Reanalysis
        result.ReanalysisAllowed = source.ReanalysisAllowed
        result.CalculationMethod = source.CalculationMethod
        result.CalculationFunction = source.CalculationFunction
        result.LogHistory = source.LogHistory
        result.AlarmOrder = source.AlarmOrder
        result.LastComment = source.LastComment
        result.ObjectType = source.ObjectType
        result.TransactionId = source.TransactionId
        result.Position = source.Position
        result.StatusDescription = source.StatusDescription
        result.Active = source.Active
        result.AllowModify = source.AllowModify
        result.Status = source.Status

        'Complex objects
        result.LowLimitA = source.LowLimitA
        result.HighLimitA = source.HighLimitA
        result.LowSpecA = source.LowSpecA
        result.HighSpecA = source.HighSpecA
        result.LowDeviationA = source.LowDeviationA
        result.HighDeviationA = source.HighDeviationA
        result.RelativeLowDeviationA = source.RelativeLowDeviationA
        result.RelativeHighDeviationA = source.RelativeHighDeviationA
        result.LowLimitB = source.LowLimitB
        result.HighLimitB = source.HighLimitB
        result.LowSpecB = source.LowSpecB
        result.HighSpecB = source.HighSpecB
        result.LowDeviationB = source.LowDeviationB
        result.HighDeviationB = source.HighDeviationB
        result.RelativeLowDeviationB = source.RelativeLowDeviationB
        result.RelativeHighDeviationB = source.RelativeHighDeviationB
        result.LowLimitC = source.LowLimitC
        result.HighLimitC = source.HighLimitC
        result.LowSpecC = source.LowSpecC
        result.HighSpecC = source.HighSpecC
        result.LowDeviationC = source.LowDeviationC
        result.HighDeviationC = source.HighDeviationC
        result.RelativeLowDeviationC = source.RelativeLowDeviationC
        result.RelativeHighDeviationC = source.RelativeHighDeviationC
        result.TargetA = source.TargetA
        result.TargetB = source.TargetB
        result.TargetC = source.TargetC
        ' The members from here on are ones the ParameterHeaderDTO overloads do not copy. Methods
        ' and Attributes are assigned directly, so result holds the same values as source.
        result.Methods = source.Methods
        result.Attributes = source.Attributes
        ' Specs is the only member in this overload routed through another Copy overload. VB
        ' chooses that overload at compile time from the declared type of Specs, so result gets
        ' whatever that overload returns, not source's own Specs value.
        result.Specs = Copy(source.Specs)
        ' AllSpecs is assigned directly, even though it sits next to Specs. Result.AllSpecs and
        ' source.AllSpecs therefore hold the same value or object.
        result.AllSpecs = source.AllSpecs
        result.AccessRights = source.AccessRights
        ' Documents and AccessRights are assigned directly, so a reference-type collection here is
        ' one shared instance between source and result.
        result.Documents = source.Documents
        ' HasDocuments and HasAttributes are copied as stored, not recomputed from Documents or
        ' Attributes. They agree with those members on result exactly as far as they agreed on
        ' source.
        result.HasDocuments = source.HasDocuments
        result.HasAttributes = source.HasAttributes

        ' Result is complete only when control reaches this line. An exception from the nested
        ' Specs copy would leave the caller with no instance.
        Return result
    End Function
    ''' <summary>
    ''' Writes the ParameterFullDTO values onto an existing target in place and returns target.
    ''' </summary>
    Public Shared Function Copy(source As ParameterFullDTO, target As ParameterFullDTO, ParamArray counter() As Integer) As ParameterFullDTO

        ' The counter is checked before the null check, so ShouldBreak is consulted even when
        ' source or target is Nothing.
        counter = HandleCounter(counter)
        ' If ShouldBreak returns True, the method returns Nothing and target is left as it was.
        If ShouldBreak(counter) Then Return Nothing
        ' For example, Copy(Nothing, full) returns Nothing and leaves full unchanged.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        'Simple properties
        target.AllowModify = source.AllowModify

        target.AccessRight = source.AccessRight
        target.SampleId = source.SampleId
        target.ParameterGroup = source.ParameterGroup
        target.ParameterGroupNode = source.ParameterGroupNode
        target.Parameter = source.Parameter
        target.Version = source.Version
        target.ParameterNode = source.ParameterNode
        target.ConfirmUid = source.ConfirmUid
        target.ShortDescription = source.ShortDescription
        target.ParameterGroupShortDescription = source.ParameterGroupShortDescription
        target.Description = source.Description
        target.Comment = source.Comment
        target.Executor = source.Executor
        target.PlannedExecutor = source.PlannedExecutor
        target.ExecutorUsername = source.ExecutorUsername
        target.PlannedExecutorUsername = source.PlannedExecutorUsername
        target.ExecutionEndDate = source.ExecutionEndDate
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ValueF = source.ValueF
        target.ValueS = source.ValueS
        target.ValidSpecsA = source.ValidSpecsA
        target.ValidSpecsB = source.ValidSpecsB
        target.ValidSpecsC = source.ValidSpecsC
        target.ValidLimitsA = source.ValidLimitsA
        target.ValidLimitsB = source.ValidLimitsB
        target.ValidLimitsC = source.ValidLimitsC
        target.ValidTargetA = source.ValidTargetA
        target.ValidTargetB = source.ValidTargetB
        target.ValidTargetC = source.ValidTargetC
        target.WarningLimitA = source.WarningLimitA
        target.WarningSpecA = source.WarningSpecA
        target.WarningTargetA = source.WarningTargetA
        target.WarningLimitB = source.WarningLimitB
        target.WarningSpecB = source.WarningSpecB
        target.WarningTargetB = source.WarningTargetB
        target.WarningLimitC = source.WarningLimitC
        target.WarningSpecC = source.WarningSpecC
        target.WarningTargetC = source.WarningTargetC
        target.StatusStyle1 = source.StatusStyle1
        target.Unit = source.Unit
        target.AllowAnyMethod = source.AllowAnyMethod
        target.ManuallyEntered = source.ManuallyEntered
        target.ManuallyAdded = source.ManuallyAdded
        target.MinimumNrOfResults = source.MinimumNrOfResults
        target.AssignDate = source.AssignDate
        target.AssignedBy = source.AssignedBy
        target.AssignedByUsername = source.AssignedByUsername
        target.IsChanged = source.IsChanged
        target.Format = source.Format
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Reanalysis = source.Reanalysis
        target.ReanalysisAllowed = source.ReanalysisAllowed
        target.CalculationMethod = source.CalculationMethod
        target.CalculationFunction = source.CalculationFunction
        target.LogHistory = source.LogHistory
        target.AlarmOrder = source.AlarmOrder
        target.LastComment = source.LastComment
        target.ObjectType = source.ObjectType
        target.TransactionId = source.TransactionId
        target.Position = source.Position
        target.StatusDescription = source.StatusDescription
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.Status = source.Status

        'Complex objects
        target.LowLimitA = source.LowLimitA
        target.HighLimitA = source.HighLimitA
        target.LowSpecA = source.LowSpecA
        target.HighSpecA = source.HighSpecA
        target.LowDeviationA = source.LowDeviationA
        target.HighDeviationA = source.HighDeviationA
        target.RelativeLowDeviationA = source.RelativeLowDeviationA
        target.RelativeHighDeviationA = source.RelativeHighDeviationA
        target.LowLimitB = source.LowLimitB
        target.HighLimitB = source.HighLimitB
        target.LowSpecB = source.LowSpecB
        target.HighSpecB = source.HighSpecB
        target.LowDeviationB = source.LowDeviationB
        target.HighDeviationB = source.HighDeviationB
        target.RelativeLowDeviationB = source.RelativeLowDeviationB
        target.RelativeHighDeviationB = source.RelativeHighDeviationB
        target.LowLimitC = source.LowLimitC
        target.HighLimitC = source.HighLimitC
        target.LowSpecC = source.LowSpecC
        target.HighSpecC = source.HighSpecC
        target.LowDeviationC = source.LowDeviationC
        target.HighDeviationC = source.HighDeviationC
        target.RelativeLowDeviationC = source.RelativeLowDeviationC
        target.RelativeHighDeviationC = source.RelativeHighDeviationC
        target.TargetA = source.TargetA
        target.TargetB = source.TargetB
        target.TargetC = source.TargetC
        ' Methods and Attributes are assigned directly onto target, replacing target's previous
        ' references.
        target.Methods = source.Methods
        target.Attributes = source.Attributes
        ' Here Specs is assigned directly, while the new-instance overload passes it through Copy.
        ' If Specs is a reference type, target.Specs is the same object as source.Specs after this
        ' call, so the two overloads handle this member differently.
        target.Specs = source.Specs
        target.AllSpecs = source.AllSpecs
        target.AccessRights = source.AccessRights
        ' Documents is assigned as is, and HasDocuments on the next line comes from the same
        ' source. The two stay as consistent on target as they were on source.
        target.Documents = source.Documents
        target.HasDocuments = source.HasDocuments
        target.HasAttributes = source.HasAttributes

        ' Target is returned so the call can be chained. Null-argument and counter-break calls
        ' return Nothing instead.
        Return target
    End Function
    ' Deep copy of DocumentHeaderDTO

    Public Shared Function Copy(source As DocumentHeaderDTO) As DocumentHeaderDTO

        ' A Nothing source returns Nothing, and neither nested Copy call below runs.
        If source Is Nothing Then Return Nothing

        ' In a VB object initializer the constructor runs first, then the members are set in the
        ' order listed, and result is assigned only once all of them succeed. If one of the nested
        ' Copy calls throws, no partly filled instance reaches result. DocumentType and FileType
        ' go through Copy overloads chosen by their declared types. Every other member, including
        ' AccessRights and Attributes, is assigned directly.
        Dim result = New DocumentHeaderDTO() With
            { _
                .ID = source.ID, _
                .Version = source.Version, _
                .EffectiveFrom = source.EffectiveFrom, _
                .EffectiveTill = source.EffectiveTill, _
                .Name = source.Name, _
                .Description = source.Description, _
                .CreationDate = source.CreationDate, _
                .CreatedBy = source.CreatedBy, _
                .CreatedByUsername = source.CreatedByUsername, _
                .LastModified = source.LastModified, _
                .ToolTip = source.ToolTip, _
                .Url = source.Url, _
                .LastCheckoutBy = source.LastCheckoutBy, _
                .LastCheckoutUrl = source.LastCheckoutUrl, _
                .CheckedOut = source.CheckedOut, _
                .LastComment = source.LastComment, _
                .Comment = source.Comment, _
                .DocumentClass = source.DocumentClass, _
                .DocumentTypeId = source.DocumentTypeId, _
                .DocumentType = Copy(source.DocumentType), _
                .FileTypeId = source.FileTypeId, _
                .FileType = Copy(source.FileType), _
                .TransactionId = source.TransactionId, _
                .StatusStyle1 = source.StatusStyle1, _
                .LifeCycle = source.LifeCycle, _
                .LifecycleVersion = source.LifecycleVersion, _
                .LifeCycleDescription = source.LifeCycleDescription, _
                .LogHistory = source.LogHistory, _
                .ShortDescription = source.ShortDescription, _
                .AccessRights = source.AccessRights, _
                .DataHash = source.DataHash, _
                .Attributes = source.Attributes, _
                .AllowModify = source.AllowModify, _
                .Active = source.Active, _
                .Status = source.Status, _
                .StatusDescription = source.StatusDescription _
            }

        ' The returned instance carries the same ID, Version and TransactionId as source. To other
        ' code it describes the same document, not a new one.
        Return result

    End Function
    ''' <summary>
    ''' Writes the DocumentHeaderDTO values onto an existing target in place and returns target.
    ''' </summary>
    Public Shared Function Copy(source As DocumentHeaderDTO, target As DocumentHeaderDTO, ParamArray counter() As Integer) As DocumentHeaderDTO

        ' As in the other in-place overloads, HandleCounter's result replaces the ParamArray
        ' before ShouldBreak reads it.
        counter = HandleCounter(counter)
        ' If ShouldBreak returns True, the method returns Nothing before target is touched.
        If ShouldBreak(counter) Then Return Nothing
        ' Either argument being Nothing also returns Nothing and writes nothing, which matches the
        ' break case as seen by the caller.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        ' ID and Version are overwritten along with everything else, so target takes on source's
        ' identity. A target that described another document before the call describes the source
        ' document afterwards.
        target.ID = source.ID
        target.Version = source.Version
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Name = source.Name
        target.Description = source.Description
        target.CreationDate = source.CreationDate
        target.CreatedBy = source.CreatedBy
        target.CreatedByUsername = source.CreatedByUsername
        target.LastModified = source.LastModified
        target.ToolTip = source.ToolTip
        target.Url = source.Url
        target.LastCheckoutBy = source.LastCheckoutBy
        target.LastCheckoutUrl = source.LastCheckoutUrl
        target.CheckedOut = source.CheckedOut
        target.LastComment = source.LastComment
        target.Comment = source.Comment
        target.DocumentClass = source.DocumentClass
        target.DocumentTypeId = source.DocumentTypeId
        ' DocumentType is assigned directly here, while the new-instance overload passes it
        ' through Copy. After this call target and source share it if it is a reference type.
        target.DocumentType = source.DocumentType
        target.FileTypeId = source.FileTypeId
        ' FileType is treated the same way as DocumentType: assigned directly here, through Copy
        ' in the new-instance overload.
        target.FileType = source.FileType
        target.TransactionId = source.TransactionId
        target.StatusStyle1 = source.StatusStyle1
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.LogHistory = source.LogHistory
        target.ShortDescription = source.ShortDescription
        target.AccessRights = source.AccessRights
        ' DataHash is copied as stored and not computed here. Target gets source's hash exactly as
        ' it is.
        target.DataHash = source.DataHash
        target.Attributes = source.Attributes
        target.AllowModify = source.AllowModify
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription

        ' Target is returned only after every listed member has been written.
        Return target

    End Function
    ' Deep copy of DocumentDTO

    Public Shared Function Copy(source As DocumentDTO) As DocumentDTO

        ' A Nothing source gives Nothing, and no DocumentDTO is constructed.
        If source Is Nothing Then Return Nothing

        ' The initializer uses the same member list as DocumentHeaderDTO, in the same order, plus
        ' Data as the last member. A change to the header list needs the same change here and in
        ' both in-place overloads.
        Dim result = New DocumentDTO() With
            { _
                .ID = source.ID, _
                .Version = source.Version, _
                .EffectiveFrom = source.EffectiveFrom, _
                .EffectiveTill = source.EffectiveTill, _
                .Name = source.Name, _
                .Description = source.Description, _
                .CreationDate = source.CreationDate, _
                .CreatedBy = source.CreatedBy, _
                .CreatedByUsername = source.CreatedByUsername, _
                .LastModified = source.LastModified, _
                .ToolTip = source.ToolTip, _
                .Url = source.Url, _
                .LastCheckoutBy = source.LastCheckoutBy, _
                .LastCheckoutUrl = source.LastCheckoutUrl, _
                .CheckedOut = source.CheckedOut, _
                .LastComment = source.LastComment, _
                .Comment = source.Comment, _
                .DocumentClass = source.DocumentClass, _
                .DocumentTypeId = source.DocumentTypeId, _
                .DocumentType = Copy(source.DocumentType), _
                .FileTypeId = source.FileTypeId, _
                .FileType = Copy(source.FileType), _
                .TransactionId = source.TransactionId, _
                .StatusStyle1 = source.StatusStyle1, _
                .LifeCycle = source.LifeCycle, _
                .LifecycleVersion = source.LifecycleVersion, _
                .LifeCycleDescription = source.LifeCycleDescription, _
                .LogHistory = source.LogHistory, _
                .ShortDescription = source.ShortDescription, _
                .AccessRights = source.AccessRights, _
                .DataHash = source.DataHash, _
                .Attributes = source.Attributes, _
                .AllowModify = source.AllowModify, _
                .Active = source.Active, _
                .Status = source.Status, _
                .StatusDescription = source.StatusDescription, _
                .Data = source.Data _
            }

        ' The result has the same identity fields as source, and the same DocumentType and
        ' FileType values as produced by their Copy overloads.
        Return result

    End Function
    ''' <summary>
    ''' Writes the DocumentDTO values onto an existing target in place and returns target.
    ''' </summary>
    Public Shared Function Copy(source As DocumentDTO, target As DocumentDTO, ParamArray counter() As Integer) As DocumentDTO

        ' HandleCounter runs first, so the counter is normalized before ShouldBreak and before the
        ' null check.
        counter = HandleCounter(counter)
        ' If ShouldBreak returns True, the method returns Nothing and target keeps its previous
        ' Data and header values.
        If ShouldBreak(counter) Then Return Nothing
        ' If source or target is Nothing, the method returns Nothing and writes nothing.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        ' The header members are written in the same order as in the DocumentHeaderDTO in-place
        ' overload, and Data is written last.
        target.ID = source.ID
        target.Version = source.Version
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Name = source.Name
        target.Description = source.Description
        target.CreationDate = source.CreationDate
        target.CreatedBy = source.CreatedBy
        target.CreatedByUsername = source.CreatedByUsername
        target.LastModified = source.LastModified
        target.ToolTip = source.ToolTip
        target.Url = source.Url
        target.LastCheckoutBy = source.LastCheckoutBy
        target.LastCheckoutUrl = source.LastCheckoutUrl
        target.CheckedOut = source.CheckedOut
        target.LastComment = source.LastComment
        target.Comment = source.Comment
        target.DocumentClass = source.DocumentClass
        target.DocumentTypeId = source.DocumentTypeId
        ' As in the header overload, DocumentType and FileType are assigned directly here rather
        ' than through Copy.
        target.DocumentType = source.DocumentType
        target.FileTypeId = source.FileTypeId
        target.FileType = source.FileType
        target.TransactionId = source.TransactionId
        target.StatusStyle1 = source.StatusStyle1
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.LogHistory = source.LogHistory
        target.ShortDescription = source.ShortDescription
        target.AccessRights = source.AccessRights
        target.DataHash = source.DataHash
        target.Attributes = source.Attributes
        target.AllowModify = source.AllowModify
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        ' Data is assigned directly from the same source as DataHash, so the pair on target
        ' matches the pair on source.
        target.Data = source.Data

        ' Target is returned after Data, the final write, so a caller that gets a non-Nothing
        ' result knows every listed member was assigned.
        Return target

    End Function
#End Region

End Class
