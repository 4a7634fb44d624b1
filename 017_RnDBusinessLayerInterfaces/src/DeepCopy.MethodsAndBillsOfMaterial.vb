' Duplicates method, protocol-cell sample-type and bill-of-material DTOs by assigning their
' properties one by one. Most types get two Copy overloads. The one-argument form builds a new
' instance and fills it from source. The other form takes an existing target plus a ParamArray
' counter, overwrites target's properties and returns that same target. The in-place forms run the
' counter through HandleCounter and ShouldBreak, and return Nothing when ShouldBreak is True,
' before they check for a null source or target. Apart from Sample in the one-argument method
' copies, every property is assigned directly, so any object a property refers to is shared
' between source and result rather than duplicated.
Partial Public Class DeepCopy

#Region "Copy"



#Region "MethodHeaderDTO"

    ''' <summary>
    ''' Overwrites target's properties with source's and hands back that same target instance, so
    ''' anyone already holding target sees the new values. MethodHeaderDTO only has this in-place
    ''' form here, with no one-argument overload that builds a fresh instance, so callers wanting a
    ''' separate object must create the target themselves first.
    ''' </summary>
    Public Shared Function Copy(source As Model.MethodHeaderDTO, target As Model.MethodHeaderDTO, ParamArray counter As Integer()) As Model.MethodHeaderDTO
        ' When the caller passes only source and target, ParamArray supplies a zero-length array.
        ' Whatever array HandleCounter returns replaces the caller's argument, and ShouldBreak
        ' inspects that replacement, not the original.
        counter = HandleCounter(counter)

        ' The break check comes before the null checks. When ShouldBreak returns True, the result
        ' is Nothing even for valid arguments, and target keeps its previous values untouched.
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        ' A missing source or target yields Nothing instead of an exception, and nothing is
        ' written. A Nothing result therefore means either this case or a break, never a partially
        ' filled target.
        If ((source Is Nothing) OrElse (target Is Nothing)) Then
            Return Nothing
        End If

        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.SampleId = source.SampleId
        ' Sample is assigned by reference here, not run through Copy. After this call, target and
        ' source point at the same Sample object whenever Sample holds a reference type.
        target.Sample = source.Sample
        target.ParameterGroup = source.ParameterGroup
        target.ParameterGroupNode = source.ParameterGroupNode
        target.Parameter = source.Parameter
        target.ParameterNode = source.ParameterNode
        target.MethodNode = source.MethodNode
        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Reanalysis = source.Reanalysis
        target.ReanalysisAllowed = source.ReanalysisAllowed
        target.Description = source.Description
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.StatusStyle1 = source.StatusStyle1
        target.Unit = source.Unit
        target.Format = source.Format
        target.ValueF = source.ValueF
        target.ValueS = source.ValueS
        target.Version = source.Version
        target.IsResultEditable = source.IsResultEditable
        target.Equipment = source.Equipment
        target.EquipmentVersion = source.EquipmentVersion
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.ConfirmComplete = source.ConfirmComplete
        target.AutoCreateMethodCells = source.AutoCreateMethodCells
        target.ManuallyEntered = source.ManuallyEntered
        target.IsMethodCellsGenerated = source.IsMethodCellsGenerated
        target.Completed = source.Completed
        target.SampleShortDescription = source.SampleShortDescription
        target.Comment = source.Comment
        target.ManuallyAdded = source.ManuallyAdded
        target.AllowAdd = source.AllowAdd
        target.Calibration = source.Calibration
        target.AutoRecalculate = source.AutoRecalculate
        target.LogHistory = source.LogHistory
        target.AssignDate = source.AssignDate
        target.AssignedBy = source.AssignedBy
        target.AssignedByUsername = source.AssignedByUsername
        target.Executor = source.Executor
        target.PlannedExecutor = source.PlannedExecutor
        target.ExecutorUsername = source.ExecutorUsername
        target.PlannedExecutorUsername = source.PlannedExecutorUsername
        target.TransactionId = source.TransactionId
        target.MtEffectiveDateTime = source.MtEffectiveDateTime
        target.LastComment = source.LastComment
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ObjectType = source.ObjectType
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.Active = source.Active
        target.Status = source.Status
        ' The returned value is the caller's own target object, not a new one. Comparing the
        ' result with Nothing is the only way to tell whether the copy ran.
        Return target
    End Function

#End Region

