' Copies a spec set entry, either as a new instance or by overwriting a supplied target. Both
' overloads assign the same properties in the same order: five context keys with their
' descriptions and types, the sample and parameter references, the numeric limits and deviations,
' the warning values, their string forms and IsNewEntity. No member goes through another Copy
' overload, so every value is assigned as is. The target overload passes counter through
' HandleCounter and ShouldBreak before writing.
Partial Public Class DeepCopy 
    Public Shared Function Copy(ByVal source As Model.SpecSetDTO) As Model.SpecSetDTO
        ' A Nothing source yields Nothing, not an empty spec set.
        If source Is Nothing Then Return Nothing
        ' Builds the result in one object initializer, so it is fully populated before the
        ' reference is returned.
        Dim result As New Model.SpecSetDTO With { _
            .CONTEXT = source.CONTEXT,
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
            .Sample = source.Sample,
            .ParameterGroup = source.ParameterGroup,
            .ParameterGroupNode = source.ParameterGroupNode,
            .Parameter = source.Parameter,
            .ParameterNode = source.ParameterNode,
            .LowLimit = source.LowLimit,
            .HighLimit = source.HighLimit,
            .LowSpec = source.LowSpec,
            .HighSpec = source.HighSpec,
            .LowDeviation = source.LowDeviation,
            .HighDeviation = source.HighDeviation,
            .Target = source.Target,
            .RelativeLowDeviation = source.RelativeLowDeviation,
            .RelativeHighDeviation = source.RelativeHighDeviation,
            .ParameterSpecificInfo = source.ParameterSpecificInfo,
            .ParameterProfile = source.ParameterProfile,
            .ParameterDefinition = source.ParameterDefinition,
            .Version = source.Version,
            .ParameterDefinitionVersion = source.ParameterDefinitionVersion,
            .Sequence = source.Sequence,
            .Type = source.Type,
            .WarningLimit = source.WarningLimit,
            .WarningSpec = source.WarningSpec,
            .WarningTarget = source.WarningTarget,
            .StringLowLimit = source.StringLowLimit,
            .StringHighLimit = source.StringHighLimit,
            .StringLowSpec = source.StringLowSpec,
            .StringHighSpec = source.StringHighSpec,
            .StringLowDeviation = source.StringLowDeviation,
            .StringHighDeviation = source.StringHighDeviation,
            .StringTarget = source.StringTarget,
            .IsNewEntity = source.IsNewEntity
        }
        Return result
    End Function

	''' <summary>
	''' Overwrites the caller's target in place; counter is optional through ParamArray and is an
	''' empty array when omitted.
	''' </summary>
	Public Shared Function Copy(ByVal source As Model.SpecSetDTO, ByVal target As Model.SpecSetDTO, ParamArray counter() As Integer) As Model.SpecSetDTO
		counter = HandleCounter(counter)
		' Returns Nothing before touching target when ShouldBreak stops the copy.
		If ShouldBreak(counter) Then Return Nothing

        ' If either argument is Nothing the method also returns Nothing and leaves target
        ' unchanged, so the return value alone does not show which exit was taken.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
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
        target.Sample = source.Sample
        target.ParameterGroup = source.ParameterGroup
        target.ParameterGroupNode = source.ParameterGroupNode
        target.Parameter = source.Parameter
        target.ParameterNode = source.ParameterNode
        ' Numeric limits, specs, deviations and target are copied as stored; nothing checks that
        ' low values stay below high ones or that they agree with the String properties set
        ' further down.
        target.LowLimit = source.LowLimit
        target.HighLimit = source.HighLimit
        target.LowSpec = source.LowSpec
        target.HighSpec = source.HighSpec
        target.LowDeviation = source.LowDeviation
        target.HighDeviation = source.HighDeviation
        target.Target = source.Target
        ' The relative deviations are copied alongside the absolute ones rather than recomputed
        ' from them, so both stay exactly as source had them.
        target.RelativeLowDeviation = source.RelativeLowDeviation
        target.RelativeHighDeviation = source.RelativeHighDeviation
        target.ParameterSpecificInfo = source.ParameterSpecificInfo
        target.ParameterProfile = source.ParameterProfile
        ' ParameterDefinition and ParameterDefinitionVersion are copied together with Version, so
        ' target's definition reference and version equal source's.
        target.ParameterDefinition = source.ParameterDefinition
        target.Version = source.Version
        target.ParameterDefinitionVersion = source.ParameterDefinitionVersion
        target.Sequence = source.Sequence
        target.Type = source.Type
        target.WarningLimit = source.WarningLimit
        target.WarningSpec = source.WarningSpec
        target.WarningTarget = source.WarningTarget
        ' The string forms are copied as text, not regenerated from the numeric properties above.
        target.StringLowLimit = source.StringLowLimit
        target.StringHighLimit = source.StringHighLimit
        target.StringLowSpec = source.StringLowSpec
        target.StringHighSpec = source.StringHighSpec
        target.StringLowDeviation = source.StringLowDeviation
        target.StringHighDeviation = source.StringHighDeviation
        target.StringTarget = source.StringTarget
        ' IsNewEntity is carried over rather than reset, so target reports whatever source held.
        target.IsNewEntity = source.IsNewEntity
        ' Returns the same target instance the caller passed in.
        Return target
    End Function

End Class
