' Carries one saved favourite entry for a material, with display and formatting fields. Its ID is
' nullable and is exposed through IHasId. The three flags use NullableBool.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Public Class FormulationFavoriteDTO
    Inherits BaseDTO
    Implements IHasId

    ''' <summary>
    ''' Properties without an access modifier are Public in Visual Basic.
    ''' </summary>
    Property ID As Decimal? Implements IHasId.ID
    Property MaterialID As Decimal
    Property ItemID As String
    Property Type As String
    Property Title As String
    Property FieldTitle As String
    Property Format As String
    Property Key As String
    Property AsGauger As NullableBool
    Property Min As Decimal?
    Property Max As Decimal?
    Property AlwaysSelectedMaterial As NullableBool
    Property LogHistory As NullableBool
End Class
