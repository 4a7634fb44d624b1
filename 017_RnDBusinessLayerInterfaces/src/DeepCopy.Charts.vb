' Copies data-transfer objects for chart types, charts, chart headers and plate headers by
' assigning each listed property from a source instance to a target instance. Every DTO type here
' has two Copy overloads: a one-argument form that builds a fresh instance with the parameterless
' constructor and fills it, and a two-argument form that overwrites an existing target and returns
' it. The two-argument forms first pass their counter array through HandleCounter and then ask
' ShouldBreak whether to stop, before they check their arguments for Nothing. Within each DTO type
' both overloads assign the same property list, so a property added to one overload must be added
' to the other.
#Region " Imports "


Imports Newtonsoft.Json

Imports KellermanSoftware.CompareNetObjects

Imports RnD.BusinessLayer.Interfaces.Model

#End Region

Partial Public Class DeepCopy

#Region " ChartTypeHeader "

    ''' <summary>
    ''' Returns a deep copy of the <see cref="ChartTypeHeaderDTO" /> object.
    ''' </summary>
    ''' <param name="source">The <see cref="ChartTypeHeaderDTO" /> instance that we are copying from.</param>
    ''' <returns>A new instance containing a copy of the <paramref name="source"/>.</returns>
    Public Shared Function Copy(ByVal source As ChartTypeHeaderDTO) As ChartTypeHeaderDTO

        ' A missing source yields Nothing rather than an empty instance, so callers can pass an
        ' optional DTO straight through; for example, calling this overload with a Nothing
        ' ChartTypeHeaderDTO returns Nothing without constructing anything.
        If (source Is Nothing) Then Return Nothing

        ' The parameterless constructor supplies the starting state, so any ChartTypeHeaderDTO
        ' property that is not assigned below keeps whatever default that constructor gives it
        ' rather than the source value.
        Dim target = New ChartTypeHeaderDTO()

        ' Properties are copied one by one in a fixed order; this list matches the two-argument
        ' ChartTypeHeaderDTO overload line for line, and keeping the two in step is what makes
        ' both overloads give a target the same values for a given source.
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

        ' The result is always the newly constructed instance and never the source reference
        ' itself, so a reference comparison between the result and source is False whenever source
        ' was not Nothing.
        Return target

    End Function

    ''' <summary>
    ''' Copies the values of a <see cref="ChartTypeHeaderDTO" /> object to an existing instance.
    ''' </summary>
    ''' <param name="source">The <see cref="ChartTypeHeaderDTO" /> instance that we are copying from.</param>
    ''' <param name="target">The <see cref="ChartTypeHeaderDTO" /> instance that we are copying to.</param>
    ''' <param name="counter">Do not set manually.</param>
    ''' <returns>The target instance, or Nothing when the copy is stopped or an argument is Nothing.</returns>
    Public Shared Function Copy(ByVal source As ChartTypeHeaderDTO,
                                ByVal target As ChartTypeHeaderDTO,
                                ParamArray ByVal counter() As Integer) As ChartTypeHeaderDTO

        ' The counter argument is declared ParamArray, so an ordinary call such as Copy(source,
        ' target) arrives here with an empty Integer array; HandleCounter's result replaces that
        ' array before anything else reads it, and ShouldBreak on the next line sees only the
        ' replaced value.
        counter = HandleCounter(counter)
        ' The stop check runs before the Nothing checks and before any assignment, so when
        ' ShouldBreak returns True the method returns Nothing and target keeps all of its previous
        ' values, even when both arguments are valid.
        If ShouldBreak(counter) Then Return Nothing

        ' With either argument missing nothing is copied and no exception is raised; for example,
        ' Copy(header, Nothing) returns Nothing and leaves header untouched, so callers must test
        ' the result rather than wait for an error.
        If (source Is Nothing OrElse target Is Nothing) Then Return Nothing

        ' Values are written into the caller's existing object, so the outcome is a merge: each
        ' listed property takes the source value, while any ChartTypeHeaderDTO property outside
        ' this list keeps what target already held. A target whose Description differed from the
        ' source's ends this block with the source's Description.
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

        ' Returns target, now holding the copied values, as stated in the summary.
        Return target

    End Function

