''' <summary>
''' Component label processing for tokens from taxonomy
''' </summary>
Public Interface IComponentLabelProcedures

    ''' <summary>
    ''' Factory for creating component labels
    ''' </summary>
    Function CreateNewLabel(aTokens As List(Of Model.Belmebex.ILabelToken), aText As String, aHtml As String, aLanguage as string) As Model.Belmebex.IComponentLabel
End Interface
