' Produces property-by-property copies of several DTO types as overloads of the shared Copy method
' on the partial DeepCopy class: info-card headers, workflows, parameter definitions, study
' samples and protocol rows. Most types get two overloads. The one-argument form builds a fresh
' instance from the source. The source-plus-target form overwrites an existing target and returns
' that same object. The in-place forms first run their optional counter through HandleCounter and
' ShouldBreak, and return Nothing before writing anything when told to stop. Members such as
' Attributes, Specs and the cell and info-card collections are assigned as they stand, with no
' nested Copy call, and the compiler picks the overload from the declared types of the arguments.
Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

    ''' <summary>
    ''' Overwrites the 37 listed header properties of target with those of source and returns target
    ''' itself, so the result is the same reference the caller passed in. Calling Copy(src, tgt)
    ''' binds counter to a zero-length array, while Copy(src, tgt, 2) binds it to a one-element
    ''' array holding 2. Nothing is returned in two cases the caller cannot tell apart: ShouldBreak
    ''' said stop, or source or target was Nothing. In both cases target is untouched, because every
    ''' check runs before the first assignment.
    ''' </summary>
    Public Shared Function Copy(ByVal source As WorkSheetInfoCardHeaderDTO, ByVal target As WorkSheetInfoCardHeaderDTO, ParamArray counter As Integer()) As WorkSheetInfoCardHeaderDTO
        ' The parameter is replaced by whatever HandleCounter returns before it is tested, so
        ' ShouldBreak sees that result rather than the raw ParamArray. The value is used only for
        ' this test and is not passed on to any nested copy in this method.
        counter = HandleCounter(counter)

        ' This test comes before the null check, so a break yields Nothing even when source and
        ' target are both valid. Swapping the two checks would stop Nothing inputs from ever
        ' reaching HandleCounter and ShouldBreak.
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' OrElse short-circuits, so a Nothing source returns before target is looked at. Either
        ' input being Nothing leaves the other object exactly as it was.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' This assignment list matches, name for name and in the same order, the Plate and
        ' Workflow header overloads below. A property added to the header type needs a line here;
        ' otherwise the target silently keeps its old value for it.
        target.ID = source.ID
        target.ParentID = source.ParentID
        target.SpecificationValue = source.SpecificationValue
        target.Version = source.Version
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoProfileVersion = source.InfoProfileVersion
        target.Description = source.Description
        target.DisplayTitle = source.DisplayTitle
        target.ShortDescription = source.ShortDescription
        target.WindowSizeX = source.WindowSizeX
        target.WindowSizeY = source.WindowSizeY
        ' The execution dates are read and written as they stand, with no validation. An end date
        ' earlier than the start date in source arrives in target the same way.
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.IsManuallyAdded = source.IsManuallyAdded
        target.NextInfoField = source.NextInfoField
        target.InfoCardClass = source.InfoCardClass
        target.LogHistory = source.LogHistory
        target.AccessRight = source.AccessRight
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        ' Thumbnail and ImageLink, like every other member here, go straight from the source
        ' getter to the target setter with no Copy call on them.
        target.Thumbnail = source.Thumbnail
        target.HasMandatoryInfoFields = source.HasMandatoryInfoFields
        target.StatusStyle1 = source.StatusStyle1
        target.IpEffectiveDateTime = source.IpEffectiveDateTime
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ImageLink = source.ImageLink
        target.FrequencyType = source.FrequencyType
        target.AllowModify = source.AllowModify
        target.Status = source.Status
        target.Active = source.Active
        target.StatusDescription = source.StatusDescription
        target.StepStatus = source.StepStatus
        ' UNIQUE_ID is copied along with ID and ParentID, so target ends up carrying the source's
        ' identifiers rather than keeping its own. A caller that needs a separate record must set
        ' these again after the copy.
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        ' Returning the caller's own target lets code write x = Copy(src, x) or ignore the result.
        ' A Nothing result has to be checked separately, because it does not mean target was
        ' cleared.
        Return target
    End Function

    ''' <summary>
    ''' Builds a new PlateInfoCardHeaderDTO holding the same 37 header values as source. Unlike the
    ''' in-place overload, this one takes no counter and never calls ShouldBreak, so it returns
    ''' Nothing only for a Nothing source.
    ''' </summary>
    Public Shared Function Copy(ByVal source As PlateInfoCardHeaderDTO) As PlateInfoCardHeaderDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' The object initializer runs the parameterless constructor and then each listed
        ' assignment in order. Any property of the type that is not listed keeps the constructor's
        ' default, so a new header property must be added both here and in the in-place overload
        ' that follows.
        Return New PlateInfoCardHeaderDTO With {.ID = source.ID,
                                                .ParentID = source.ParentID,
                                                .SpecificationValue = source.SpecificationValue,
                                                .Version = source.Version,
                                                .InfoCardNodeNumber = source.InfoCardNodeNumber,
                                                .InfoProfileVersion = source.InfoProfileVersion,
                                                .Description = source.Description,
                                                .DisplayTitle = source.DisplayTitle,
                                                .ShortDescription = source.ShortDescription,
                                                .WindowSizeX = source.WindowSizeX,
                                                .WindowSizeY = source.WindowSizeY,
                                                .ExecutionStartDate = source.ExecutionStartDate,
                                                .ExecutionEndDate = source.ExecutionEndDate,
                                                .IsProtected = source.IsProtected,
                                                .IsHidden = source.IsHidden,
                                                .IsManuallyAdded = source.IsManuallyAdded,
                                                .NextInfoField = source.NextInfoField,
                                                .InfoCardClass = source.InfoCardClass,
                                                .LogHistory = source.LogHistory,
                                                .AccessRight = source.AccessRight,
                                                .LifeCycle = source.LifeCycle,
                                                .LifecycleVersion = source.LifecycleVersion,
                                                .LifeCycleDescription = source.LifeCycleDescription,
                                                .Thumbnail = source.Thumbnail,
                                                .HasMandatoryInfoFields = source.HasMandatoryInfoFields,
                                                .StatusStyle1 = source.StatusStyle1,
                                                .IpEffectiveDateTime = source.IpEffectiveDateTime,
                                                .IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering,
                                                .ImageLink = source.ImageLink,
                                                .FrequencyType = source.FrequencyType,
                                                .AllowModify = source.AllowModify,
                                                .Status = source.Status,
                                                .Active = source.Active,
                                                .StatusDescription = source.StatusDescription,
                                                .StepStatus = source.StepStatus,
                                                .UNIQUE_ID = source.UNIQUE_ID,
                                                .ObjectType = source.ObjectType}
    End Function

    ''' <summary>
    ''' Follows the same in-place sequence as the worksheet header overload: take the counter,
    ''' possibly stop, reject Nothing inputs, then overwrite each listed property of target and
    ''' return it. Because the list mirrors the one-argument overload above, Copy(src, New
    ''' PlateInfoCardHeaderDTO) gives the same property values as Copy(src) whenever ShouldBreak
    ''' lets the call through.
    ''' </summary>
    Public Shared Function Copy(ByVal source As PlateInfoCardHeaderDTO, ByVal target As PlateInfoCardHeaderDTO, ParamArray counter As Integer()) As PlateInfoCardHeaderDTO
        ' counter is passed ByVal, so replacing it with HandleCounter's result changes only this
        ' local parameter. An array variable the caller passed in keeps pointing at its original
        ' array.
        counter = HandleCounter(counter)

        ' A break ends the copy before any property is written, so target keeps every value it
        ' had.
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' A Nothing target has nothing to fill and a Nothing source has nothing to read. Either
        ' case returns Nothing here instead of raising an exception on the first property access.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.ID = source.ID
        target.ParentID = source.ParentID
        target.SpecificationValue = source.SpecificationValue
        target.Version = source.Version
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoProfileVersion = source.InfoProfileVersion
        target.Description = source.Description
        target.DisplayTitle = source.DisplayTitle
        target.ShortDescription = source.ShortDescription
        target.WindowSizeX = source.WindowSizeX
        target.WindowSizeY = source.WindowSizeY
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.IsManuallyAdded = source.IsManuallyAdded
        target.NextInfoField = source.NextInfoField
        target.InfoCardClass = source.InfoCardClass
        target.LogHistory = source.LogHistory
        target.AccessRight = source.AccessRight
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Thumbnail = source.Thumbnail
        target.HasMandatoryInfoFields = source.HasMandatoryInfoFields
        target.StatusStyle1 = source.StatusStyle1
        target.IpEffectiveDateTime = source.IpEffectiveDateTime
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ImageLink = source.ImageLink
        target.FrequencyType = source.FrequencyType
        target.AllowModify = source.AllowModify
        target.Status = source.Status
        target.Active = source.Active
        target.StatusDescription = source.StatusDescription
        target.StepStatus = source.StepStatus
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        Return target
    End Function

    ''' <summary>
    ''' Creates a fresh WorkflowInfoCardHeaderDTO from source, using the same property list as the
    ''' Plate header copy. The overload is chosen at compile time from the declared type of the
    ''' argument, so only values typed as WorkflowInfoCardHeaderDTO reach this method.
    ''' </summary>
    Public Shared Function Copy(ByVal source As WorkflowInfoCardHeaderDTO) As WorkflowInfoCardHeaderDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' Each value is read once from source and handed to the new object's setter. Flags such as
        ' IsProtected, IsHidden and Active arrive with exactly the source's state, so the copy is
        ' hidden or protected whenever the source is.
        Return New WorkflowInfoCardHeaderDTO With {.ID = source.ID,
                                                   .ParentID = source.ParentID,
                                                   .SpecificationValue = source.SpecificationValue,
                                                   .Version = source.Version,
                                                   .InfoCardNodeNumber = source.InfoCardNodeNumber,
                                                   .InfoProfileVersion = source.InfoProfileVersion,
                                                   .Description = source.Description,
                                                   .DisplayTitle = source.DisplayTitle,
                                                   .ShortDescription = source.ShortDescription,
                                                   .WindowSizeX = source.WindowSizeX,
                                                   .WindowSizeY = source.WindowSizeY,
                                                   .ExecutionStartDate = source.ExecutionStartDate,
                                                   .ExecutionEndDate = source.ExecutionEndDate,
                                                   .IsProtected = source.IsProtected,
                                                   .IsHidden = source.IsHidden,
                                                   .IsManuallyAdded = source.IsManuallyAdded,
                                                   .NextInfoField = source.NextInfoField,
                                                   .InfoCardClass = source.InfoCardClass,
                                                   .LogHistory = source.LogHistory,
                                                   .AccessRight = source.AccessRight,
                                                   .LifeCycle = source.LifeCycle,
                                                   .LifecycleVersion = source.LifecycleVersion,
                                                   .LifeCycleDescription = source.LifeCycleDescription,
                                                   .Thumbnail = source.Thumbnail,
                                                   .HasMandatoryInfoFields = source.HasMandatoryInfoFields,
                                                   .StatusStyle1 = source.StatusStyle1,
                                                   .IpEffectiveDateTime = source.IpEffectiveDateTime,
                                                   .IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering,
                                                   .ImageLink = source.ImageLink,
                                                   .FrequencyType = source.FrequencyType,
                                                   .AllowModify = source.AllowModify,
                                                   .Status = source.Status,
                                                   .Active = source.Active,
                                                   .StatusDescription = source.StatusDescription,
                                                   .StepStatus = source.StepStatus,
                                                   .UNIQUE_ID = source.UNIQUE_ID,
                                                   .ObjectType = source.ObjectType}
    End Function

    ''' <summary>
    ''' Overwrites target with source's workflow header values. Copy(src, tgt) and Copy(src, tgt, n)
    ''' both resolve here, the first with a zero-length counter array and the second with {n}.
    ''' </summary>
    Public Shared Function Copy(ByVal source As WorkflowInfoCardHeaderDTO, ByVal target As WorkflowInfoCardHeaderDTO, ParamArray counter As Integer()) As WorkflowInfoCardHeaderDTO
        counter = HandleCounter(counter)

        ' When ShouldBreak returns True the function exits at once, and the following lines,
        ' including the null check, do not run.
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' The order matches the one-argument overload, so the two lists can be compared line by
        ' line whenever a property is added to or removed from the type.
        target.ID = source.ID
        target.ParentID = source.ParentID
        target.SpecificationValue = source.SpecificationValue
        target.Version = source.Version
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoProfileVersion = source.InfoProfileVersion
        target.Description = source.Description
        target.DisplayTitle = source.DisplayTitle
        target.ShortDescription = source.ShortDescription
        target.WindowSizeX = source.WindowSizeX
        target.WindowSizeY = source.WindowSizeY
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.IsManuallyAdded = source.IsManuallyAdded
        target.NextInfoField = source.NextInfoField
        target.InfoCardClass = source.InfoCardClass
        target.LogHistory = source.LogHistory
        target.AccessRight = source.AccessRight
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Thumbnail = source.Thumbnail
        target.HasMandatoryInfoFields = source.HasMandatoryInfoFields
        target.StatusStyle1 = source.StatusStyle1
        target.IpEffectiveDateTime = source.IpEffectiveDateTime
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ImageLink = source.ImageLink
        target.FrequencyType = source.FrequencyType
        target.AllowModify = source.AllowModify
        target.Status = source.Status
        target.Active = source.Active
        target.StatusDescription = source.StatusDescription
        target.StepStatus = source.StepStatus
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        Return target
    End Function

    ''' <summary>
    ''' Creates a new ParameterProfileParameterDefinitionHeaderDTO holding 44 values from source.
    ''' These are CONTEXT and its five keys with their descriptions and types, PP, PR and MT with
    ''' their version fields, and the measurement, delay and frequency settings.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ParameterProfileParameterDefinitionHeaderDTO) As ParameterProfileParameterDefinitionHeaderDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' CONTEXT_KEY1 to CONTEXT_KEY5 are copied together with their matching Description and
        ' Type members, so each key arrives with the same description and type it had in source.
        Return New ParameterProfileParameterDefinitionHeaderDTO With {.CONTEXT = source.CONTEXT,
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
                                                                      .PP = source.PP,
                                                                      .Version = source.Version,
                                                                      .PR = source.PR,
                                                                      .PR_Version = source.PR_Version,
                                                                      .Sequence = source.Sequence,
                                                                      .Position = source.Position,
                                                                      .NrMeasure = source.NrMeasure,
                                                                      .Unit = source.Unit,
                                                                      .Format = source.Format,
                                                                      .Delay = source.Delay,
                                                                      .DelayUnit = source.DelayUnit,
                                                                      .AllowAdd = source.AllowAdd,
                                                                      .IsPP = source.IsPP,
                                                                      .FrequencyType = source.FrequencyType,
                                                                      .FrequencyValue = source.FrequencyValue,
                                                                      .FrequencyUnit = source.FrequencyUnit,
                                                                      .InvertFrequency = source.InvertFrequency,
                                                                      .LastScheduled = source.LastScheduled,
                                                                      .LastCount = source.LastCount,
                                                                      .LastValue = source.LastValue,
                                                                      .InheritAttributes = source.InheritAttributes,
                                                                      .MT = source.MT,
                                                                      .MT_Version = source.MT_Version,
                                                                      .MT_Nr_Measure = source.MT_Nr_Measure,
                                                                      .Description = source.Description,
                                                                      .ShortDescription = source.ShortDescription,
                                                                      .UseCurrentVersion = source.UseCurrentVersion}
    End Function

    ''' <summary>
    ''' Writes the same 44 values into an existing target. Whatever target held before is lost for
    ''' each listed property, while any property outside the list keeps target's own value, so
    ''' target can end up as a mix of both objects.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ParameterProfileParameterDefinitionHeaderDTO, ByVal target As ParameterProfileParameterDefinitionHeaderDTO, ParamArray counter As Integer()) As ParameterProfileParameterDefinitionHeaderDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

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
        target.PP = source.PP
        ' Version and the two suffixed version fields PR_Version and MT_Version are copied as they
        ' stand; nothing here compares them or checks UseCurrentVersion.
        target.Version = source.Version
        target.PR = source.PR
        target.PR_Version = source.PR_Version
        target.Sequence = source.Sequence
        target.Position = source.Position
        target.NrMeasure = source.NrMeasure
        target.Unit = source.Unit
        target.Format = source.Format
        target.Delay = source.Delay
        target.DelayUnit = source.DelayUnit
        target.AllowAdd = source.AllowAdd
        target.IsPP = source.IsPP
        ' The frequency settings are copied as one group with InvertFrequency, so target applies
        ' the same frequency rule as source.
        target.FrequencyType = source.FrequencyType
        target.FrequencyValue = source.FrequencyValue
        target.FrequencyUnit = source.FrequencyUnit
        target.InvertFrequency = source.InvertFrequency
        ' LastScheduled, LastCount and LastValue are copied together, so target reports the same
        ' last state as source rather than starting from its previous values.
        target.LastScheduled = source.LastScheduled
        target.LastCount = source.LastCount
        target.LastValue = source.LastValue
        target.InheritAttributes = source.InheritAttributes
        target.MT = source.MT
        target.MT_Version = source.MT_Version
        target.MT_Nr_Measure = source.MT_Nr_Measure
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription
        target.UseCurrentVersion = source.UseCurrentVersion
        Return target
    End Function

    ''' <summary>
    ''' Builds a new ParameterProfileParameterDefinitionFullDTO with the same 44 values as the
    ''' header copy, plus Attributes and Specs. The list is written out again instead of calling the
    ''' header overload, so both overloads must be edited when a shared property changes.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ParameterProfileParameterDefinitionFullDTO) As ParameterProfileParameterDefinitionFullDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' Attributes and Specs, at the end of this initializer, are assigned with no Copy overload
        ' called on them. Any nested objects they hold are not duplicated by this method.
        Return New ParameterProfileParameterDefinitionFullDTO With {.CONTEXT = source.CONTEXT,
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
                                                                    .PP = source.PP,
                                                                    .Version = source.Version,
                                                                    .PR = source.PR,
                                                                    .PR_Version = source.PR_Version,
                                                                    .Sequence = source.Sequence,
                                                                    .Position = source.Position,
                                                                    .NrMeasure = source.NrMeasure,
                                                                    .Unit = source.Unit,
                                                                    .Format = source.Format,
                                                                    .Delay = source.Delay,
                                                                    .DelayUnit = source.DelayUnit,
                                                                    .AllowAdd = source.AllowAdd,
                                                                    .IsPP = source.IsPP,
                                                                    .FrequencyType = source.FrequencyType,
                                                                    .FrequencyValue = source.FrequencyValue,
                                                                    .FrequencyUnit = source.FrequencyUnit,
                                                                    .InvertFrequency = source.InvertFrequency,
                                                                    .LastScheduled = source.LastScheduled,
                                                                    .LastCount = source.LastCount,
                                                                    .LastValue = source.LastValue,
                                                                    .InheritAttributes = source.InheritAttributes,
                                                                    .MT = source.MT,
                                                                    .MT_Version = source.MT_Version,
                                                                    .MT_Nr_Measure = source.MT_Nr_Measure,
                                                                    .Description = source.Description,
                                                                    .ShortDescription = source.ShortDescription,
                                                                    .UseCurrentVersion = source.UseCurrentVersion,
                                                                    .Attributes = source.Attributes,
                                                                    .Specs = source.Specs}
    End Function

    ''' <summary>
    ''' Applies the in-place sequence to the Full type. It writes the 44 shared values followed by
    ''' Attributes and Specs, so it touches 46 properties of target, and it returns target or
    ''' Nothing as the other in-place overloads do.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ParameterProfileParameterDefinitionFullDTO, ByVal target As ParameterProfileParameterDefinitionFullDTO, ParamArray counter As Integer()) As ParameterProfileParameterDefinitionFullDTO
        counter = HandleCounter(counter)

        ' As in every in-place overload here, a break leaves target unchanged. The Attributes and
        ' Specs of target keep their previous values along with everything else.
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' This list restates the header overload's assignments instead of delegating to it. A
        ' property added to the shared part must therefore be copied in four places: both header
        ' overloads and both Full overloads.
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
        target.PP = source.PP
        target.Version = source.Version
        target.PR = source.PR
        target.PR_Version = source.PR_Version
        target.Sequence = source.Sequence
        target.Position = source.Position
        target.NrMeasure = source.NrMeasure
        target.Unit = source.Unit
        target.Format = source.Format
        target.Delay = source.Delay
        target.DelayUnit = source.DelayUnit
        target.AllowAdd = source.AllowAdd
        target.IsPP = source.IsPP
        target.FrequencyType = source.FrequencyType
        target.FrequencyValue = source.FrequencyValue
        target.FrequencyUnit = source.FrequencyUnit
        target.InvertFrequency = source.InvertFrequency
        target.LastScheduled = source.LastScheduled
        target.LastCount = source.LastCount
        target.LastValue = source.LastValue
        target.InheritAttributes = source.InheritAttributes
        target.MT = source.MT
        target.MT_Version = source.MT_Version
        target.MT_Nr_Measure = source.MT_Nr_Measure
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription
        target.UseCurrentVersion = source.UseCurrentVersion
        ' Attributes and Specs are the two members the Full type adds over the header type. The
        ' target setters receive source's values even when those values are Nothing, so an empty
        ' source clears them on target.
        target.Attributes = source.Attributes
        target.Specs = source.Specs
        Return target
    End Function

    ''' <summary>
    ''' Creates a new StudySampleDTO from the six values of source. AssignDate and AssignedBy are
    ''' kept as they are, so the copy records the original assignment rather than the moment of
    ''' copying.
    ''' </summary>
    Public Shared Function Copy(ByVal source As StudySampleDTO) As StudySampleDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Return New StudySampleDTO With {.Study = source.Study,
                                        .Sample = source.Sample,
                                        .SampleShortDescription = source.SampleShortDescription,
                                        .Sequence = source.Sequence,
                                        .AssignDate = source.AssignDate,
                                        .AssignedBy = source.AssignedBy}
    End Function

    ''' <summary>
    ''' Overwrites the six StudySampleDTO values of target. Like the other in-place forms, it
    ''' returns target on success and Nothing after a break or on a Nothing input.
    ''' </summary>
    Public Shared Function Copy(ByVal source As StudySampleDTO, ByVal target As StudySampleDTO, ParamArray counter As Integer()) As StudySampleDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' Study and Sample are both overwritten, so after the call target holds the same study and
        ' sample pair as source, together with its Sequence.
        target.Study = source.Study
        target.Sample = source.Sample
        target.SampleShortDescription = source.SampleShortDescription
        target.Sequence = source.Sequence
        target.AssignDate = source.AssignDate
        target.AssignedBy = source.AssignedBy
        Return target
    End Function

    ''' <summary>
    ''' Builds a new ProtocolRowDTO carrying source's CurrentSampleTypeNumber, its
    ''' ConditionSetShortDescription and its three cell members.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ProtocolRowDTO) As ProtocolRowDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' CellInfoProfiles, CellParameterProfiles and CellSampleTypes are assigned directly with
        ' no Copy call. The new row holds whatever source's getters return for them.
        Return New ProtocolRowDTO With {.CurrentSampleTypeNumber = source.CurrentSampleTypeNumber,
                                        .ConditionSetShortDescription = source.ConditionSetShortDescription,
                                        .CellInfoProfiles = source.CellInfoProfiles,
                                        .CellParameterProfiles = source.CellParameterProfiles,
                                        .CellSampleTypes = source.CellSampleTypes}
    End Function

    ''' <summary>
    ''' Overwrites the five ProtocolRowDTO values of target. A Nothing return means either a break
    ''' or a Nothing argument, and target is unchanged in both cases.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ProtocolRowDTO, ByVal target As ProtocolRowDTO, ParamArray counter As Integer()) As ProtocolRowDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.CurrentSampleTypeNumber = source.CurrentSampleTypeNumber
        target.ConditionSetShortDescription = source.ConditionSetShortDescription
        ' The three cell members replace target's in one pass, with no merging. Any entries target
        ' had before are gone unless source's values contain them.
        target.CellInfoProfiles = source.CellInfoProfiles
        target.CellParameterProfiles = source.CellParameterProfiles
        target.CellSampleTypes = source.CellSampleTypes
        Return target
    End Function

    ''' <summary>
    ''' Builds a new WorkflowFullDTO through explicit assignments on a local instead of an
    ''' initializer; each listed property is set in turn after construction, as with an initializer.
    ''' Besides the header-style fields, it carries creation data, template references,
    ''' ModifyReason, TransactionId, and the Attributes, InfoFields, InfoCards, Statuses,
    ''' StatusTransitions and AccessRights members.
    ''' </summary>
    Public Shared Function Copy(ByVal source As WorkflowFullDTO) As WorkflowFullDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' item is the only object created here. It is returned only after every assignment has
        ' run, so an exception from a source getter leaves the caller with no copy at all rather
        ' than a half-filled one.
        Dim item As New WorkflowFullDTO
        item.AllowModify = source.AllowModify
        item.AccessRight = source.AccessRight
        item.ID = source.ID
        item.ShortDescription = source.ShortDescription
        item.Description = source.Description
        item.CreatedOn = source.CreatedOn
        item.StatusStyle1 = source.StatusStyle1
        item.CreatedBy = source.CreatedBy
        item.CreatedByUsername = source.CreatedByUsername
        item.ExecutionStartDate = source.ExecutionStartDate
        item.ExecutionEndDate = source.ExecutionEndDate
        item.LogHistory = source.LogHistory
        ' The template reference is copied as WorkflowTemplate, its version and its short
        ' description together, so the copy points at the same template version as source.
        item.WorkflowTemplate = source.WorkflowTemplate
        item.WorkflowTemplateVersion = source.WorkflowTemplateVersion
        item.WorkflowTemplateShortDescription = source.WorkflowTemplateShortDescription
        item.ModifyReason = source.ModifyReason
        item.LifeCycleDescription = source.LifeCycleDescription
        item.ObjectType = source.ObjectType
        item.LifeCycle = source.LifeCycle
        item.AllowModify = source.AllowModify
        item.StatusDescription = source.StatusDescription
        item.Active = source.Active
        item.Status = source.Status
        item.LifecycleVersion = source.LifecycleVersion
        item.UNIQUE_ID = source.UNIQUE_ID
        ' From here down the collection-style members are assigned without any Copy call. The new
        ' workflow holds exactly what source's getters return for them.
        item.Attributes = source.Attributes
        item.InfoFields = source.InfoFields
        item.InfoCards = source.InfoCards
        item.Statuses = source.Statuses
        item.StatusTransitions = source.StatusTransitions
        item.AccessRights = source.AccessRights
        ' TransactionId is carried over as well, so the copy reports the same transaction as
        ' source.
        item.TransactionId = source.TransactionId
        Return item
    End Function

    ''' <summary>
    ''' Overwrites target with source's workflow values and collections, following the same counter,
    ''' break and null checks as the other in-place overloads before the first write.
    ''' </summary>
    Public Shared Function Copy(ByVal source As WorkflowFullDTO, ByVal target As WorkflowFullDTO, ParamArray counter As Integer()) As WorkflowFullDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' Both objects are checked only after the break test, so a Nothing target with ShouldBreak
        ' returning True still returns Nothing through the earlier branch.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        ' CreatedOn, CreatedBy and CreatedByUsername are overwritten too, so target takes on
        ' source's creation details instead of keeping its own.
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
        ' ModifyReason is copied from source, replacing any reason already set on target before
        ' this call.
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
        ' Attributes, InfoFields, InfoCards, Statuses, StatusTransitions and AccessRights on
        ' target are replaced by source's values with no merging. Anything target held in them
        ' before is no longer reachable through these properties.
        target.Attributes = source.Attributes
        target.InfoFields = source.InfoFields
        target.InfoCards = source.InfoCards
        target.Statuses = source.Statuses
        target.StatusTransitions = source.StatusTransitions
        target.AccessRights = source.AccessRights
        target.TransactionId = source.TransactionId
        ' The caller gets back the same target it passed in, now holding source's values for every
        ' property listed above.
        Return target
    End Function

End Class
