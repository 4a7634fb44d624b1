' Copies a ProtocolCellParameterProfileDTO either into a new instance or over an existing target,
' using identical property lists in both forms. The overwriting form consults the shared counter
' through HandleCounter and ShouldBreak before doing anything else.
Partial Public Class DeepCopy

  ''' <summary>
  ''' The new instance is built with the parameterless constructor, and only the properties listed
  ''' below take the source's values.
  ''' </summary>
  Public Shared Function Copy(source As Model.ProtocolCellParameterProfileDTO) As Model.ProtocolCellParameterProfileDTO
    If source Is Nothing Then Return Nothing
    Dim target As New Model.ProtocolCellParameterProfileDTO
    ' Context keys travel with their descriptions and types, so key N on the copy stays paired
    ' with description N and type N. For example, CONTEXT_KEY2 keeps ContextKey2Description and
    ' ContextKey2Type from the same source.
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
    target.Protocol = source.Protocol
    target.Version = source.Version
    target.ParameterProfile = source.ParameterProfile
    target.ParameterProfileVersion = source.ParameterProfileVersion
    ' Row, column and Sequence are copied unchanged, so the copy addresses the same protocol cell
    ' and ordering position as the source.
    target.ProtocolRow = source.ProtocolRow
    target.ProtocolColumn = source.ProtocolColumn
    target.Sequence = source.Sequence

    Return target
  End Function
  ''' <summary>
  ''' Writes into target and hands back that same object; an omitted counter arrives as an empty
  ''' array.
  ''' </summary>
  Public Shared Function Copy(source As Model.ProtocolCellParameterProfileDTO, target As Model.ProtocolCellParameterProfileDTO, ParamArray counter() As Integer) As Model.ProtocolCellParameterProfileDTO
    counter = HandleCounter(counter)
    If ShouldBreak(counter) Then Return Nothing
    ' A Nothing source or target stops the call before any write, so a null argument never leaves
    ' target half filled.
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
    target.Protocol = source.Protocol
    target.Version = source.Version
    target.ParameterProfile = source.ParameterProfile
    target.ParameterProfileVersion = source.ParameterProfileVersion
    target.ProtocolRow = source.ProtocolRow
    target.ProtocolColumn = source.ProtocolColumn
    target.Sequence = source.Sequence

    Return target
  End Function

End Class
