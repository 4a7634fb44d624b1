' Copies a sample-type parameter profile header into a new instance, assigning every listed
' property from source in one object initializer. Only this new-instance overload is defined for
' the type, so this path has no counter check.
Partial Public Class DeepCopy 
    Public Shared Function Copy(ByVal source As Model.SampleTypeParameterProfileHeaderDTO) As Model.SampleTypeParameterProfileHeaderDTO
        ' A Nothing source returns Nothing instead of an empty header.
        If source Is Nothing Then Return Nothing
        ' Every member is assigned directly, including the five context keys with their
        ' descriptions and types, the frequency settings and the Last* values. None goes through
        ' another Copy overload, so the result holds the same values source holds.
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

End Class
