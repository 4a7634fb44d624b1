' One nutritional parameter with description, format and unit, whose value may be a nullable
' number or a string.
Imports RnD.Common.Interfaces

Namespace Model
Public Class NutritionalParameterDTO
    Inherits BaseDTO
    Public Property ParameterDefinition As Decimal?
    Public Property ShortDescription As String
    Public Property Format As String
    Public Property Value As Double?
    Public Property StringValue As String
    Public Property Unit As String
End Class
End Namespace
