' Reads attribute headers of a parameter profile, found by nullable id and version plus a context
' and five string keys.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IParameterProfileAttributes

    Function GetHeaders(
        aParameterProfileId As Decimal?,
        aParameterProfileVersion As Decimal?,
        aContext As Decimal,
        aKey1 As String,
        aKey2 As String,
        aKey3 As String,
        aKey4 As String,
        aKey5 As String) As IEnumerable(Of AttributeDTO)

End Interface
