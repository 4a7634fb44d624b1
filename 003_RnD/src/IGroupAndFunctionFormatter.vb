''' <summary>
''' Prepends to, appends to, or wraps component labels, wrapping group contents around a callback.
''' </summary>
Public Interface IGroupAndFunctionFormatter
    Sub Prepend(aLabel As Model.Belmebex.IComponentLabel)
    Sub Append(aLabel As Model.Belmebex.IComponentLabel)
    Sub FormatGroupContents(aLabel As Model.Belmebex.IComponentLabel, callback As Action)
End Interface
