Imports System.Linq.Expressions
Imports efm = RnD.Model.EF
Imports bli = RnD.BusinessLayer.Interfaces

Namespace Common

    ''' <summary>
    ''' The CustomMapper members that map to and from the business layer's stubs (info card, info
    ''' field, method, method cell and its output, parameter, parameter group, plate and sample
    ''' stubs), and a formulation favourite's compare row.
    ''' </summary>
    Partial Public Class CustomMapper

        ''' <summary>
        ''' Copies an info card DTO onto a stub that already exists and returns that same stub. No
        ''' stub is created here, so a Nothing aTarget throws NullReferenceException at the first
        ''' assignment. The generic Map and the list Map pass Nothing as the target when they want a
        ''' new object. They reach this overload through FindMap whenever the source is an
        ''' InfoCardFullDTO and the requested target type fits InfoCardStub, so those callers must
        ''' hand in a real stub.
        ''' </summary>
        Public Shared Function Map(aSource As bli.Model.InfoCardFullDTO, aTarget As Global.RnD.BusinessLayer.EF.Stubs.InfoCardStub) As Global.RnD.BusinessLayer.EF.Stubs.InfoCardStub
            ' GetValueOrDefault turns a DTO ID with no value into its type's default. An empty ID
            ' and an ID that already equals that default therefore arrive in the stub as the same
            ' value.
            aTarget.ID = aSource.ID.GetValueOrDefault()
            ' All the remaining members are copied as they stand, with no conversion or check, so
            ' each stub property takes exactly what the DTO holds, Nothing included where both
            ' sides allow it.
            aTarget.InfoProfileVersion = aSource.InfoProfileVersion
            aTarget.Description = aSource.Description
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.IsProtected = aSource.IsProtected
            aTarget.IsHidden = aSource.IsHidden
            aTarget.IsManuallyAdded = aSource.IsManuallyAdded
            aTarget.NextInfoField = aSource.NextInfoField
            aTarget.InfoCardClass = aSource.InfoCardClass
            aTarget.ImageLink = aSource.ImageLink
            aTarget.LogHistory = aSource.LogHistory
            aTarget.Status = aSource.Status
            aTarget.AllowModify = aSource.AllowModify
            aTarget.FrequencyType = aSource.FrequencyType
            aTarget.DisplayTitle = aSource.DisplayTitle
            aTarget.ExecutionStartDate = aSource.ExecutionStartDate
            aTarget.ExecutionEndDate = aSource.ExecutionEndDate
            aTarget.StepStatus = aSource.StepStatus
            Return aTarget
        End Function

        ''' <summary>
        ''' Makes the same assignments, in the same order, as the InfoCardFullDTO overload above.
        ''' FindMap chooses between the two by the source parameter. When the run-time source fits
        ''' only one of them, that one runs. When it fits both, IsAsSpecific keeps the overload
        ''' whose parameter types are assignable to the other's. Keep the two member lists in step
        ''' so that a card gives the same stub whichever overload is picked. The target must again
        ''' be a real stub.
        ''' </summary>
        Public Shared Function Map(aSource As bli.Model.InfoCardHeaderDTO, aTarget As Global.RnD.BusinessLayer.EF.Stubs.InfoCardStub) As Global.RnD.BusinessLayer.EF.Stubs.InfoCardStub
            ' An ID with no value falls to the default here too, as in the full-DTO overload.
            aTarget.ID = aSource.ID.GetValueOrDefault()
            aTarget.InfoProfileVersion = aSource.InfoProfileVersion
            aTarget.Description = aSource.Description
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.IsProtected = aSource.IsProtected
            aTarget.IsHidden = aSource.IsHidden
            aTarget.IsManuallyAdded = aSource.IsManuallyAdded
            aTarget.NextInfoField = aSource.NextInfoField
            aTarget.InfoCardClass = aSource.InfoCardClass
            aTarget.ImageLink = aSource.ImageLink
            aTarget.LogHistory = aSource.LogHistory
            aTarget.Status = aSource.Status
            aTarget.AllowModify = aSource.AllowModify
            aTarget.FrequencyType = aSource.FrequencyType
            aTarget.DisplayTitle = aSource.DisplayTitle
            aTarget.ExecutionStartDate = aSource.ExecutionStartDate
            aTarget.ExecutionEndDate = aSource.ExecutionEndDate
            aTarget.StepStatus = aSource.StepStatus
            Return aTarget
        End Function

        ''' <summary>
        ''' Fills an existing info field stub from an InfoFieldDTO and returns it. Five key members
        ''' are nullable on the DTO side and are flattened here with GetValueOrDefault: parent id,
        ''' parent version, info card, info card node and info field node. The rest are copied
        ''' unchanged. A Nothing target throws, as in the info card overloads.
        ''' </summary>
        Public Shared Function Map(aSource As bli.Model.InfoFieldDTO, aTarget As Global.RnD.BusinessLayer.EF.Stubs.InfoFieldStub) As Global.RnD.BusinessLayer.EF.Stubs.InfoFieldStub
            ' Each of the five key parts falls back to its default on its own. For example, a DTO
            ' with ParentId Nothing and ParentVersion 3 gives a stub with the default ParentId and
            ' version 3. A partly filled key therefore produces a stub key with defaults in the
            ' gaps, not an error.
            aTarget.ParentId = aSource.ParentId.GetValueOrDefault()
            aTarget.ParentVersion = aSource.ParentVersion.GetValueOrDefault()
            aTarget.InfoCard = aSource.InfoCard.GetValueOrDefault()
            aTarget.InfoCardNodeNumber = aSource.InfoCardNodeNumber.GetValueOrDefault()
            aTarget.InfoFieldNodeNumber = aSource.InfoFieldNodeNumber.GetValueOrDefault()
            ' From here on, members are copied unchanged. None of the DTO overloads sets
            ' LookUpPtrIe, IsActive or LifeCycleVersion on the stub. The stub-to-entity overloads
            ' further down read those three from whatever the stub already held.
            aTarget.PositionX = aSource.PositionX
            aTarget.PositionY = aSource.PositionY
            aTarget.IsProtected = aSource.IsProtected
            aTarget.IsMandatory = aSource.IsMandatory
            aTarget.IsHidden = aSource.IsHidden
            aTarget.DisplayTitle = aSource.DisplayTitle
            aTarget.DisplayLength = aSource.DisplayLength
            aTarget.DisplayType = aSource.DisplayType
            aTarget.DisplayRows = aSource.DisplayRows
            aTarget.InfoFieldClass = aSource.InfoFieldClass
            aTarget.LogHistory = aSource.LogHistory
            aTarget.AllowModify = aSource.AllowModify
            aTarget.LifeCycle = aSource.LifeCycle
            aTarget.Status = aSource.Status
            aTarget.InfoFieldValue = aSource.InfoFieldValue
            aTarget.InfoFieldValueF = aSource.InfoFieldValueF
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.CommentRequired = aSource.CommentRequired
            aTarget.Comment = aSource.Comment
            aTarget.Identifier = aSource.Identifier
            Return aTarget
        End Function

        ''' <summary>
        ''' Makes the same assignments as the InfoFieldDTO overload, key defaulting included, for
        ''' the full DTO. If one DTO type derives from the other, FindMap prefers the overload whose
        ''' source parameter is the narrower type. Keep the two in step.
        ''' </summary>
        Public Shared Function Map(aSource As bli.Model.InfoFieldFullDTO, aTarget As Global.RnD.BusinessLayer.EF.Stubs.InfoFieldStub) As Global.RnD.BusinessLayer.EF.Stubs.InfoFieldStub
            aTarget.ParentId = aSource.ParentId.GetValueOrDefault()
            aTarget.ParentVersion = aSource.ParentVersion.GetValueOrDefault()
            aTarget.InfoCard = aSource.InfoCard.GetValueOrDefault()
            aTarget.InfoCardNodeNumber = aSource.InfoCardNodeNumber.GetValueOrDefault()
            aTarget.InfoFieldNodeNumber = aSource.InfoFieldNodeNumber.GetValueOrDefault()
            aTarget.PositionX = aSource.PositionX
            aTarget.PositionY = aSource.PositionY
            aTarget.IsProtected = aSource.IsProtected
            aTarget.IsMandatory = aSource.IsMandatory
            aTarget.IsHidden = aSource.IsHidden
            aTarget.DisplayTitle = aSource.DisplayTitle
            aTarget.DisplayLength = aSource.DisplayLength
            aTarget.DisplayType = aSource.DisplayType
            aTarget.DisplayRows = aSource.DisplayRows
            aTarget.InfoFieldClass = aSource.InfoFieldClass
            aTarget.LogHistory = aSource.LogHistory
            aTarget.AllowModify = aSource.AllowModify
            aTarget.LifeCycle = aSource.LifeCycle
            aTarget.Status = aSource.Status
            aTarget.InfoFieldValue = aSource.InfoFieldValue
            aTarget.InfoFieldValueF = aSource.InfoFieldValueF
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.CommentRequired = aSource.CommentRequired
            aTarget.Comment = aSource.Comment
            aTarget.Identifier = aSource.Identifier
            Return aTarget
        End Function

        ''' <summary>
        ''' Turns a stub back into an InfoFieldDTO, creating the DTO when aTarget is Nothing. That
        ''' makes this overload usable by the generic and list Map without a target. The keys are
        ''' copied straight from the stub. A DTO key that started as Nothing and went through the
        ''' stub therefore comes back holding the default value, not Nothing.
        ''' </summary>
        Public Shared Function Map(aSource As Global.RnD.BusinessLayer.EF.Stubs.InfoFieldStub, aTarget As bli.Model.InfoFieldDTO) As bli.Model.InfoFieldDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoFieldDTO()
            ' Worked round trip: a DTO with ParentId Nothing gets the default ParentId in the stub
            ' from the overload above, and this line puts that default back as a set value.
            aTarget.ParentId = aSource.ParentId
            aTarget.ParentVersion = aSource.ParentVersion
            aTarget.InfoCard = aSource.InfoCard
            aTarget.InfoCardNodeNumber = aSource.InfoCardNodeNumber
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.InfoFieldNodeNumber = aSource.InfoFieldNodeNumber
            aTarget.InfoFieldValue = aSource.InfoFieldValue
            aTarget.InfoFieldValueF = aSource.InfoFieldValueF
            aTarget.PositionX = aSource.PositionX
            aTarget.PositionY = aSource.PositionY
            aTarget.IsProtected = aSource.IsProtected
            aTarget.IsMandatory = aSource.IsMandatory
            aTarget.IsHidden = aSource.IsHidden
            aTarget.DisplayTitle = aSource.DisplayTitle
            aTarget.DisplayLength = aSource.DisplayLength
            aTarget.DisplayType = aSource.DisplayType
            aTarget.DisplayRows = aSource.DisplayRows
            aTarget.InfoFieldClass = aSource.InfoFieldClass
            aTarget.LogHistory = aSource.LogHistory
            aTarget.LifeCycle = aSource.LifeCycle
            aTarget.Comment = aSource.Comment
            aTarget.CommentRequired = aSource.CommentRequired
            aTarget.Identifier = aSource.Identifier
            aTarget.AllowModify = aSource.AllowModify
            aTarget.Status = aSource.Status
            Return aTarget
        End Function

        ''' <summary>
        ''' Makes the same member-by-member copy as the InfoFieldDTO overload, into a new or given
        ''' InfoFieldFullDTO. The generic Map picks a target overload when that overload's target
        ''' parameter type is assignable from the requested type. A request for InfoFieldFullDTO may
        ''' therefore fit both overloads if the DTOs are related, and IsAsSpecific then keeps this
        ''' narrower one.
        ''' </summary>
        Public Shared Function Map(aSource As Global.RnD.BusinessLayer.EF.Stubs.InfoFieldStub, aTarget As bli.Model.InfoFieldFullDTO) As bli.Model.InfoFieldFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoFieldFullDTO()
            aTarget.ParentId = aSource.ParentId
            aTarget.ParentVersion = aSource.ParentVersion
            aTarget.InfoCard = aSource.InfoCard
            aTarget.InfoCardNodeNumber = aSource.InfoCardNodeNumber
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.InfoFieldNodeNumber = aSource.InfoFieldNodeNumber
            aTarget.InfoFieldValue = aSource.InfoFieldValue
            aTarget.InfoFieldValueF = aSource.InfoFieldValueF
            aTarget.PositionX = aSource.PositionX
            aTarget.PositionY = aSource.PositionY
            aTarget.IsProtected = aSource.IsProtected
            aTarget.IsMandatory = aSource.IsMandatory
            aTarget.IsHidden = aSource.IsHidden
            aTarget.DisplayTitle = aSource.DisplayTitle
            aTarget.DisplayLength = aSource.DisplayLength
            aTarget.DisplayType = aSource.DisplayType
            aTarget.DisplayRows = aSource.DisplayRows
            aTarget.InfoFieldClass = aSource.InfoFieldClass
            aTarget.LogHistory = aSource.LogHistory
            aTarget.LifeCycle = aSource.LifeCycle
            aTarget.Comment = aSource.Comment
            aTarget.CommentRequired = aSource.CommentRequired
            aTarget.Identifier = aSource.Identifier
            aTarget.AllowModify = aSource.AllowModify
            aTarget.Status = aSource.Status
            Return aTarget
        End Function

        ''' <summary>
        ''' Writes the settings columns of an RndvPlIi row from a stub, creating the row when
        ''' aTarget is Nothing. No parent, version or node-number column is written. An existing row
        ''' keeps its key values, and a new row leaves them at the entity's defaults. The overloads
        ''' for RndvPlIi, RndvRqIi, RndvScIi, RndvSchEvIi and RndvWsIi all take the same stub type
        ''' and write the same fifteen columns. The generic Map can only choose among them by the
        ''' requested target type.
        ''' </summary>
        Public Shared Function Map(aSource As Global.RnD.BusinessLayer.EF.Stubs.InfoFieldStub, aTarget As efm.RndvPlIi) As efm.RndvPlIi
            If aTarget Is Nothing Then aTarget = New efm.RndvPlIi()
            ' LOOK_UP_PTR_IE, ACTIVE and LC_VERSION come from stub members that no DTO-to-stub
            ' overload here sets. A stub filled only from a DTO passes on whatever those members
            ' held before.
            aTarget.LOOK_UP_PTR_IE = aSource.LookUpPtrIe
            ' IC takes the stub's InfoCard. The DTO overloads default InfoCard when the DTO has
            ' none, so such a field is written with that default value.
            aTarget.IC = aSource.InfoCard
            aTarget.POS_X = aSource.PositionX
            aTarget.POS_Y = aSource.PositionY
            aTarget.IS_PROTECTED = aSource.IsProtected
            aTarget.MANDATORY = aSource.IsMandatory
            aTarget.HIDDEN = aSource.IsHidden
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.IsActive
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifeCycleVersion
            aTarget.IDENTIFIER = aSource.Identifier
            aTarget.SS = aSource.Status
            aTarget.COMMENT_REQUIRED = aSource.CommentRequired
            Return aTarget
        End Function

        ''' <summary>
        ''' Writes the same fifteen columns as the RndvPlIi overload, in a different order, onto an
        ''' RndvRqIi row that is created when missing. Assignment order has no effect, because each
        ''' column is set once from its own stub member. The same rule holds for the RndvPlIi
        ''' overload: parent and node columns are not touched.
        ''' </summary>
        Public Shared Function Map(aSource As Global.RnD.BusinessLayer.EF.Stubs.InfoFieldStub, aTarget As efm.RndvRqIi) As efm.RndvRqIi
            If aTarget Is Nothing Then aTarget = New efm.RndvRqIi()
            aTarget.LOOK_UP_PTR_IE = aSource.LookUpPtrIe
            aTarget.IC = aSource.InfoCard
            aTarget.POS_X = aSource.PositionX
            aTarget.POS_Y = aSource.PositionY
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifeCycleVersion
            aTarget.SS = aSource.Status
            aTarget.IDENTIFIER = aSource.Identifier
            aTarget.IS_PROTECTED = aSource.IsProtected
            aTarget.MANDATORY = aSource.IsMandatory
            aTarget.HIDDEN = aSource.IsHidden
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.IsActive
            aTarget.COMMENT_REQUIRED = aSource.CommentRequired
            Return aTarget
        End Function

        ''' <summary>
        ''' Writes the same column set onto an RndvScIi row, with the same source members and the
        ''' same untouched key columns. A missing row is created first, so a Nothing target gives a
        ''' new entity holding only these fifteen columns.
        ''' </summary>
        Public Shared Function Map(aSource As Global.RnD.BusinessLayer.EF.Stubs.InfoFieldStub, aTarget As efm.RndvScIi) As efm.RndvScIi
            If aTarget Is Nothing Then aTarget = New efm.RndvScIi()
            aTarget.LOOK_UP_PTR_IE = aSource.LookUpPtrIe
            aTarget.IC = aSource.InfoCard
            aTarget.POS_X = aSource.PositionX
            aTarget.POS_Y = aSource.PositionY
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifeCycleVersion
            aTarget.SS = aSource.Status
            aTarget.IDENTIFIER = aSource.Identifier
            aTarget.IS_PROTECTED = aSource.IsProtected
            aTarget.MANDATORY = aSource.IsMandatory
            aTarget.HIDDEN = aSource.IsHidden
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.IsActive
            aTarget.COMMENT_REQUIRED = aSource.CommentRequired
            Return aTarget
        End Function

        ''' <summary>
        ''' Writes the same fifteen settings onto an RndvSchEvIi row, creating it when needed. The
        ''' only way to reach this overload, rather than one of its four siblings, is a target of
        ''' this entity type or a requested type that fits only it.
        ''' </summary>
        Public Shared Function Map(aSource As Global.RnD.BusinessLayer.EF.Stubs.InfoFieldStub, aTarget As efm.RndvSchEvIi) As efm.RndvSchEvIi
            If aTarget Is Nothing Then aTarget = New efm.RndvSchEvIi()
            aTarget.LOOK_UP_PTR_IE = aSource.LookUpPtrIe
            aTarget.IC = aSource.InfoCard
            aTarget.POS_X = aSource.PositionX
            aTarget.POS_Y = aSource.PositionY
            aTarget.IS_PROTECTED = aSource.IsProtected
            aTarget.MANDATORY = aSource.IsMandatory
            aTarget.HIDDEN = aSource.IsHidden
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.IsActive
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifeCycleVersion
            aTarget.SS = aSource.Status
            aTarget.COMMENT_REQUIRED = aSource.CommentRequired
            aTarget.IDENTIFIER = aSource.Identifier
            Return aTarget
        End Function

        ''' <summary>
        ''' Writes the same fifteen settings onto an RndvWsIi row, created when aTarget is Nothing.
        ''' Its keys are left as they are, as in the other four overloads.
        ''' </summary>
        Public Shared Function Map(aSource As Global.RnD.BusinessLayer.EF.Stubs.InfoFieldStub, aTarget As efm.RndvWsIi) As efm.RndvWsIi
            If aTarget Is Nothing Then aTarget = New efm.RndvWsIi()
            aTarget.LOOK_UP_PTR_IE = aSource.LookUpPtrIe
            aTarget.IC = aSource.InfoCard
            aTarget.POS_X = aSource.PositionX
            aTarget.POS_Y = aSource.PositionY
            aTarget.IS_PROTECTED = aSource.IsProtected
            aTarget.MANDATORY = aSource.IsMandatory
            aTarget.HIDDEN = aSource.IsHidden
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.IsActive
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifeCycleVersion
            aTarget.IDENTIFIER = aSource.Identifier
            aTarget.SS = aSource.Status
            aTarget.COMMENT_REQUIRED = aSource.CommentRequired
            Return aTarget
        End Function

        ''' <summary>
        ''' Copies a method cell header DTO onto an existing MethodCellStub and returns it. A
        ''' Nothing target throws. The DTO gives the cell's full address: sample, parameter group
        ''' and node, parameter and node, method and node, reanalysis and cell node. It also gives
        ''' layout, calculation, save and comment settings.
        ''' </summary>
        Public Shared Function Map(aSource As bli.Model.MethodCellHeaderDTO, aTarget As Global.RnD.BusinessLayer.EF.Stubs.MethodCellStub) As Global.RnD.BusinessLayer.EF.Stubs.MethodCellStub
            aTarget.SampleId = aSource.SampleId
            aTarget.ParameterGroup = aSource.ParameterGroup
            aTarget.ParameterGroupNode = aSource.ParameterGroupNode
            aTarget.Parameter = aSource.Parameter
            aTarget.ParameterNode = aSource.ParameterNode
            aTarget.Method = aSource.Method
            aTarget.MethodNode = aSource.MethodNode
            aTarget.Reanalysis = aSource.Reanalysis
            aTarget.ColumnGroup = aSource.ColumnGroup
            aTarget.RadioButtonGroup = aSource.RadioButtonGroup
            ' CellNode is copied, but no Cell or CellShortDescription is assigned in this
            ' overload. A stub filled only from the DTO keeps whatever Cell it had. Those two
            ' members are set only by the RndvScMeCell overload below.
            aTarget.CellNode = aSource.CellNode
            aTarget.ValueF = aSource.ValueF
            aTarget.ValueS = aSource.ValueS
            aTarget.DisplayTitle = aSource.DisplayTitle
            aTarget.WinSizeX = aSource.WinSizeX
            aTarget.WinSizeY = aSource.WinSizeY
            aTarget.PositionX = aSource.PositionX
            aTarget.PositionY = aSource.PositionY
            aTarget.CellType = aSource.CellType
            aTarget.IsProtected = aSource.IsProtected
            aTarget.IsMandatory = aSource.IsMandatory
            aTarget.IsHidden = aSource.IsHidden
            aTarget.Equipment = aSource.Equipment
            aTarget.EquipmentVersion = aSource.EquipmentVersion
            aTarget.Format = aSource.Format
            aTarget.Sequence = aSource.Sequence
            aTarget.Align = aSource.Align
            aTarget.Unit = aSource.Unit
            aTarget.CalculationType = aSource.CalculationType
            aTarget.CalculationFormula = aSource.CalculationFormula
            aTarget.ValidationFunction = aSource.ValidationFunction
            aTarget.PostActionFunction = aSource.PostActionFunction
            aTarget.MaxX = aSource.MaxX
            aTarget.MaxY = aSource.MaxY
            aTarget.Component = aSource.Component
            aTarget.Dilution = aSource.Dilution
            aTarget.SaveType = aSource.SaveType
            aTarget.CreateNew = aSource.CreateNew
            aTarget.CommentRequired = aSource.CommentRequired
            aTarget.Comment = aSource.Comment
            aTarget.LookUpPtr = aSource.LookUpPtr
            aTarget.Version = aSource.Version
            aTarget.LayoutId = aSource.LayoutId
            aTarget.TypeName = aSource.TypeName
            Return aTarget
        End Function

        ''' <summary>
        ''' Builds or fills a MethodHeaderDTO from a method stub; a Nothing target yields a new DTO.
        ''' The DTO receives the sample, parameter group and parameter keys with their nodes. No
        ''' Method or MethodNode member is assigned here, so a reused target keeps its own values
        ''' and a new one has its defaults.
        ''' </summary>
        Public Shared Function Map(aSource As Global.RnD.BusinessLayer.EF.Stubs.MethodStub, aTarget As bli.Model.MethodHeaderDTO) As bli.Model.MethodHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.MethodHeaderDTO()
            aTarget.SampleId = aSource.SampleId
            aTarget.ParameterGroup = aSource.ParameterGroup
            aTarget.ParameterGroupNode = aSource.ParameterGroupNode
            aTarget.Parameter = aSource.Parameter
            aTarget.ParameterNode = aSource.ParameterNode
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.Reanalysis = aSource.Reanalysis
            aTarget.Description = aSource.Description
            aTarget.ExecutionStartDate = aSource.ExecutionStartDate
            aTarget.ExecutionEndDate = aSource.ExecutionEndDate
            aTarget.Unit = aSource.Unit
            aTarget.Format = aSource.Format
            aTarget.ValueF = aSource.ValueF
            aTarget.ValueS = aSource.ValueS
            aTarget.Equipment = aSource.Equipment
            aTarget.EquipmentVersion = aSource.EquipmentVersion
            aTarget.LifeCycle = aSource.LifeCycle
            aTarget.ConfirmComplete = aSource.ConfirmComplete
            aTarget.ManuallyEntered = aSource.ManuallyEntered
            aTarget.Completed = aSource.Completed
            aTarget.SampleShortDescription = aSource.SampleShortDescription
            aTarget.ManuallyAdded = aSource.ManuallyAdded
            aTarget.AllowAdd = aSource.AllowAdd
            aTarget.Calibration = aSource.Calibration
            aTarget.AutoRecalculate = aSource.AutoRecalculate
            aTarget.LogHistory = aSource.LogHistory
            ' The assignment, executor and status members follow as plain copies. Any conversion
            ' between the stub's and the DTO's types is left to the language's implicit widening.
            aTarget.AssignDate = aSource.AssignDate
            aTarget.AssignedBy = aSource.AssignedBy
            aTarget.Executor = aSource.Executor
            aTarget.PlannedExecutor = aSource.PlannedExecutor
            aTarget.AllowModify = aSource.AllowModify
            aTarget.Active = aSource.Active
            aTarget.Status = aSource.Status
            Return aTarget
        End Function

        ''' <summary>
        ''' Copies a mixed method DTO's identity onto an existing MethodStub: method, parameter and
        ''' parameter group with their nodes, method definition and version, descriptions, modify
        ''' flag, sequence and type name. No results or execution data are copied. A Nothing target
        ''' throws.
        ''' </summary>
        Public Shared Function Map(aSource As bli.Model.MixedMethodDTO, aTarget As Global.RnD.BusinessLayer.EF.Stubs.MethodStub) As Global.RnD.BusinessLayer.EF.Stubs.MethodStub
            aTarget.Method = aSource.Method
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.Parameter = aSource.Parameter
            aTarget.ParameterNode = aSource.ParameterNode
            aTarget.ParameterGroup = aSource.ParameterGroup
            aTarget.ParameterGroupNode = aSource.ParameterGroupNode
            aTarget.MethodDefinition = aSource.MethodDefinition
            aTarget.MethodDefinitionVersion = aSource.MethodDefinitionVersion
            aTarget.Description = aSource.Description
            aTarget.AllowModify = aSource.AllowModify
            aTarget.Sequence = aSource.Sequence
            aTarget.TypeName = aSource.TypeName
            Return aTarget
        End Function

        ''' <summary>
        ''' Fills a ParameterStub, creating it when aTarget is Nothing, from a mixed parameter DTO.
        ''' It sets the seven members that the ParameterStubBase overload below sets. It also sets
        ''' Parameter, ParameterNode, ParameterDefinition and ParameterDefinitionVersion.
        ''' </summary>
        Public Shared Function Map(aSource As bli.Model.MixedParameterDTO, aTarget As Global.RnD.BusinessLayer.EF.Stubs.ParameterStub) As Global.RnD.BusinessLayer.EF.Stubs.ParameterStub
            If aTarget Is Nothing Then aTarget = New Global.RnD.BusinessLayer.EF.Stubs.ParameterStub()
            aTarget.ParameterGroupNode = aSource.ParameterGroupNode
            aTarget.Parameter = aSource.Parameter
            aTarget.ParameterNode = aSource.ParameterNode
            aTarget.ParameterDefinition = aSource.ParameterDefinition
            aTarget.ParameterDefinitionVersion = aSource.ParameterDefinitionVersion
            aTarget.ParameterGroup = aSource.ParameterGroup
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.Description = aSource.Description
            aTarget.AllowModify = aSource.AllowModify
            aTarget.Position = aSource.Position
            aTarget.TypeName = aSource.TypeName
            Return aTarget
        End Function

        ''' <summary>
        ''' Sets only the seven members shared by the mixed parameter stubs, and needs a real
        ''' target. If ParameterStub derives from ParameterStubBase, a generic Map request for
        ''' ParameterStub fits both overloads, and FindMap keeps the ParameterStub one because its
        ''' target parameter is narrower. A target of any other type assignable to ParameterStubBase
        ''' reaches only this overload.
        ''' </summary>
        Public Shared Function Map(aSource As bli.Model.MixedParameterDTO, aTarget As Global.RnD.BusinessLayer.EF.Stubs.ParameterStubBase) As Global.RnD.BusinessLayer.EF.Stubs.ParameterStubBase
            aTarget.ParameterGroupNode = aSource.ParameterGroupNode
            aTarget.ParameterGroup = aSource.ParameterGroup
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.Description = aSource.Description
            aTarget.AllowModify = aSource.AllowModify
            aTarget.Position = aSource.Position
            aTarget.TypeName = aSource.TypeName
            Return aTarget
        End Function

        ''' <summary>
        ''' Copies a mixed parameter group DTO onto an existing ParameterGroupStub: confirm-assign
        ''' flag, group and node, descriptions, profile version, modify flag, position and type
        ''' name. A Nothing target throws.
        ''' </summary>
        Public Shared Function Map(aSource As bli.Model.MixedParameterGroupDTO, aTarget As Global.RnD.BusinessLayer.EF.Stubs.ParameterGroupStub) As Global.RnD.BusinessLayer.EF.Stubs.ParameterGroupStub
            aTarget.ConfirmAssign = aSource.ConfirmAssign
            aTarget.ParameterGroupNode = aSource.ParameterGroupNode
            aTarget.ParameterGroup = aSource.ParameterGroup
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.ParameterProfileVersion = aSource.ParameterProfileVersion
            aTarget.Description = aSource.Description
            aTarget.AllowModify = aSource.AllowModify
            aTarget.Position = aSource.Position
            aTarget.TypeName = aSource.TypeName
            Return aTarget
        End Function

        ''' <summary>
        ''' Fills a ParameterStub from a full parameter DTO, creating the stub when needed. It
        ''' covers keys, spec and target validity flags, values, execution data and status. It does
        ''' not set ParameterDefinition, NodeNumber, CalcCf or Delay; those come from the entity
        ''' overloads.
        ''' </summary>
        Public Shared Function Map(aSource As bli.Model.ParameterFullDTO, aTarget As Global.RnD.BusinessLayer.EF.Stubs.ParameterStub) As Global.RnD.BusinessLayer.EF.Stubs.ParameterStub
            If aTarget Is Nothing Then aTarget = New Global.RnD.BusinessLayer.EF.Stubs.ParameterStub()
            aTarget.ParameterGroupNode = aSource.ParameterGroupNode
            aTarget.Parameter = aSource.Parameter
            aTarget.ParameterNode = aSource.ParameterNode
            aTarget.ConfirmUid = aSource.ConfirmUid
            aTarget.AllowAnyMethod = aSource.AllowAnyMethod
            aTarget.CalculationMethod = aSource.CalculationMethod
            aTarget.AlarmOrder = aSource.AlarmOrder
            aTarget.ValidSpecsA = aSource.ValidSpecsA
            aTarget.ValidSpecsB = aSource.ValidSpecsB
            aTarget.ValidSpecsC = aSource.ValidSpecsC
            aTarget.ValidTargetA = aSource.ValidTargetA
            aTarget.ValidTargetB = aSource.ValidTargetB
            aTarget.ValidTargetC = aSource.ValidTargetC
            aTarget.Reanalysis = aSource.Reanalysis
            ' SampleId is the only key that is flattened. A DTO with no sample gives the stub the
            ' default SampleId, while ParameterGroup and the node members pass through as they
            ' are.
            aTarget.SampleId = aSource.SampleId.GetValueOrDefault()
            aTarget.ParameterGroup = aSource.ParameterGroup
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.Description = aSource.Description
            aTarget.ValueS = aSource.ValueS
            aTarget.Unit = aSource.Unit
            aTarget.ValueF = aSource.ValueF
            aTarget.ManuallyEntered = aSource.ManuallyEntered
            aTarget.ManuallyAdded = aSource.ManuallyAdded
            aTarget.ExecutionStartDate = aSource.ExecutionStartDate
            aTarget.ExecutionEndDate = aSource.ExecutionEndDate
            aTarget.Executor = aSource.Executor
            aTarget.PlannedExecutor = aSource.PlannedExecutor
            aTarget.AssignDate = aSource.AssignDate
            aTarget.AssignedBy = aSource.AssignedBy
            aTarget.Format = aSource.Format
            aTarget.LogHistory = aSource.LogHistory
            aTarget.LifeCycle = aSource.LifeCycle
            aTarget.AllowModify = aSource.AllowModify
            aTarget.Active = aSource.Active
            aTarget.Status = aSource.Status
            aTarget.Position = aSource.Position
            aTarget.TypeName = aSource.TypeName
            Return aTarget
        End Function

        ''' <summary>
        ''' Copies a full parameter group DTO onto an existing ParameterGroupStub; a Nothing target
        ''' throws. Delay is copied, but DelayUnit, NodeNumber, Context, the five context keys and
        ''' LifeCycleVersion are not. The RndvScPg writer below reads all of those, so they carry
        ''' whatever the stub already held.
        ''' </summary>
        Public Shared Function Map(aSource As bli.Model.ParameterGroupFullDTO, aTarget As Global.RnD.BusinessLayer.EF.Stubs.ParameterGroupStub) As Global.RnD.BusinessLayer.EF.Stubs.ParameterGroupStub
            aTarget.ConfirmAssign = aSource.ConfirmAssign
            aTarget.AllowAnyParameter = aSource.AllowAnyParameter
            aTarget.NeverCreateMethods = aSource.NeverCreateMethods
            aTarget.Reanalysis = aSource.Reanalysis
            aTarget.ParameterGroupClass = aSource.ParameterGroupClass
            aTarget.ParameterGroupNode = aSource.ParameterGroupNode
            ' A missing SampleId falls to the default. For example, a DTO with SampleId Nothing
            ' gives a stub SampleId of the default, and the RndvScPg writer later stores that
            ' default in SC.
            aTarget.SampleId = aSource.SampleId.GetValueOrDefault()
            aTarget.ParameterGroup = aSource.ParameterGroup
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.ParameterProfileVersion = aSource.ParameterProfileVersion
            aTarget.Description = aSource.Description
            aTarget.ValueS = aSource.ValueS
            aTarget.Unit = aSource.Unit
            aTarget.ValueF = aSource.ValueF
            aTarget.ManuallyEntered = aSource.ManuallyEntered
            aTarget.ManuallyAdded = aSource.ManuallyAdded
            aTarget.ExecutionStartDate = aSource.ExecutionStartDate
            aTarget.ExecutionEndDate = aSource.ExecutionEndDate
            aTarget.Executor = aSource.Executor
            aTarget.PlannedExecutor = aSource.PlannedExecutor
            aTarget.AssignDate = aSource.AssignDate
            aTarget.AssignedBy = aSource.AssignedBy
            aTarget.Format = aSource.Format
            aTarget.Delay = aSource.Delay
            aTarget.LogHistory = aSource.LogHistory
            aTarget.LifeCycle = aSource.LifeCycle
            aTarget.AllowModify = aSource.AllowModify
            aTarget.Active = aSource.Active
            aTarget.Status = aSource.Status
            aTarget.Position = aSource.Position
            aTarget.TypeName = aSource.TypeName
            Return aTarget
        End Function

        ''' <summary>
        ''' Makes the same assignments as the full parameter group overload, for the header DTO.
        ''' FindMap picks the narrower source overload if the two DTO types are related, so keep
        ''' both lists identical.
        ''' </summary>
        Public Shared Function Map(aSource As bli.Model.ParameterGroupHeaderDTO, aTarget As Global.RnD.BusinessLayer.EF.Stubs.ParameterGroupStub) As Global.RnD.BusinessLayer.EF.Stubs.ParameterGroupStub
            aTarget.ConfirmAssign = aSource.ConfirmAssign
            aTarget.AllowAnyParameter = aSource.AllowAnyParameter
            aTarget.NeverCreateMethods = aSource.NeverCreateMethods
            aTarget.Reanalysis = aSource.Reanalysis
            aTarget.ParameterGroupClass = aSource.ParameterGroupClass
            aTarget.ParameterGroupNode = aSource.ParameterGroupNode
            aTarget.SampleId = aSource.SampleId.GetValueOrDefault()
            aTarget.ParameterGroup = aSource.ParameterGroup
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.ParameterProfileVersion = aSource.ParameterProfileVersion
            aTarget.Description = aSource.Description
            aTarget.ValueS = aSource.ValueS
            aTarget.Unit = aSource.Unit
            aTarget.ValueF = aSource.ValueF
            aTarget.ManuallyEntered = aSource.ManuallyEntered
            aTarget.ManuallyAdded = aSource.ManuallyAdded
            aTarget.ExecutionStartDate = aSource.ExecutionStartDate
            aTarget.ExecutionEndDate = aSource.ExecutionEndDate
            aTarget.Executor = aSource.Executor
            aTarget.PlannedExecutor = aSource.PlannedExecutor
            aTarget.AssignDate = aSource.AssignDate
            aTarget.AssignedBy = aSource.AssignedBy
            aTarget.Format = aSource.Format
            aTarget.Delay = aSource.Delay
            aTarget.LogHistory = aSource.LogHistory
            aTarget.LifeCycle = aSource.LifeCycle
            aTarget.AllowModify = aSource.AllowModify
            aTarget.Active = aSource.Active
            aTarget.Status = aSource.Status
            aTarget.Position = aSource.Position
            aTarget.TypeName = aSource.TypeName
            Return aTarget
        End Function

        ''' <summary>
        ''' Writes a parameter group stub onto an RndvScPg row, creating the row when aTarget is
        ''' Nothing. Unlike the info field writers, this overload writes the key columns too: SC,
        ''' PG, PGNODE and NodeNumber. A reused row can therefore be moved to another key by the
        ''' stub's values.
        ''' </summary>
        Public Shared Function Map(aSource As Global.RnD.BusinessLayer.EF.Stubs.ParameterGroupStub, aTarget As efm.RndvScPg) As efm.RndvScPg
            If aTarget Is Nothing Then aTarget = New efm.RndvScPg()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.VALUE_S = aSource.ValueS
            aTarget.NodeNumber = aSource.NodeNumber
            aTarget.SC = aSource.SampleId
            ' PG and PGNODE flatten the stub's nullable members. A stub read from a row with PG 12
            ' writes 12 back. A stub filled from a DTO with no group writes the default.
            aTarget.PG = aSource.ParameterGroup.GetValueOrDefault()
            aTarget.PGNODE = aSource.ParameterGroupNode.GetValueOrDefault()
            aTarget.PP_VERSION = aSource.ParameterProfileVersion
            ' CONTEXT receives the stub's Context, which the RndvScPg reader below fills with
            ' CONTEXT.GetValueOrDefault(). A row read with NULL CONTEXT and written back through
            ' these two overloads therefore ends up holding the default value.
            aTarget.CONTEXT = aSource.Context
            aTarget.CONTEXT_KEY1 = aSource.ContextKey1
            aTarget.CONTEXT_KEY2 = aSource.ContextKey2
            aTarget.CONTEXT_KEY3 = aSource.ContextKey3
            aTarget.CONTEXT_KEY4 = aSource.ContextKey4
            aTarget.CONTEXT_KEY5 = aSource.ContextKey5
            aTarget.VALUE_F = aSource.ValueF
            aTarget.UNIT = aSource.Unit
            aTarget.EXEC_START_DATE = aSource.ExecutionStartDate
            aTarget.EXEC_END_DATE = aSource.ExecutionEndDate
            aTarget.EXECUTOR = aSource.Executor
            aTarget.PLANNED_EXECUTOR = aSource.PlannedExecutor
            aTarget.ASSIGN_DATE = aSource.AssignDate
            aTarget.ASSIGNED_BY = aSource.AssignedBy
            aTarget.FORMAT = aSource.Format
            ' DELAY takes the stub's Delay or, when it has none, the default. The reader below
            ' copies DELAY into Delay unchanged, so a row's own delay survives the round trip.
            aTarget.DELAY = aSource.Delay.GetValueOrDefault()
            aTarget.REANALYSIS = aSource.Reanalysis
            aTarget.PG_CLASS = aSource.ParameterGroupClass
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifeCycleVersion
            aTarget.SS = aSource.Status
            aTarget.MANUALLY_ENTERED = aSource.ManuallyEntered
            aTarget.MANUALLY_ADDED = aSource.ManuallyAdded
            aTarget.CONFIRM_ASSIGN = aSource.ConfirmAssign
            aTarget.NEVER_CREATE_METHODS = aSource.NeverCreateMethods
            ' DelayUnit is set on the stub only by the RndvScPg and parameter entity readers. A
            ' stub built from a DTO writes whatever DelayUnit it already had.
            aTarget.DELAY_UNIT = aSource.DelayUnit
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            Return aTarget
        End Function

        ''' <summary>
        ''' Makes the same assignments as the ParameterFullDTO overload, for the header DTO,
        ''' creating the stub when needed. Again, only SampleId is flattened from nullable.
        ''' </summary>
        Public Shared Function Map(aSource As bli.Model.ParameterHeaderDTO, aTarget As Global.RnD.BusinessLayer.EF.Stubs.ParameterStub) As Global.RnD.BusinessLayer.EF.Stubs.ParameterStub
            If aTarget Is Nothing Then aTarget = New Global.RnD.BusinessLayer.EF.Stubs.ParameterStub()
            aTarget.ParameterGroupNode = aSource.ParameterGroupNode
            aTarget.Parameter = aSource.Parameter
            aTarget.ParameterNode = aSource.ParameterNode
            aTarget.ConfirmUid = aSource.ConfirmUid
            aTarget.AllowAnyMethod = aSource.AllowAnyMethod
            aTarget.CalculationMethod = aSource.CalculationMethod
            aTarget.AlarmOrder = aSource.AlarmOrder
            aTarget.ValidSpecsA = aSource.ValidSpecsA
            aTarget.ValidSpecsB = aSource.ValidSpecsB
            aTarget.ValidSpecsC = aSource.ValidSpecsC
            aTarget.ValidTargetA = aSource.ValidTargetA
            aTarget.ValidTargetB = aSource.ValidTargetB
            aTarget.ValidTargetC = aSource.ValidTargetC
            aTarget.Reanalysis = aSource.Reanalysis
            aTarget.SampleId = aSource.SampleId.GetValueOrDefault()
            aTarget.ParameterGroup = aSource.ParameterGroup
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.Description = aSource.Description
            aTarget.ValueS = aSource.ValueS
            aTarget.Unit = aSource.Unit
            aTarget.ValueF = aSource.ValueF
            aTarget.ManuallyEntered = aSource.ManuallyEntered
            aTarget.ManuallyAdded = aSource.ManuallyAdded
            aTarget.ExecutionStartDate = aSource.ExecutionStartDate
            aTarget.ExecutionEndDate = aSource.ExecutionEndDate
            aTarget.Executor = aSource.Executor
            aTarget.PlannedExecutor = aSource.PlannedExecutor
            aTarget.AssignDate = aSource.AssignDate
            aTarget.AssignedBy = aSource.AssignedBy
            aTarget.Format = aSource.Format
            aTarget.LogHistory = aSource.LogHistory
            aTarget.LifeCycle = aSource.LifeCycle
            aTarget.AllowModify = aSource.AllowModify
            aTarget.Active = aSource.Active
            aTarget.Status = aSource.Status
            aTarget.Position = aSource.Position
            aTarget.TypeName = aSource.TypeName
            Return aTarget
        End Function

        ''' <summary>
        ''' Builds or fills a ParameterFullDTO from a parameter stub. Members that only the entity
        ''' readers set are not carried into the DTO, including ParameterDefinition, CalcCf, Delay,
        ''' DelayUnit, NodeNumber and LifeCycleVersion.
        ''' </summary>
        Public Shared Function Map(aSource As Global.RnD.BusinessLayer.EF.Stubs.ParameterStub, aTarget As bli.Model.ParameterFullDTO) As bli.Model.ParameterFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ParameterFullDTO()
            ' SampleId goes back unchanged. A sample that was missing in the DTO that filled the
            ' stub now comes back as the default value, not Nothing.
            aTarget.SampleId = aSource.SampleId
            aTarget.ParameterGroup = aSource.ParameterGroup
            aTarget.ParameterGroupNode = aSource.ParameterGroupNode
            aTarget.Parameter = aSource.Parameter
            aTarget.ParameterNode = aSource.ParameterNode
            aTarget.ConfirmUid = aSource.ConfirmUid
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.Description = aSource.Description
            aTarget.Executor = aSource.Executor
            aTarget.PlannedExecutor = aSource.PlannedExecutor
            aTarget.ExecutionEndDate = aSource.ExecutionEndDate
            aTarget.ExecutionStartDate = aSource.ExecutionStartDate
            aTarget.ValueF = aSource.ValueF
            aTarget.ValueS = aSource.ValueS
            aTarget.ValidSpecsA = aSource.ValidSpecsA
            aTarget.ValidSpecsB = aSource.ValidSpecsB
            aTarget.ValidSpecsC = aSource.ValidSpecsC
            aTarget.ValidTargetA = aSource.ValidTargetA
            aTarget.ValidTargetB = aSource.ValidTargetB
            aTarget.ValidTargetC = aSource.ValidTargetC
            aTarget.Unit = aSource.Unit
            aTarget.AllowAnyMethod = aSource.AllowAnyMethod
            aTarget.ManuallyEntered = aSource.ManuallyEntered
            aTarget.ManuallyAdded = aSource.ManuallyAdded
            aTarget.AssignDate = aSource.AssignDate
            aTarget.AssignedBy = aSource.AssignedBy
            aTarget.Format = aSource.Format
            aTarget.LifeCycle = aSource.LifeCycle
            aTarget.Reanalysis = aSource.Reanalysis
            aTarget.CalculationMethod = aSource.CalculationMethod
            aTarget.LogHistory = aSource.LogHistory
            aTarget.AlarmOrder = aSource.AlarmOrder
            aTarget.Position = aSource.Position
            aTarget.Active = aSource.Active
            aTarget.AllowModify = aSource.AllowModify
            aTarget.Status = aSource.Status
            Return aTarget
        End Function

        ''' <summary>
        ''' Makes the same assignments into a ParameterHeaderDTO, created when aTarget is Nothing.
        ''' Keep it in step with the ParameterFullDTO overload above.
        ''' </summary>
        Public Shared Function Map(aSource As Global.RnD.BusinessLayer.EF.Stubs.ParameterStub, aTarget As bli.Model.ParameterHeaderDTO) As bli.Model.ParameterHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ParameterHeaderDTO()
            aTarget.SampleId = aSource.SampleId
            aTarget.ParameterGroup = aSource.ParameterGroup
            aTarget.ParameterGroupNode = aSource.ParameterGroupNode
            aTarget.Parameter = aSource.Parameter
            aTarget.ParameterNode = aSource.ParameterNode
            aTarget.ConfirmUid = aSource.ConfirmUid
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.Description = aSource.Description
            aTarget.Executor = aSource.Executor
            aTarget.PlannedExecutor = aSource.PlannedExecutor
            aTarget.ExecutionEndDate = aSource.ExecutionEndDate
            aTarget.ExecutionStartDate = aSource.ExecutionStartDate
            aTarget.ValueF = aSource.ValueF
            aTarget.ValueS = aSource.ValueS
            aTarget.ValidSpecsA = aSource.ValidSpecsA
            aTarget.ValidSpecsB = aSource.ValidSpecsB
            aTarget.ValidSpecsC = aSource.ValidSpecsC
            aTarget.ValidTargetA = aSource.ValidTargetA
            aTarget.ValidTargetB = aSource.ValidTargetB
            aTarget.ValidTargetC = aSource.ValidTargetC
            aTarget.Unit = aSource.Unit
            aTarget.AllowAnyMethod = aSource.AllowAnyMethod
            aTarget.ManuallyEntered = aSource.ManuallyEntered
            aTarget.ManuallyAdded = aSource.ManuallyAdded
            aTarget.AssignDate = aSource.AssignDate
            aTarget.AssignedBy = aSource.AssignedBy
            aTarget.Format = aSource.Format
            aTarget.LifeCycle = aSource.LifeCycle
            aTarget.Reanalysis = aSource.Reanalysis
            aTarget.CalculationMethod = aSource.CalculationMethod
            aTarget.LogHistory = aSource.LogHistory
            aTarget.AlarmOrder = aSource.AlarmOrder
            aTarget.Position = aSource.Position
            aTarget.Active = aSource.Active
            aTarget.AllowModify = aSource.AllowModify
            aTarget.Status = aSource.Status
            Return aTarget
        End Function

        ''' <summary>
        ''' Copies only the plate's size, completion, modify, history, life cycle, status, active
        ''' and due-date members onto an existing PlateStub. No key is assigned, so the stub keeps
        ''' its identity. A Nothing target throws.
        ''' </summary>
        Public Shared Function Map(aSource As bli.Model.PlateFullDTO, aTarget As Global.RnD.BusinessLayer.EF.Stubs.PlateStub) As Global.RnD.BusinessLayer.EF.Stubs.PlateStub
            aTarget.MaxRows = aSource.MaxRows
            aTarget.MaxColumns = aSource.MaxColumns
            aTarget.Complete = aSource.Complete
            aTarget.AllowModify = aSource.AllowModify
            aTarget.LogHistory = aSource.LogHistory
            aTarget.LifeCycle = aSource.LifeCycle
            aTarget.Status = aSource.Status
            aTarget.Active = aSource.Active
            aTarget.DueDate = aSource.DueDate
            Return aTarget
        End Function

        ''' <summary>
        ''' Copies a method definition row onto an existing MethodStub. MethodDefinition and
        ''' AutoCreateCells are set only here. Many members are also set by the RndvScMe overload
        ''' below: descriptions, unit, executor, format, accuracy, calibration, confirm flag, SOP
        ''' and version, plausibility limits, window size, history, life cycle and version, modify
        ''' flag, status and active. When both are applied to one stub, the later call wins.
        ''' </summary>
        Public Shared Function Map(aSource As efm.RndvMt, aTarget As Global.RnD.BusinessLayer.EF.Stubs.MethodStub) As Global.RnD.BusinessLayer.EF.Stubs.MethodStub
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.MethodDefinition = aSource.MT
            aTarget.Description = aSource.DESCRIPTION
            aTarget.Unit = aSource.UNIT
            aTarget.Executor = aSource.EXECUTOR
            aTarget.Format = aSource.FORMAT
            aTarget.Accuracy = aSource.ACCURACY
            aTarget.Calibration = aSource.CALIBRATION
            aTarget.ConfirmComplete = aSource.CONFIRM_COMPLETE
            aTarget.MethodResultEditable = aSource.ME_RESULT_EDITABLE
            aTarget.Sop = aSource.SOP
            aTarget.SopVersion = aSource.SOP_VERSION
            aTarget.PlausLow = aSource.PLAUS_LOW
            aTarget.PlausHigh = aSource.PLAUS_HIGH
            aTarget.WinSizeX = aSource.WINSIZE_X
            aTarget.WinSizeY = aSource.WINSIZE_Y
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifeCycleVersion = aSource.LC_VERSION
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AutoCreateCells = aSource.AUTO_CREATE_CELLS
            Return aTarget
        End Function

        ''' <summary>
        ''' Copies a method definition cell onto an existing output stub. The three save versions
        ''' are flattened, so a row with SAVE_PP_VERSION empty gives the default. Sample, group,
        ''' parameter and method keys are not assigned here. Cell, SaveType, SaveId, CreateNew and
        ''' the save versions are also set by the RndvScMeCellOutput overload, so call order decides
        ''' which values stay.
        ''' </summary>
        Public Shared Function Map(aSource As efm.RndvMtCell, aTarget As Global.RnD.BusinessLayer.EF.Stubs.MethodCellOutputStub) As Global.RnD.BusinessLayer.EF.Stubs.MethodCellOutputStub
            aTarget.SaveParameterProfileVersion = aSource.SAVE_PP_VERSION.GetValueOrDefault()
            aTarget.SaveParameterDefinitionVersion = aSource.SAVE_PR_VERSION.GetValueOrDefault()
            aTarget.SaveMethodDefinitionVersion = aSource.SAVE_MT_VERSION.GetValueOrDefault()
            aTarget.MethodDefinition = aSource.MT
            aTarget.ColumnGroup = aSource.COL_GROUP
            aTarget.RadioButtonGroup = aSource.RADIO_BUTTON_GROUP
            aTarget.Cell = aSource.CELL
            aTarget.CellShortDescription = aSource.CELL_SHORT_DESC
            aTarget.ValueF = aSource.VALUE_F
            aTarget.ValueS = aSource.VALUE_S
            aTarget.WinSizeX = aSource.WINSIZE_X
            aTarget.WinSizeY = aSource.WINSIZE_Y
            aTarget.PositionX = aSource.POS_X
            aTarget.PositionY = aSource.POS_Y
            aTarget.CellType = aSource.CELL_TP
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsMandatory = aSource.MANDATORY
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.DefaultValueType = aSource.DEF_VAL_TP
            aTarget.Format = aSource.FORMAT
            aTarget.Sequence = aSource.SEQ
            aTarget.Align = aSource.ALIGN
            aTarget.Unit = aSource.UNIT
            aTarget.CalculationType = aSource.CALC_TP
            aTarget.CalculationFormula = aSource.CALC_FORMULA
            aTarget.MaxX = aSource.MAX_X
            aTarget.MaxY = aSource.MAX_Y
            aTarget.Dilution = aSource.DILUTION
            aTarget.MultiSelect = aSource.MULTI_SELECT
            aTarget.SaveType = aSource.SAVE_TP
            aTarget.SaveId = aSource.SAVE_ID
            aTarget.CreateNew = aSource.CREATE_NEW
            aTarget.CommentRequired = aSource.COMMENT_REQUIRED
            aTarget.Version = aSource.VERSION
            aTarget.LayoutId = aSource.LY
            Return aTarget
        End Function

        ''' <summary>
        ''' Fills a ParameterStub from a parameter definition row, creating the stub when needed.
        ''' ParameterDefinition comes only from here. ShortDescription, Description, Unit, Format,
        ''' Delay, DelayUnit, CalcCf, AlarmOrder, the TD_INFO pair, history, life cycle, modify,
        ''' active and status are also set by the RndvScPa overload. Mapping a sample parameter row
        ''' after a definition row replaces the definition's values.
        ''' </summary>
        Public Shared Function Map(aSource As efm.RndvPr, aTarget As Global.RnD.BusinessLayer.EF.Stubs.ParameterStub) As Global.RnD.BusinessLayer.EF.Stubs.ParameterStub
            If aTarget Is Nothing Then aTarget = New Global.RnD.BusinessLayer.EF.Stubs.ParameterStub()
            aTarget.ParameterDefinition = aSource.PR
            aTarget.ParameterDefinitionVersion = aSource.PR_VERSION
            aTarget.ConfirmUid = aSource.CONFIRM_UID
            aTarget.CalculationMethod = aSource.CALC_METHOD
            aTarget.CalcCf = aSource.CALC_CF
            aTarget.AlarmOrder = aSource.ALARM_ORDER
            aTarget.LogExceptions = aSource.LOG_EXCEPTIONS
            aTarget.TD_INFO = aSource.TD_INFO
            aTarget.TD_INFO_UNIT = aSource.TD_INFO_UNIT
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.Unit = aSource.UNIT
            aTarget.Format = aSource.FORMAT
            aTarget.Delay = aSource.DELAY
            aTarget.DelayUnit = aSource.DELAY_UNIT
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifeCycleVersion = aSource.LC_VERSION
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            Return aTarget
        End Function

        ''' <summary>
        ''' Copies a sample method row onto an existing MethodStub: node number, full key path,
        ''' execution and equipment data, costs, SOP, plausibility limits and status. It sets
        ''' MethodDefinitionVersion but not MethodDefinition, which only the RndvMt overload
        ''' supplies. A Nothing target throws.
        ''' </summary>
        Public Shared Function Map(aSource As efm.RndvScMe, aTarget As Global.RnD.BusinessLayer.EF.Stubs.MethodStub) As Global.RnD.BusinessLayer.EF.Stubs.MethodStub
            aTarget.NodeNumber = aSource.NodeNumber
            aTarget.SampleId = aSource.SC
            aTarget.Method = aSource.ME
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Parameter = aSource.PA
            aTarget.ParameterNode = aSource.PANODE
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.MethodClass = aSource.ME_CLASS
            aTarget.Reanalysis = aSource.REANALYSIS
            aTarget.MethodDefinitionVersion = aSource.MT_VERSION
            aTarget.Description = aSource.DESCRIPTION
            aTarget.ValueF = aSource.VALUE_F
            aTarget.ValueS = aSource.VALUE_S
            aTarget.Unit = aSource.UNIT
            aTarget.ExecutionStartDate = aSource.EXEC_START_DATE
            aTarget.ExecutionEndDate = aSource.EXEC_END_DATE
            aTarget.Executor = aSource.EXECUTOR
            aTarget.Equipment = aSource.EQ
            aTarget.EquipmentVersion = aSource.EQ_VERSION
            aTarget.PlannedExecutor = aSource.PLANNED_EXECUTOR
            aTarget.PlannedEquipment = aSource.PLANNED_EQ
            aTarget.PlannedEquipmentVersion = aSource.PLANNED_EQ_VERSION
            aTarget.ManuallyAdded = aSource.MANUALLY_ADDED
            aTarget.ManuallyEntered = aSource.MANUALLY_ENTERED
            aTarget.AllowAdd = aSource.ALLOW_ADD
            aTarget.AssignDate = aSource.ASSIGN_DATE
            aTarget.AssignedBy = aSource.ASSIGNED_BY
            aTarget.Delay = aSource.DELAY
            aTarget.DelayUnit = aSource.DELAY_UNIT
            aTarget.Format = aSource.FORMAT
            aTarget.Accuracy = aSource.ACCURACY
            aTarget.RealCost = aSource.REAL_COST
            aTarget.RealTime = aSource.REAL_TIME
            aTarget.Calibration = aSource.CALIBRATION
            aTarget.ConfirmComplete = aSource.CONFIRM_COMPLETE
            aTarget.MethodResultEditable = aSource.ME_RESULT_EDITABLE
            aTarget.NextCell = aSource.NEXT_CELL
            aTarget.Sop = aSource.SOP
            aTarget.SopVersion = aSource.SOP_VERSION
            aTarget.PlausLow = aSource.PLAUS_LOW
            aTarget.PlausHigh = aSource.PLAUS_HIGH
            aTarget.WinSizeX = aSource.WINSIZE_X
            aTarget.WinSizeY = aSource.WINSIZE_Y
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifeCycleVersion = aSource.LC_VERSION
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            Return aTarget
        End Function

        ''' <summary>
        ''' Copies a sample method cell row onto an existing MethodCellStub, including Cell and
        ''' CellShortDescription, which the header DTO overload leaves alone. Sequence, SaveType,
        ''' CreateNew, ValidationFunction and Version are not assigned here. Those come only from
        ''' the DTO overload.
        ''' </summary>
        Public Shared Function Map(aSource As efm.RndvScMeCell, aTarget As Global.RnD.BusinessLayer.EF.Stubs.MethodCellStub) As Global.RnD.BusinessLayer.EF.Stubs.MethodCellStub
            aTarget.SampleId = aSource.SC
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.Parameter = aSource.PA
            aTarget.ParameterNode = aSource.PANODE
            aTarget.Method = aSource.ME
            aTarget.MethodNode = aSource.MENODE
            aTarget.Reanalysis = aSource.REANALYSIS
            aTarget.ColumnGroup = aSource.COL_GROUP
            aTarget.RadioButtonGroup = aSource.RADIO_BUTTON_GROUP
            aTarget.Cell = aSource.CELL
            aTarget.CellShortDescription = aSource.CELL_SHORT_DESC
            aTarget.CellNode = aSource.CELLNODE
            aTarget.ValueF = aSource.VALUE_F
            aTarget.ValueS = aSource.VALUE_S
            aTarget.WinSizeX = aSource.WINSIZE_X
            aTarget.WinSizeY = aSource.WINSIZE_Y
            aTarget.PositionX = aSource.POS_X
            aTarget.PositionY = aSource.POS_Y
            aTarget.CellType = aSource.CELL_TP
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsMandatory = aSource.MANDATORY
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.Equipment = aSource.EQ
            aTarget.EquipmentVersion = aSource.EQ_VERSION
            aTarget.Format = aSource.FORMAT
            aTarget.Align = aSource.ALIGN
            aTarget.Unit = aSource.UNIT
            aTarget.CalculationType = aSource.CALC_TP
            aTarget.CalculationFormula = aSource.CALC_FORMULA
            aTarget.MaxX = aSource.MAX_X
            aTarget.MaxY = aSource.MAX_Y
            aTarget.MultiSelect = aSource.MULTI_SELECT
            aTarget.CommentRequired = aSource.COMMENT_REQUIRED
            aTarget.LayoutId = aSource.LY
            Return aTarget
        End Function

        ''' <summary>
        ''' Copies a cell output row onto an existing output stub. The save target keys SAVE_PG,
        ''' SAVE_PA and SAVE_ME are flattened from nullable, while their node members are copied as
        ''' they are. For example, a row with SAVE_PG empty and SAVE_PGNODE 2 gives
        ''' SaveParameterGroup the default and SaveParameterGroupNode 2.
        ''' </summary>
        Public Shared Function Map(aSource As efm.RndvScMeCellOutput, aTarget As Global.RnD.BusinessLayer.EF.Stubs.MethodCellOutputStub) As Global.RnD.BusinessLayer.EF.Stubs.MethodCellOutputStub
            aTarget.SaveParameterGroupNode = aSource.SAVE_PGNODE
            ' Save versions fall to the default when empty, the same rule as in the RndvMtCell
            ' overload, so either source leaves the stub in the same form.
            aTarget.SaveParameterProfileVersion = aSource.SAVE_PP_VERSION.GetValueOrDefault()
            aTarget.SaveParameterNode = aSource.SAVE_PANODE
            aTarget.SaveParameterDefinitionVersion = aSource.SAVE_PR_VERSION.GetValueOrDefault()
            aTarget.SaveMethodNode = aSource.SAVE_MENODE
            aTarget.SaveMethodDefinitionVersion = aSource.SAVE_MT_VERSION.GetValueOrDefault()
            aTarget.SaveIdNode = aSource.SAVE_IDNODE
            aTarget.SaveReanalysis = aSource.SAVE_REANALYSIS
            aTarget.SampleId = aSource.SC
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.Parameter = aSource.PA
            aTarget.ParameterNode = aSource.PANODE
            aTarget.Method = aSource.ME
            aTarget.MethodNode = aSource.MENODE
            aTarget.Reanalysis = aSource.REANALYSIS
            aTarget.Cell = aSource.CELL
            aTarget.SaveType = aSource.SAVE_TP
            aTarget.SaveParameterGroup = aSource.SAVE_PG.GetValueOrDefault()
            aTarget.SaveParameter = aSource.SAVE_PA.GetValueOrDefault()
            aTarget.SaveMethod = aSource.SAVE_ME.GetValueOrDefault()
            aTarget.SaveId = aSource.SAVE_ID
            aTarget.CreateNew = aSource.CREATE_NEW
            Return aTarget
        End Function

        ''' <summary>
        ''' Fills a ParameterStub from a sample parameter row, creating it when aTarget is Nothing.
        ''' It sets NodeNumber, the key path, PR_VERSION as ParameterDefinitionVersion, validity
        ''' flags, class, values, execution data and status. ParameterDefinition itself comes only
        ''' from the RndvPr overload.
        ''' </summary>
        Public Shared Function Map(aSource As efm.RndvScPa, aTarget As Global.RnD.BusinessLayer.EF.Stubs.ParameterStub) As Global.RnD.BusinessLayer.EF.Stubs.ParameterStub
            If aTarget Is Nothing Then aTarget = New Global.RnD.BusinessLayer.EF.Stubs.ParameterStub()
            aTarget.NodeNumber = aSource.NodeNumber
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.Parameter = aSource.PA
            aTarget.ParameterNode = aSource.PANODE
            aTarget.ParameterDefinitionVersion = aSource.PR_VERSION
            aTarget.ConfirmUid = aSource.CONFIRM_UID
            aTarget.AllowAnyMethod = aSource.ALLOW_ANY_ME
            aTarget.CalculationMethod = aSource.CALC_METHOD
            aTarget.CalcCf = aSource.CALC_CF
            aTarget.AlarmOrder = aSource.ALARM_ORDER
            aTarget.ValidSpecsA = aSource.VALID_SPECSA
            aTarget.ValidSpecsB = aSource.VALID_SPECSB
            aTarget.ValidSpecsC = aSource.VALID_SPECSC
            aTarget.ValidTargetA = aSource.VALID_TARGETA
            aTarget.ValidTargetB = aSource.VALID_TARGETB
            aTarget.ValidTargetC = aSource.VALID_TARGETC
            aTarget.LogExceptions = aSource.LOG_EXCEPTIONS
            aTarget.Reanalysis = aSource.REANALYSIS
            aTarget.ParameterClass = aSource.PA_CLASS
            aTarget.TD_INFO = aSource.TD_INFO
            aTarget.TD_INFO_UNIT = aSource.TD_INFO_UNIT
            aTarget.SampleId = aSource.SC
            aTarget.ParameterGroup = aSource.PG
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.ValueS = aSource.VALUE_S
            aTarget.Unit = aSource.UNIT
            aTarget.ValueF = aSource.VALUE_F
            aTarget.ManuallyEntered = aSource.MANUALLY_ENTERED
            aTarget.ManuallyAdded = aSource.MANUALLY_ADDED
            aTarget.ExecutionStartDate = aSource.EXEC_START_DATE
            aTarget.ExecutionEndDate = aSource.EXEC_END_DATE
            aTarget.Executor = aSource.EXECUTOR
            aTarget.PlannedExecutor = aSource.PLANNED_EXECUTOR
            aTarget.AssignDate = aSource.ASSIGN_DATE
            aTarget.AssignedBy = aSource.ASSIGNED_BY
            aTarget.Format = aSource.FORMAT
            aTarget.Delay = aSource.DELAY
            aTarget.DelayUnit = aSource.DELAY_UNIT
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifeCycleVersion = aSource.LC_VERSION
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            Return aTarget
        End Function

        ''' <summary>
        ''' Copies a sample parameter group row onto an existing ParameterGroupStub; a Nothing
        ''' target throws. Together with the RndvScPg writer above, it forms a round trip that keeps
        ''' every column that writer sets. The only change on the way is that an empty CONTEXT
        ''' returns as the default.
        ''' </summary>
        Public Shared Function Map(aSource As efm.RndvScPg, aTarget As Global.RnD.BusinessLayer.EF.Stubs.ParameterGroupStub) As Global.RnD.BusinessLayer.EF.Stubs.ParameterGroupStub
            aTarget.ConfirmAssign = aSource.CONFIRM_ASSIGN
            aTarget.NeverCreateMethods = aSource.NEVER_CREATE_METHODS
            aTarget.Reanalysis = aSource.REANALYSIS
            aTarget.ParameterGroupClass = aSource.PG_CLASS
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.NodeNumber = aSource.NodeNumber
            aTarget.SampleId = aSource.SC
            ' A NULL CONTEXT becomes the default here. The writer stores it back as that value.
            aTarget.Context = aSource.CONTEXT.GetValueOrDefault()
            aTarget.ParameterGroup = aSource.PG
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.ParameterProfileVersion = aSource.PP_VERSION
            aTarget.ContextKey1 = aSource.CONTEXT_KEY1
            aTarget.ContextKey2 = aSource.CONTEXT_KEY2
            aTarget.ContextKey3 = aSource.CONTEXT_KEY3
            aTarget.ContextKey4 = aSource.CONTEXT_KEY4
            aTarget.ContextKey5 = aSource.CONTEXT_KEY5
            aTarget.Description = aSource.DESCRIPTION
            aTarget.ValueS = aSource.VALUE_S
            aTarget.Unit = aSource.UNIT
            aTarget.ValueF = aSource.VALUE_F
            aTarget.ManuallyEntered = aSource.MANUALLY_ENTERED
            aTarget.ManuallyAdded = aSource.MANUALLY_ADDED
            aTarget.ExecutionStartDate = aSource.EXEC_START_DATE
            aTarget.ExecutionEndDate = aSource.EXEC_END_DATE
            aTarget.Executor = aSource.EXECUTOR
            aTarget.PlannedExecutor = aSource.PLANNED_EXECUTOR
            aTarget.AssignDate = aSource.ASSIGN_DATE
            aTarget.AssignedBy = aSource.ASSIGNED_BY
            aTarget.Format = aSource.FORMAT
            aTarget.Delay = aSource.DELAY
            aTarget.DelayUnit = aSource.DELAY_UNIT
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifeCycleVersion = aSource.LC_VERSION
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            Return aTarget
        End Function

        ''' <summary>
        ''' Copies only the sample's modify, history, life cycle, intervention, status, active and
        ''' study members onto an existing SampleStub. No key is assigned, and a Nothing target
        ''' throws.
        ''' </summary>
        Public Shared Function Map(aSource As bli.Model.SampleFullDTO, aTarget As Global.RnD.BusinessLayer.EF.Stubs.SampleStub) As Global.RnD.BusinessLayer.EF.Stubs.SampleStub
            aTarget.AllowModify = aSource.AllowModify
            aTarget.LogHistory = aSource.LogHistory
            aTarget.LifeCycle = aSource.LifeCycle
            aTarget.IsIntervention = aSource.IsIntervention
            aTarget.Status = aSource.Status
            aTarget.Active = aSource.Active
            aTarget.Study = aSource.Study
            Return aTarget
        End Function

        ''' <summary>
        ''' A formulation favourite's compare row: what the favourite shows (type, titles, key,
        ''' gauger flag) on the material it points at (material value, level, formulation), with
        ''' an empty cell dictionary for the formulations' cells.
        ''' </summary>
        Public Shared Function Map(aFavorite As efm.RndvFmFavorite, aMaterial As efm.RndvFmMat, aTarget As bli.FWB.Model.MaterialFavoriteCompareRowDTO) As bli.FWB.Model.MaterialFavoriteCompareRowDTO
            ' This overload takes three parameters, so FindMap, which keeps only two-parameter Map
            ' methods, never selects it. Callers call it directly and must pass a real target.
            aTarget.Type = aFavorite.TYPE
            aTarget.Title = aFavorite.TITLE
            aTarget.FieldTitle = aFavorite.FIELD_TITLE
            aTarget.Key = aFavorite.KEY
            aTarget.AsGauger = aFavorite.AS_GAUGER
            ' The material side fills value, level and Formulation, which is taken from the
            ' material row's RQ.
            aTarget.MaterialValue = aMaterial.MATERIAL_VALUE
            aTarget.Level = aMaterial.LEVEL
            aTarget.Formulation = aMaterial.RQ
            ' An existing Cells dictionary is kept with all its entries. Only a missing one is
            ' replaced by a new, empty dictionary, so a reused row still holds the cells it had.
            If aTarget.Cells Is Nothing Then aTarget.Cells = New Dictionary(Of String, bli.FWB.Model.MaterialFavoriteCompareRowDTO.MaterialFavoriteGridCellBaseDTO)
            Return aTarget
        End Function
    End Class

End Namespace