#Region "MethodFullDTO"

    ''' <summary>
    ''' Creates a new MethodFullDTO and fills it from source. The result is a distinct object, but
    ''' only Sample receives its own copy. Every other property is taken over exactly as source
    ''' holds it.
    ''' </summary>
    Public Shared Function Copy(source As Model.MethodFullDTO) As Model.MethodFullDTO
        ' A null source gives Nothing. This overload takes no counter and makes no ShouldBreak
        ' check, so nothing limits or records how deep copying goes on this path.
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim shallow = New Model.MethodFullDTO()
        shallow.AllowModify = source.AllowModify
        shallow.AccessRight = source.AccessRight
        shallow.SampleId = source.SampleId
        ' Sample is the one property routed through Copy. Overload resolution picks the
        ' one-argument Copy for Sample's declared type, so this assignment does not simply reuse
        ' source's Sample reference as the in-place overloads do.
        shallow.Sample = Copy(source.Sample)
        shallow.ParameterGroup = source.ParameterGroup
        shallow.ParameterGroupNode = source.ParameterGroupNode
        shallow.Parameter = source.Parameter
        shallow.ParameterNode = source.ParameterNode
        shallow.MethodNode = source.MethodNode
        shallow.ID = source.ID
        shallow.ShortDescription = source.ShortDescription
        shallow.Reanalysis = source.Reanalysis
        shallow.ReanalysisAllowed = source.ReanalysisAllowed
        shallow.Description = source.Description
        shallow.ExecutionStartDate = source.ExecutionStartDate
        shallow.ExecutionEndDate = source.ExecutionEndDate
        shallow.StatusStyle1 = source.StatusStyle1
        shallow.Unit = source.Unit
        shallow.Format = source.Format
        shallow.ValueF = source.ValueF
        shallow.ValueS = source.ValueS
        shallow.Version = source.Version
        shallow.IsResultEditable = source.IsResultEditable
        shallow.Equipment = source.Equipment
        shallow.EquipmentVersion = source.EquipmentVersion
        shallow.LifeCycle = source.LifeCycle
        shallow.LifecycleVersion = source.LifecycleVersion
        shallow.LifeCycleDescription = source.LifeCycleDescription
        shallow.ConfirmComplete = source.ConfirmComplete
        shallow.AutoCreateMethodCells = source.AutoCreateMethodCells
        shallow.ManuallyEntered = source.ManuallyEntered
        shallow.IsMethodCellsGenerated = source.IsMethodCellsGenerated
        shallow.Completed = source.Completed
        shallow.SampleShortDescription = source.SampleShortDescription
        shallow.Comment = source.Comment
        shallow.ManuallyAdded = source.ManuallyAdded
        shallow.AllowAdd = source.AllowAdd
        shallow.Calibration = source.Calibration
        shallow.AutoRecalculate = source.AutoRecalculate
        shallow.LogHistory = source.LogHistory
        shallow.AssignDate = source.AssignDate
        shallow.AssignedBy = source.AssignedBy
        shallow.AssignedByUsername = source.AssignedByUsername
        shallow.Executor = source.Executor
        shallow.PlannedExecutor = source.PlannedExecutor
        shallow.ExecutorUsername = source.ExecutorUsername
        shallow.PlannedExecutorUsername = source.PlannedExecutorUsername
        shallow.TransactionId = source.TransactionId
        shallow.MtEffectiveDateTime = source.MtEffectiveDateTime
        shallow.LastComment = source.LastComment
        shallow.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        shallow.ObjectType = source.ObjectType
        shallow.AllowModify = source.AllowModify
        shallow.StatusDescription = source.StatusDescription
        shallow.Active = source.Active
        shallow.Status = source.Status
        ' Attributes, MethodCells, LookUpValues and AccessRights are assigned directly. If they
        ' hold collections, the new object and source share them, so adding or removing items
        ' through either one shows up in the other.
        shallow.Attributes = source.Attributes
        shallow.MethodCells = source.MethodCells
        shallow.LookUpValues = source.LookUpValues
        shallow.AccessRights = source.AccessRights
        ' CompetenceCertified, TrainingMode and HasSOP, along with the four properties just above,
        ' are set only by the full and worklist copies. The MethodHeaderDTO overload never assigns
        ' them.
        shallow.CompetenceCertified = source.CompetenceCertified
        shallow.TrainingMode = source.TrainingMode
        shallow.HasSOP = source.HasSOP
        Return shallow
    End Function

    ''' <summary>
    ''' Same contract as the MethodHeaderDTO in-place copy. The counter goes through HandleCounter
    ''' and ShouldBreak, a break or a null argument returns Nothing, and otherwise target is
    ''' overwritten and returned. This overload also covers the extra full-method properties.
    ''' </summary>
    Public Shared Function Copy(source As Model.MethodFullDTO, target As Model.MethodFullDTO, ParamArray counter As Integer()) As Model.MethodFullDTO
        ' The counter is replaced by HandleCounter's result before the break check, as in every
        ' in-place overload here. With no counter arguments, the starting array is zero-length.
        counter = HandleCounter(counter)

        ' A True from ShouldBreak ends the call with Nothing before any property is touched.
        ' Target then still holds whatever it had before the call.
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If ((source Is Nothing) OrElse (target Is Nothing)) Then
            Return Nothing
        End If

        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.SampleId = source.SampleId
        ' Unlike the one-argument MethodFullDTO overload, Sample is shared with source here rather
        ' than copied. Switching a caller from one overload to the other changes whether later
        ' edits to the Sample appear on both objects.
        target.Sample = source.Sample
        target.ParameterGroup = source.ParameterGroup
        target.ParameterGroupNode = source.ParameterGroupNode
        target.Parameter = source.Parameter
        target.ParameterNode = source.ParameterNode
        target.MethodNode = source.MethodNode
        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Reanalysis = source.Reanalysis
        target.ReanalysisAllowed = source.ReanalysisAllowed
        target.Description = source.Description
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.StatusStyle1 = source.StatusStyle1
        target.Unit = source.Unit
        target.Format = source.Format
        target.ValueF = source.ValueF
        target.ValueS = source.ValueS
        target.Version = source.Version
        target.IsResultEditable = source.IsResultEditable
        target.Equipment = source.Equipment
        target.EquipmentVersion = source.EquipmentVersion
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.ConfirmComplete = source.ConfirmComplete
        target.AutoCreateMethodCells = source.AutoCreateMethodCells
        target.ManuallyEntered = source.ManuallyEntered
        target.IsMethodCellsGenerated = source.IsMethodCellsGenerated
        target.Completed = source.Completed
        target.SampleShortDescription = source.SampleShortDescription
        target.Comment = source.Comment
        target.ManuallyAdded = source.ManuallyAdded
        target.AllowAdd = source.AllowAdd
        target.Calibration = source.Calibration
        target.AutoRecalculate = source.AutoRecalculate
        target.LogHistory = source.LogHistory
        target.AssignDate = source.AssignDate
        target.AssignedBy = source.AssignedBy
        target.AssignedByUsername = source.AssignedByUsername
        target.Executor = source.Executor
        target.PlannedExecutor = source.PlannedExecutor
        target.ExecutorUsername = source.ExecutorUsername
        target.PlannedExecutorUsername = source.PlannedExecutorUsername
        target.TransactionId = source.TransactionId
        target.MtEffectiveDateTime = source.MtEffectiveDateTime
        target.LastComment = source.LastComment
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ObjectType = source.ObjectType
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.Active = source.Active
        target.Status = source.Status
        ' Target's previous Attributes, MethodCells, LookUpValues and AccessRights are replaced
        ' outright by source's values, not merged. Anything that existed only on target's side is
        ' no longer reachable through target afterwards.
        target.Attributes = source.Attributes
        target.MethodCells = source.MethodCells
        target.LookUpValues = source.LookUpValues
        target.AccessRights = source.AccessRights
        target.CompetenceCertified = source.CompetenceCertified
        target.TrainingMode = source.TrainingMode
        target.HasSOP = source.HasSOP
        Return target
    End Function

