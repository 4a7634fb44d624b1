' Copies the values of sample type, parameter, assigned and assignable sample type, status,
' status-transition and report header objects from one instance to another, through overloads of
' one shared Copy name that VB picks by the argument's declared type. Each single-argument
' overload returns Nothing for Nothing; otherwise it builds a new instance of exactly that type
' and fills it property by property. Each two-argument overload writes into a target the caller
' supplies. Before copying, it passes its optional counter through HandleCounter and ShouldBreak,
' and it returns Nothing when ShouldBreak is true or either object is Nothing. Only
' AssignedDocument on the full sample type goes to a further Copy call; every other property is a
' plain assignment, so for a reference-type property both objects then refer to the same instance.
' With Option Strict Off, assignments that need a narrowing conversion still compile, and the
' conversion happens at run time.
Option Strict Off

Partial Public Class DeepCopy

    ''' <summary>
    ''' Fills an existing target from source and hands back that same target reference, so the
    ''' caller's object changes in place. Nothing comes back in three cases: ShouldBreak is true,
    ''' source is Nothing, or target is Nothing. In each case target keeps its old values. A caller
    ''' who needs to know which case happened must test its own arguments first.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.ParameterPPSGFullDTO, ByVal target As Model.ParameterPPSGFullDTO, ByVal ParamArray counter As Integer()) As Model.ParameterPPSGFullDTO
        ' When the caller passes no counter arguments, VB gives the ParamArray an empty array, not
        ' Nothing, and Copy(a, b, 3) gives {3}. Whatever HandleCounter returns replaces the local
        ' counter before ShouldBreak sees it.
        counter = HandleCounter(counter)

        ' This test runs before the null test, so the counter is handled and checked even when
        ' source or target is Nothing.
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' A Nothing target is not replaced by a new object here; the caller gets Nothing back and
        ' nothing is written anywhere.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        Else

            ' Each line copies the value the source getter returns. Target properties not listed
            ' below keep what they had before the call, so the target matches the source only as
            ' far as this list reaches.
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
            ' Attributes and DynamicAttributes are assigned directly, not passed to Copy. If they
            ' are reference types, source and target share the same objects afterwards, and a
            ' change made through one shows in the other.
            target.Attributes = source.Attributes
            target.DynamicAttributes = source.DynamicAttributes

            ' Returning target lets the call be used as an expression. Note that x =
            ' DeepCopy.Copy(a, x) sets x to Nothing when a is Nothing or ShouldBreak fires,
            ' because those paths return Nothing, not the target.
            Return target
        End If


    End Function
    ''' <summary>
    ''' Builds a fresh SampleTypeFullDTO, so the caller gets a distinct top-level object that can be
    ''' changed without touching source's own fields. A Nothing source returns Nothing and creates
    ''' no object.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.SampleTypeFullDTO) As Model.SampleTypeFullDTO
        If source Is Nothing Then
            Return (Nothing)
        End If


        ' The result starts from whatever the parameterless constructor sets. Any property not
        ' assigned below keeps that default, not the source's value.
        Dim result As Model.SampleTypeFullDTO = New Model.SampleTypeFullDTO()


        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight

        result.ID = source.ID
        result.ObjectVersion = source.ObjectVersion
        result.EffectiveFrom = source.EffectiveFrom
        result.EffectiveTill = source.EffectiveTill


        result.Description = source.Description
        result.IsTemplate = source.IsTemplate
        result.ConfirmUserId = source.ConfirmUserId
        result.ShelfLifeValue = source.ShelfLifeValue
        result.ShelfLifeUnit = source.ShelfLifeUnit
        result.PlannedSamples = source.PlannedSamples
        result.FrequencyType = source.FrequencyType
        result.FrequencyValue = source.FrequencyValue
        result.FrequencyUnit = source.FrequencyUnit
        result.InvertFrequency = source.InvertFrequency
        result.LastScheduled = source.LastScheduled
        result.LastCount = source.LastCount
        result.LastValue = source.LastValue
        result.Priority = source.Priority
        result.LabelFormat = source.LabelFormat
        result.DescriptionDocument = source.DescriptionDocument
        result.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        result.AllowAnyParameterProfile = source.AllowAnyParameterProfile
        result.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        result.SampleCodeMask = source.SampleCodeMask
        result.SampleChildCodeMask = source.SampleChildCodeMask
        result.SampleLifeCycleID = source.SampleLifeCycleID
        result.SampleLifeCycleVersion = source.SampleLifeCycleVersion
        result.InheritAttribute = source.InheritAttribute
        result.InheritGroupKey = source.InheritGroupKey
        result.SampleTypeClass = source.SampleTypeClass
        result.LogHistory = source.LogHistory
        result.LifecycleVersion = source.LifecycleVersion
        result.LifeCycleDescription = source.LifeCycleDescription
        result.Sequence = source.Sequence
        result.ShortDescription = source.ShortDescription
        result.StatusStyle1 = source.StatusStyle1
        result.ModifyReason = source.ModifyReason
        result.SampleTypeContext = source.SampleTypeContext
        result.SampleTypeContextDescription = source.SampleTypeContextDescription
        result.LifeCycle = source.LifeCycle
        result.StatusDescription = source.StatusDescription
        result.Status = source.Status
        result.Active = source.Active
        result.AllowModify = source.AllowModify
        result.UNIQUE_ID = source.UNIQUE_ID
        ' From Attributes through LocalizableProperties the values are assigned, not sent through
        ' another Copy call. For reference types the new object therefore shares these with
        ' source: adding to or clearing one also changes the other.
        result.Attributes = source.Attributes
        result.LocationTypes = source.LocationTypes
        result.ParameterProfiles = source.ParameterProfiles
        result.InfoProfiles = source.InfoProfiles
        result.SubSamples = source.SubSamples
        result.AccessRights = source.AccessRights
        result.Translations = source.Translations
        result.LocalizableProperties = source.LocalizableProperties
        ' AssignedDocument is the only property handed to another Copy overload, chosen by that
        ' property's declared type. What ends up in result, including when source.AssignedDocument
        ' is Nothing, is decided by that overload.
        result.AssignedDocument = DeepCopy.Copy(source.AssignedDocument)

        ' The returned object is never source itself, even when every assigned property holds the
        ' same value.
        Return result
    End Function
    ''' <summary>
    ''' Writes the same property list as the single-argument overload into an existing target and
    ''' returns that target. On a break or a Nothing argument it returns Nothing and leaves target
    ''' as it was.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.SampleTypeFullDTO, ByVal target As Model.SampleTypeFullDTO, ByVal ParamArray counter As Integer()) As Model.SampleTypeFullDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' Both arguments are checked together, so a Nothing source never clears the target; the
        ' target simply stays untouched.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        Else

            ' The assignments run one after another with no rollback. If a property setter throws
            ' partway through, target is left with the earlier properties from source and the
            ' later ones as they were before the call.
            target.AllowModify = source.AllowModify
            target.AccessRight = source.AccessRight

            target.ID = source.ID
            target.ObjectVersion = source.ObjectVersion
            target.EffectiveFrom = source.EffectiveFrom
            target.EffectiveTill = source.EffectiveTill


            target.Description = source.Description
            target.IsTemplate = source.IsTemplate
            target.ConfirmUserId = source.ConfirmUserId
            target.ShelfLifeValue = source.ShelfLifeValue
            target.ShelfLifeUnit = source.ShelfLifeUnit
            target.PlannedSamples = source.PlannedSamples
            target.FrequencyType = source.FrequencyType
            target.FrequencyValue = source.FrequencyValue
            target.FrequencyUnit = source.FrequencyUnit
            target.InvertFrequency = source.InvertFrequency
            target.LastScheduled = source.LastScheduled
            target.LastCount = source.LastCount
            target.LastValue = source.LastValue
            target.Priority = source.Priority
            target.LabelFormat = source.LabelFormat
            target.DescriptionDocument = source.DescriptionDocument
            target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
            target.AllowAnyParameterProfile = source.AllowAnyParameterProfile
            target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
            target.SampleCodeMask = source.SampleCodeMask
            target.SampleChildCodeMask = source.SampleChildCodeMask
            target.SampleLifeCycleID = source.SampleLifeCycleID
            target.SampleLifeCycleVersion = source.SampleLifeCycleVersion
            target.InheritAttribute = source.InheritAttribute
            target.InheritGroupKey = source.InheritGroupKey
            target.SampleTypeClass = source.SampleTypeClass
            target.LogHistory = source.LogHistory
            target.LifecycleVersion = source.LifecycleVersion
            target.LifeCycleDescription = source.LifeCycleDescription
            target.Sequence = source.Sequence
            target.ShortDescription = source.ShortDescription
            target.StatusStyle1 = source.StatusStyle1
            target.ModifyReason = source.ModifyReason
            target.SampleTypeContext = source.SampleTypeContext
            target.SampleTypeContextDescription = source.SampleTypeContextDescription
            target.LifeCycle = source.LifeCycle
            target.StatusDescription = source.StatusDescription
            target.Status = source.Status
            target.Active = source.Active
            target.AllowModify = source.AllowModify
            target.UNIQUE_ID = source.UNIQUE_ID
            target.Attributes = source.Attributes
            target.LocationTypes = source.LocationTypes
            target.ParameterProfiles = source.ParameterProfiles
            target.InfoProfiles = source.InfoProfiles
            target.SubSamples = source.SubSamples
            target.AccessRights = source.AccessRights
            target.Translations = source.Translations
            target.LocalizableProperties = source.LocalizableProperties
            ' As in the single-argument overload, AssignedDocument goes through DeepCopy.Copy, so
            ' target gets its own copy rather than the value source holds.
            target.AssignedDocument = DeepCopy.Copy(source.AssignedDocument)

            ' The same target instance comes back, so the caller's reference and the return value
            ' point to one object.
            Return target
        End If


    End Function

    ''' <summary>
    ''' The assignments in this header copy stop at UNIQUE_ID, so no collection property and no
    ''' AssignedDocument is set. The new object holds only the fields listed here plus whatever its
    ''' constructor sets.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.SampleTypeHeaderDTO) As Model.SampleTypeHeaderDTO
        If source Is Nothing Then
            Return (Nothing)
        End If


        Dim result As Model.SampleTypeHeaderDTO = New Model.SampleTypeHeaderDTO()


        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight

        result.ID = source.ID
        result.ObjectVersion = source.ObjectVersion
        result.EffectiveFrom = source.EffectiveFrom
        result.EffectiveTill = source.EffectiveTill


        result.Description = source.Description
        result.IsTemplate = source.IsTemplate
        result.ConfirmUserId = source.ConfirmUserId
        result.ShelfLifeValue = source.ShelfLifeValue
        result.ShelfLifeUnit = source.ShelfLifeUnit
        result.PlannedSamples = source.PlannedSamples
        result.FrequencyType = source.FrequencyType
        result.FrequencyValue = source.FrequencyValue
        result.FrequencyUnit = source.FrequencyUnit
        result.InvertFrequency = source.InvertFrequency
        result.LastScheduled = source.LastScheduled
        result.LastCount = source.LastCount
        result.LastValue = source.LastValue
        result.Priority = source.Priority
        result.LabelFormat = source.LabelFormat
        result.DescriptionDocument = source.DescriptionDocument
        result.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        result.AllowAnyParameterProfile = source.AllowAnyParameterProfile
        result.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        result.SampleCodeMask = source.SampleCodeMask
        result.SampleChildCodeMask = source.SampleChildCodeMask
        result.SampleLifeCycleID = source.SampleLifeCycleID
        result.SampleLifeCycleVersion = source.SampleLifeCycleVersion
        result.InheritAttribute = source.InheritAttribute
        result.InheritGroupKey = source.InheritGroupKey
        result.SampleTypeClass = source.SampleTypeClass
        result.LogHistory = source.LogHistory
        result.LifecycleVersion = source.LifecycleVersion
        result.LifeCycleDescription = source.LifeCycleDescription
        result.Sequence = source.Sequence
        result.ShortDescription = source.ShortDescription
        result.StatusStyle1 = source.StatusStyle1
        result.ModifyReason = source.ModifyReason
        result.SampleTypeContext = source.SampleTypeContext
        result.SampleTypeContextDescription = source.SampleTypeContextDescription
        result.LifeCycle = source.LifeCycle
        result.StatusDescription = source.StatusDescription
        result.Status = source.Status
        result.Active = source.Active
        result.AllowModify = source.AllowModify
        ' UNIQUE_ID is copied as-is, so the copy and source report the same value for it; nothing
        ' here generates a new one.
        result.UNIQUE_ID = source.UNIQUE_ID

        Return result
    End Function
    ''' <summary>
    ''' Writes the same field list as the header overload above into an existing target. Properties
    ''' of target outside that list are left as they were, whatever they hold.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.SampleTypeHeaderDTO, ByVal target As Model.SampleTypeHeaderDTO, ByVal ParamArray counter As Integer()) As Model.SampleTypeHeaderDTO
        ' Handled the same way as in the other two-argument overloads: HandleCounter runs first,
        ' then ShouldBreak decides whether to return Nothing before any field is touched.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        Else

            target.AllowModify = source.AllowModify
            target.AccessRight = source.AccessRight

            target.ID = source.ID
            target.ObjectVersion = source.ObjectVersion
            target.EffectiveFrom = source.EffectiveFrom
            target.EffectiveTill = source.EffectiveTill


            target.Description = source.Description
            target.IsTemplate = source.IsTemplate
            target.ConfirmUserId = source.ConfirmUserId
            target.ShelfLifeValue = source.ShelfLifeValue
            target.ShelfLifeUnit = source.ShelfLifeUnit
            target.PlannedSamples = source.PlannedSamples
            target.FrequencyType = source.FrequencyType
            target.FrequencyValue = source.FrequencyValue
            target.FrequencyUnit = source.FrequencyUnit
            target.InvertFrequency = source.InvertFrequency
            target.LastScheduled = source.LastScheduled
            target.LastCount = source.LastCount
            target.LastValue = source.LastValue
            target.Priority = source.Priority
            target.LabelFormat = source.LabelFormat
            target.DescriptionDocument = source.DescriptionDocument
            target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
            target.AllowAnyParameterProfile = source.AllowAnyParameterProfile
            target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
            target.SampleCodeMask = source.SampleCodeMask
            target.SampleChildCodeMask = source.SampleChildCodeMask
            target.SampleLifeCycleID = source.SampleLifeCycleID
            target.SampleLifeCycleVersion = source.SampleLifeCycleVersion
            target.InheritAttribute = source.InheritAttribute
            target.InheritGroupKey = source.InheritGroupKey
            target.SampleTypeClass = source.SampleTypeClass
            target.LogHistory = source.LogHistory
            target.LifecycleVersion = source.LifecycleVersion
            target.LifeCycleDescription = source.LifeCycleDescription
            target.Sequence = source.Sequence
            target.ShortDescription = source.ShortDescription
            target.StatusStyle1 = source.StatusStyle1
            target.ModifyReason = source.ModifyReason
            target.SampleTypeContext = source.SampleTypeContext
            target.SampleTypeContextDescription = source.SampleTypeContextDescription
            target.LifeCycle = source.LifeCycle
            target.StatusDescription = source.StatusDescription
            target.Status = source.Status
            target.Active = source.Active
            target.AllowModify = source.AllowModify
            ' This is the last assignment, so a header target never gets collection properties
            ' from source through this method.
            target.UNIQUE_ID = source.UNIQUE_ID

            Return target
        End If


    End Function


    ''' <summary>
    ''' Only ID, Version and Count are carried over, through an object initializer that runs after
    ''' the parameterless constructor.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.AssignedSampleTypeDTO) As Model.AssignedSampleTypeDTO
        If source Is Nothing Then
            Return (Nothing)
        End If

        ' The With block sets its members left to right after construction. If one setter throws,
        ' the partly filled object is dropped and the exception reaches the caller.
        Dim result As Model.AssignedSampleTypeDTO = New Model.AssignedSampleTypeDTO() With {.ID = source.ID, .Version = source.Version, .Count = source.Count}


        Return result
    End Function
    ''' <summary>
    ''' Copies the same three fields into target. For example, source {ID=5, Version=2, Count=3}
    ''' copied into a target whose Count is 0 leaves that target with Count 3 and returns the same
    ''' target reference.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.AssignedSampleTypeDTO, ByVal target As Model.AssignedSampleTypeDTO, ByVal ParamArray counter As Integer()) As Model.AssignedSampleTypeDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        Else

            ' ID and Version travel together, so target ends up naming the same ID and version
            ' pair as source.
            target.ID = source.ID
            target.Version = source.Version
            target.Count = source.Count

            Return target
        End If


    End Function


    ''' <summary>
    ''' Copies seven values into a new object: ID, Version, Description, PlannedSamples,
    ''' ExistingSamples, ShortDescription and Sequence. No other property of source reaches the
    ''' result.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.AssignableSampleTypeDTO) As Model.AssignableSampleTypeDTO
        If source Is Nothing Then
            Return (Nothing)
        End If

        Dim result As Model.AssignableSampleTypeDTO = New Model.AssignableSampleTypeDTO() With {.ID = source.ID, .Version = source.Version, .Description = source.Description, .PlannedSamples = source.PlannedSamples, .ExistingSamples = source.ExistingSamples, .ShortDescription = source.ShortDescription, .Sequence = source.Sequence}


        Return result
    End Function
    ''' <summary>
    ''' Writes the same seven fields as the overload above into target, in place, after the counter
    ''' check and the null check.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.AssignableSampleTypeDTO, ByVal target As Model.AssignableSampleTypeDTO, ByVal ParamArray counter As Integer()) As Model.AssignableSampleTypeDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        Else

            ' As elsewhere, a property setter that throws here leaves target partly updated:
            ' earlier fields from source, later ones unchanged.
            target.ID = source.ID
            target.Version = source.Version
            target.Description = source.Description
            target.PlannedSamples = source.PlannedSamples
            target.ExistingSamples = source.ExistingSamples
            target.ShortDescription = source.ShortDescription
            target.Sequence = source.Sequence

            Return target
        End If


    End Function


    ''' <summary>
    ''' The result is always exactly a new BaseStatusDTO, because it is built with New
    ''' Model.BaseStatusDTO(). The overload is chosen from the argument's declared type, so an
    ''' object declared as this type gets only these thirteen fields copied.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.BaseStatusDTO) As Model.BaseStatusDTO
        If source Is Nothing Then
            Return (Nothing)
        End If

        ' These thirteen fields, ID through ObjectType, are the first thirteen set by the
        ' StatusTypeDTO, StatusDTO and LifeCycleStatusDTO overloads below. A field that should be
        ' copied for every status type has to be added to each of those lists separately.
        Dim result As Model.BaseStatusDTO = New Model.BaseStatusDTO() With {.ID = source.ID, .Name = source.Name, .ShortDescription = source.ShortDescription, .Description = source.Description, .UNIQUE_ID = source.UNIQUE_ID, .Color = source.Color, .Shortchut = source.Shortchut, .Active = source.Active, .AllowModify = source.AllowModify, .StatusClass = source.StatusClass, .SsStyle1 = source.SsStyle1, .SsStyle2 = source.SsStyle2, .ObjectType = source.ObjectType}


        Return result
    End Function
    ''' <summary>
    ''' Writes the same thirteen fields into an existing target and returns it, or returns Nothing
    ''' with target untouched on a break or a Nothing argument.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.BaseStatusDTO, ByVal target As Model.BaseStatusDTO, ByVal ParamArray counter As Integer()) As Model.BaseStatusDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        Else

            target.ID = source.ID
            target.Name = source.Name
            target.ShortDescription = source.ShortDescription
            target.Description = source.Description
            target.UNIQUE_ID = source.UNIQUE_ID
            target.Color = source.Color
            target.Shortchut = source.Shortchut
            target.Active = source.Active
            target.AllowModify = source.AllowModify
            target.StatusClass = source.StatusClass
            target.SsStyle1 = source.SsStyle1
            target.SsStyle2 = source.SsStyle2
            target.ObjectType = source.ObjectType

            Return target
        End If


    End Function
    ''' <summary>
    ''' StatusTypeDTO copies the thirteen base fields plus Approved, Rejected, Historic and
    ''' SsActive, seventeen in all.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.StatusTypeDTO) As Model.StatusTypeDTO
        If source Is Nothing Then
            Return (Nothing)
        End If

        Dim result As Model.StatusTypeDTO = New Model.StatusTypeDTO() With {.ID = source.ID, .Name = source.Name, .ShortDescription = source.ShortDescription, .Description = source.Description, .UNIQUE_ID = source.UNIQUE_ID, .Color = source.Color, .Shortchut = source.Shortchut, .Active = source.Active, .AllowModify = source.AllowModify, .StatusClass = source.StatusClass, .SsStyle1 = source.SsStyle1, .SsStyle2 = source.SsStyle2, .ObjectType = source.ObjectType, .Approved = source.Approved, .Rejected = source.Rejected, .Historic = source.Historic, .SsActive = source.SsActive}


        Return result
    End Function
    ''' <summary>
    ''' Mirrors the single-argument StatusTypeDTO overload field for field, but writes into the
    ''' caller's target.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.StatusTypeDTO, ByVal target As Model.StatusTypeDTO, ByVal ParamArray counter As Integer()) As Model.StatusTypeDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        Else

            target.ID = source.ID
            target.Name = source.Name
            target.ShortDescription = source.ShortDescription
            target.Description = source.Description
            target.UNIQUE_ID = source.UNIQUE_ID
            target.Color = source.Color
            target.Shortchut = source.Shortchut
            target.Active = source.Active
            target.AllowModify = source.AllowModify
            target.StatusClass = source.StatusClass
            target.SsStyle1 = source.SsStyle1
            target.SsStyle2 = source.SsStyle2
            target.ObjectType = source.ObjectType
            ' These four assignments are what set this overload apart from the BaseStatusDTO one.
            target.Approved = source.Approved
            target.Rejected = source.Rejected
            target.Historic = source.Historic
            target.SsActive = source.SsActive

            Return target
        End If


    End Function


    ''' <summary>
    ''' StatusDTO copies the seventeen StatusTypeDTO fields plus SsAllowModify, LogHistory,
    ''' LocalizableProperties and Translations, twenty-one in all.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.StatusDTO) As Model.StatusDTO
        If source Is Nothing Then
            Return (Nothing)
        End If

        ' LocalizableProperties and Translations are plain assignments inside the initializer. For
        ' reference types, the new StatusDTO and source therefore share them, unlike the top-level
        ' object, which is new.
        Dim result As Model.StatusDTO = New Model.StatusDTO() With {.ID = source.ID, .Name = source.Name, .ShortDescription = source.ShortDescription, .Description = source.Description, .UNIQUE_ID = source.UNIQUE_ID, .Color = source.Color, .Shortchut = source.Shortchut, .Active = source.Active, .AllowModify = source.AllowModify, .StatusClass = source.StatusClass, .SsStyle1 = source.SsStyle1, .SsStyle2 = source.SsStyle2, .ObjectType = source.ObjectType, .Approved = source.Approved, .Rejected = source.Rejected, .Historic = source.Historic, .SsActive = source.SsActive, .SsAllowModify = source.SsAllowModify, .LogHistory = source.LogHistory, .LocalizableProperties = source.LocalizableProperties, .Translations = source.Translations}


        Return result
    End Function
    ''' <summary>
    ''' Writes the twenty-one StatusDTO fields into target after the counter check and the null
    ''' check.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.StatusDTO, ByVal target As Model.StatusDTO, ByVal ParamArray counter As Integer()) As Model.StatusDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        Else

            target.ID = source.ID
            target.Name = source.Name
            target.ShortDescription = source.ShortDescription
            target.Description = source.Description
            target.UNIQUE_ID = source.UNIQUE_ID
            target.Color = source.Color
            target.Shortchut = source.Shortchut
            target.Active = source.Active
            target.AllowModify = source.AllowModify
            target.StatusClass = source.StatusClass
            target.SsStyle1 = source.SsStyle1
            target.SsStyle2 = source.SsStyle2
            target.ObjectType = source.ObjectType
            target.Approved = source.Approved
            target.Rejected = source.Rejected
            target.Historic = source.Historic
            target.SsActive = source.SsActive
            target.SsAllowModify = source.SsAllowModify
            target.LogHistory = source.LogHistory
            ' As in the single-argument overload, these two are assigned, not copied through Copy,
            ' so target and source may end up referring to the same objects.
            target.LocalizableProperties = source.LocalizableProperties
            target.Translations = source.Translations

            Return target
        End If


    End Function


    ''' <summary>
    ''' LifeCycleStatusDTO copies the seventeen StatusTypeDTO fields plus eight more, LifeCycleId
    ''' through MaximumDelayUnit, for twenty-five. It does not set SsAllowModify, LogHistory,
    ''' LocalizableProperties or Translations, which the StatusDTO overload copies.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.LifeCycleStatusDTO) As Model.LifeCycleStatusDTO
        If source Is Nothing Then
            Return (Nothing)
        End If

        ' MaximumDelay and MaximumDelayUnit are copied side by side, so the copy keeps the pair
        ' together as source holds it.
        Dim result As Model.LifeCycleStatusDTO = New Model.LifeCycleStatusDTO() With {.ID = source.ID, .Name = source.Name, .ShortDescription = source.ShortDescription, .Description = source.Description, .UNIQUE_ID = source.UNIQUE_ID, .Color = source.Color, .Shortchut = source.Shortchut, .Active = source.Active, .AllowModify = source.AllowModify, .StatusClass = source.StatusClass, .SsStyle1 = source.SsStyle1, .SsStyle2 = source.SsStyle2, .ObjectType = source.ObjectType, .Approved = source.Approved, .Rejected = source.Rejected, .Historic = source.Historic, .SsActive = source.SsActive, .LifeCycleId = source.LifeCycleId, .LifeCycleVersion = source.LifeCycleVersion, .PositionX = source.PositionX, .PositionY = source.PositionY, .InitAction = source.InitAction, .OverdueAction = source.OverdueAction, .MaximumDelay = source.MaximumDelay, .MaximumDelayUnit = source.MaximumDelayUnit}


        Return result
    End Function
    ''' <summary>
    ''' Writes the same twenty-five fields into target and returns it, or returns Nothing on a break
    ''' or a Nothing argument.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.LifeCycleStatusDTO, ByVal target As Model.LifeCycleStatusDTO, ByVal ParamArray counter As Integer()) As Model.LifeCycleStatusDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        Else

            target.ID = source.ID
            target.Name = source.Name
            target.ShortDescription = source.ShortDescription
            target.Description = source.Description
            target.UNIQUE_ID = source.UNIQUE_ID
            target.Color = source.Color
            target.Shortchut = source.Shortchut
            target.Active = source.Active
            target.AllowModify = source.AllowModify
            target.StatusClass = source.StatusClass
            target.SsStyle1 = source.SsStyle1
            target.SsStyle2 = source.SsStyle2
            target.ObjectType = source.ObjectType
            target.Approved = source.Approved
            target.Rejected = source.Rejected
            target.Historic = source.Historic
            target.SsActive = source.SsActive
            ' The eight assignments from here on are what this overload adds over StatusTypeDTO.
            ' PositionX and PositionY go across unchanged, with no offset or rounding.
            target.LifeCycleId = source.LifeCycleId
            target.LifeCycleVersion = source.LifeCycleVersion
            target.PositionX = source.PositionX
            target.PositionY = source.PositionY
            target.InitAction = source.InitAction
            target.OverdueAction = source.OverdueAction
            target.MaximumDelay = source.MaximumDelay
            target.MaximumDelayUnit = source.MaximumDelayUnit

            Return target
        End If


    End Function

    ''' <summary>
    ''' Copies six values into a new object: LifeCycleID, LifeCycleVersion, StatusFrom, StatusTo,
    ''' TransitionOrder and TransitionOnlyManual.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.StatusInfoDTO) As Model.StatusInfoDTO
        If source Is Nothing Then
            Return (Nothing)
        End If

        Dim result As Model.StatusInfoDTO = New Model.StatusInfoDTO() With {.LifeCycleID = source.LifeCycleID, .LifeCycleVersion = source.LifeCycleVersion, .StatusFrom = source.StatusFrom, .StatusTo = source.StatusTo, .TransitionOrder = source.TransitionOrder, .TransitionOnlyManual = source.TransitionOnlyManual}


        Return result
    End Function
    ''' <summary>
    ''' Writes the same six fields into an existing target, after the counter check and the null
    ''' check shared by all two-argument overloads.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.StatusInfoDTO, ByVal target As Model.StatusInfoDTO, ByVal ParamArray counter As Integer()) As Model.StatusInfoDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        Else

            ' StatusFrom, StatusTo and TransitionOrder are copied as they stand, so the copied
            ' entry keeps the same from-to pair and order value as source.
            target.LifeCycleID = source.LifeCycleID
            target.LifeCycleVersion = source.LifeCycleVersion
            target.StatusFrom = source.StatusFrom
            target.StatusTo = source.StatusTo
            target.TransitionOrder = source.TransitionOrder
            target.TransitionOnlyManual = source.TransitionOnlyManual

            Return target
        End If


    End Function


    ''' <summary>
    ''' Copies seven values into a new ReportHeaderDTO: ID, Version, Description, Command,
    ''' ShortDescription, Sequence and UNIQUE_ID. A Nothing source returns Nothing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.ReportHeaderDTO) As Model.ReportHeaderDTO
        If source Is Nothing Then
            Return (Nothing)
        End If

        ' Command is copied like any other field, so the new header carries the same Command value
        ' as source.
        Dim result As Model.ReportHeaderDTO = New Model.ReportHeaderDTO() With {.ID = source.ID, .Version = source.Version, .Description = source.Description, .Command = source.Command, .ShortDescription = source.ShortDescription, .Sequence = source.Sequence, .UNIQUE_ID = source.UNIQUE_ID}


        Return result
    End Function

End Class
