' Copies user-profile DTOs at three levels of detail: full profiles, headers and bare
' identifications, each with a new-instance Copy and a source/target Copy. The full and header
' forms assign the same scalar values, and the full form also passes Attributes, Users, Tasks and
' Fars across directly. On a full profile, writes to AccessRight go through a DirectCast to
' UserProfileHeaderDTO, so they reach the member as the header type declares it. The source/target
' forms run the counter and break check before the null check, and they return target itself.
Partial Public Class DeepCopy

    ''' <summary>
    ''' Builds a new full profile from source, and a null source gives Nothing. Values are assigned
    ''' one by one, so order matters only where a property is set twice.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.UserProfileFullDTO) As Model.UserProfileFullDTO
        If source Is Nothing Then Return Nothing
        Dim result As New Model.UserProfileFullDTO()


        result.AllowModify = source.AllowModify
        ' In Visual Basic, member lookup follows the static type, so the cast sends this write to
        ' AccessRight as the header type declares it. If UserProfileFullDTO declares its own
        ' AccessRight, a plain result.AccessRight would set that one instead. The read of
        ' source.AccessRight has no cast and uses the full type's member.
        DirectCast(result, Model.UserProfileHeaderDTO).AccessRight = source.AccessRight
        result.ID = source.ID
        result.Version = source.Version
        result.EffectiveFrom = source.EffectiveFrom
        result.EffectiveTill = source.EffectiveTill
        result.Description = source.Description
        result.DescriptionDocument = source.DescriptionDocument
        result.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        result.ChangePassword = source.ChangePassword
        result.DefineMenu = source.DefineMenu
        result.ConfirmChangeStatus = source.ConfirmChangeStatus
        result.Language = source.Language
        result.LastComment = source.LastComment
        result.UserProfileClass = source.UserProfileClass
        result.LogHistory = source.LogHistory
        result.LifecycleVersion = source.LifecycleVersion
        result.StatusStyle1 = source.StatusStyle1
        ' AccessRight here, and AllowModify further down, are assigned a second time from the same
        ' source values, so the later write decides the final value.
        DirectCast(result, Model.UserProfileHeaderDTO).AccessRight = source.AccessRight
        result.ObjectType = source.ObjectType
        result.LifeCycle = source.LifeCycle
        result.Active = source.Active
        result.Status = source.Status
        result.StatusDescription = source.StatusDescription
        result.AllowModify = source.AllowModify
        ' Attributes, Users, Tasks and Fars are assigned directly rather than through other Copy
        ' overloads, so whatever source holds in them is handed over as it is.
        result.Attributes = source.Attributes
        result.Users = source.Users
        result.Tasks = source.Tasks
        result.Fars = source.Fars
        Return result
    End Function

    ''' <summary>
    ''' Overwrites target with the same values as the new-instance full copy and returns target. If
    ''' ShouldBreak reports true, or either argument is Nothing, it returns Nothing before any
    ''' write.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.UserProfileFullDTO, target As Model.UserProfileFullDTO, ByVal ParamArray counter As Integer()) As Model.UserProfileFullDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.AllowModify = source.AllowModify
        ' The cast is here for the same reason as in the new-instance copy: the write must reach
        ' the header type's AccessRight.
        DirectCast(target, Model.UserProfileHeaderDTO).AccessRight = source.AccessRight
        target.ID = source.ID
        target.Version = source.Version
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Description = source.Description
        target.DescriptionDocument = source.DescriptionDocument
        target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        target.ChangePassword = source.ChangePassword
        target.DefineMenu = source.DefineMenu
        target.ConfirmChangeStatus = source.ConfirmChangeStatus
        target.Language = source.Language
        target.LastComment = source.LastComment
        target.UserProfileClass = source.UserProfileClass
        target.LogHistory = source.LogHistory
        target.LifecycleVersion = source.LifecycleVersion
        target.StatusStyle1 = source.StatusStyle1
        DirectCast(target, Model.UserProfileHeaderDTO).AccessRight = source.AccessRight
        target.ObjectType = source.ObjectType
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify
        target.Attributes = source.Attributes
        target.Users = source.Users
        target.Tasks = source.Tasks
        target.Fars = source.Fars
        Return target
    End Function


    ''' <summary>
    ''' Builds a new header from source with the same scalar values as the full copy, minus the four
    ''' related collections. No cast is needed because result is already typed as
    ''' UserProfileHeaderDTO.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.UserProfileHeaderDTO) As Model.UserProfileHeaderDTO
        If source Is Nothing Then Return Nothing
        Dim result As New Model.UserProfileHeaderDTO()


        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight
        result.ID = source.ID
        result.Version = source.Version
        result.EffectiveFrom = source.EffectiveFrom
        result.EffectiveTill = source.EffectiveTill
        result.Description = source.Description
        result.DescriptionDocument = source.DescriptionDocument
        result.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        result.ChangePassword = source.ChangePassword
        result.DefineMenu = source.DefineMenu
        result.ConfirmChangeStatus = source.ConfirmChangeStatus
        result.Language = source.Language
        result.LastComment = source.LastComment
        result.UserProfileClass = source.UserProfileClass
        result.LogHistory = source.LogHistory
        result.LifecycleVersion = source.LifecycleVersion
        result.StatusStyle1 = source.StatusStyle1
        result.AccessRight = source.AccessRight
        result.ObjectType = source.ObjectType
        result.LifeCycle = source.LifeCycle
        result.Active = source.Active
        result.Status = source.Status
        result.StatusDescription = source.StatusDescription
        result.AllowModify = source.AllowModify
        Return result
    End Function

    ''' <summary>
    ''' Writes the header values onto an existing target and returns it. A break or a null argument
    ''' returns Nothing and leaves target untouched.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.UserProfileHeaderDTO, target As Model.UserProfileHeaderDTO, ByVal ParamArray counter As Integer()) As Model.UserProfileHeaderDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.Version = source.Version
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Description = source.Description
        target.DescriptionDocument = source.DescriptionDocument
        target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        target.ChangePassword = source.ChangePassword
        target.DefineMenu = source.DefineMenu
        target.ConfirmChangeStatus = source.ConfirmChangeStatus
        target.Language = source.Language
        target.LastComment = source.LastComment
        target.UserProfileClass = source.UserProfileClass
        target.LogHistory = source.LogHistory
        target.LifecycleVersion = source.LifecycleVersion
        target.StatusStyle1 = source.StatusStyle1
        target.AccessRight = source.AccessRight
        target.ObjectType = source.ObjectType
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify
        Return target
    End Function

    ''' <summary>
    ''' Copies only ID, Version and Description into a new identification object, and null input
    ''' gives Nothing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.UserProfileIdentificationDTO) As Model.UserProfileIdentificationDTO
        If source Is Nothing Then Return Nothing
        Dim result As New Model.UserProfileIdentificationDTO()

        result.ID = source.ID
        result.Version = source.Version
        result.Description = source.Description
        Return result
    End Function

    ''' <summary>
    ''' Writes the three identifying values onto target after the counter and null checks, and
    ''' returns target.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.UserProfileIdentificationDTO, target As Model.UserProfileIdentificationDTO, ByVal ParamArray counter As Integer()) As Model.UserProfileIdentificationDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.ID = source.ID
        target.Version = source.Version
        target.Description = source.Description
        Return target
    End Function
End Class
