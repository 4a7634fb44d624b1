' Settable holder for one nutritional parameter behind INutritionalParameter, with no logic. A
' parameter can carry a nullable numeric Value, a StringValue or both, along with its format and
' unit.
Namespace Model.Belmebex
Public Class NutritionalParameter

    Implements INutritionalParameter

    Public Property ParameterDefinition As Decimal? Implements INutritionalParameter.ParameterDefinition
    Public Property ShortDescription As String Implements INutritionalParameter.ShortDescription
    Public Property Format As String Implements INutritionalParameter.Format
    Public Property Value As Double? Implements INutritionalParameter.Value
    Public Property StringValue As String Implements INutritionalParameter.StringValue
    Public Property Unit As String Implements INutritionalParameter.Unit

End Class
End Namespace