#End Region

#Region "WorklistMethodDTO"

    ''' <summary>
    ''' Mirrors the one-argument MethodFullDTO copy property for property and adds
    ''' ShouldSaveChanges, which only the worklist overloads set. It returns a new instance, or
    ''' Nothing for a null source.
    ''' </summary>
    Public Shared Function Copy(source As Model.WorklistMethodDTO) As Model.WorklistMethodDTO
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim shallow = New Model.WorklistMethodDTO()
        shallow.AllowModify = source.AllowModify
        shallow.AccessRight = source.AccessRight
        shallow.SampleId = source.SampleId
        ' As in the full-method copy, Sample goes through the matching one-argument Copy overload
        ' instead of being shared with source.
        shallow.Sample = Copy(source.Sample)
        shallow.ParameterGroup = source.ParameterGroup
        shallow.ParameterGroupNode = source.ParameterGroupNode
        shallow.Parameter = source.Parameter
        shallow.ParameterNode = source.ParameterNode
        shallow.MethodNode = source.MethodNode
        shallow.ID = source.ID
        shallow.ShortDescription = source.ShortDescription
        shallow.Reanalysis = source.Reanalysis
        shallow.ReanalysisAllowed = source.ReanalysisAllowed
        shallow.Description = source.Description
        shallow.ExecutionStartDate = source.ExecutionStartDate
        shallow.ExecutionEndDate = source.ExecutionEndDate
        shallow.StatusStyle1 = source.StatusStyle1
        shallow.Unit = source.Unit
        shallow.Format = source.Format
        shallow.ValueF = source.ValueF
        shallow.ValueS = source.ValueS
        shallow.Version = source.Version
        shallow.IsResultEditable = source.IsResultEditable
        shallow.Equipment = source.Equipment
        shallow.EquipmentVersion = source.EquipmentVersion
        shallow.LifeCycle = source.LifeCycle
        shallow.LifecycleVersion = source.LifecycleVersion
        shallow.LifeCycleDescription = source.LifeCycleDescription
        shallow.ConfirmComplete = source.ConfirmComplete
        shallow.AutoCreateMethodCells = source.AutoCreateMethodCells
        shallow.ManuallyEntered = source.ManuallyEntered
        shallow.IsMethodCellsGenerated = source.IsMethodCellsGenerated
        shallow.Completed = source.Completed
        shallow.SampleShortDescription = source.SampleShortDescription
        shallow.Comment = source.Comment
        shallow.ManuallyAdded = source.ManuallyAdded
        shallow.AllowAdd = source.AllowAdd
        shallow.Calibration = source.Calibration
        shallow.AutoRecalculate = source.AutoRecalculate
        shallow.LogHistory = source.LogHistory
        shallow.AssignDate = source.AssignDate
        shallow.AssignedBy = source.AssignedBy
        shallow.AssignedByUsername = source.AssignedByUsername
        shallow.Executor = source.Executor
        shallow.PlannedExecutor = source.PlannedExecutor
        shallow.ExecutorUsername = source.ExecutorUsername
        shallow.PlannedExecutorUsername = source.PlannedExecutorUsername
        shallow.TransactionId = source.TransactionId
        shallow.MtEffectiveDateTime = source.MtEffectiveDateTime
        shallow.LastComment = source.LastComment
        shallow.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        shallow.ObjectType = source.ObjectType
        shallow.AllowModify = source.AllowModify
        shallow.StatusDescription = source.StatusDescription
        shallow.Active = source.Active
        shallow.Status = source.Status
        ' These four properties are taken over directly. The new worklist object and source
        ' therefore refer to the same objects through them.
        shallow.Attributes = source.Attributes
        shallow.MethodCells = source.MethodCells
        shallow.LookUpValues = source.LookUpValues
        shallow.AccessRights = source.AccessRights
        shallow.CompetenceCertified = source.CompetenceCertified
        shallow.TrainingMode = source.TrainingMode
        shallow.HasSOP = source.HasSOP
        ' ShouldSaveChanges is carried over from source. The copy keeps source's flag value
        ' instead of the type's default.
        shallow.ShouldSaveChanges = source.ShouldSaveChanges
        Return shallow
    End Function

    ''' <summary>
    ''' In-place worklist copy following the same counter, break and null rules as the other
    ''' in-place overloads. Target ends up equal to source property by property, including
    ''' ShouldSaveChanges, and is returned itself.
    ''' </summary>
    Public Shared Function Copy(source As Model.WorklistMethodDTO, target As Model.WorklistMethodDTO, ParamArray counter As Integer()) As Model.WorklistMethodDTO
        counter = HandleCounter(counter)

        ' When ShouldBreak is True, Nothing is returned and target, including its
        ' ShouldSaveChanges value, stays as it was.
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If ((source Is Nothing) OrElse (target Is Nothing)) Then
            Return Nothing
        End If

        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.SampleId = source.SampleId
        ' Sample is shared by reference here, whereas the one-argument worklist overload copies it
        ' through Copy.
        target.Sample = source.Sample
        target.ParameterGroup = source.ParameterGroup
        target.ParameterGroupNode = source.ParameterGroupNode
        target.Parameter = source.Parameter
        target.ParameterNode = source.ParameterNode
        target.MethodNode = source.MethodNode
        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Reanalysis = source.Reanalysis
        target.ReanalysisAllowed = source.ReanalysisAllowed
        target.Description = source.Description
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.StatusStyle1 = source.StatusStyle1
        target.Unit = source.Unit
        target.Format = source.Format
        target.ValueF = source.ValueF
        target.ValueS = source.ValueS
        target.Version = source.Version
        target.IsResultEditable = source.IsResultEditable
        target.Equipment = source.Equipment
        target.EquipmentVersion = source.EquipmentVersion
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.ConfirmComplete = source.ConfirmComplete
        target.AutoCreateMethodCells = source.AutoCreateMethodCells
        target.ManuallyEntered = source.ManuallyEntered
        target.IsMethodCellsGenerated = source.IsMethodCellsGenerated
        target.Completed = source.Completed
        target.SampleShortDescription = source.SampleShortDescription
        target.Comment = source.Comment
        target.ManuallyAdded = source.ManuallyAdded
        target.AllowAdd = source.AllowAdd
        target.Calibration = source.Calibration
        target.AutoRecalculate = source.AutoRecalculate
        target.LogHistory = source.LogHistory
        target.AssignDate = source.AssignDate
        target.AssignedBy = source.AssignedBy
        target.AssignedByUsername = source.AssignedByUsername
        target.Executor = source.Executor
        target.PlannedExecutor = source.PlannedExecutor
        target.ExecutorUsername = source.ExecutorUsername
        target.PlannedExecutorUsername = source.PlannedExecutorUsername
        target.TransactionId = source.TransactionId
        target.MtEffectiveDateTime = source.MtEffectiveDateTime
        target.LastComment = source.LastComment
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ObjectType = source.ObjectType
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.Active = source.Active
        target.Status = source.Status
        ' Attributes, MethodCells, LookUpValues and AccessRights on target are replaced with
        ' source's values, not merged. Target then shares whatever objects these hold with source.
        target.Attributes = source.Attributes
        target.MethodCells = source.MethodCells
        target.LookUpValues = source.LookUpValues
        target.AccessRights = source.AccessRights
        target.CompetenceCertified = source.CompetenceCertified
        target.TrainingMode = source.TrainingMode
        target.HasSOP = source.HasSOP
        ' ShouldSaveChanges overwrites target's flag, so a target that had its own pending value
        ' takes source's instead.
        target.ShouldSaveChanges = source.ShouldSaveChanges
        Return target
    End Function

