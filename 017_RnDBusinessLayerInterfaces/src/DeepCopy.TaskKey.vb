Partial Public Class DeepCopy

    ''' <summary>
    ''' New task key from source, covering all 31 fields, and a null source gives Nothing. Nested
    ''' values such as TaskKeyDependencies, TaskKeyValueSource, SqlMetaData, Translations and
    ''' LocalizableProperties are assigned directly. No new objects are built for them here.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.TaskKeyDTO) As Model.TaskKeyDTO
        ' A null source stops the copy before any object is created, so callers must check the
        ' result for Nothing before reading its properties.
        If source Is Nothing Then Return Nothing
        ' Every property of result is then set from the matching property of source. For a
        ' reference-type property, the assignment copies the reference, so a change made inside a
        ' nested object through source also shows through result.
        Dim result As New Model.TaskKeyDTO()


        result.LocalizableProperties = source.LocalizableProperties
        result.Translations = source.Translations
        result.Task = source.Task
        result.Version = source.Version
        result.ShortDescription = source.ShortDescription
        result.ColumnID = source.ColumnID
        result.ColumnType = source.ColumnType
        result.DisplayTitle = source.DisplayTitle
        result.DefaultValue = source.DefaultValue
        result.DefaultValueString = source.DefaultValueString
        result.DefaultValueFunction = source.DefaultValueFunction
        result.Operator = source.Operator
        result.IsHidden = source.IsHidden
        result.IsProtected = source.IsProtected
        result.IsMandatory = source.IsMandatory
        result.UseMultilanguage = source.UseMultilanguage
        result.ValueListType = source.ValueListType
        result.ColumnValue = source.ColumnValue
        result.Sequence = source.Sequence
        result.OrderNumber = source.OrderNumber
        result.KeyPairedWithKeyOFSeq = source.KeyPairedWithKeyOFSeq
        result.IsSecondaryKey = source.IsSecondaryKey
        result.DisplayType = source.DisplayType
        result.ColumnSortOrder = source.ColumnSortOrder
        result.MinNumberOfChar = source.MinNumberOfChar
        result.TaskKeyType = source.TaskKeyType
        result.SqlMetaData = source.SqlMetaData
        result.SqlStatement = source.SqlStatement
        result.DisplayLength = source.DisplayLength
        result.TaskKeyDependencies = source.TaskKeyDependencies
        result.TaskKeyValueSource = source.TaskKeyValueSource
        Return result
    End Function

    ''' <summary>
    ''' Writes the same 31 fields onto target, in the same order as the new-copy overload. When a
    ''' field is added to TaskKeyDTO, both overloads need it, or the two kinds of copy will differ.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.TaskKeyDTO, target As Model.TaskKeyDTO, ByVal ParamArray counter As Integer()) As Model.TaskKeyDTO
        ' On every early exit this overload returns Nothing instead of target. A caller that
        ' writes x = Copy(a, b) therefore loses its reference to b on those paths and should keep
        ' b in its own variable.
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        ' Both references are checked before the first write, so a null on either side leaves
        ' target exactly as it was. When the copy runs, the returned object is target itself, not
        ' a new object.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        ' From here on target is overwritten property by property, and nothing is merged. For
        ' example, if source.DisplayTitle is Nothing and target.DisplayTitle held a value, target
        ' ends with Nothing.
        target.LocalizableProperties = source.LocalizableProperties
        target.Translations = source.Translations
        target.Task = source.Task
        target.Version = source.Version
        target.ShortDescription = source.ShortDescription
        target.ColumnID = source.ColumnID
        target.ColumnType = source.ColumnType
        target.DisplayTitle = source.DisplayTitle
        target.DefaultValue = source.DefaultValue
        target.DefaultValueString = source.DefaultValueString
        target.DefaultValueFunction = source.DefaultValueFunction
        target.Operator = source.Operator
        target.IsHidden = source.IsHidden
        target.IsProtected = source.IsProtected
        target.IsMandatory = source.IsMandatory
        target.UseMultilanguage = source.UseMultilanguage
        target.ValueListType = source.ValueListType
        target.ColumnValue = source.ColumnValue
        target.Sequence = source.Sequence
        target.OrderNumber = source.OrderNumber
        target.KeyPairedWithKeyOFSeq = source.KeyPairedWithKeyOFSeq
        target.IsSecondaryKey = source.IsSecondaryKey
        target.DisplayType = source.DisplayType
        target.ColumnSortOrder = source.ColumnSortOrder
        target.MinNumberOfChar = source.MinNumberOfChar
        target.TaskKeyType = source.TaskKeyType
        target.SqlMetaData = source.SqlMetaData
        target.SqlStatement = source.SqlStatement
        target.DisplayLength = source.DisplayLength
        ' TaskKeyDependencies and TaskKeyValueSource are written last. They replace target's own
        ' values outright, so items that only target held are no longer reachable through target.
        target.TaskKeyDependencies = source.TaskKeyDependencies
        target.TaskKeyValueSource = source.TaskKeyValueSource
        ' This is the only path that returns target, so Copy(s, t) Is t tells the caller that all
        ' fields were written.
        Return target
    End Function
End Class
