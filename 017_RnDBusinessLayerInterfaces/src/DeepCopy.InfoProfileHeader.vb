Option Explicit On 
Option Strict On


Partial Public Class DeepCopy

    ''' <summary>
    ''' Builds a new info profile header. Window size, visibility and step fields are carried
    ''' over along with the lifecycle and status fields. Nothing in gives Nothing out.
    ''' </summary>
    Public Shared Function Copy(ByVal source As InfoProfileHeaderDTO) As InfoProfileHeaderDTO
        ' A null source returns Nothing before any object is created. This overload takes no
        ' counter, so it has no depth check.
        If source Is Nothing Then Return Nothing
        ' The copy is built on a fresh instance, so source is only read. Each member is assigned
        ' as a single value, and no other Copy overload is called for any of them.
        Dim newTarget As New InfoProfileHeaderDTO

        newTarget.AllowModify = source.AllowModify
        newTarget.AccessRight = source.AccessRight
        newTarget.ID = source.ID
        newTarget.ObjectVersion = source.ObjectVersion
        ' EffectiveFrom and EffectiveTill are copied separately, and this method does not compare
        ' them.
        newTarget.EffectiveFrom = source.EffectiveFrom
        newTarget.EffectiveTill = source.EffectiveTill
        newTarget.Description = source.Description
        ' WinSizeX and WinSizeY are copied as given, with no range check here.
        newTarget.WinSizeX = source.WinSizeX
        newTarget.WinSizeY = source.WinSizeY
        newTarget.IsProtected = source.IsProtected
        newTarget.IsHidden = source.IsHidden
        newTarget.IsTemplate = source.IsTemplate
        newTarget.InfoProfileClass = source.InfoProfileClass
        newTarget.LogHistory = source.LogHistory
        newTarget.LifeCycle = source.LifeCycle
        newTarget.LifecycleVersion = source.LifecycleVersion
        newTarget.LifeCycleDescription = source.LifeCycleDescription
        newTarget.StatusStyle1 = source.StatusStyle1
        newTarget.Sequence = source.Sequence
        newTarget.IsCurrent = source.IsCurrent
        newTarget.SampleLifeCycleID = source.SampleLifeCycleID
        newTarget.ShortDescription = source.ShortDescription
        newTarget.InheritAttribute = source.InheritAttribute
        newTarget.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        newTarget.ImageLink = source.ImageLink
        newTarget.LastComment = source.LastComment
        newTarget.DisplayTitle = source.DisplayTitle
        newTarget.StepStatus = source.StepStatus
        newTarget.StatusDescription = source.StatusDescription
        newTarget.Status = source.Status
        newTarget.Active = source.Active
        newTarget.AllowModify = source.AllowModify
        newTarget.UNIQUE_ID = source.UNIQUE_ID

        ' The caller receives the new instance, and source is unchanged.
        Return newTarget
    End Function


    ''' <summary>
    ''' Writes the same fields onto target. The counter is checked before the arguments, so past
    ''' the depth limit target keeps its values even when source is set.
    ''' </summary>
    Public Shared Function Copy(ByVal source As InfoProfileHeaderDTO, ByVal target As InfoProfileHeaderDTO, ByVal ParamArray counter() As Integer) As InfoProfileHeaderDTO
        ' When the caller leaves out counter, Visual Basic passes an empty array, not Nothing.
        ' ShouldBreak reads the array that HandleCounter returns, so these two lines must stay in
        ' this order.
        counter = HandleCounter(counter)
        ' When the break test succeeds, Nothing comes back just as it does for a null argument.
        ' The return value alone does not show which case happened.
        If ShouldBreak(counter) Then Return Nothing
        ' If either argument is Nothing, the method returns before the first assignment, so target
        ' keeps all its values.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        ' Keep this list in step with the new-instance overload above; a field added to only
        ' one of them makes the two copies differ.
        target.AllowModify = source.AllowModify
        ' The assignments are not atomic. If a setter throws partway through, target keeps the
        ' members already written and the rest stay unchanged.
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Description = source.Description
        target.WinSizeX = source.WinSizeX
        target.WinSizeY = source.WinSizeY
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.IsTemplate = source.IsTemplate
        target.InfoProfileClass = source.InfoProfileClass
        target.LogHistory = source.LogHistory
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.StatusStyle1 = source.StatusStyle1
        target.Sequence = source.Sequence
        target.IsCurrent = source.IsCurrent
        target.SampleLifeCycleID = source.SampleLifeCycleID
        target.ShortDescription = source.ShortDescription
        target.InheritAttribute = source.InheritAttribute
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ImageLink = source.ImageLink
        target.LastComment = source.LastComment
        target.DisplayTitle = source.DisplayTitle
        target.StepStatus = source.StepStatus
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID

        ' The caller gets back the same target it passed in. Returning it lets callers use the
        ' result directly or ignore it.
        Return target
    End Function

End Class
