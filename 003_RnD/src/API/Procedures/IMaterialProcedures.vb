Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Model

Namespace API.Procedures
    ''' <summary>
    ''' The two ImportMaterialFromERP overloads differ only in the type of the plant list: plant ids
    ''' as strings, or full material location objects. A Nothing literal for aListOfPlants fits both
    ''' and does not resolve, so pass a typed variable instead.
    ''' </summary>
    Public Interface IMaterialProcedures

        ''' <summary>
        ''' The material id is nullable.
        ''' </summary>
        Function GetMaterial(aMaterialId As Decimal?) As IMaterial

        ''' <summary>
        ''' Create a new Material with the minimum required information
        ''' </summary>
        ''' <param name="aMaterialShortDesc">The Material short Description</param>
        ''' <param name="aNewERPCode">The identifier of the material</param>
        ''' <param name="aDescription">The material description (oder max 30 charaters)</param>
        ''' <param name="aUnit">The material unit of measurement</param>
        ''' <param name="aMaterialSource">The source of the Material in the ERP System</param>
        ''' <param name="aListOfPlants">The list of plants (IDs) for which the Material will be "turned on" in the ERP System</param>
        ''' <returns>The imported material</returns>
        Function ImportMaterialFromERP(aMaterialShortDesc As String, aNewERPCode As String, aDescription As String, aUnit As String, aMaterialSource As String, aListOfPlants As List(Of String), aTranslations As List(Of ITranslation)) As IMaterial

        ''' <summary>
        ''' Create a new Material with the minimum required information
        ''' </summary>
        ''' <param name="aMaterialShortDesc">The Material short Description</param>
        ''' <param name="aNewERPCode">The identifier of the material</param>
        ''' <param name="aDescription">The material description (oder max 30 charaters)</param>
        ''' <param name="aUnit">The material unit of measurement</param>
        ''' <param name="aMaterialSource">The source of the Material in the ERP System</param>
        ''' <param name="aListOfPlants">The list of plants (IDs) for which the Material will be "turned on" in the ERP System</param>
        ''' <returns>The imported material</returns>
        Function ImportMaterialFromERP(aMaterialShortDesc As String, aNewERPCode As String, aDescription As String, aUnit As String, aMaterialSource As String, aListOfPlants As List(Of IMaterialLocationFull), aTranslations As List(Of ITranslation)) As IMaterial
    End Interface
End Namespace