#End Region

#Region "ProtocolCellSampleTypeHeaderDTO"

    ''' <summary>
    ''' Builds a new ProtocolCellSampleTypeHeaderDTO from fifteen directly assigned properties. No
    ''' property passes through Copy, so the new instance differs from source only in identity, not
    ''' in what its properties refer to.
    ''' </summary>
    Public Shared Function Copy(source As Model.ProtocolCellSampleTypeHeaderDTO) As Model.ProtocolCellSampleTypeHeaderDTO
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim shallow = New Model.ProtocolCellSampleTypeHeaderDTO()
        shallow.Protocol = source.Protocol
        shallow.Version = source.Version
        shallow.SampleType = source.SampleType
        shallow.SampleTypeVersion = source.SampleTypeVersion
        ' ProtocolRow, ProtocolColumn and Sequence are copied independently. Nothing here checks
        ' that they are consistent with each other or unique, so the copy keeps the same position
        ' values as source.
        shallow.ProtocolRow = source.ProtocolRow
        shallow.ProtocolColumn = source.ProtocolColumn
        shallow.Sequence = source.Sequence
        ' NumberOfPlannedSamples and MaximumNumberOfSamples are taken over as they are. No check
        ' relates the planned number to the maximum, so any mismatch in source reappears in the
        ' copy.
        shallow.NumberOfPlannedSamples = source.NumberOfPlannedSamples
        shallow.SampleLifeCycle = source.SampleLifeCycle
        shallow.SampleLifeCycleVersion = source.SampleLifeCycleVersion
        shallow.SampleCodeMask = source.SampleCodeMask
        shallow.AddStPp = source.AddStPp
        shallow.AddStIp = source.AddStIp
        shallow.MaximumNumberOfSamples = source.MaximumNumberOfSamples
        shallow.InheritAttribute = source.InheritAttribute
        Return shallow
    End Function

    ''' <summary>
    ''' In-place counterpart of the header copy. Counter handling and the break check come first,
    ''' then null checks, then the same fifteen assignments onto target, which is returned.
    ''' </summary>
    Public Shared Function Copy(source As Model.ProtocolCellSampleTypeHeaderDTO, target As Model.ProtocolCellSampleTypeHeaderDTO, ParamArray counter As Integer()) As Model.ProtocolCellSampleTypeHeaderDTO
        counter = HandleCounter(counter)

        ' A break returns Nothing without writing anything, so target keeps its prior sample-type
        ' values.
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If ((source Is Nothing) OrElse (target Is Nothing)) Then
            Return Nothing
        End If

        target.Protocol = source.Protocol
        target.Version = source.Version
        target.SampleType = source.SampleType
        target.SampleTypeVersion = source.SampleTypeVersion
        target.ProtocolRow = source.ProtocolRow
        target.ProtocolColumn = source.ProtocolColumn
        target.Sequence = source.Sequence
        target.NumberOfPlannedSamples = source.NumberOfPlannedSamples
        target.SampleLifeCycle = source.SampleLifeCycle
        target.SampleLifeCycleVersion = source.SampleLifeCycleVersion
        target.SampleCodeMask = source.SampleCodeMask
        target.AddStPp = source.AddStPp
        target.AddStIp = source.AddStIp
        target.MaximumNumberOfSamples = source.MaximumNumberOfSamples
        target.InheritAttribute = source.InheritAttribute
        Return target
    End Function

#End Region

#Region "ProtocolCellSampleTypeFullDTO"

    ''' <summary>
    ''' Builds a new ProtocolCellSampleTypeFullDTO. It copies the same fifteen properties as the
    ''' header form, in the same order, plus Attributes.
    ''' </summary>
    Public Shared Function Copy(source As Model.ProtocolCellSampleTypeFullDTO) As Model.ProtocolCellSampleTypeFullDTO
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim shallow = New Model.ProtocolCellSampleTypeFullDTO()
        shallow.Protocol = source.Protocol
        shallow.Version = source.Version
        shallow.SampleType = source.SampleType
        shallow.SampleTypeVersion = source.SampleTypeVersion
        shallow.ProtocolRow = source.ProtocolRow
        shallow.ProtocolColumn = source.ProtocolColumn
        shallow.Sequence = source.Sequence
        shallow.NumberOfPlannedSamples = source.NumberOfPlannedSamples
        shallow.SampleLifeCycle = source.SampleLifeCycle
        shallow.SampleLifeCycleVersion = source.SampleLifeCycleVersion
        shallow.SampleCodeMask = source.SampleCodeMask
        shallow.AddStPp = source.AddStPp
        shallow.AddStIp = source.AddStIp
        shallow.MaximumNumberOfSamples = source.MaximumNumberOfSamples
        shallow.InheritAttribute = source.InheritAttribute
        ' Attributes is the only property the full form adds over the header form. It is assigned
        ' directly, so the new object and source share whatever it holds.
        shallow.Attributes = source.Attributes
        Return shallow
    End Function

    ''' <summary>
    ''' In-place copy of the full sample-type form, with the usual counter, break and null handling
    ''' before any assignment.
    ''' </summary>
    Public Shared Function Copy(source As Model.ProtocolCellSampleTypeFullDTO, target As Model.ProtocolCellSampleTypeFullDTO, ParamArray counter As Integer()) As Model.ProtocolCellSampleTypeFullDTO
        counter = HandleCounter(counter)

        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If ((source Is Nothing) OrElse (target Is Nothing)) Then
            Return Nothing
        End If

        target.Protocol = source.Protocol
        target.Version = source.Version
        target.SampleType = source.SampleType
        target.SampleTypeVersion = source.SampleTypeVersion
        target.ProtocolRow = source.ProtocolRow
        target.ProtocolColumn = source.ProtocolColumn
        target.Sequence = source.Sequence
        target.NumberOfPlannedSamples = source.NumberOfPlannedSamples
        target.SampleLifeCycle = source.SampleLifeCycle
        target.SampleLifeCycleVersion = source.SampleLifeCycleVersion
        target.SampleCodeMask = source.SampleCodeMask
        target.AddStPp = source.AddStPp
        target.AddStIp = source.AddStIp
        target.MaximumNumberOfSamples = source.MaximumNumberOfSamples
        target.InheritAttribute = source.InheritAttribute
        ' Target's Attributes is replaced by source's, not merged, so after the call both objects
        ' refer to the same Attributes value.
        target.Attributes = source.Attributes
        Return target
    End Function

#End Region

#Region "BillOfMaterialFullDTO"

    ''' <summary>
    ''' Builds a new BillOfMaterialFullDTO by assigning every property directly. The first six
    ''' assignments are the same six properties BillOfMaterialHeaderKey holds, so a key taken from
    ''' the copy has the same values as one taken from source.
    ''' </summary>
    Public Shared Function Copy(source As Model.BillOfMaterialFullDTO) As Model.BillOfMaterialFullDTO
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim shallow = New Model.BillOfMaterialFullDTO()
        shallow.SP = source.SP
        shallow.SP_Version = source.SP_Version
        shallow.Alternative = source.Alternative
        shallow.Location = source.Location
        shallow.BomUsage = source.BomUsage
        shallow.ItemNumber = source.ItemNumber
        shallow.InfoCardNodeNumber = source.InfoCardNodeNumber
        shallow.InfoFieldNodeNumber = source.InfoFieldNodeNumber
        shallow.InfoCard = source.InfoCard
        shallow.InfoField = source.InfoField
        shallow.MaterialValue = source.MaterialValue
        shallow.Description = source.Description
        shallow.LocationDescription = source.LocationDescription
        shallow.BomUsageDescription = source.BomUsageDescription
        ' Each numeric quantity and its String counterpart are copied separately. Neither is
        ' recomputed from the other, so the copy keeps exactly the pair source had, even if the
        ' two disagree.
        shallow.BaseQuantity = source.BaseQuantity
        shallow.StringBaseQuantity = source.StringBaseQuantity
        shallow.Unit = source.Unit
        ' ConversionFactor and StringConversionFactor are also copied as two independent values,
        ' with no conversion applied between Unit and ToUnit here.
        shallow.ConversionFactor = source.ConversionFactor
        shallow.StringConversionFactor = source.StringConversionFactor
        shallow.ToUnit = source.ToUnit
        shallow.CalculationFlag = source.CalculationFlag
        shallow.MinQuantity = source.MinQuantity
        shallow.StringMinQuantity = source.StringMinQuantity
        shallow.MaxQuantity = source.MaxQuantity
        shallow.StringMaxQuantity = source.StringMaxQuantity
        shallow.PlannedEffectiveDate = source.PlannedEffectiveDate
        shallow.ConversionQuantity = source.ConversionQuantity
        shallow.StringConversionQuantity = source.StringConversionQuantity
        shallow.DefaultLayout = source.DefaultLayout
        shallow.DefaultLayoutVersion = source.DefaultLayoutVersion
        shallow.EnableEditing = source.EnableEditing
        shallow.AllowPlantInitialization = source.AllowPlantInitialization
        shallow.InitialPlant = source.InitialPlant
        shallow.GridHeight = source.GridHeight
        shallow.LogHistory = source.LogHistory
        shallow.Format = source.Format
        ' BomItems, BomHeaderLayout and GridLayout are assigned directly. The new bill of material
        ' and source share whatever objects these hold, so editing items through the copy also
        ' changes them for source.
        shallow.BomItems = source.BomItems
        shallow.BomHeaderLayout = source.BomHeaderLayout
        shallow.GridLayout = source.GridLayout
        Return shallow
    End Function

    ''' <summary>
    ''' In-place bill-of-material copy: counter through HandleCounter, Nothing on break or on a null
    ''' argument, otherwise every property is overwritten on target and target is returned.
    ''' </summary>
    Public Shared Function Copy(source As Model.BillOfMaterialFullDTO, target As Model.BillOfMaterialFullDTO, ParamArray counter As Integer()) As Model.BillOfMaterialFullDTO
        counter = HandleCounter(counter)

        ' On a break, target's key fields and quantities remain as they were, and the caller
        ' receives Nothing.
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If ((source Is Nothing) OrElse (target Is Nothing)) Then
            Return Nothing
        End If

        target.SP = source.SP
        target.SP_Version = source.SP_Version
        target.Alternative = source.Alternative
        target.Location = source.Location
        target.BomUsage = source.BomUsage
        target.ItemNumber = source.ItemNumber
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoFieldNodeNumber = source.InfoFieldNodeNumber
        target.InfoCard = source.InfoCard
        target.InfoField = source.InfoField
        target.MaterialValue = source.MaterialValue
        target.Description = source.Description
        target.LocationDescription = source.LocationDescription
        target.BomUsageDescription = source.BomUsageDescription
        ' As in the one-argument form, numeric and String quantity pairs are copied side by side
        ' with no re-derivation between them.
        target.BaseQuantity = source.BaseQuantity
        target.StringBaseQuantity = source.StringBaseQuantity
        target.Unit = source.Unit
        target.ConversionFactor = source.ConversionFactor
        target.StringConversionFactor = source.StringConversionFactor
        target.ToUnit = source.ToUnit
        target.CalculationFlag = source.CalculationFlag
        target.MinQuantity = source.MinQuantity
        target.StringMinQuantity = source.StringMinQuantity
        target.MaxQuantity = source.MaxQuantity
        target.StringMaxQuantity = source.StringMaxQuantity
        target.PlannedEffectiveDate = source.PlannedEffectiveDate
        target.ConversionQuantity = source.ConversionQuantity
        target.StringConversionQuantity = source.StringConversionQuantity
        target.DefaultLayout = source.DefaultLayout
        target.DefaultLayoutVersion = source.DefaultLayoutVersion
        target.EnableEditing = source.EnableEditing
        target.AllowPlantInitialization = source.AllowPlantInitialization
        target.InitialPlant = source.InitialPlant
        target.GridHeight = source.GridHeight
        target.LogHistory = source.LogHistory
        target.Format = source.Format
        ' Target's BomItems, BomHeaderLayout and GridLayout are replaced, not merged. Items that
        ' target held before and source lacks are no longer reachable through target.
        target.BomItems = source.BomItems
        target.BomHeaderLayout = source.BomHeaderLayout
        target.GridLayout = source.GridLayout
        Return target
    End Function

