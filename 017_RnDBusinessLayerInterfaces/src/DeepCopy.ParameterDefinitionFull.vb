' Builds a fresh ParameterDefinitionFullDTO from a source by assigning each property one at a
' time. The properties cover identity, lifecycle, unit and format, default value, delay, the A, B
' and C spec/limit/target groups, calculation settings and the related collections. Collections
' such as MethodDefinitions, Attributes and Translations are assigned directly, not copied element
' by element through other Copy overloads. The method takes no target or counter, so no break
' check applies.
Partial Public Class DeepCopy

    Public Shared Function Copy(source As BusinessLayer.Interfaces.Model.ParameterDefinitionFullDTO) As BusinessLayer.Interfaces.Model.ParameterDefinitionFullDTO
        ' A null source returns Nothing; any other source produces a new object.
        If source Is Nothing Then Return Nothing
        Dim result As New BusinessLayer.Interfaces.Model.ParameterDefinitionFullDTO()
        ' AllowModify is set here and again near the end from the same source value, so the later
        ' assignment decides the result. Changing only this first line has no effect while the
        ' later one still runs after it.
        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight
        result.ID = source.ID
        result.ObjectVersion = source.ObjectVersion
        result.Description = source.Description
        result.Sequence = source.Sequence
        result.LogHistory = source.LogHistory
        result.IsTemplate = source.IsTemplate
        result.LifeCycle = source.LifeCycle
        result.LifecycleVersion = source.LifecycleVersion
        result.LifeCycleDescription = source.LifeCycleDescription
        result.StatusStyle1 = source.StatusStyle1
        result.Unit = source.Unit
        result.UnitValueList = source.UnitValueList
        result.Format = source.Format
        result.EffectiveFrom = source.EffectiveFrom
        result.EffectiveTill = source.EffectiveTill
        result.AllowAnyMethod = source.AllowAnyMethod
        result.DefaultValue = source.DefaultValue
        result.DefaultValueType = source.DefaultValueType
        result.Delay = source.Delay
        result.DelayUnit = source.DelayUnit
        result.SampleLifeCycleID = source.SampleLifeCycleID
        result.AlarmOrder = source.AlarmOrder
        ' Each of the A, B and C sets copies its Specs, Limit and Target separately, and nothing
        ' here checks that limits and targets agree.
        result.SetASpecs = source.SetASpecs
        result.SetALimit = source.SetALimit
        result.SetATarget = source.SetATarget
        result.SetBSpecs = source.SetBSpecs
        result.SetBLimit = source.SetBLimit
        result.SetBTarget = source.SetBTarget
        result.SetCSpecs = source.SetCSpecs
        result.SetCLimit = source.SetCLimit
        result.SetCTarget = source.SetCTarget
        result.ShortDescription = source.ShortDescription
        result.InheritAttribute = source.InheritAttribute
        result.CalculationMethod = source.CalculationMethod
        result.CalculationCustomFunction = source.CalculationCustomFunction
        result.LastComment = source.LastComment
        result.MinimumResults = source.MinimumResults
        result.StatusDescription = source.StatusDescription
        result.Status = source.Status
        result.Active = source.Active
        result.AllowModify = source.AllowModify
        result.UNIQUE_ID = source.UNIQUE_ID
        result.ParameterDefinitionMethodDefinitions = source.ParameterDefinitionMethodDefinitions
        result.MethodDefinitions = source.MethodDefinitions
        result.Attributes = source.Attributes
        result.AccessRights = source.AccessRights
        result.ParameterDefinitionChartTypes = source.ParameterDefinitionChartTypes
        result.Translations = source.Translations
        result.LocalizableProperties = source.LocalizableProperties
        Return result
    End Function
End Class
