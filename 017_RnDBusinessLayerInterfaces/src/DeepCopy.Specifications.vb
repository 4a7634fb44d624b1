' Builds member-by-member copies of the specification, assigned-specification, specification-type
' and allergen transfer objects. Most types get a one-argument Copy that builds and returns a new
' object, and an in-place Copy that writes source's values onto a target the caller supplies and
' returns that target. Every in-place form starts the same way: the optional counter goes through
' HandleCounter, ShouldBreak decides whether to stop, and then both arguments are checked for
' Nothing. Any of these exits returns Nothing before target is touched. Members are listed by
' hand, so a member added to a DTO is copied only once a line for it is added to the matching
' overloads. The grid-row one-argument form is the only place that sends a nested member
' (Material) back through Copy; every other member is assigned as it stands.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Partial Public Class DeepCopy
    ''' <summary>
    ''' Refreshes target in place from source. Because counter is a ParamArray, callers may leave it
    ''' out, list integers, or pass an existing Integer array. For example, Copy(a, b) hands
    ''' HandleCounter an empty array, while Copy(a, b, 3) hands it the one-element array {3}.
    ''' </summary>
    Public Shared Function Copy(source As SpecificationFullDTO, target As SpecificationFullDTO, ParamArray counter() As Integer) As SpecificationFullDTO
        ' The local counter is replaced by what HandleCounter returns, so ShouldBreak sees the
        ' handled array and not the raw argument. Rebinding this ByVal parameter does not change
        ' which array the caller's own variable refers to.
        counter = HandleCounter(counter)

        ' The stop check runs before the null check, so a call that ShouldBreak stops returns
        ' Nothing even when both arguments are valid. The return value alone cannot tell this exit
        ' apart from a Nothing argument.
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' If either argument is Nothing, the method returns before any assignment. For example,
        ' Copy(existing, Nothing) returns Nothing and only reads nothing from existing.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If


        ' The header members come first, in the same order as in the SpecificationHeaderDTO and
        ' SpecificationGridRowDTO overloads. A member added to the header belongs in each of these
        ' lists, or the overloads will drift apart.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.SpecificationValue = source.SpecificationValue
        target.Version = source.Version
        target.Description = source.Description
        target.FrameShortDescription = source.FrameShortDescription
        target.FrameDescription = source.FrameDescription
        target.LastStatusChange = source.LastStatusChange
        target.CreatedBy = source.CreatedBy
        target.CreatedByUserName = source.CreatedByUserName
        target.CreatedOn = source.CreatedOn
        target.FrameId = source.FrameId
        target.FrameVersion = source.FrameVersion
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.StatusStyle1 = source.StatusStyle1
        target.Comment = source.Comment
        target.LastComment = source.LastComment
        target.SP_Type = source.SP_Type
        target.TemplateShortDescription = source.TemplateShortDescription
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.MaterialId = source.MaterialId
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.Context = source.Context
        target.IsPhantom = source.IsPhantom
        target.ObjectType = source.ObjectType
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ModifyReason = source.ModifyReason
        target.PreActiveStatus = source.PreActiveStatus
        target.PEDLow = source.PEDLow
        target.PEDHigh = source.PEDHigh
        target.LifeCycle = source.LifeCycle
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.Active = source.Active
        target.Status = source.Status
        target.ContextDescription = source.ContextDescription
        target.ContextKey1 = source.ContextKey1
        target.ContextKey2 = source.ContextKey2
        target.ContextKey3 = source.ContextKey3
        target.ContextKey4 = source.ContextKey4
        target.ContextKey5 = source.ContextKey5
        target.ContextKey1Description = source.ContextKey1Description
        target.ContextKey2Description = source.ContextKey2Description
        target.ContextKey3Description = source.ContextKey3Description
        target.ContextKey4Description = source.ContextKey4Description
        target.ContextKey5Description = source.ContextKey5Description
        target.Information = source.Information
        target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
        target.Level = source.Level
        target.IsFromExternalSystem = source.IsFromExternalSystem
        ' The members from here on are the ones the header overloads do not carry. They are
        ' assigned directly and are not passed through Copy, so after this call target holds
        ' exactly the values source holds for Material and the other members below.
        target.Material = source.Material
        target.Attributes = source.Attributes
        target.InfoFields = source.InfoFields
        target.AccessRights = source.AccessRights
        target.InfoCards = source.InfoCards
        target.Plants = source.Plants
        target.Contexts = source.Contexts
        target.ConfigApprovals = source.ConfigApprovals
        target.TransactionId = source.TransactionId

        ' The return value is the object the caller passed as target, so the call can be chained.
        ' A non-Nothing result also tells the caller that both guards passed.
        Return target

    End Function

    ''' <summary>
    ''' Builds a new SpecificationHeaderDTO from source. This overload takes no counter and does not
    ''' call ShouldBreak, so it copies any non-Nothing source; a Nothing source is the only case
    ''' that returns Nothing.
    ''' </summary>
    Public Shared Function Copy(source As SpecificationHeaderDTO) As SpecificationHeaderDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' The fresh object is filled one member at a time. Any member that is not listed below
        ' keeps whatever value a new SpecificationHeaderDTO starts with.
        Dim result As New SpecificationHeaderDTO

        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight
        result.ID = source.ID
        result.SpecificationValue = source.SpecificationValue
        result.Version = source.Version
        result.Description = source.Description
        result.FrameShortDescription = source.FrameShortDescription
        result.FrameDescription = source.FrameDescription
        result.LastStatusChange = source.LastStatusChange
        result.CreatedBy = source.CreatedBy
        result.CreatedByUserName = source.CreatedByUserName
        result.CreatedOn = source.CreatedOn
        result.FrameId = source.FrameId
        result.FrameVersion = source.FrameVersion
        result.LifecycleVersion = source.LifecycleVersion
        result.LifeCycleDescription = source.LifeCycleDescription
        result.StatusStyle1 = source.StatusStyle1
        result.Comment = source.Comment
        result.LastComment = source.LastComment
        result.SP_Type = source.SP_Type
        result.TemplateShortDescription = source.TemplateShortDescription
        result.EffectiveFrom = source.EffectiveFrom
        result.EffectiveTill = source.EffectiveTill
        result.MaterialId = source.MaterialId
        result.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        result.Context = source.Context
        result.IsPhantom = source.IsPhantom
        result.ObjectType = source.ObjectType
        result.UNIQUE_ID = source.UNIQUE_ID
        result.ModifyReason = source.ModifyReason
        result.PreActiveStatus = source.PreActiveStatus
        result.PEDLow = source.PEDLow
        result.PEDHigh = source.PEDHigh
        result.LifeCycle = source.LifeCycle
        result.AllowModify = source.AllowModify
        result.StatusDescription = source.StatusDescription
        result.Active = source.Active
        result.Status = source.Status
        result.ContextDescription = source.ContextDescription
        result.ContextKey1 = source.ContextKey1
        result.ContextKey2 = source.ContextKey2
        result.ContextKey3 = source.ContextKey3
        result.ContextKey4 = source.ContextKey4
        result.ContextKey5 = source.ContextKey5
        result.ContextKey1Description = source.ContextKey1Description
        result.ContextKey2Description = source.ContextKey2Description
        result.ContextKey3Description = source.ContextKey3Description
        result.ContextKey4Description = source.ContextKey4Description
        result.ContextKey5Description = source.ContextKey5Description
        result.Information = source.Information
        result.HasDocumentsInInfofield = source.HasDocumentsInInfofield
        result.Level = source.Level
        result.IsFromExternalSystem = source.IsFromExternalSystem

        ' source is only read, so the returned object is separate from it, although its members
        ' hold the same values.
        Return result

    End Function

    ''' <summary>
    ''' Refreshes target's header members from source with the same counter and null guards as the
    ''' other in-place overloads. As there, the copied values end up in target, which is returned.
    ''' </summary>
    Public Shared Function Copy(source As SpecificationHeaderDTO, target As SpecificationHeaderDTO, ParamArray counter() As Integer) As SpecificationHeaderDTO
        ' Uses the same entry sequence as the full-DTO overload: handle the counter, ask
        ' ShouldBreak, then check the arguments. The order matters because a stop is reported even
        ' when target is Nothing.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If


        ' The header list here must stay in step with the one-argument header overload above, or a
        ' new copy and a refreshed target would differ.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.SpecificationValue = source.SpecificationValue
        target.Version = source.Version
        target.Description = source.Description
        target.FrameShortDescription = source.FrameShortDescription
        target.FrameDescription = source.FrameDescription
        target.LastStatusChange = source.LastStatusChange
        target.CreatedBy = source.CreatedBy
        target.CreatedByUserName = source.CreatedByUserName
        target.CreatedOn = source.CreatedOn
        target.FrameId = source.FrameId
        target.FrameVersion = source.FrameVersion
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.StatusStyle1 = source.StatusStyle1
        target.Comment = source.Comment
        target.LastComment = source.LastComment
        target.SP_Type = source.SP_Type
        target.TemplateShortDescription = source.TemplateShortDescription
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.MaterialId = source.MaterialId
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.Context = source.Context
        target.IsPhantom = source.IsPhantom
        target.ObjectType = source.ObjectType
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ModifyReason = source.ModifyReason
        target.PreActiveStatus = source.PreActiveStatus
        target.PEDLow = source.PEDLow
        target.PEDHigh = source.PEDHigh
        target.LifeCycle = source.LifeCycle
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.Active = source.Active
        target.Status = source.Status
        target.ContextDescription = source.ContextDescription
        target.ContextKey1 = source.ContextKey1
        target.ContextKey2 = source.ContextKey2
        target.ContextKey3 = source.ContextKey3
        target.ContextKey4 = source.ContextKey4
        target.ContextKey5 = source.ContextKey5
        target.ContextKey1Description = source.ContextKey1Description
        target.ContextKey2Description = source.ContextKey2Description
        target.ContextKey3Description = source.ContextKey3Description
        target.ContextKey4Description = source.ContextKey4Description
        target.ContextKey5Description = source.ContextKey5Description
        target.Information = source.Information
        target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
        target.Level = source.Level
        target.IsFromExternalSystem = source.IsFromExternalSystem

        ' Callers that ignore the result still see the change, because the values were written
        ' onto their own target object.
        Return target

    End Function

    ''' <summary>
    ''' Builds a new AssignedSpecificationDTO with an object initializer. The thirteen members set
    ''' here are the same ones the in-place overload below writes, so a change to one list should be
    ''' made to the other.
    ''' </summary>
    Public Shared Function Copy(source As AssignedSpecificationDTO) As AssignedSpecificationDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' The With block creates the object and then sets each listed member in order before the
        ' reference is returned. If reading a member of source throws, the partly built object is
        ' never handed back.
        Return New AssignedSpecificationDTO With { _
            .Status = source.Status, _
            .StatusDescription = source.StatusDescription, _
            .AccessRight = source.AccessRight, _
            .ParentId = source.ParentId, _
            .ID = source.ID, _
            .Version = source.Version, _
            .SpecificationValue = source.SpecificationValue, _
            .Description = source.Description, _
            .StatusStyle1 = source.StatusStyle1, _
            .LifeCycleID = source.LifeCycleID, _
            .LifeCycleDescription = source.LifeCycleDescription, _
            .AllowModify = source.AllowModify, _
            .TypeName = source.TypeName _
        }

    End Function

    ''' <summary>
    ''' Writes the thirteen assigned-specification members onto target and returns target. If
    ''' ShouldBreak stops the copy or either argument is Nothing, target is not modified.
    ''' </summary>
    Public Shared Function Copy(source As AssignedSpecificationDTO, target As AssignedSpecificationDTO, ParamArray counter() As Integer) As AssignedSpecificationDTO
        ' The counter is handled and checked here just as in the header overloads, before the
        ' arguments are examined.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' Both references must be present. Copy(Nothing, t) and Copy(s, Nothing) both return
        ' Nothing.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        ' Not assigned below. Target, not this object, is handed back to the caller.

        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AccessRight = source.AccessRight
        target.ParentId = source.ParentId
        target.ID = source.ID
        target.Version = source.Version
        target.SpecificationValue = source.SpecificationValue
        target.Description = source.Description
        target.StatusStyle1 = source.StatusStyle1
        target.LifeCycleID = source.LifeCycleID
        target.LifeCycleDescription = source.LifeCycleDescription
        target.AllowModify = source.AllowModify
        target.TypeName = source.TypeName

        ' target is returned even though the caller already holds it, which keeps the signature
        ' the same as the one-argument form that returns the copy.
        Return target

    End Function

    ''' <summary>
    ''' Builds a new AssignedPhantomSpecificationDTO. It sets the thirteen members of the
    ''' AssignedSpecificationDTO overload plus IsPhantom, Active, Historic and Approved, seventeen
    ''' in all.
    ''' </summary>
    Public Shared Function Copy(source As AssignedPhantomSpecificationDTO) As AssignedPhantomSpecificationDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' The first thirteen entries follow the AssignedSpecificationDTO initializer in the same
        ' order. Only the last four are specific to the phantom type.
        Return New AssignedPhantomSpecificationDTO With { _
            .Status = source.Status, _
            .StatusDescription = source.StatusDescription, _
            .AccessRight = source.AccessRight, _
            .ParentId = source.ParentId, _
            .ID = source.ID, _
            .Version = source.Version, _
            .SpecificationValue = source.SpecificationValue, _
            .Description = source.Description, _
            .StatusStyle1 = source.StatusStyle1, _
            .LifeCycleID = source.LifeCycleID, _
            .LifeCycleDescription = source.LifeCycleDescription, _
            .AllowModify = source.AllowModify, _
            .TypeName = source.TypeName, _
            .IsPhantom = source.IsPhantom, _
            .Active = source.Active, _
            .Historic = source.Historic, _
            .Approved = source.Approved _
        }

    End Function

    ''' <summary>
    ''' In-place form of the overload above. It writes the same seventeen members onto target and
    ''' returns target. Which overload runs depends on the declared type of the arguments, so a
    ''' variable typed AssignedSpecificationDTO reaches the thirteen-member version.
    ''' </summary>
    Public Shared Function Copy(source As AssignedPhantomSpecificationDTO, target As AssignedPhantomSpecificationDTO, ParamArray counter() As Integer) As AssignedPhantomSpecificationDTO
        ' Shares the entry sequence of the other in-place overloads, so a stop reported by
        ' ShouldBreak wins over the null check.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' A Nothing source or target ends the call here, before any of the seventeen assignments.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If


        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AccessRight = source.AccessRight
        target.ParentId = source.ParentId
        target.ID = source.ID
        target.Version = source.Version
        target.SpecificationValue = source.SpecificationValue
        target.Description = source.Description
        target.StatusStyle1 = source.StatusStyle1
        target.LifeCycleID = source.LifeCycleID
        target.LifeCycleDescription = source.LifeCycleDescription
        target.AllowModify = source.AllowModify
        target.TypeName = source.TypeName
        ' These four members are what this in-place form writes beyond the
        ' AssignedSpecificationDTO in-place form.
        target.IsPhantom = source.IsPhantom
        target.Active = source.Active
        target.Historic = source.Historic
        target.Approved = source.Approved

        ' This is the caller's own target, now holding source's seventeen values.
        Return target

    End Function

    ''' <summary>
    ''' Builds a new SpecificationGridRowDTO. It sets the header members, the members the full-DTO
    ''' overload adds after them, and ShouldSaveChanges.
    ''' </summary>
    Public Shared Function Copy(source As SpecificationGridRowDTO) As SpecificationGridRowDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' Members not listed below keep whatever value a new SpecificationGridRowDTO starts with.
        Dim result As New SpecificationGridRowDTO

        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight
        result.ID = source.ID
        result.SpecificationValue = source.SpecificationValue
        result.Version = source.Version
        result.Description = source.Description
        result.FrameShortDescription = source.FrameShortDescription
        result.FrameDescription = source.FrameDescription
        result.LastStatusChange = source.LastStatusChange
        result.CreatedBy = source.CreatedBy
        result.CreatedByUserName = source.CreatedByUserName
        result.CreatedOn = source.CreatedOn
        result.FrameId = source.FrameId
        result.FrameVersion = source.FrameVersion
        result.LifecycleVersion = source.LifecycleVersion
        result.LifeCycleDescription = source.LifeCycleDescription
        result.StatusStyle1 = source.StatusStyle1
        result.Comment = source.Comment
        result.LastComment = source.LastComment
        result.SP_Type = source.SP_Type
        result.TemplateShortDescription = source.TemplateShortDescription
        result.EffectiveFrom = source.EffectiveFrom
        result.EffectiveTill = source.EffectiveTill
        result.MaterialId = source.MaterialId
        result.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        result.Context = source.Context
        result.IsPhantom = source.IsPhantom
        result.ObjectType = source.ObjectType
        result.UNIQUE_ID = source.UNIQUE_ID
        result.ModifyReason = source.ModifyReason
        result.PreActiveStatus = source.PreActiveStatus
        result.PEDLow = source.PEDLow
        result.PEDHigh = source.PEDHigh
        result.LifeCycle = source.LifeCycle
        result.AllowModify = source.AllowModify
        result.StatusDescription = source.StatusDescription
        result.Active = source.Active
        result.Status = source.Status
        result.ContextDescription = source.ContextDescription
        result.ContextKey1 = source.ContextKey1
        result.ContextKey2 = source.ContextKey2
        result.ContextKey3 = source.ContextKey3
        result.ContextKey4 = source.ContextKey4
        result.ContextKey5 = source.ContextKey5
        result.ContextKey1Description = source.ContextKey1Description
        result.ContextKey2Description = source.ContextKey2Description
        result.ContextKey3Description = source.ContextKey3Description
        result.ContextKey4Description = source.ContextKey4Description
        result.ContextKey5Description = source.ContextKey5Description
        result.Information = source.Information
        result.HasDocumentsInInfofield = source.HasDocumentsInInfofield
        result.Level = source.Level
        result.IsFromExternalSystem = source.IsFromExternalSystem
        ' Material is the one member here that is passed through Copy instead of being assigned.
        ' The call has a single argument, so Visual Basic resolves it at compile time to a
        ' one-argument overload chosen by Material's declared type, and result.Material holds
        ' whatever that overload returns.
        result.Material = Copy(source.Material)
        ' From here on, the members are assigned directly, exactly as in the full-DTO in-place
        ' overload.
        result.Attributes = source.Attributes
        result.InfoFields = source.InfoFields
        result.AccessRights = source.AccessRights
        result.InfoCards = source.InfoCards
        result.Plants = source.Plants
        result.Contexts = source.Contexts
        result.ConfigApprovals = source.ConfigApprovals
        result.TransactionId = source.TransactionId
        ' ShouldSaveChanges is the one member in this list that the full-DTO overload does not
        ' write.
        result.ShouldSaveChanges = source.ShouldSaveChanges

        Return result

    End Function

    ''' <summary>
    ''' Writes all grid-row members, including ShouldSaveChanges, onto target and returns target.
    ''' Both guards leave target unmodified when they return Nothing.
    ''' </summary>
    Public Shared Function Copy(source As SpecificationGridRowDTO, target As SpecificationGridRowDTO, ParamArray counter() As Integer) As SpecificationGridRowDTO
        ' The entry sequence is the same as in the other in-place overloads: HandleCounter,
        ' ShouldBreak, then the null check.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' Nothing in either argument stops the copy, so no partial refresh of target can happen.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If


        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.SpecificationValue = source.SpecificationValue
        target.Version = source.Version
        target.Description = source.Description
        target.FrameShortDescription = source.FrameShortDescription
        target.FrameDescription = source.FrameDescription
        target.LastStatusChange = source.LastStatusChange
        target.CreatedBy = source.CreatedBy
        target.CreatedByUserName = source.CreatedByUserName
        target.CreatedOn = source.CreatedOn
        target.FrameId = source.FrameId
        target.FrameVersion = source.FrameVersion
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.StatusStyle1 = source.StatusStyle1
        target.Comment = source.Comment
        target.LastComment = source.LastComment
        target.SP_Type = source.SP_Type
        target.TemplateShortDescription = source.TemplateShortDescription
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.MaterialId = source.MaterialId
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.Context = source.Context
        target.IsPhantom = source.IsPhantom
        target.ObjectType = source.ObjectType
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ModifyReason = source.ModifyReason
        target.PreActiveStatus = source.PreActiveStatus
        target.PEDLow = source.PEDLow
        target.PEDHigh = source.PEDHigh
        target.LifeCycle = source.LifeCycle
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.Active = source.Active
        target.Status = source.Status
        target.ContextDescription = source.ContextDescription
        target.ContextKey1 = source.ContextKey1
        target.ContextKey2 = source.ContextKey2
        target.ContextKey3 = source.ContextKey3
        target.ContextKey4 = source.ContextKey4
        target.ContextKey5 = source.ContextKey5
        target.ContextKey1Description = source.ContextKey1Description
        target.ContextKey2Description = source.ContextKey2Description
        target.ContextKey3Description = source.ContextKey3Description
        target.ContextKey4Description = source.ContextKey4Description
        target.ContextKey5Description = source.ContextKey5Description
        target.Information = source.Information
        target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
        target.Level = source.Level
        target.IsFromExternalSystem = source.IsFromExternalSystem
        ' Unlike the one-argument grid-row overload, this form assigns Material directly and does
        ' not pass it through Copy. After this call, target.Material equals source.Material, while
        ' Copy(source) would hold the result of the nested Copy instead.
        target.Material = source.Material
        target.Attributes = source.Attributes
        target.InfoFields = source.InfoFields
        target.AccessRights = source.AccessRights
        target.InfoCards = source.InfoCards
        target.Plants = source.Plants
        target.Contexts = source.Contexts
        target.ConfigApprovals = source.ConfigApprovals
        target.TransactionId = source.TransactionId
        ' This is written last. A caller that relies on target.ShouldSaveChanges therefore sees
        ' source's value only when the whole list has run.
        target.ShouldSaveChanges = source.ShouldSaveChanges

        Return target

    End Function

    ''' <summary>
    ''' Builds a new SpecificationTypeDTO from its seventeen members. Like every one-argument form
    ''' here, it has no counter and no stop check.
    ''' </summary>
    Public Shared Function Copy(source As SpecificationTypeDTO) As SpecificationTypeDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' The initializer lists the same members, in the same order, as the in-place overload
        ' below. Keeping the two lists matched is what makes a new copy and a refreshed target
        ' agree.
        Return New SpecificationTypeDTO With { _
            .ID = source.ID, _
            .ShortDescription = source.ShortDescription, _
            .Description = source.Description, _
            .EffectiveFrom = source.EffectiveFrom, _
            .EffectiveTill = source.EffectiveTill, _
            .LogHistory = source.LogHistory, _
            .UNIQUE_ID = source.UNIQUE_ID, _
            .ObjectType = source.ObjectType, _
            .RelevantToRegulatoryRollUp = source.RelevantToRegulatoryRollUp, _
            .LifecycleVersion = source.LifecycleVersion, _
            .LifeCycleDescription = source.LifeCycleDescription, _
            .StatusStyle1 = source.StatusStyle1, _
            .LifeCycle = source.LifeCycle, _
            .Status = source.Status, _
            .Active = source.Active, _
            .AllowModify = source.AllowModify, _
            .StatusDescription = source.StatusDescription _
        }

    End Function

    ''' <summary>
    ''' Writes the seventeen specification-type members onto target and returns target. When
    ''' ShouldBreak or the null check ends the call, target keeps its previous values.
    ''' </summary>
    Public Shared Function Copy(source As SpecificationTypeDTO, target As SpecificationTypeDTO, ParamArray counter() As Integer) As SpecificationTypeDTO
        ' The counter is handled and checked first, before the arguments are looked at.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' If either argument is Nothing, the method returns before the first assignment.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If


        ' The assignments run in the same order as the one-argument initializer, seventeen in all.
        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.LogHistory = source.LogHistory
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        target.RelevantToRegulatoryRollUp = source.RelevantToRegulatoryRollUp
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.StatusStyle1 = source.StatusStyle1
        target.LifeCycle = source.LifeCycle
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription

        Return target

    End Function

    ''' <summary>
    ''' Builds a new SpecificationTypeFullDTO: the seventeen SpecificationTypeDTO members plus
    ''' LocalizableProperties, Translations and ApprovalStatuses, twenty in all.
    ''' </summary>
    Public Shared Function Copy(source As SpecificationTypeFullDTO) As SpecificationTypeFullDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' The first seventeen entries match the SpecificationTypeDTO initializer. Only the last
        ' three are specific to the full type.
        Return New SpecificationTypeFullDTO With { _
            .ID = source.ID, _
            .ShortDescription = source.ShortDescription, _
            .Description = source.Description, _
            .EffectiveFrom = source.EffectiveFrom, _
            .EffectiveTill = source.EffectiveTill, _
            .LogHistory = source.LogHistory, _
            .UNIQUE_ID = source.UNIQUE_ID, _
            .ObjectType = source.ObjectType, _
            .RelevantToRegulatoryRollUp = source.RelevantToRegulatoryRollUp, _
            .LifecycleVersion = source.LifecycleVersion, _
            .LifeCycleDescription = source.LifeCycleDescription, _
            .StatusStyle1 = source.StatusStyle1, _
            .LifeCycle = source.LifeCycle, _
            .Status = source.Status, _
            .Active = source.Active, _
            .AllowModify = source.AllowModify, _
            .StatusDescription = source.StatusDescription, _
            .LocalizableProperties = source.LocalizableProperties, _
            .Translations = source.Translations, _
            .ApprovalStatuses = source.ApprovalStatuses _
        }

    End Function

    ''' <summary>
    ''' In-place form of the twenty-member overload above. Target receives the values and the caller
    ''' gets target back. The counter check runs first, so a stopped copy never reaches the null
    ''' check.
    ''' </summary>
    Public Shared Function Copy(source As SpecificationTypeFullDTO, target As SpecificationTypeFullDTO, ParamArray counter() As Integer) As SpecificationTypeFullDTO
        ' Same entry sequence as the other in-place overloads.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' A Nothing source or target stops the call before any of the twenty assignments.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If


        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.LogHistory = source.LogHistory
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        target.RelevantToRegulatoryRollUp = source.RelevantToRegulatoryRollUp
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.StatusStyle1 = source.StatusStyle1
        target.LifeCycle = source.LifeCycle
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        ' These three members are assigned directly, as in the one-argument form, and are not
        ' passed through Copy.
        target.LocalizableProperties = source.LocalizableProperties
        target.Translations = source.Translations
        target.ApprovalStatuses = source.ApprovalStatuses

        ' target, now holding the twenty copied values, is what the caller gets back.
        Return target

    End Function

    ''' <summary>
    ''' Builds a new AllergenDTO from its eighteen members. The order differs from the
    ''' specification-type overloads, and Translations and LocalizableProperties are set in the
    ''' middle of the list rather than at the end.
    ''' </summary>
    Public Shared Function Copy(source As AllergenDTO) As AllergenDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' The initializer is checked against the in-place overload below; both set the same
        ' eighteen members in the same order.
        Return New AllergenDTO With { _
            .ID = source.ID, _
            .ShortDescription = source.ShortDescription, _
            .Description = source.Description, _
            .LifecycleVersion = source.LifecycleVersion, _
            .LifeCycleDescription = source.LifeCycleDescription, _
            .UNIQUE_ID = source.UNIQUE_ID, _
            .ObjectType = source.ObjectType, _
            .Translations = source.Translations, _
            .LocalizableProperties = source.LocalizableProperties, _
            .LifeCycle = source.LifeCycle, _
            .Status = source.Status, _
            .Active = source.Active, _
            .AllowModify = source.AllowModify, _
            .StatusDescription = source.StatusDescription, _
            .StatusStyle1 = source.StatusStyle1, _
            .EffectiveFrom = source.EffectiveFrom, _
            .EffectiveTill = source.EffectiveTill, _
            .LogHistory = source.LogHistory _
        }

    End Function

    ''' <summary>
    ''' Writes the eighteen allergen members onto target and returns target, the refreshed record.
    ''' If ShouldBreak reports true or either argument is Nothing, target is unchanged and Nothing
    ''' is returned.
    ''' </summary>
    Public Shared Function Copy(source As AllergenDTO, target As AllergenDTO, ParamArray counter() As Integer) As AllergenDTO
        ' The counter is handled and checked before anything else, matching every other in-place
        ' overload in this class.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' Both references are required. Copy(a, Nothing) returns Nothing without reading any
        ' member of a.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If


        ' The assignments follow the one-argument initializer line for line.
        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        ' Translations and LocalizableProperties are assigned directly, so target ends up with the
        ' same values source holds for them.
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        target.LifeCycle = source.LifeCycle
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.StatusStyle1 = source.StatusStyle1
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.LogHistory = source.LogHistory

        ' The refreshed target goes back to the caller. Because this return comes after both
        ' guards, a non-Nothing result means all eighteen members were written.
        Return target

    End Function

End Class
