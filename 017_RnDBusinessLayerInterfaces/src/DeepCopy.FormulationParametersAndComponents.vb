' Copies formulation DTOs (material, BOM and parameter headers, parameters, spec item values,
' layout assignments, selected parameters and components) through overloads of one shared Copy
' name, chosen by the argument's declared type. Most types get two forms. The one-argument form
' builds a new instance and copies the properties one by one. The two-argument form writes the
' source's values into a target the caller supplies. Only the one-argument forms send nested
' objects such as Parent or MaterialObject back through Copy; the two-argument forms assign them
' as they are. Each two-argument form runs its counter through HandleCounter and ShouldBreak
' before it checks for Nothing.
Imports RnD.BusinessLayer.Interfaces.FWB.Model

Partial Public Class DeepCopy


#Region "Formulation"

    ''' <summary>
    ''' Builds a fresh material header and assigns each listed property from the source. A Nothing
    ''' source returns Nothing, so callers get Nothing back instead of an exception for an absent
    ''' header.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationMaterialHeaderDTO) As FormulationMaterialHeaderDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Dim target = New FormulationMaterialHeaderDTO()
        ' Properties other than Parent are assigned directly. If Request, LogHistory or similar
        ' values are reference types, the source and the copy share the same instances.
        target.Request = source.Request
        target.MaterialUniqueID = source.MaterialUniqueID
        target.Order = source.Order
        target.ParentUniqueId = source.ParentUniqueId
        ' Parent goes through the Copy overload for its declared type instead of being shared. If
        ' that type is this header, the call recurses up the chain. For example, take A whose
        ' Parent is B, and B whose Parent is Nothing. Copy(A) builds A2, Copy(B) builds B2, and
        ' Copy(Nothing) returns Nothing, giving A2.Parent = B2 and B2.Parent = Nothing.
        target.Parent = Copy(source.Parent)
        target.Level = source.Level
        target.Specification = source.Specification
        target.SpecificationUniqueId = source.SpecificationUniqueId
        target.SpecificationVersion = source.SpecificationVersion
        target.SpecificationStatus = source.SpecificationStatus
        target.SpecificationStatusColor = source.SpecificationStatusColor
        target.MaterialValue = source.MaterialValue
        target.Description = source.Description
        target.MinQuantityForSolver = source.MinQuantityForSolver
        target.MaxQuantityForSolver = source.MaxQuantityForSolver
        target.Quantity = source.Quantity
        target.RescaledQuantity = source.RescaledQuantity
        target.RelativeQuantity = source.RelativeQuantity
        target.RolledupQuantity = source.RolledupQuantity
        target.Unit = source.Unit
        target.IsMakeUp = source.IsMakeUp
        target.IsPinned = source.IsPinned
        target.ItemChanged = source.ItemChanged
        target.LogHistory = source.LogHistory
        target.AddedByUser = source.AddedByUser
        target.RefreshedByUser = source.RefreshedByUser
        Return target
    End Function

    ''' <summary>
    ''' Overwrites an existing target in place and returns that same instance, so references the
    ''' caller already holds to target see the new values. counter is a ParamArray, so a call with
    ''' no trailing integers still receives an empty array rather than Nothing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationMaterialHeaderDTO, ByVal target As FormulationMaterialHeaderDTO, ParamArray counter As Integer()) As FormulationMaterialHeaderDTO
        ' The value HandleCounter returns replaces counter before ShouldBreak reads it, so
        ' ShouldBreak sees the handled array, not the raw argument.
        counter = HandleCounter(counter)
        ' This gate runs before the Nothing check below. When ShouldBreak reports True, the method
        ' returns Nothing and writes nothing to target, even if both arguments are valid.
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' If either side is Nothing, the method also returns Nothing without writing anything. The
        ' return value alone cannot tell this exit apart from the ShouldBreak exit.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        target.Request = source.Request
        target.MaterialUniqueID = source.MaterialUniqueID
        target.Order = source.Order
        target.ParentUniqueId = source.ParentUniqueId
        ' Unlike the one-argument form, Parent is assigned as it is, so target and source end up
        ' referring to the same parent object.
        target.Parent = source.Parent
        target.Level = source.Level
        target.Specification = source.Specification
        target.SpecificationUniqueId = source.SpecificationUniqueId
        target.SpecificationVersion = source.SpecificationVersion
        target.SpecificationStatus = source.SpecificationStatus
        target.SpecificationStatusColor = source.SpecificationStatusColor
        target.MaterialValue = source.MaterialValue
        target.Description = source.Description
        target.MinQuantityForSolver = source.MinQuantityForSolver
        target.MaxQuantityForSolver = source.MaxQuantityForSolver
        target.Quantity = source.Quantity
        target.RescaledQuantity = source.RescaledQuantity
        target.RelativeQuantity = source.RelativeQuantity
        target.RolledupQuantity = source.RolledupQuantity
        target.Unit = source.Unit
        target.IsMakeUp = source.IsMakeUp
        target.IsPinned = source.IsPinned
        target.ItemChanged = source.ItemChanged
        target.LogHistory = source.LogHistory
        target.AddedByUser = source.AddedByUser
        target.RefreshedByUser = source.RefreshedByUser
        Return target
    End Function


    ''' <summary>
    ''' Carries only MaterialList and ItemList, and assigns both rather than rebuilding them. If
    ''' they are collections, adding to the copy's list also changes the source's list.
    ''' </summary>
    Public Shared Function Copy(ByVal source As SpecItemsValueDTO) As SpecItemsValueDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Dim target = New SpecItemsValueDTO()
        target.MaterialList = source.MaterialList
        target.ItemList = source.ItemList
        Return target
    End Function

    ''' <summary>
    ''' Follows the same order as the other two-argument forms: counter handling, then ShouldBreak,
    ''' then the Nothing check, then in-place assignment that returns target itself.
    ''' </summary>
    Public Shared Function Copy(ByVal source As SpecItemsValueDTO, ByVal target As SpecItemsValueDTO, ParamArray counter As Integer()) As SpecItemsValueDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        target.MaterialList = source.MaterialList
        target.ItemList = source.ItemList
        Return target
    End Function


    ''' <summary>
    ''' Copies the RT and LY values with their versions, plus LayoutType, into a new instance.
    ''' Nothing in gives Nothing out.
    ''' </summary>
    Public Shared Function Copy(ByVal source As AssignedFormulationTypeLayoutDTO) As AssignedFormulationTypeLayoutDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Dim target = New AssignedFormulationTypeLayoutDTO()
        target.RT = source.RT
        target.RT_Version = source.RT_Version
        target.LY = source.LY
        target.LY_Version = source.LY_Version
        target.LayoutType = source.LayoutType
        Return target
    End Function

    ''' <summary>
    ''' Writes the same five values into the supplied target. It returns Nothing, with target
    ''' unchanged, when ShouldBreak fires or either argument is Nothing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As AssignedFormulationTypeLayoutDTO, ByVal target As AssignedFormulationTypeLayoutDTO, ParamArray counter As Integer()) As AssignedFormulationTypeLayoutDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        target.RT = source.RT
        target.RT_Version = source.RT_Version
        target.LY = source.LY
        target.LY_Version = source.LY_Version
        target.LayoutType = source.LayoutType
        Return target
    End Function


    ''' <summary>
    ''' Copies the four BOM header values (Request, Location, Alternative, BomUsage) into a new
    ''' instance. None of them goes through Copy.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationBomHeaderDTO) As FormulationBomHeaderDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Dim target = New FormulationBomHeaderDTO()
        target.Request = source.Request
        target.Location = source.Location
        target.Alternative = source.Alternative
        target.BomUsage = source.BomUsage
        Return target
    End Function

    ''' <summary>
    ''' Writes the four BOM header values into target and returns it. A gated or Nothing call
    ''' returns Nothing before any assignment.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationBomHeaderDTO, ByVal target As FormulationBomHeaderDTO, ParamArray counter As Integer()) As FormulationBomHeaderDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        target.Request = source.Request
        target.Location = source.Location
        target.Alternative = source.Alternative
        target.BomUsage = source.BomUsage
        Return target
    End Function


    ''' <summary>
    ''' Builds a new parameter header. Only MaterialObject is rebuilt through Copy; every quantity,
    ''' solver bound, unit and format value is assigned directly.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationParameterHeaderDTO) As FormulationParameterHeaderDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Dim target = New FormulationParameterHeaderDTO()
        target.Request = source.Request
        target.ParameterID = source.ParameterID
        target.ParameterVersion = source.ParameterVersion
        target.ParameterSequence = source.ParameterSequence
        target.MaterialUniqueID = source.MaterialUniqueID
        ' Passing MaterialObject through Copy makes the resolved overload produce a separate
        ' object, so later edits to the copy's material do not reach the source. A Nothing
        ' MaterialObject stays Nothing.
        target.MaterialObject = Copy(source.MaterialObject)
        target.ShortDescription = source.ShortDescription
        target.Quantity = source.Quantity
        target.ResolvedQuantity = source.ResolvedQuantity
        target.RolledupQuantity = source.RolledupQuantity
        target.ContributedQuantity = source.ContributedQuantity
        target.MinTotalForSolver = source.MinTotalForSolver
        target.SolverObjective = source.SolverObjective
        target.MaxTotalForSolver = source.MaxTotalForSolver
        target.Unit = source.Unit
        target.Format = source.Format
        target.LogHistory = source.LogHistory
        Return target
    End Function

    ''' <summary>
    ''' Fills an existing parameter header field for field. The values match the one-argument form,
    ''' except that MaterialObject is shared rather than rebuilt.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationParameterHeaderDTO, ByVal target As FormulationParameterHeaderDTO, ParamArray counter As Integer()) As FormulationParameterHeaderDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.Request = source.Request
        target.ParameterID = source.ParameterID
        target.ParameterVersion = source.ParameterVersion
        target.ParameterSequence = source.ParameterSequence
        target.MaterialUniqueID = source.MaterialUniqueID
        ' MaterialObject is assigned by reference here, so target and source point to the same
        ' material object after the call.
        target.MaterialObject = source.MaterialObject
        target.ShortDescription = source.ShortDescription
        target.Quantity = source.Quantity
        target.ResolvedQuantity = source.ResolvedQuantity
        target.RolledupQuantity = source.RolledupQuantity
        target.ContributedQuantity = source.ContributedQuantity
        target.MinTotalForSolver = source.MinTotalForSolver
        target.SolverObjective = source.SolverObjective
        target.MaxTotalForSolver = source.MaxTotalForSolver
        target.Unit = source.Unit
        target.Format = source.Format
        target.LogHistory = source.LogHistory
        Return target
    End Function


    ''' <summary>
    ''' Repeats the parameter header's properties and adds Header and the InfoCard, InfoCardNode and
    ''' InfoFieldNode values. MaterialObject is still the only property sent through Copy.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationParameterDTO) As FormulationParameterDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Dim target = New FormulationParameterDTO()
        target.Request = source.Request
        target.ParameterID = source.ParameterID
        target.ParameterVersion = source.ParameterVersion
        target.ParameterSequence = source.ParameterSequence
        target.MaterialUniqueID = source.MaterialUniqueID
        target.MaterialObject = Copy(source.MaterialObject)
        target.ShortDescription = source.ShortDescription
        target.Quantity = source.Quantity
        target.ResolvedQuantity = source.ResolvedQuantity
        target.RolledupQuantity = source.RolledupQuantity
        target.ContributedQuantity = source.ContributedQuantity
        target.MinTotalForSolver = source.MinTotalForSolver
        target.SolverObjective = source.SolverObjective
        target.MaxTotalForSolver = source.MaxTotalForSolver
        target.Unit = source.Unit
        target.Format = source.Format
        target.LogHistory = source.LogHistory
        ' Header is assigned as it is, not passed through Copy. If it is a reference type, the new
        ' parameter and the source refer to the same header object.
        target.Header = source.Header
        target.InfoCard = source.InfoCard
        target.InfoCardNode = source.InfoCardNode
        target.InfoFieldNode = source.InfoFieldNode
        Return target
    End Function

    ''' <summary>
    ''' Writes every parameter property, including Header and the InfoCard values, into target in
    ''' place. MaterialObject and Header are both assigned directly here.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationParameterDTO, ByVal target As FormulationParameterDTO, ParamArray counter As Integer()) As FormulationParameterDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If

        target.Request = source.Request
        target.ParameterID = source.ParameterID
        target.ParameterVersion = source.ParameterVersion
        target.ParameterSequence = source.ParameterSequence
        target.MaterialUniqueID = source.MaterialUniqueID
        target.MaterialObject = source.MaterialObject
        target.ShortDescription = source.ShortDescription
        target.Quantity = source.Quantity
        target.ResolvedQuantity = source.ResolvedQuantity
        target.RolledupQuantity = source.RolledupQuantity
        target.ContributedQuantity = source.ContributedQuantity
        target.MinTotalForSolver = source.MinTotalForSolver
        target.SolverObjective = source.SolverObjective
        target.MaxTotalForSolver = source.MaxTotalForSolver
        target.Unit = source.Unit
        target.Format = source.Format
        target.LogHistory = source.LogHistory
        target.Header = source.Header
        target.InfoCard = source.InfoCard
        target.InfoCardNode = source.InfoCardNode
        target.InfoFieldNode = source.InfoFieldNode
        Return target
    End Function


    ''' <summary>
    ''' Copies a parameter definition into a new SelectedParameter, including the A, B and C sets of
    ''' specs, limits and targets. No property here goes through Copy.
    ''' </summary>
    Public Shared Function Copy(ByVal source As SelectedParameter) As SelectedParameter
        If source Is Nothing Then
            Return Nothing
        End If

        Dim target = New SelectedParameter()
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.Description = source.Description
        target.Sequence = source.Sequence
        target.LogHistory = source.LogHistory
        target.IsTemplate = source.IsTemplate
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.StatusStyle1 = source.StatusStyle1
        target.Unit = source.Unit
        target.UnitValueList = source.UnitValueList
        target.Format = source.Format
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.AllowAnyMethod = source.AllowAnyMethod
        target.DefaultValue = source.DefaultValue
        target.DefaultValueType = source.DefaultValueType
        target.Delay = source.Delay
        target.DelayUnit = source.DelayUnit
        target.SampleLifeCycleID = source.SampleLifeCycleID
        target.AlarmOrder = source.AlarmOrder
        target.SetASpecs = source.SetASpecs
        target.SetALimit = source.SetALimit
        target.SetATarget = source.SetATarget
        target.SetBSpecs = source.SetBSpecs
        target.SetBLimit = source.SetBLimit
        target.SetBTarget = source.SetBTarget
        target.SetCSpecs = source.SetCSpecs
        target.SetCLimit = source.SetCLimit
        target.SetCTarget = source.SetCTarget
        target.ShortDescription = source.ShortDescription
        target.InheritAttribute = source.InheritAttribute
        target.CalculationMethod = source.CalculationMethod
        target.CalculationCustomFunction = source.CalculationCustomFunction
        target.LastComment = source.LastComment
        target.MinimumResults = source.MinimumResults
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID
        ' These collection-like values (method definitions, attributes, access rights, chart
        ' types, translations, localizable properties) are assigned rather than duplicated. If
        ' they are reference types, changes made through the copy show up in the source.
        target.ParameterDefinitionMethodDefinitions = source.ParameterDefinitionMethodDefinitions
        target.MethodDefinitions = source.MethodDefinitions
        target.Attributes = source.Attributes
        target.AccessRights = source.AccessRights
        target.ParameterDefinitionChartTypes = source.ParameterDefinitionChartTypes
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        target.ValueField = source.ValueField
        Return target
    End Function

    ''' <summary>
    ''' Matches the one-argument form property for property, so both forms leave the same values on
    ''' the result. The differences are the counter gate and the reuse of the caller's target
    ''' instance.
    ''' </summary>
    Public Shared Function Copy(ByVal source As SelectedParameter, ByVal target As SelectedParameter, ParamArray counter As Integer()) As SelectedParameter
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.Description = source.Description
        target.Sequence = source.Sequence
        target.LogHistory = source.LogHistory
        target.IsTemplate = source.IsTemplate
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.StatusStyle1 = source.StatusStyle1
        target.Unit = source.Unit
        target.UnitValueList = source.UnitValueList
        target.Format = source.Format
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.AllowAnyMethod = source.AllowAnyMethod
        target.DefaultValue = source.DefaultValue
        target.DefaultValueType = source.DefaultValueType
        target.Delay = source.Delay
        target.DelayUnit = source.DelayUnit
        target.SampleLifeCycleID = source.SampleLifeCycleID
        target.AlarmOrder = source.AlarmOrder
        target.SetASpecs = source.SetASpecs
        target.SetALimit = source.SetALimit
        target.SetATarget = source.SetATarget
        target.SetBSpecs = source.SetBSpecs
        target.SetBLimit = source.SetBLimit
        target.SetBTarget = source.SetBTarget
        target.SetCSpecs = source.SetCSpecs
        target.SetCLimit = source.SetCLimit
        target.SetCTarget = source.SetCTarget
        target.ShortDescription = source.ShortDescription
        target.InheritAttribute = source.InheritAttribute
        target.CalculationMethod = source.CalculationMethod
        target.CalculationCustomFunction = source.CalculationCustomFunction
        target.LastComment = source.LastComment
        target.MinimumResults = source.MinimumResults
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ParameterDefinitionMethodDefinitions = source.ParameterDefinitionMethodDefinitions
        target.MethodDefinitions = source.MethodDefinitions
        target.Attributes = source.Attributes
        target.AccessRights = source.AccessRights
        target.ParameterDefinitionChartTypes = source.ParameterDefinitionChartTypes
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        target.ValueField = source.ValueField
        Return target
    End Function


    ''' <summary>
    ''' Builds a calculated parameter from the common parameter properties plus CalculationFormula
    ''' and ValueS. As in the other parameter copies, MaterialObject alone goes through Copy.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationCalculatedParameterDTO) As FormulationCalculatedParameterDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Dim target = New FormulationCalculatedParameterDTO()
        target.Request = source.Request
        target.ParameterID = source.ParameterID
        target.ParameterVersion = source.ParameterVersion
        target.ParameterSequence = source.ParameterSequence
        target.MaterialUniqueID = source.MaterialUniqueID
        ' Rebuilding MaterialObject gives the calculated copy its own material object; a Nothing
        ' value passes through as Nothing.
        target.MaterialObject = Copy(source.MaterialObject)
        target.ShortDescription = source.ShortDescription
        target.Quantity = source.Quantity
        target.ResolvedQuantity = source.ResolvedQuantity
        target.RolledupQuantity = source.RolledupQuantity
        target.ContributedQuantity = source.ContributedQuantity
        target.MinTotalForSolver = source.MinTotalForSolver
        target.SolverObjective = source.SolverObjective
        target.MaxTotalForSolver = source.MaxTotalForSolver
        target.Unit = source.Unit
        target.Format = source.Format
        target.LogHistory = source.LogHistory
        target.CalculationFormula = source.CalculationFormula
        target.ValueS = source.ValueS
        Return target
    End Function

    ''' <summary>
    ''' Fills an existing calculated parameter in place and returns it. Nothing comes back, with
    ''' target unchanged, when ShouldBreak fires or either argument is Nothing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationCalculatedParameterDTO, ByVal target As FormulationCalculatedParameterDTO, ParamArray counter As Integer()) As FormulationCalculatedParameterDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        target.Request = source.Request
        target.ParameterID = source.ParameterID
        target.ParameterVersion = source.ParameterVersion
        target.ParameterSequence = source.ParameterSequence
        target.MaterialUniqueID = source.MaterialUniqueID
        ' Assigned directly, so the material object is shared between source and target after the
        ' call.
        target.MaterialObject = source.MaterialObject
        target.ShortDescription = source.ShortDescription
        target.Quantity = source.Quantity
        target.ResolvedQuantity = source.ResolvedQuantity
        target.RolledupQuantity = source.RolledupQuantity
        target.ContributedQuantity = source.ContributedQuantity
        target.MinTotalForSolver = source.MinTotalForSolver
        target.SolverObjective = source.SolverObjective
        target.MaxTotalForSolver = source.MaxTotalForSolver
        target.Unit = source.Unit
        target.Format = source.Format
        target.LogHistory = source.LogHistory
        target.CalculationFormula = source.CalculationFormula
        target.ValueS = source.ValueS
        Return target
    End Function


    ''' <summary>
    ''' Copies the component header's identity, hierarchy (Identifier, ParentIdentifier, Sequence),
    ''' format and info-card values into a new instance. All of them are assigned directly.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationComponentHeaderDTO) As FormulationComponentHeaderDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Dim target = New FormulationComponentHeaderDTO()
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.Identifier = source.Identifier
        target.ParentIdentifier = source.ParentIdentifier
        target.Sequence = source.Sequence
        target.Format = source.Format
        target.Declared = source.Declared
        target.LogHistory = source.LogHistory
        target.InfoCard = source.InfoCard
        target.InfoCardNode = source.InfoCardNode
        target.InfoFieldNode = source.InfoFieldNode
        target.AddedByUser = source.AddedByUser
        Return target
    End Function

    ''' <summary>
    ''' Writes the same component header values into target and returns it, after the counter gate
    ''' and the Nothing check.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationComponentHeaderDTO, ByVal target As FormulationComponentHeaderDTO, ParamArray counter As Integer()) As FormulationComponentHeaderDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.Identifier = source.Identifier
        target.ParentIdentifier = source.ParentIdentifier
        target.Sequence = source.Sequence
        target.Format = source.Format
        target.Declared = source.Declared
        target.LogHistory = source.LogHistory
        target.InfoCard = source.InfoCard
        target.InfoCardNode = source.InfoCardNode
        target.InfoFieldNode = source.InfoFieldNode
        target.AddedByUser = source.AddedByUser
        Return target
    End Function


    ''' <summary>
    ''' Extends the component header copy with MaterialObject, Quantity, StringQuantity and
    ''' AllowModify. Only MaterialObject is rebuilt through Copy.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationComponentDTO) As FormulationComponentDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Dim target = New FormulationComponentDTO()
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.Identifier = source.Identifier
        target.ParentIdentifier = source.ParentIdentifier
        target.Sequence = source.Sequence
        target.Format = source.Format
        target.Declared = source.Declared
        target.LogHistory = source.LogHistory
        target.InfoCard = source.InfoCard
        target.InfoCardNode = source.InfoCardNode
        target.InfoFieldNode = source.InfoFieldNode
        target.AddedByUser = source.AddedByUser
        ' MaterialObject goes through Copy here, so the new component does not share its material
        ' with the source.
        target.MaterialObject = Copy(source.MaterialObject)
        target.Quantity = source.Quantity
        target.StringQuantity = source.StringQuantity
        target.AllowModify = source.AllowModify
        Return target
    End Function

    ''' <summary>
    ''' Fills an existing component in place. It mirrors the one-argument form, except that
    ''' MaterialObject is assigned by reference.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationComponentDTO, ByVal target As FormulationComponentDTO, ParamArray counter As Integer()) As FormulationComponentDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.Identifier = source.Identifier
        target.ParentIdentifier = source.ParentIdentifier
        target.Sequence = source.Sequence
        target.Format = source.Format
        target.Declared = source.Declared
        target.LogHistory = source.LogHistory
        target.InfoCard = source.InfoCard
        target.InfoCardNode = source.InfoCardNode
        target.InfoFieldNode = source.InfoFieldNode
        target.AddedByUser = source.AddedByUser
        ' Here MaterialObject is shared rather than rebuilt, unlike in the one-argument form
        ' above.
        target.MaterialObject = source.MaterialObject
        target.Quantity = source.Quantity
        target.StringQuantity = source.StringQuantity
        target.AllowModify = source.AllowModify
        Return target
    End Function


    ''' <summary>
    ''' Builds a new rolled-up component from the common component properties plus RolledupQuantity,
    ''' StringRolledupQuantity and AllowModify. No property here is passed through Copy, so every
    ''' value is assigned directly, and a Nothing source returns Nothing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationRolledupComponentDTO) As FormulationRolledupComponentDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Dim target = New FormulationRolledupComponentDTO()
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.Identifier = source.Identifier
        target.ParentIdentifier = source.ParentIdentifier
        target.Sequence = source.Sequence
        target.Format = source.Format
        target.Declared = source.Declared
        target.LogHistory = source.LogHistory
        target.InfoCard = source.InfoCard
        target.InfoCardNode = source.InfoCardNode
        target.InfoFieldNode = source.InfoFieldNode
        target.AddedByUser = source.AddedByUser
        target.RolledupQuantity = source.RolledupQuantity
        target.StringRolledupQuantity = source.StringRolledupQuantity
        target.AllowModify = source.AllowModify
        Return target
    End Function

#End Region


End Class