#End Region

#Region "BillOfMaterialHeaderKey"

    ''' <summary>
    ''' Builds a new BillOfMaterialHeaderKey from its six key properties. These are the same six the
    ''' full bill-of-material and explosion-parameter copies assign first.
    ''' </summary>
    Public Shared Function Copy(source As Model.BillOfMaterialHeaderKey) As Model.BillOfMaterialHeaderKey
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim shallow = New Model.BillOfMaterialHeaderKey()
        shallow.SP = source.SP
        shallow.SP_Version = source.SP_Version
        shallow.Alternative = source.Alternative
        shallow.Location = source.Location
        shallow.BomUsage = source.BomUsage
        shallow.ItemNumber = source.ItemNumber
        Return shallow
    End Function

    ''' <summary>
    ''' Overwrites all six key properties of an existing key with source's values and returns that
    ''' key. The usual counter, break and null checks run first.
    ''' </summary>
    Public Shared Function Copy(source As Model.BillOfMaterialHeaderKey, target As Model.BillOfMaterialHeaderKey, ParamArray counter As Integer()) As Model.BillOfMaterialHeaderKey
        counter = HandleCounter(counter)

        ' When ShouldBreak is True, the existing key is left unchanged and Nothing is returned.
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If ((source Is Nothing) OrElse (target Is Nothing)) Then
            Return Nothing
        End If

        target.SP = source.SP
        target.SP_Version = source.SP_Version
        target.Alternative = source.Alternative
        target.Location = source.Location
        target.BomUsage = source.BomUsage
        target.ItemNumber = source.ItemNumber
        Return target
    End Function

