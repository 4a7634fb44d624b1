Namespace Model.BaseTypes
    ''' <summary>
    ''' Marks customization objects that carry attributes; each declares its own Attributes list.
    ''' </summary>
    Public Interface IHasAttributes
    End Interface
End Namespace