#End Region

#Region " Chart "

    ''' <summary>
    ''' Returns a deep copy of the <see cref="ChartFullDTO" /> object.
    ''' </summary>
    ''' <param name="source">The <see cref="ChartFullDTO" /> instance that we are copying from.</param>
    ''' <returns>A new instance containing a copy of the <paramref name="source"/>.</returns>
    Public Shared Function Copy(ByVal source As ChartFullDTO) As ChartFullDTO

        ' Same contract as the other one-argument overloads: a Nothing source gives Nothing back
        ' and no ChartFullDTO is created.
        If (source Is Nothing) Then Return Nothing

        ' Starting from a fresh ChartFullDTO means the result never shares identity with source;
        ' any property outside the list below keeps the constructor default.
        Dim target = New ChartFullDTO()

        ' Everything above the Attributes line mirrors the ChartHeaderDTO overloads property for
        ' property, in the same order, so a change to the shared chart properties has to be made
        ' in both regions.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.ChartTypeId = source.ChartTypeId
        target.ChartTypeVersion = source.ChartTypeVersion
        target.Context = source.Context
        target.ContextKey1 = source.ContextKey1
        target.ContextKey2 = source.ContextKey2
        target.ContextKey3 = source.ContextKey3
        target.ContextKey4 = source.ContextKey4
        target.ContextKey5 = source.ContextKey5
        target.ObjectType = source.ObjectType
        target.ObjectShortDescription = source.ObjectShortDescription
        target.Description = source.Description
        target.ChartTitle = source.ChartTitle
        target.XAxisTitle = source.XAxisTitle
        target.YAxisTitle = source.YAxisTitle
        target.YAxisUnit = source.YAxisUnit
        target.SortByX = source.SortByX
        target.CreationDate = source.CreationDate
        target.DatapointCount = source.DatapointCount
        target.DatapointUnit = source.DatapointUnit
        target.XrMeasurements = source.XrMeasurements
        target.XrMaxCharts = source.XrMaxCharts
        target.SqcAverage = source.SqcAverage
        target.SqcStandardDeviation = source.SqcStandardDeviation
        target.SqcAverageRange = source.SqcAverageRange
        target.SqcStandardDeviationRange = source.SqcStandardDeviationRange
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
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
        target.XrSerieSequence = source.XrSerieSequence
        target.LastComment = source.LastComment
        target.ChartClass = source.ChartClass
        target.LogHistory = source.LogHistory
        target.Comment = source.Comment
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.ModifyReason = source.ModifyReason
        target.StatusStyle1 = source.StatusStyle1
        target.SqcMin = source.SqcMin
        target.SqcMax = source.SqcMax
        target.LifeCycle = source.LifeCycle
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        ' Attributes and AccessRights are assigned only in the ChartFullDTO overloads; the
        ' ChartHeaderDTO overloads stop before these two lines, and like the rest they are plain
        ' assignments of the source properties.
        target.Attributes = source.Attributes
        target.AccessRights = source.AccessRights

        ' Hands back the freshly built chart; a caller that must fill an object it already holds
        ' uses the two-argument overload below instead.
        Return target

    End Function

    ''' <summary>
    ''' Copies the values of a <see cref="ChartFullDTO" /> object to an existing instance.
    ''' </summary>
    ''' <param name="source">The <see cref="ChartFullDTO" /> instance that we are copying from.</param>
    ''' <param name="target">The <see cref="ChartFullDTO" /> instance that we are copying to.</param>
    ''' <param name="counter">Do not set manually.</param>
    ''' <returns>The target instance, or Nothing when the copy is stopped or an argument is Nothing.</returns>
    Public Shared Function Copy(ByVal source As ChartFullDTO,
                                ByVal target As ChartFullDTO,
                                ParamArray ByVal counter() As Integer) As ChartFullDTO

        ' Same counter handling as the other two-argument overloads: an omitted counter arrives as
        ' an empty array and is replaced by HandleCounter's result before ShouldBreak reads it.
        counter = HandleCounter(counter)
        ' A True result ends the call with Nothing before target is touched, so a ChartFullDTO
        ' target keeps its earlier Attributes, AccessRights and all other values.
        If ShouldBreak(counter) Then Return Nothing

        ' Both references are required; for example, Copy(Nothing, existingChart) returns Nothing
        ' and existingChart is left exactly as it was.
        If (source Is Nothing OrElse target Is Nothing) Then Return Nothing

        ' From here on target's own values are overwritten in place, so the caller sees the
        ' changes through its existing reference as well as through the return value; this list
        ' must stay identical to the one in the one-argument ChartFullDTO overload.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.ChartTypeId = source.ChartTypeId
        target.ChartTypeVersion = source.ChartTypeVersion
        target.Context = source.Context
        target.ContextKey1 = source.ContextKey1
        target.ContextKey2 = source.ContextKey2
        target.ContextKey3 = source.ContextKey3
        target.ContextKey4 = source.ContextKey4
        target.ContextKey5 = source.ContextKey5
        target.ObjectType = source.ObjectType
        target.ObjectShortDescription = source.ObjectShortDescription
        target.Description = source.Description
        target.ChartTitle = source.ChartTitle
        target.XAxisTitle = source.XAxisTitle
        target.YAxisTitle = source.YAxisTitle
        target.YAxisUnit = source.YAxisUnit
        target.SortByX = source.SortByX
        target.CreationDate = source.CreationDate
        target.DatapointCount = source.DatapointCount
        target.DatapointUnit = source.DatapointUnit
        target.XrMeasurements = source.XrMeasurements
        target.XrMaxCharts = source.XrMaxCharts
        target.SqcAverage = source.SqcAverage
        target.SqcStandardDeviation = source.SqcStandardDeviation
        target.SqcAverageRange = source.SqcAverageRange
        target.SqcStandardDeviationRange = source.SqcStandardDeviationRange
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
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
        target.XrSerieSequence = source.XrSerieSequence
        target.LastComment = source.LastComment
        target.ChartClass = source.ChartClass
        target.LogHistory = source.LogHistory
        target.Comment = source.Comment
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.ModifyReason = source.ModifyReason
        target.StatusStyle1 = source.StatusStyle1
        target.SqcMin = source.SqcMin
        target.SqcMax = source.SqcMax
        target.LifeCycle = source.LifeCycle
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        ' Attributes and AccessRights come last here just as in the one-argument overload, and
        ' they are the only assignments this overload has beyond the two-argument ChartHeaderDTO
        ' overload.
        target.Attributes = source.Attributes
        target.AccessRights = source.AccessRights

        ' Returns target, so callers can read the copied data from the result or from target.
        Return target

    End Function

    ''' <summary>
    ''' Returns a deep copy of the <see cref="ChartHeaderDTO" /> object.
    ''' </summary>
    ''' <param name="source">The <see cref="ChartHeaderDTO" /> instance that we are copying from.</param>
    ''' <returns>A new instance containing a copy of the <paramref name="source"/>.</returns>
    Public Shared Function Copy(ByVal source As ChartHeaderDTO) As ChartHeaderDTO

        ' A Nothing source gives Nothing, matching the other one-argument overloads, so no empty
        ' ChartHeaderDTO is ever returned for missing input.
        If (source Is Nothing) Then Return Nothing

        ' A new ChartHeaderDTO is built so the result is never the source reference; properties
        ' outside the list below keep their constructor defaults.
        Dim target = New ChartHeaderDTO()

        ' This list is the ChartFullDTO list without Attributes and AccessRights; when a property
        ' is added to the chart DTOs, each overload in both chart regions needs the same
        ' assignment.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.ChartTypeId = source.ChartTypeId
        target.ChartTypeVersion = source.ChartTypeVersion
        target.Context = source.Context
        target.ContextKey1 = source.ContextKey1
        target.ContextKey2 = source.ContextKey2
        target.ContextKey3 = source.ContextKey3
        target.ContextKey4 = source.ContextKey4
        target.ContextKey5 = source.ContextKey5
        target.ObjectType = source.ObjectType
        target.ObjectShortDescription = source.ObjectShortDescription
        target.Description = source.Description
        target.ChartTitle = source.ChartTitle
        target.XAxisTitle = source.XAxisTitle
        target.YAxisTitle = source.YAxisTitle
        target.YAxisUnit = source.YAxisUnit
        target.SortByX = source.SortByX
        target.CreationDate = source.CreationDate
        target.DatapointCount = source.DatapointCount
        target.DatapointUnit = source.DatapointUnit
        target.XrMeasurements = source.XrMeasurements
        target.XrMaxCharts = source.XrMaxCharts
        target.SqcAverage = source.SqcAverage
        target.SqcStandardDeviation = source.SqcStandardDeviation
        target.SqcAverageRange = source.SqcAverageRange
        target.SqcStandardDeviationRange = source.SqcStandardDeviationRange
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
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
        target.XrSerieSequence = source.XrSerieSequence
        target.LastComment = source.LastComment
        target.ChartClass = source.ChartClass
        target.LogHistory = source.LogHistory
        target.Comment = source.Comment
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.ModifyReason = source.ModifyReason
        target.StatusStyle1 = source.StatusStyle1
        target.SqcMin = source.SqcMin
        target.SqcMax = source.SqcMax
        target.LifeCycle = source.LifeCycle
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify

        ' Returns the newly built header, distinct from source whenever source was not Nothing.
        Return target

    End Function

    ''' <summary>
    ''' Copies the values of a <see cref="ChartHeaderDTO" /> object to an existing instance.
    ''' </summary>
    ''' <param name="source">The <see cref="ChartHeaderDTO" /> instance that we are copying from.</param>
    ''' <param name="target">The <see cref="ChartHeaderDTO" /> instance that we are copying to.</param>
    ''' <param name="counter">Do not set manually.</param>
    ''' <returns>The target instance, or Nothing when the copy is stopped or an argument is Nothing.</returns>
    Public Shared Function Copy(ByVal source As ChartHeaderDTO,
                                ByVal target As ChartHeaderDTO,
                                ParamArray ByVal counter() As Integer) As ChartHeaderDTO

        ' Counter handling identical to the other two-argument overloads; the array returned by
        ' HandleCounter, not the one the caller passed, is what ShouldBreak inspects.
        counter = HandleCounter(counter)
        ' Stopping here returns Nothing before the Nothing checks and before any assignment, so
        ' the caller's ChartHeaderDTO is left unchanged.
        If ShouldBreak(counter) Then Return Nothing

        ' Either argument being Nothing ends the call quietly with Nothing; no property of a
        ' non-Nothing target is changed in that case.
        If (source Is Nothing OrElse target Is Nothing) Then Return Nothing

        ' Overwrites the caller's ChartHeaderDTO in place; properties outside this list keep
        ' target's prior values, so the result is a merge of target and source rather than a copy
        ' of source alone.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.ChartTypeId = source.ChartTypeId
        target.ChartTypeVersion = source.ChartTypeVersion
        target.Context = source.Context
        target.ContextKey1 = source.ContextKey1
        target.ContextKey2 = source.ContextKey2
        target.ContextKey3 = source.ContextKey3
        target.ContextKey4 = source.ContextKey4
        target.ContextKey5 = source.ContextKey5
        target.ObjectType = source.ObjectType
        target.ObjectShortDescription = source.ObjectShortDescription
        target.Description = source.Description
        target.ChartTitle = source.ChartTitle
        target.XAxisTitle = source.XAxisTitle
        target.YAxisTitle = source.YAxisTitle
        target.YAxisUnit = source.YAxisUnit
        target.SortByX = source.SortByX
        target.CreationDate = source.CreationDate
        target.DatapointCount = source.DatapointCount
        target.DatapointUnit = source.DatapointUnit
        target.XrMeasurements = source.XrMeasurements
        target.XrMaxCharts = source.XrMaxCharts
        target.SqcAverage = source.SqcAverage
        target.SqcStandardDeviation = source.SqcStandardDeviation
        target.SqcAverageRange = source.SqcAverageRange
        target.SqcStandardDeviationRange = source.SqcStandardDeviationRange
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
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
        target.XrSerieSequence = source.XrSerieSequence
        target.LastComment = source.LastComment
        target.ChartClass = source.ChartClass
        target.LogHistory = source.LogHistory
        target.Comment = source.Comment
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.ModifyReason = source.ModifyReason
        target.StatusStyle1 = source.StatusStyle1
        target.SqcMin = source.SqcMin
        target.SqcMax = source.SqcMax
        target.LifeCycle = source.LifeCycle
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify

        ' Returns target, the populated object the caller passed in.
        Return target

    End Function