#End Region

#Region "BillOfMaterialExplosionParametersDTO"

    ''' <summary>
    ''' Builds a new BillOfMaterialExplosionParametersDTO from the six key properties plus
    ''' ExplosionDate, IsDevelopment, BaseQuantity and Unit. No in-place overload with a counter is
    ''' declared alongside it, so updating an existing instance means assigning these properties
    ''' directly.
    ''' </summary>
    Public Shared Function Copy(source As Model.BillOfMaterialExplosionParametersDTO) As Model.BillOfMaterialExplosionParametersDTO
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim shallow = New Model.BillOfMaterialExplosionParametersDTO()
        shallow.SP = source.SP
        shallow.SP_Version = source.SP_Version
        shallow.Alternative = source.Alternative
        shallow.Location = source.Location
        shallow.BomUsage = source.BomUsage
        shallow.ItemNumber = source.ItemNumber
        ' ExplosionDate, IsDevelopment, BaseQuantity and Unit are copied as they are. Unlike the
        ' full bill of material, this type has no String form of BaseQuantity to keep in step.
        shallow.ExplosionDate = source.ExplosionDate
        shallow.IsDevelopment = source.IsDevelopment
        shallow.BaseQuantity = source.BaseQuantity
        shallow.Unit = source.Unit
        Return shallow
    End Function

#End Region

#End Region

End Class
