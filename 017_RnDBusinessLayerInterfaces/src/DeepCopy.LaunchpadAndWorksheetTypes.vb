' Copies property values between data-transfer objects for sample-type parameter profiles,
' launchpads and widgets, worksheet types, protocol time points and info profiles, conditions and
' categories, and is compiled only when the WEB_DEPLOYMENT symbol is not defined. Most of these
' types get two Shared Copy overloads. One takes a single argument, builds a new instance and
' fills it. The other takes a source and a target, overwrites the caller's target and returns it.
' The two-argument forms first pass their ParamArray counter through HandleCounter and
' ShouldBreak, both declared elsewhere in the partial DeepCopy class, and only then test for
' Nothing and assign properties one at a time. Every property is assigned straight from the
' source, with no call into another Copy overload.
#If Not WEB_DEPLOYMENT Then
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Launchpad


Partial Public Class DeepCopy

#Region "Copy Functions"

#Region "Info Profiles"

#Region "from SampleTypeParameterProfileHeaderDTO"

    ''' <summary>
    ''' Deep copy of SampleTypeParameterProfileHeaderDTO
    ''' </summary>
    ''' <param name="source">SampleTypeParameterProfileHeaderDTO</param>
    ''' <param name="target">SampleTypeParameterProfileHeaderDTO</param>
    ''' <param name="counter">Optional recursion counter</param>
    ''' <returns>The target SampleTypeParameterProfileHeaderDTO, or Nothing when no copy is made</returns>
    Public Shared Function Copy(source As SampleTypeParameterProfileHeaderDTO,
                                          target As SampleTypeParameterProfileHeaderDTO,
                                          ParamArray counter() As Integer) As SampleTypeParameterProfileHeaderDTO

        ' Callers may leave the counter out, because ParamArray then supplies an empty array.
        ' HandleCounter's result replaces the incoming array before ShouldBreak reads it, and
        ' every two-argument overload in this file opens with the same pair of calls.
        counter = HandleCounter(counter)

        ' When ShouldBreak returns True, the method returns Nothing before it looks at source or
        ' target, so the target keeps all its previous values. A Nothing result therefore means
        ' nothing was copied, not that an empty object came back.
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' The counter step runs before this test, so a call with a Nothing source or target still
        ' goes through HandleCounter. If either side is Nothing the call ends with Nothing and
        ' makes no assignments, and no new target is ever created here.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' The 34 assignments below overwrite each property they name on the existing target,
        ' whatever it held before. Any property of the target not named in this list keeps its
        ' current value.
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
        target.ST = source.ST
        target.Version = source.Version
        target.PP = source.PP
        target.PP_Version = source.PP_Version
        target.Sequence = source.Sequence
        target.Position = source.Position
        target.FrequencyType = source.FrequencyType
        target.FrequencyValue = source.FrequencyValue
        target.FrequencyUnit = source.FrequencyUnit
        target.InvertFrequency = source.InvertFrequency
        target.LastScheduled = source.LastScheduled
        target.LastCount = source.LastCount
        target.LastValue = source.LastValue
        target.InheritAttributes = source.InheritAttributes
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription
        target.UseCurrentVersion = source.UseCurrentVersion

        ' On success the returned reference is the same instance that was passed in as target, so
        ' a caller can either use the return value or keep using its own variable.
        Return target
    End Function

#End Region

#Region "from SampleTypeParameterProfileFullDTO"

    ''' <summary>
    ''' Deep copy of SampleTypeParameterProfileFullDTO
    ''' </summary>
    ''' <param name="source">SampleTypeParameterProfileFullDTO</param>
    ''' <returns>New SampleTypeParameterProfileFullDTO</returns>
    Public Shared Function Copy(source As SampleTypeParameterProfileFullDTO) As SampleTypeParameterProfileFullDTO
        ' One-argument overloads have no counter parameter, so this form never consults
        ' ShouldBreak. It allocates a new object whenever the source is not Nothing.
        If source Is Nothing Then
            Return Nothing
        End If
        ' The new instance comes from the parameterless constructor, so any property not assigned
        ' below keeps whatever that constructor gives it.
        Dim result As New SampleTypeParameterProfileFullDTO
        ' The first 34 assignments match the SampleTypeParameterProfileHeaderDTO copy field for
        ' field and in the same order. Keep the two lists aligned when a property is added to
        ' either type.
        result.CONTEXT = source.CONTEXT
        result.CONTEXT_KEY1 = source.CONTEXT_KEY1
        result.CONTEXT_KEY2 = source.CONTEXT_KEY2
        result.CONTEXT_KEY3 = source.CONTEXT_KEY3
        result.CONTEXT_KEY4 = source.CONTEXT_KEY4
        result.CONTEXT_KEY5 = source.CONTEXT_KEY5
        result.ContextDescription = source.ContextDescription
        result.ContextKey1Description = source.ContextKey1Description
        result.ContextKey2Description = source.ContextKey2Description
        result.ContextKey3Description = source.ContextKey3Description
        result.ContextKey4Description = source.ContextKey4Description
        result.ContextKey5Description = source.ContextKey5Description
        result.ContextKey1Type = source.ContextKey1Type
        result.ContextKey2Type = source.ContextKey2Type
        result.ContextKey3Type = source.ContextKey3Type
        result.ContextKey4Type = source.ContextKey4Type
        result.ContextKey5Type = source.ContextKey5Type
        result.ST = source.ST
        result.Version = source.Version
        result.PP = source.PP
        result.PP_Version = source.PP_Version
        result.Sequence = source.Sequence
        result.Position = source.Position
        result.FrequencyType = source.FrequencyType
        result.FrequencyValue = source.FrequencyValue
        result.FrequencyUnit = source.FrequencyUnit
        result.InvertFrequency = source.InvertFrequency
        result.LastScheduled = source.LastScheduled
        result.LastCount = source.LastCount
        result.LastValue = source.LastValue
        result.InheritAttributes = source.InheritAttributes
        result.Description = source.Description
        result.ShortDescription = source.ShortDescription
        result.UseCurrentVersion = source.UseCurrentVersion
        ' Attributes is the one property this form sets beyond the header list. It is assigned
        ' directly rather than passed through a Copy overload.
        result.Attributes = source.Attributes

        Return result
    End Function

    ''' <summary>
    ''' Deep copy of SampleTypeParameterProfileFullDTO
    ''' </summary>
    ''' <param name="source">SampleTypeParameterProfileFullDTO</param>
    ''' <param name="target">SampleTypeParameterProfileFullDTO</param>
    ''' <param name="counter">Optional recursion counter</param>
    ''' <returns>The target SampleTypeParameterProfileFullDTO, or Nothing when no copy is made</returns>
    Public Shared Function Copy(source As SampleTypeParameterProfileFullDTO,
                                          target As SampleTypeParameterProfileFullDTO,
                                          ParamArray counter() As Integer) As SampleTypeParameterProfileFullDTO

        ' Unlike the one-argument overload just above, this form takes part in the counter
        ' protocol, so it can return Nothing even when both arguments are set.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' A Nothing target yields Nothing instead of a new object; the one-argument overload above
        ' is the way to get a fresh SampleTypeParameterProfileFullDTO.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' These 35 assignments repeat the one-argument overload's list in the same order, so both
        ' forms leave the same property values for a given source.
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
        target.ST = source.ST
        target.Version = source.Version
        target.PP = source.PP
        target.PP_Version = source.PP_Version
        target.Sequence = source.Sequence
        target.Position = source.Position
        target.FrequencyType = source.FrequencyType
        target.FrequencyValue = source.FrequencyValue
        target.FrequencyUnit = source.FrequencyUnit
        target.InvertFrequency = source.InvertFrequency
        target.LastScheduled = source.LastScheduled
        target.LastCount = source.LastCount
        target.LastValue = source.LastValue
        target.InheritAttributes = source.InheritAttributes
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription
        target.UseCurrentVersion = source.UseCurrentVersion
        ' Attributes is assigned with no Nothing check, so a source value of Nothing goes to the
        ' target's setter like any other value.
        target.Attributes = source.Attributes

        Return target
    End Function

#End Region

#End Region

#Region "Launchpad"

#Region "from LaunchpadDTO"

    ''' <summary>
    ''' Deep copy of LaunchpadDTO
    ''' </summary>
    ''' <param name="source">LaunchpadDTO</param>
    ''' <returns>New LaunchpadDTO</returns>
    Public Shared Function Copy(source As LaunchpadDTO) As LaunchpadDTO
        ' A Nothing source gives Nothing, so callers can pass an optional launchpad straight
        ' through without testing it first.
        If source Is Nothing Then
            Return Nothing
        End If
        ' For a source with ID 5 and IsAssigned True, the result carries ID 5 and IsAssigned True
        ' but is a separate LaunchpadDTO. Reassigning a property on the result later does not
        ' change the source object.
        Dim result As New LaunchpadDTO
        result.ID = source.ID
        result.ShortDescription = source.ShortDescription
        result.Type = source.Type
        result.Owner = source.Owner
        ' Widgets is handed over directly. The WidgetDTO Copy overloads further down are not
        ' applied to its items.
        result.Widgets = source.Widgets
        result.IsAssigned = source.IsAssigned

        Return result
    End Function

    ''' <summary>
    ''' Deep copy of LaunchpadDTO
    ''' </summary>
    ''' <param name="source">LaunchpadDTO</param>
    ''' <param name="target">LaunchpadDTO</param>
    ''' <param name="counter">Optional recursion counter</param>
    ''' <returns>The target LaunchpadDTO, or Nothing when no copy is made</returns>
    Public Shared Function Copy(source As LaunchpadDTO,
                                          target As LaunchpadDTO,
                                          ParamArray counter() As Integer) As LaunchpadDTO

        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' Both references must be non-Nothing for any property to change; this overload never
        ' creates a LaunchpadDTO of its own.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Type = source.Type
        target.Owner = source.Owner
        ' The target's Widgets value is replaced by the source's, not merged with whatever the
        ' target held before.
        target.Widgets = source.Widgets
        target.IsAssigned = source.IsAssigned

        Return target
    End Function

#End Region

#Region "from WidgetDTO"

    ''' <summary>
    ''' Deep copy of WidgetDTO
    ''' </summary>
    ''' <param name="source">WidgetDTO</param>
    ''' <returns>New WidgetDTO</returns>
    Public Shared Function Copy(source As WidgetDTO) As WidgetDTO
        ' Only the source is tested; without a counter argument this overload cannot be stopped by
        ' ShouldBreak.
        If source Is Nothing Then
            Return Nothing
        End If
        ' The 23 assignments below follow the same order as in the two-argument overload, which
        ' lets the two lists be checked against each other line by line.
        Dim result As New WidgetDTO
        result.ID = source.ID
        result.Title = source.Title
        result.Description = source.Description
        result.Type = source.Type
        result.Category = source.Category
        result.Action = source.Action
        result.Icon = source.Icon
        result.TaskType = source.TaskType
        result.Url = source.Url
        result.Enabled = source.Enabled
        result.CreatedBy = source.CreatedBy
        result.AllowNotifications = source.AllowNotifications
        result.Applic = source.Applic
        result.Feature = source.Feature
        result.Topic = source.Topic
        result.License = source.License
        result.ObjectType = source.ObjectType
        result.IsPersonal = source.IsPersonal
        ' UniqueId is copied along with ID, so the new widget carries the same identifiers as its
        ' source. A caller that needs a distinguishable widget must change them after the call.
        result.UniqueId = source.UniqueId
        ' The layout values are copied without any bounds check. A source with ColumnSpan 2 and
        ' PositionX 3 yields a result with exactly ColumnSpan 2 and PositionX 3.
        result.ColumnSpan = source.ColumnSpan
        result.RowSpan = source.RowSpan
        result.PositionX = source.PositionX
        result.PositionY = source.PositionY

        Return result
    End Function

    ''' <summary>
    ''' Deep copy of WidgetDTO
    ''' </summary>
    ''' <param name="source">WidgetDTO</param>
    ''' <param name="target">WidgetDTO</param>
    ''' <param name="counter">Optional recursion counter</param>
    ''' <returns>The target WidgetDTO, or Nothing when no copy is made</returns>
    Public Shared Function Copy(source As WidgetDTO,
                                          target As WidgetDTO,
                                          ParamArray counter() As Integer) As WidgetDTO

        ' Nested callers can forward their own counter array here, so that HandleCounter and
        ' ShouldBreak see the same values across calls.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' When either argument is Nothing, the target's layout and identity properties stay as
        ' they were.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' Every one of the 23 properties set by the one-argument WidgetDTO overload is overwritten
        ' here too, so after a successful call the target matches what a fresh copy would hold.
        target.ID = source.ID
        target.Title = source.Title
        target.Description = source.Description
        target.Type = source.Type
        target.Category = source.Category
        target.Action = source.Action
        target.Icon = source.Icon
        target.TaskType = source.TaskType
        target.Url = source.Url
        target.Enabled = source.Enabled
        target.CreatedBy = source.CreatedBy
        target.AllowNotifications = source.AllowNotifications
        target.Applic = source.Applic
        target.Feature = source.Feature
        target.Topic = source.Topic
        target.License = source.License
        target.ObjectType = source.ObjectType
        target.IsPersonal = source.IsPersonal
        target.UniqueId = source.UniqueId
        target.ColumnSpan = source.ColumnSpan
        target.RowSpan = source.RowSpan
        target.PositionX = source.PositionX
        target.PositionY = source.PositionY

        Return target
    End Function

#End Region

#End Region

#Region "from TaskShortcutWidgetDTO"

    ''' <summary>
    ''' Deep copy of TaskShortcutWidgetDTO
    ''' </summary>
    ''' <param name="source">TaskShortcutWidgetDTO</param>
    ''' <returns>New TaskShortcutWidgetDTO</returns>
    Public Shared Function Copy(source As TaskShortcutWidgetDTO) As TaskShortcutWidgetDTO
        ' This overload stands apart from the WidgetDTO ones, so a TaskShortcutWidgetDTO passed
        ' here gets all 27 of its listed properties copied, not just the widget ones.
        If source Is Nothing Then
            Return Nothing
        End If
        ' The first 23 assignments are the same as those in the WidgetDTO overloads; the four
        ' after PositionY apply only to this type.
        Dim result As New TaskShortcutWidgetDTO
        result.ID = source.ID
        result.Title = source.Title
        result.Description = source.Description
        result.Type = source.Type
        result.Category = source.Category
        result.Action = source.Action
        result.Icon = source.Icon
        result.TaskType = source.TaskType
        result.Url = source.Url
        result.Enabled = source.Enabled
        result.CreatedBy = source.CreatedBy
        result.AllowNotifications = source.AllowNotifications
        result.Applic = source.Applic
        result.Feature = source.Feature
        result.Topic = source.Topic
        result.License = source.License
        result.ObjectType = source.ObjectType
        result.IsPersonal = source.IsPersonal
        result.UniqueId = source.UniqueId
        result.ColumnSpan = source.ColumnSpan
        result.RowSpan = source.RowSpan
        result.PositionX = source.PositionX
        result.PositionY = source.PositionY
        ' Task, Version, FilterList and FilterExpression are assigned directly; FilterList does
        ' not pass through any Copy overload.
        result.Task = source.Task
        result.Version = source.Version
        result.FilterList = source.FilterList
        result.FilterExpression = source.FilterExpression

        Return result
    End Function

    ''' <summary>
    ''' Deep copy of TaskShortcutWidgetDTO
    ''' </summary>
    ''' <param name="source">TaskShortcutWidgetDTO</param>
    ''' <param name="target">TaskShortcutWidgetDTO</param>
    ''' <param name="counter">Optional recursion counter</param>
    ''' <returns>The target TaskShortcutWidgetDTO, or Nothing when no copy is made</returns>
    Public Shared Function Copy(source As TaskShortcutWidgetDTO,
                                          target As TaskShortcutWidgetDTO,
                                          ParamArray counter() As Integer) As TaskShortcutWidgetDTO

        ' The counter handling matches the WidgetDTO two-argument overload, so either overload can
        ' sit inside a chain of counted copy calls.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' Returning Nothing here leaves both the widget properties and the four task properties of
        ' the target untouched.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' VB picks among the Copy overloads by the compile-time types of the arguments. This
        ' overload, and so the four extra properties, is used only when both arguments are
        ' declared as TaskShortcutWidgetDTO or a type derived from it.
        target.ID = source.ID
        target.Title = source.Title
        target.Description = source.Description
        target.Type = source.Type
        target.Category = source.Category
        target.Action = source.Action
        target.Icon = source.Icon
        target.TaskType = source.TaskType
        target.Url = source.Url
        target.Enabled = source.Enabled
        target.CreatedBy = source.CreatedBy
        target.AllowNotifications = source.AllowNotifications
        target.Applic = source.Applic
        target.Feature = source.Feature
        target.Topic = source.Topic
        target.License = source.License
        target.ObjectType = source.ObjectType
        target.IsPersonal = source.IsPersonal
        target.UniqueId = source.UniqueId
        target.ColumnSpan = source.ColumnSpan
        target.RowSpan = source.RowSpan
        target.PositionX = source.PositionX
        target.PositionY = source.PositionY
        ' The task-specific properties are written after the shared widget ones, so the target
        ' ends up with all 27 values from the same source.
        target.Task = source.Task
        target.Version = source.Version
        target.FilterList = source.FilterList
        target.FilterExpression = source.FilterExpression

        Return target
    End Function

#End Region

#Region "Worksheet Types"

#Region "from WorksheetTypeHeaderDTO"

    ''' <summary>
    ''' Deep copy of WorksheetTypeHeaderDTO
    ''' </summary>
    ''' <param name="source">WorksheetTypeHeaderDTO</param>
    ''' <returns>New WorksheetTypeHeaderDTO</returns>
    Public Shared Function Copy(source As WorksheetTypeHeaderDTO) As WorksheetTypeHeaderDTO
        ' A Nothing source gives Nothing before any allocation is made.
        If source Is Nothing Then
            Return Nothing
        End If
        ' The new header starts from its constructor defaults, and the 32 assignments below then
        ' overwrite the listed properties.
        Dim result As New WorksheetTypeHeaderDTO
        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight
        result.ID = source.ID
        result.ObjectVersion = source.ObjectVersion
        result.ShortDescription = source.ShortDescription
        ' EffectiveFrom and EffectiveTill are copied independently, with no check that one comes
        ' before the other.
        result.EffectiveFrom = source.EffectiveFrom
        result.EffectiveTill = source.EffectiveTill
        result.Description = source.Description
        result.DescriptionDocument = source.DescriptionDocument
        result.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        ' MinRows and MaxRows are copied without being compared. A source with MinRows 5 and
        ' MaxRows 2 produces a result with exactly those two numbers.
        result.MinRows = source.MinRows
        result.MaxRows = source.MaxRows
        result.WorksheetCodeMask = source.WorksheetCodeMask
        result.WorksheetCodeMaskVersion = source.WorksheetCodeMaskVersion
        ' Each worksheet-related reference is copied together with its version property, so a
        ' copied code mask or life cycle keeps the version it was paired with in the source.
        result.WorksheetLifeCycle = source.WorksheetLifeCycle
        result.WorksheetLifeCycleVersion = source.WorksheetLifeCycleVersion
        result.InheritAttribute = source.InheritAttribute
        result.ModifyReason = source.ModifyReason
        result.WorksheetTypeClass = source.WorksheetTypeClass
        result.LogHistory = source.LogHistory
        result.LifeCycleDescription = source.LifeCycleDescription
        result.LifecycleVersion = source.LifecycleVersion
        result.StatusStyle1 = source.StatusStyle1
        result.RunMode = source.RunMode
        result.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        result.WorksheetLayout = source.WorksheetLayout
        result.LifeCycle = source.LifeCycle
        result.Active = source.Active
        result.AllowModify = source.AllowModify
        result.Status = source.Status
        result.StatusDescription = source.StatusDescription
        ' UNIQUE_ID carries over unchanged, so the copy and its source share the same identifier
        ' until the caller changes it.
        result.UNIQUE_ID = source.UNIQUE_ID

        Return result
    End Function

    ''' <summary>
    ''' Deep copy of WorksheetTypeHeaderDTO
    ''' </summary>
    ''' <param name="source">WorksheetTypeHeaderDTO</param>
    ''' <param name="target">WorksheetTypeHeaderDTO</param>
    ''' <param name="counter">Optional recursion counter</param>
    ''' <returns>The target WorksheetTypeHeaderDTO, or Nothing when no copy is made</returns>
    Public Shared Function Copy(source As WorksheetTypeHeaderDTO,
                                          target As WorksheetTypeHeaderDTO,
                                          ParamArray counter() As Integer) As WorksheetTypeHeaderDTO

        ' The counter is resolved before the header is touched, so a stopped copy leaves the
        ' target exactly as it was.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' A Nothing target is not replaced by a new instance; the caller gets Nothing back and
        ' must create the header itself.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' These 32 assignments follow the one-argument overload in the same order, so both forms
        ' leave identical property values for a given source.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.ShortDescription = source.ShortDescription
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Description = source.Description
        target.DescriptionDocument = source.DescriptionDocument
        target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        target.MinRows = source.MinRows
        target.MaxRows = source.MaxRows
        target.WorksheetCodeMask = source.WorksheetCodeMask
        target.WorksheetCodeMaskVersion = source.WorksheetCodeMaskVersion
        target.WorksheetLifeCycle = source.WorksheetLifeCycle
        target.WorksheetLifeCycleVersion = source.WorksheetLifeCycleVersion
        target.InheritAttribute = source.InheritAttribute
        target.ModifyReason = source.ModifyReason
        target.WorksheetTypeClass = source.WorksheetTypeClass
        target.LogHistory = source.LogHistory
        target.LifeCycleDescription = source.LifeCycleDescription
        target.LifecycleVersion = source.LifecycleVersion
        target.StatusStyle1 = source.StatusStyle1
        target.RunMode = source.RunMode
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.WorksheetLayout = source.WorksheetLayout
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.Status = source.Status
        ' StatusDescription is copied alongside Status rather than looked up again, so the
        ' target's description text matches the source's even if it is out of step with Status.
        target.StatusDescription = source.StatusDescription
        target.UNIQUE_ID = source.UNIQUE_ID

        Return target
    End Function

#End Region

#Region "from WorksheetTypeFullDTO"

    ''' <summary>
    ''' Deep copy of WorksheetTypeFullDTO
    ''' </summary>
    ''' <param name="source">WorksheetTypeFullDTO</param>
    ''' <returns>New WorksheetTypeFullDTO</returns>
    Public Shared Function Copy(source As WorksheetTypeFullDTO) As WorksheetTypeFullDTO
        ' Only the source is tested; the Full form has no counter parameter and always allocates
        ' when the source exists.
        If source Is Nothing Then
            Return Nothing
        End If
        ' The first 32 assignments match the WorksheetTypeHeaderDTO copy, and the six after
        ' UNIQUE_ID are the ones this type adds.
        Dim result As New WorksheetTypeFullDTO
        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight
        result.ID = source.ID
        result.ObjectVersion = source.ObjectVersion
        result.ShortDescription = source.ShortDescription
        result.EffectiveFrom = source.EffectiveFrom
        result.EffectiveTill = source.EffectiveTill
        result.Description = source.Description
        result.DescriptionDocument = source.DescriptionDocument
        result.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        result.MinRows = source.MinRows
        result.MaxRows = source.MaxRows
        result.WorksheetCodeMask = source.WorksheetCodeMask
        result.WorksheetCodeMaskVersion = source.WorksheetCodeMaskVersion
        result.WorksheetLifeCycle = source.WorksheetLifeCycle
        result.WorksheetLifeCycleVersion = source.WorksheetLifeCycleVersion
        result.InheritAttribute = source.InheritAttribute
        result.ModifyReason = source.ModifyReason
        result.WorksheetTypeClass = source.WorksheetTypeClass
        result.LogHistory = source.LogHistory
        result.LifeCycleDescription = source.LifeCycleDescription
        result.LifecycleVersion = source.LifecycleVersion
        result.StatusStyle1 = source.StatusStyle1
        result.RunMode = source.RunMode
        result.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        result.WorksheetLayout = source.WorksheetLayout
        result.LifeCycle = source.LifeCycle
        result.Active = source.Active
        result.AllowModify = source.AllowModify
        result.Status = source.Status
        result.StatusDescription = source.StatusDescription
        result.UNIQUE_ID = source.UNIQUE_ID
        ' Attributes, InfoProfiles, Rows, AccessRights, Translations and LocalizableProperties are
        ' assigned directly, without being run through any other Copy overload.
        result.Attributes = source.Attributes
        result.InfoProfiles = source.InfoProfiles
        result.Rows = source.Rows
        result.AccessRights = source.AccessRights
        result.Translations = source.Translations
        result.LocalizableProperties = source.LocalizableProperties

        Return result
    End Function

    ''' <summary>
    ''' Deep copy of WorksheetTypeFullDTO
    ''' </summary>
    ''' <param name="source">WorksheetTypeFullDTO</param>
    ''' <param name="target">WorksheetTypeFullDTO</param>
    ''' <param name="counter">Optional recursion counter</param>
    ''' <returns>The target WorksheetTypeFullDTO, or Nothing when no copy is made</returns>
    Public Shared Function Copy(source As WorksheetTypeFullDTO,
                                          target As WorksheetTypeFullDTO,
                                          ParamArray counter() As Integer) As WorksheetTypeFullDTO

        ' This form can be called from other counted copy routines because it takes the same
        ' ParamArray counter as the rest.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' Either argument being Nothing returns Nothing, and none of the 38 target properties
        ' below is written.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' Scalar header properties are written first and the six collection-like properties last,
        ' but each assignment is independent, so reordering them would not change the result.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.ShortDescription = source.ShortDescription
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Description = source.Description
        target.DescriptionDocument = source.DescriptionDocument
        target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        target.MinRows = source.MinRows
        target.MaxRows = source.MaxRows
        target.WorksheetCodeMask = source.WorksheetCodeMask
        target.WorksheetCodeMaskVersion = source.WorksheetCodeMaskVersion
        target.WorksheetLifeCycle = source.WorksheetLifeCycle
        target.WorksheetLifeCycleVersion = source.WorksheetLifeCycleVersion
        target.InheritAttribute = source.InheritAttribute
        target.ModifyReason = source.ModifyReason
        target.WorksheetTypeClass = source.WorksheetTypeClass
        target.LogHistory = source.LogHistory
        target.LifeCycleDescription = source.LifeCycleDescription
        target.LifecycleVersion = source.LifecycleVersion
        target.StatusStyle1 = source.StatusStyle1
        target.RunMode = source.RunMode
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.WorksheetLayout = source.WorksheetLayout
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.UNIQUE_ID = source.UNIQUE_ID
        ' Each of these six is replaced outright on the target, so anything the target held for
        ' Rows or AccessRights before the call is replaced by the source's value.
        target.Attributes = source.Attributes
        target.InfoProfiles = source.InfoProfiles
        target.Rows = source.Rows
        target.AccessRights = source.AccessRights
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties

        Return target
    End Function

#End Region

#End Region

#Region "Protocols"

#Region "Protocol Time Points"

#Region "from ProtocolTimePointDTO"

    ''' <summary>
    ''' Deep copy of ProtocolTimePointDTO
    ''' </summary>
    ''' <param name="source">ProtocolTimePointDTO</param>
    ''' <returns>New ProtocolTimePointDTO</returns>
    Public Shared Function Copy(source As ProtocolTimePointDTO) As ProtocolTimePointDTO
        ' A Nothing source gives Nothing; there is no counter check in this form.
        If source Is Nothing Then
            Return Nothing
        End If
        ' The nine properties below are the whole time point as this overload sees it: the
        ' protocol reference, its version, the column, and the time point with its tolerances.
        Dim result As New ProtocolTimePointDTO
        result.Protocol = source.Protocol
        result.Version = source.Version
        result.ProtocolColumn = source.ProtocolColumn
        ' Each amount is copied together with its unit. In the two-argument form, copying an
        ' amount without its unit would pair the source's number with the target's old unit.
        result.TimePoint = source.TimePoint
        result.TimePointUnit = source.TimePointUnit
        result.AllowUpfront = source.AllowUpfront
        result.AllowUpfrontUnit = source.AllowUpfrontUnit
        result.AllowOverdue = source.AllowOverdue
        result.AllowOverdueUnit = source.AllowOverdueUnit

        Return result
    End Function

    ''' <summary>
    ''' Deep copy of ProtocolTimePointDTO
    ''' </summary>
    ''' <param name="source">ProtocolTimePointDTO</param>
    ''' <param name="target">ProtocolTimePointDTO</param>
    ''' <param name="counter">Optional recursion counter</param>
    ''' <returns>The target ProtocolTimePointDTO, or Nothing when no copy is made</returns>
    Public Shared Function Copy(source As ProtocolTimePointDTO,
                                          target As ProtocolTimePointDTO,
                                          ParamArray counter() As Integer) As ProtocolTimePointDTO

        ' The counter is processed even for a Nothing source, so the caller's counting sees every
        ' call made.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' If the target is Nothing, nothing is written and the source's nine values are not read.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' All nine properties are overwritten, so after a successful call the target's time point,
        ' tolerances and units all come from the same source.
        target.Protocol = source.Protocol
        target.Version = source.Version
        target.ProtocolColumn = source.ProtocolColumn
        target.TimePoint = source.TimePoint
        target.TimePointUnit = source.TimePointUnit
        target.AllowUpfront = source.AllowUpfront
        target.AllowUpfrontUnit = source.AllowUpfrontUnit
        target.AllowOverdue = source.AllowOverdue
        target.AllowOverdueUnit = source.AllowOverdueUnit

        Return target
    End Function

#End Region

#End Region

#Region "Protocol Info Profiles"

#Region "from ProtocolInfoProfileDTO"

    ''' <summary>
    ''' Deep copy of ProtocolInfoProfileDTO
    ''' </summary>
    ''' <param name="source">ProtocolInfoProfileDTO</param>
    ''' <returns>New ProtocolInfoProfileDTO</returns>
    Public Shared Function Copy(source As ProtocolInfoProfileDTO) As ProtocolInfoProfileDTO
        ' A Nothing source gives Nothing before a ProtocolInfoProfileDTO is constructed.
        If source Is Nothing Then
            Return Nothing
        End If
        ' The 18 assignments below cover the protocol link, the info profile link with its
        ' version, display and protection flags, the scheduling values and Attributes.
        Dim result As New ProtocolInfoProfileDTO
        result.Protocol = source.Protocol
        result.Version = source.Version
        result.InfoProfile = source.InfoProfile
        result.InfoProfileVersion = source.InfoProfileVersion
        result.Sequence = source.Sequence
        result.IsProtected = source.IsProtected
        result.IsHidden = source.IsHidden
        ' The frequency and last-run values are copied as a set, matching the same group in the
        ' sample-type profile copies above, so a copy keeps its source's scheduling state.
        result.FrequencyType = source.FrequencyType
        result.FrequencyValue = source.FrequencyValue
        result.FrequencyUnit = source.FrequencyUnit
        result.InvertFrequency = source.InvertFrequency
        result.LastScheduled = source.LastScheduled
        result.LastCount = source.LastCount
        result.LastValue = source.LastValue
        result.InheritAttributes = source.InheritAttributes
        result.ShortDescription = source.ShortDescription
        result.UseCurrentVersion = source.UseCurrentVersion
        ' Attributes is assigned directly rather than copied item by item through another
        ' overload.
        result.Attributes = source.Attributes

        Return result
    End Function

    ''' <summary>
    ''' Deep copy of ProtocolInfoProfileDTO
    ''' </summary>
    ''' <param name="source">ProtocolInfoProfileDTO</param>
    ''' <param name="target">ProtocolInfoProfileDTO</param>
    ''' <param name="counter">Optional recursion counter</param>
    ''' <returns>The target ProtocolInfoProfileDTO, or Nothing when no copy is made</returns>
    Public Shared Function Copy(source As ProtocolInfoProfileDTO,
                                          target As ProtocolInfoProfileDTO,
                                          ParamArray counter() As Integer) As ProtocolInfoProfileDTO

        ' The counter handling here is the same as in every two-argument overload in this file, so
        ' info-profile copies can be nested inside counted copies of their parent objects.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' Returning Nothing on a missing argument leaves the target's scheduling values exactly as
        ' they were.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' All 18 properties are overwritten in the same order as in the one-argument form, so both
        ' forms agree for any given source.
        target.Protocol = source.Protocol
        target.Version = source.Version
        target.InfoProfile = source.InfoProfile
        target.InfoProfileVersion = source.InfoProfileVersion
        target.Sequence = source.Sequence
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.FrequencyType = source.FrequencyType
        target.FrequencyValue = source.FrequencyValue
        target.FrequencyUnit = source.FrequencyUnit
        target.InvertFrequency = source.InvertFrequency
        target.LastScheduled = source.LastScheduled
        target.LastCount = source.LastCount
        target.LastValue = source.LastValue
        target.InheritAttributes = source.InheritAttributes
        target.ShortDescription = source.ShortDescription
        target.UseCurrentVersion = source.UseCurrentVersion
        target.Attributes = source.Attributes

        Return target
    End Function

#End Region

#End Region

#End Region

#Region "Condition"

#Region "from ConditionDTO"

    ''' <summary>
    ''' Deep copy of ConditionDTO
    ''' </summary>
    ''' <param name="source">ConditionDTO</param>
    ''' <returns>New ConditionDTO</returns>
    Public Shared Function Copy(source As ConditionDTO) As ConditionDTO
        ' A Nothing source gives Nothing, so optional conditions can be passed straight through.
        If source Is Nothing Then
            Return Nothing
        End If
        ' ID, ShortDescription and Description are the only properties set; anything else on the
        ' new ConditionDTO keeps its constructor default.
        Dim result As New ConditionDTO
        result.ID = source.ID
        result.ShortDescription = source.ShortDescription
        result.Description = source.Description

        Return result
    End Function

    ''' <summary>
    ''' Deep copy of ConditionDTO
    ''' </summary>
    ''' <param name="source">ConditionDTO</param>
    ''' <param name="target">ConditionDTO</param>
    ''' <param name="counter">Optional recursion counter</param>
    ''' <returns>The target ConditionDTO, or Nothing when no copy is made</returns>
    Public Shared Function Copy(source As ConditionDTO,
                                          target As ConditionDTO,
                                          ParamArray counter() As Integer) As ConditionDTO

        ' Even this three-property copy goes through HandleCounter and ShouldBreak, so it behaves
        ' like the larger overloads when a caller stops a chain of copies.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' A Nothing target is left as Nothing, and the caller gets Nothing back.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' The three assignments replace the target's identity and description text together, so
        ' the target never ends up with an ID from one source and descriptions from another.
        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description

        Return target
    End Function

#End Region

#End Region

#Region "Category"

#Region "from CategoryDTO"

    ''' <summary>
    ''' Deep copy of CategoryDTO
    ''' </summary>
    ''' <param name="source">CategoryDTO</param>
    ''' <returns>New CategoryDTO</returns>
    Public Shared Function Copy(source As CategoryDTO) As CategoryDTO
        ' CategoryDTO has only this one-argument form here. There is no overload in this class
        ' section that fills an existing CategoryDTO, and the counter logic does not apply to it.
        If source Is Nothing Then
            Return Nothing
        End If
        ' Category and Description are the only two properties set; any other property on the new
        ' instance keeps its constructor default.
        Dim result As New CategoryDTO
        result.Category = source.Category
        result.Description = source.Description

        Return result
    End Function

#End Region

#End Region

#End Region

End Class
#End If