#End Region

#Region " PlateHeader "

    ''' <summary>
    ''' Returns a deep copy of the <see cref="PlateHeaderDTO" /> object.
    ''' </summary>
    ''' <param name="source">The <see cref="PlateHeaderDTO" /> instance that we are copying from.</param>
    ''' <returns>A new instance containing a copy of the <paramref name="source"/>.</returns>
    Public Shared Function Copy(ByVal source As PlateHeaderDTO) As PlateHeaderDTO

        ' As in the chart overloads, a Nothing source returns Nothing and no PlateHeaderDTO is
        ' created.
        If (source Is Nothing) Then Return Nothing

        ' The parameterless constructor sets the starting state, so plate header properties not
        ' listed below keep its defaults instead of the source values.
        Dim target = New PlateHeaderDTO()

        ' The property list matches the two-argument PlateHeaderDTO overload line for line; both
        ' blocks must change together for the two overloads to keep producing the same values.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.CodeMask = source.CodeMask
        target.Description = source.Description
        target.CreationDate = source.CreationDate
        target.TemplateId = source.TemplateId
        target.TemplateShortDescription = source.TemplateShortDescription
        target.TemplateVersion = source.TemplateVersion
        target.StatusStyle1 = source.StatusStyle1
        target.PlateHeaderCF = source.PlateHeaderCF
        target.CreatedBy = source.CreatedBy
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.DueDate = source.DueDate
        target.Priority = source.Priority
        target.Date1 = source.Date1
        target.Date2 = source.Date2
        target.Date3 = source.Date3
        target.Date4 = source.Date4
        target.Date5 = source.Date5
        target.Responsible = source.Responsible
        target.CreatedByUsername = source.CreatedByUsername
        target.SampleCounter = source.SampleCounter
        target.MinRows = source.MinRows
        target.MaxRows = source.MaxRows
        target.MaxColumns = source.MaxColumns
        target.FreeSlots = source.FreeSlots
        target.Complete = source.Complete
        target.ValidationCF = source.ValidationCF
        target.LastComment = source.LastComment
        target.Comment = source.Comment
        ' Each of the three well layouts is carried as an Id and Version pair here and a short
        ' description a few lines below; all come straight from the same source, so they agree
        ' with one another only as far as source itself is consistent.
        target.WellAssignmentLayoutId = source.WellAssignmentLayoutId
        target.WellAssignmentLayoutVersion = source.WellAssignmentLayoutVersion
        target.WellDataEntryLayoutId = source.WellDataEntryLayoutId
        target.WellDataEntryLayoutVersion = source.WellDataEntryLayoutVersion
        target.WellValidationLayoutId = source.WellValidationLayoutId
        target.WellValidationLayoutVersion = source.WellValidationLayoutVersion
        target.WellAssignmentLayoutShortDesc = source.WellAssignmentLayoutShortDesc
        target.WellDataEntryLayoutShortDesc = source.WellDataEntryLayoutShortDesc
        target.WellValidationLayoutShortDesc = source.WellValidationLayoutShortDesc
        target.LogHistory = source.LogHistory
        target.ModifyReason = source.ModifyReason
        target.HasAtLeastOneFixedPosElement = source.HasAtLeastOneFixedPosElement
        target.LifeCycleDescription = source.LifeCycleDescription
        target.LifecycleVersion = source.LifecycleVersion
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.RunMode = source.RunMode
        target.PlateHeadersCustomFunction = source.PlateHeadersCustomFunction
        target.ObjectType = source.ObjectType
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID
        target.HasDocumentsInInfofield = source.HasDocumentsInInfofield

        ' Returns the new plate header, which is never the source reference itself.
        Return target

    End Function

    ''' <summary>
    ''' Copies the values of a <see cref="PlateHeaderDTO" /> object to an existing instance.
    ''' </summary>
    ''' <param name="source">The <see cref="PlateHeaderDTO" /> instance that we are copying from.</param>
    ''' <param name="target">The <see cref="PlateHeaderDTO" /> instance that we are copying to.</param>
    ''' <param name="counter">Do not set manually.</param>
    ''' <returns>The target instance, or Nothing when the copy is stopped or an argument is Nothing.</returns>
    Public Shared Function Copy(ByVal source As PlateHeaderDTO,
                                ByVal target As PlateHeaderDTO,
                                ParamArray ByVal counter() As Integer) As PlateHeaderDTO

        ' The ParamArray counter is empty on an ordinary two-argument call and is replaced by
        ' HandleCounter's result before ShouldBreak reads it, the same sequence as every other
        ' two-argument overload here.
        counter = HandleCounter(counter)
        ' When ShouldBreak returns True the call ends with Nothing and the caller's PlateHeaderDTO
        ' keeps all its previous values.
        If ShouldBreak(counter) Then Return Nothing

        ' Either argument being Nothing returns Nothing without an exception, for example
        ' Copy(plateHeader, Nothing) leaves plateHeader unchanged.
        If (source Is Nothing OrElse target Is Nothing) Then Return Nothing

        ' Writes into the caller's existing PlateHeaderDTO; listed properties take the source
        ' values and any property outside this list keeps what target already held.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.CodeMask = source.CodeMask
        target.Description = source.Description
        target.CreationDate = source.CreationDate
        target.TemplateId = source.TemplateId
        target.TemplateShortDescription = source.TemplateShortDescription
        target.TemplateVersion = source.TemplateVersion
        target.StatusStyle1 = source.StatusStyle1
        target.PlateHeaderCF = source.PlateHeaderCF
        target.CreatedBy = source.CreatedBy
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.DueDate = source.DueDate
        target.Priority = source.Priority
        target.Date1 = source.Date1
        target.Date2 = source.Date2
        target.Date3 = source.Date3
        target.Date4 = source.Date4
        target.Date5 = source.Date5
        target.Responsible = source.Responsible
        target.CreatedByUsername = source.CreatedByUsername
        target.SampleCounter = source.SampleCounter
        target.MinRows = source.MinRows
        target.MaxRows = source.MaxRows
        target.MaxColumns = source.MaxColumns
        target.FreeSlots = source.FreeSlots
        target.Complete = source.Complete
        target.ValidationCF = source.ValidationCF
        target.LastComment = source.LastComment
        target.Comment = source.Comment
        target.WellAssignmentLayoutId = source.WellAssignmentLayoutId
        target.WellAssignmentLayoutVersion = source.WellAssignmentLayoutVersion
        target.WellDataEntryLayoutId = source.WellDataEntryLayoutId
        target.WellDataEntryLayoutVersion = source.WellDataEntryLayoutVersion
        target.WellValidationLayoutId = source.WellValidationLayoutId
        target.WellValidationLayoutVersion = source.WellValidationLayoutVersion
        target.WellAssignmentLayoutShortDesc = source.WellAssignmentLayoutShortDesc
        target.WellDataEntryLayoutShortDesc = source.WellDataEntryLayoutShortDesc
        target.WellValidationLayoutShortDesc = source.WellValidationLayoutShortDesc
        target.LogHistory = source.LogHistory
        target.ModifyReason = source.ModifyReason
        target.HasAtLeastOneFixedPosElement = source.HasAtLeastOneFixedPosElement
        target.LifeCycleDescription = source.LifeCycleDescription
        target.LifecycleVersion = source.LifecycleVersion
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.RunMode = source.RunMode
        target.PlateHeadersCustomFunction = source.PlateHeadersCustomFunction
        target.ObjectType = source.ObjectType
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify
        ' UNIQUE_ID and HasDocumentsInInfofield close the list in both PlateHeaderDTO overloads; a
        ' new plate header property must be added to both blocks to keep the overloads in step.
        target.UNIQUE_ID = source.UNIQUE_ID
        target.HasDocumentsInInfofield = source.HasDocumentsInInfofield

        ' Returns target, which now holds the copied plate header data.
        Return target

    End Function

#End Region

End Class
