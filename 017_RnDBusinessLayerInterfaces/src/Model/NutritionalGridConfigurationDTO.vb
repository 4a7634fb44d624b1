' Configures a nutritional grid through its parameter profile info field and value column.
Namespace Model
Public Class NutritionalGridConfigurationDTO
    Inherits Global.RnD.Common.Interfaces.BaseDTO

    Public Property ParameterProfileGridInfoField As InfoFieldDTO

    Public Property ValueColumn As Global.RnD.Common.Enums.NutritionalDataValueColumn
End Class
End Namespace
