' Contract that answers, for a column name string, whether that column validates.
Namespace Calculation
Public Interface IBomColumnValidator
    Function IsValidColumn(ByVal aColumnName As String) As Boolean
End Interface
End Namespace
