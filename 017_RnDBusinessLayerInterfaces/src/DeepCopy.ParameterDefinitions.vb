' Copies parameter definition DTOs for DeepCopy. The full DTO is copied onto a caller-supplied
' target, while the header DTO has both a new-instance overload and a source/target overload. Full
' copies take the header's scalar fields plus method definitions, attributes, access rights, chart
' types, translations and localizable properties. All of these are assigned directly rather than
' through nested Copy calls. Every source/target overload here runs HandleCounter and ShouldBreak
' before touching target and returns target on success.
Option Explicit On 
Option Strict On

Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

    ''' <summary>
    ''' Example: with a non-Nothing source and target and ShouldBreak returning False, target
    ''' receives each listed value and the same target reference is returned. With a Nothing target
    ''' the method returns Nothing and source is not read.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ParameterDefinitionFullDTO, ByVal target As ParameterDefinitionFullDTO, ByVal ParamArray counter() As Integer) As ParameterDefinitionFullDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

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
        ' Unit, value list, format and effective range are all taken from source, so none of the
        ' values target held for them before the call remain.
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
        ' Sets A, B and C each copy specs, limit and target in that order; a new set would need
        ' three matching lines here and in both header overloads.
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
        ' CalculationMethod and CalculationCustomFunction are taken together, so the method and
        ' its custom function on target come from the same source.
        target.CalculationMethod = source.CalculationMethod
        target.CalculationCustomFunction = source.CalculationCustomFunction
        ' LastComment is assigned as it is; it does not go through the comment Copy overloads.
        target.LastComment = source.LastComment
        target.MinimumResults = source.MinimumResults
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID
        ' From here on come the collection properties that the header overloads do not assign;
        ' they are set directly, not passed through Copy.
        target.ParameterDefinitionMethodDefinitions = source.ParameterDefinitionMethodDefinitions
        target.MethodDefinitions = source.MethodDefinitions
        target.Attributes = source.Attributes
        target.AccessRights = source.AccessRights
        target.ParameterDefinitionChartTypes = source.ParameterDefinitionChartTypes
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties

        Return target
    End Function


    ''' <summary>
    ''' Returns Nothing for a Nothing source; otherwise returns a new header DTO with the scalar
    ''' fields of the definition and no collection properties set from source.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ParameterDefinitionHeaderDTO) As ParameterDefinitionHeaderDTO
        If source Is Nothing Then Return Nothing
        Dim newTarget As New ParameterDefinitionHeaderDTO

        newTarget.AllowModify = source.AllowModify
        newTarget.AccessRight = source.AccessRight
        newTarget.ID = source.ID
        newTarget.ObjectVersion = source.ObjectVersion
        newTarget.Description = source.Description
        newTarget.Sequence = source.Sequence
        newTarget.LogHistory = source.LogHistory
        newTarget.IsTemplate = source.IsTemplate
        newTarget.LifeCycle = source.LifeCycle
        newTarget.LifecycleVersion = source.LifecycleVersion
        newTarget.LifeCycleDescription = source.LifeCycleDescription
        newTarget.StatusStyle1 = source.StatusStyle1
        newTarget.Unit = source.Unit
        newTarget.UnitValueList = source.UnitValueList
        newTarget.Format = source.Format
        newTarget.EffectiveFrom = source.EffectiveFrom
        newTarget.EffectiveTill = source.EffectiveTill
        newTarget.AllowAnyMethod = source.AllowAnyMethod
        newTarget.DefaultValue = source.DefaultValue
        newTarget.DefaultValueType = source.DefaultValueType
        newTarget.Delay = source.Delay
        newTarget.DelayUnit = source.DelayUnit
        newTarget.SampleLifeCycleID = source.SampleLifeCycleID
        newTarget.AlarmOrder = source.AlarmOrder
        ' The specs, limits and targets of sets A, B and C are copied in the same order as in the
        ' full overload.
        newTarget.SetASpecs = source.SetASpecs
        newTarget.SetALimit = source.SetALimit
        newTarget.SetATarget = source.SetATarget
        newTarget.SetBSpecs = source.SetBSpecs
        newTarget.SetBLimit = source.SetBLimit
        newTarget.SetBTarget = source.SetBTarget
        newTarget.SetCSpecs = source.SetCSpecs
        newTarget.SetCLimit = source.SetCLimit
        newTarget.SetCTarget = source.SetCTarget
        newTarget.ShortDescription = source.ShortDescription
        newTarget.InheritAttribute = source.InheritAttribute
        newTarget.CalculationMethod = source.CalculationMethod
        newTarget.CalculationCustomFunction = source.CalculationCustomFunction
        newTarget.LastComment = source.LastComment
        newTarget.MinimumResults = source.MinimumResults
        newTarget.StatusDescription = source.StatusDescription
        newTarget.Status = source.Status
        newTarget.Active = source.Active
        newTarget.AllowModify = source.AllowModify
        newTarget.UNIQUE_ID = source.UNIQUE_ID

        Return newTarget
    End Function


    ''' <summary>
    ''' Overwrites only the scalar header fields on target, and any property not listed keeps its
    ''' value. Nothing is returned on a break or a missing argument; otherwise target itself is
    ''' returned.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ParameterDefinitionHeaderDTO, ByVal target As ParameterDefinitionHeaderDTO, ByVal ParamArray counter() As Integer) As ParameterDefinitionHeaderDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        ' This assignment list matches the new-instance header overload line for line, so a field
        ' added to one should be added to the other.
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
        ' The values of sets A, B and C follow the same order here as in the other two overloads
        ' in this file.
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

        Return target
    End Function

End Class
