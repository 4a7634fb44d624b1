' Declares an info card lookup by short description for an object type, id and optional version,
' given the info cards already loaded.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace ContextProvider
    Public Interface IInfoCardProvider
        Function GetInfoCardsByShortDescription(aObjectType As ObjectType, aId As Decimal, aVersion As Decimal?, aIcShortDesc As String, aExistingInfoCards As IEnumerable(Of InfoCardFullDTO)) As IEnumerable(Of InfoCardFullDTO)
    End Interface
End Namespace
