Partial Public Class DeepCopy 
    ''' <summary>
    ''' Returns a new instance, or Nothing when source is Nothing. Every member is a plain
    ''' assignment, so any reference-typed member is shared with source. LastScheduled, LastCount
    ''' and LastValue are taken over unchanged, so the copy starts from source's values rather than
    ''' from defaults.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.SampleTypeParameterProfileHeaderDTO) As Model.SampleTypeParameterProfileHeaderDTO
        If source Is Nothing Then Return Nothing
        Dim result As New Model.SampleTypeParameterProfileHeaderDTO With { _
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
            .ST = source.ST,
            .Version = source.Version,
            .PP = source.PP,
            .PP_Version = source.PP_Version,
            .Sequence = source.Sequence,
            .Position = source.Position,
            .FrequencyType = source.FrequencyType,
            .FrequencyValue = source.FrequencyValue,
            .FrequencyUnit = source.FrequencyUnit,
            .InvertFrequency = source.InvertFrequency,
            .LastScheduled = source.LastScheduled,
            .LastCount = source.LastCount,
            .LastValue = source.LastValue,
            .InheritAttributes = source.InheritAttributes,
            .Description = source.Description,
            .ShortDescription = source.ShortDescription,
            .UseCurrentVersion = source.UseCurrentVersion
        }
        Return result
    End Function

	''' <summary>
	''' Overwrites every member of target in place with the value from source, using the same field
	''' list as the single-argument overload. A field added to one list is not picked up by the
	''' other.
	''' </summary>
	Public Shared Function Copy(ByVal source As Model.SampleTypeParameterProfileHeaderDTO, ByVal target As Model.SampleTypeParameterProfileHeaderDTO, ParamArray counter() As Integer) As Model.SampleTypeParameterProfileHeaderDTO
		counter = HandleCounter(counter)
		' If ShouldBreak is true, Nothing is returned and target keeps all its previous values.
		If ShouldBreak(counter) Then Return Nothing

        ' The counter check comes first, so Nothing can come back here even when both arguments
        ' are present.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        Dim newTemp = New Model.SampleTypeParameterProfileHeaderDTO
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
        target.ST = source.ST
        target.Version = source.Version
        target.PP = source.PP
        target.PP_Version = source.PP_Version
        target.Sequence = source.Sequence
        target.Position = source.Position
        ' FrequencyType, FrequencyValue, FrequencyUnit and InvertFrequency are copied as
        ' independent values. Nothing here checks that they fit together.
        target.FrequencyType = source.FrequencyType
        target.FrequencyValue = source.FrequencyValue
        target.FrequencyUnit = source.FrequencyUnit
        target.InvertFrequency = source.InvertFrequency
        ' Target takes over source's LastScheduled, LastCount and LastValue, replacing whatever
        ' target held before.
        target.LastScheduled = source.LastScheduled
        target.LastCount = source.LastCount
        target.LastValue = source.LastValue
        target.InheritAttributes = source.InheritAttributes
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription
        target.UseCurrentVersion = source.UseCurrentVersion
        Return newTemp
    End Function

End Class
