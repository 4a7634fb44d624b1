' Translates API-level material requests into calls on the Belmebex business layer, reached
' through the factory passed to the constructor. Each material DTO that comes back is wrapped in a
' new RnD.Model.Material bound to the API. Lookups read through the factory session's cache. Both
' ERP import overloads first build an ERPMaterialDTO from their arguments, converting plants and
' translations into business-layer DTOs, and then pass it on together with the short description.
' Updates unwrap the model object back into its internal DTOs.
Imports RnD.Model
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.API.Procedures.Interfaces
Imports RnD.BusinessLayer.EF

Namespace API.Procedures
    ''' <summary>
    ''' Maps API-level material calls onto the Belmebex business layer and wraps the returned DTOs
    ''' as RnD.Model.Material bound to this API.
    ''' </summary>
    Friend Class MaterialProcedures
        Inherits Procedure
        Implements IMaterialProcedures

        ''' <summary>
        ''' The factory is handed to the base Procedure, and every business-layer call below goes
        ''' through BusinessObjectFactory.
        ''' </summary>
        Public Sub New(ByVal aBusinessFactorySession As BusinessLayer.EF.Factory.BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        Public Function GetMaterial(ByVal aMaterialId As Decimal?) As RnD.Model.IMaterial Implements IMaterialProcedures.GetMaterial
            ' aMaterialId must hold a value, because reading Value of an empty Nullable(Of
            ' Decimal) throws InvalidOperationException before any lookup runs.
            Return New RnD.Model.Material(GetMaterialInternal(aMaterialId.Value), API)
        End Function

        ''' <summary>
        ''' Overload for callers that know plants only by short description. Each string becomes a
        ''' MaterialLocationFullDTO with only ShortDescription set, so every other plant field keeps
        ''' its default.
        ''' </summary>
        Public Function ImportMaterialFromERP(aMaterialShortDesc As String, aNewERPCode As String, aDescription As String, aUnit As String, aMaterialSource As String, ByVal aListOfPlants As List(Of String), ByVal aTranslations As List(Of ITranslation)) As RnD.Model.IMaterial Implements IMaterialProcedures.ImportMaterialFromERP
            Dim erpMaterial As RnD.BusinessLayer.Interfaces.Belmebex.Model.ERPMaterialDTO = New RnD.BusinessLayer.Interfaces.Belmebex.Model.ERPMaterialDTO() With {
                .ERPMaterialValue = aNewERPCode,
                .Description = aDescription,
                .MaterialSource = aMaterialSource,
                .BaseUom = aUnit
             }
            erpMaterial.Plants = New List(Of RnD.BusinessLayer.Interfaces.Model.MaterialLocationFullDTO)
            ' A Nothing plant list is accepted and leaves Plants as an empty list rather than
            ' Nothing; for example, {"P1", "P2"} yields two DTOs in that order.
            If aListOfPlants IsNot Nothing Then erpMaterial.Plants.AddRange(aListOfPlants.Select(Function(plant) New RnD.BusinessLayer.Interfaces.Model.MaterialLocationFullDTO() With {.ShortDescription = plant}).ToList())
            erpMaterial.Translations = New List(Of RnD.BusinessLayer.Interfaces.Model.TranslationDTO)
            ' Each ITranslation is copied as its LanguageId plus its LocalizedProperties, keeping
            ' the input order.
            For Each translation As ITranslation In aTranslations
                Dim translationDTO As RnD.BusinessLayer.Interfaces.Model.TranslationDTO = New RnD.BusinessLayer.Interfaces.Model.TranslationDTO() With {
                  .LanguageId = translation.LanguageId,
                  .LocalizedProperties = translation.LocalizedProperties
                }
                erpMaterial.Translations.Add(translationDTO)
            Next
            ' The short description is passed separately from the DTO, and the business layer's
            ' import result is wrapped as a model material bound to this API.
            Return New RnD.Model.Material(BusinessObjectFactory.Belmebex.Material.ImportMaterialFromERP(aMaterialShortDesc, erpMaterial), API)
        End Function

        ''' <summary>
        ''' Overload that carries full plant data, with each IMaterialLocationFull field assigned to
        ''' the same-named DTO property. A property added to the interface needs a matching
        ''' assignment here, or it is silently not sent.
        ''' </summary>
        Public Function ImportMaterialFromERP(aMaterialShortDesc As String, aNewERPCode As String, aDescription As String, aUnit As String, aMaterialSource As String, aListOfPlants As List(Of IMaterialLocationFull), aTranslations As List(Of ITranslation)) As RnD.Model.IMaterial Implements IMaterialProcedures.ImportMaterialFromERP
            Dim erpMaterial As RnD.BusinessLayer.Interfaces.Belmebex.Model.ERPMaterialDTO = New RnD.BusinessLayer.Interfaces.Belmebex.Model.ERPMaterialDTO() With {
                    .ERPMaterialValue = aNewERPCode,
                    .Description = aDescription,
                    .MaterialSource = aMaterialSource,
                    .BaseUom = aUnit
                 }
            erpMaterial.Plants = New List(Of RnD.BusinessLayer.Interfaces.Model.MaterialLocationFullDTO)
            ' Plant DTOs are appended in the order the caller supplied them.
            For Each plant As IMaterialLocationFull In aListOfPlants
                Dim locationFullDTO As RnD.BusinessLayer.Interfaces.Model.MaterialLocationFullDTO = New RnD.BusinessLayer.Interfaces.Model.MaterialLocationFullDTO() With {
                    .ShortDescription = plant.ShortDescription,
                    .Description = plant.Description,
                    .IssueUOM = plant.IssueUOM,
                    .AssemblyScrap = plant.AssemblyScrap,
                    .ComponentScrap = plant.ComponentScrap,
                    .LeadTimeOffset = plant.LeadTimeOffset,
                    .RelevencyToCosting = plant.RelevencyToCosting,
                    .BulkMaterial = plant.BulkMaterial,
                    .ItemCategory = plant.ItemCategory,
                    .IssueLocation = plant.IssueLocation,
                    .DiscontinuationIndicator = plant.DiscontinuationIndicator,
                    .DiscontinuationDate = plant.DiscontinuationDate,
                    .OperationalStep = plant.OperationalStep,
                    .ComponentScrapSync = plant.ComponentScrapSync,
                    .ActualStatus = plant.ActualStatus,
                    .PlannedStatus = plant.PlannedStatus
                    }
                erpMaterial.Plants.Add(locationFullDTO)
            Next

            erpMaterial.Translations = New List(Of RnD.BusinessLayer.Interfaces.Model.TranslationDTO)
            ' Translations are converted exactly as in the string-plant overload, so a change to
            ' one loop should be mirrored in the other.
            For Each translation As ITranslation In aTranslations
                Dim translationDTO As RnD.BusinessLayer.Interfaces.Model.TranslationDTO = New RnD.BusinessLayer.Interfaces.Model.TranslationDTO() With {
                      .LanguageId = translation.LanguageId,
                      .LocalizedProperties = translation.LocalizedProperties
                    }
                erpMaterial.Translations.Add(translationDTO)
            Next
            Return New RnD.Model.Material(BusinessObjectFactory.Belmebex.Material.ImportMaterialFromERP(aMaterialShortDesc, erpMaterial), API)
        End Function

        Private Function GetMaterialInternal(aMaterialId As Decimal) As RnD.BusinessLayer.Interfaces.Belmebex.Model.MaterialDTO
            ' Reads through the session cache, keyed by material id, with the Belmebex factory
            ' given as the source, so repeated requests for one id can be served from the cache.
            Return BusinessObjectFactory.GenericFactorySession.Cache.GetOrAddMaterialDTO(aMaterialId, BusinessObjectFactory.Belmebex)
        End Function

        Public Sub UpdateMaterial(aMaterial As RnD.Model.IMaterial)
            ' aMaterial must be the concrete RnD.Model.Material, as returned by GetMaterial or the
            ' imports; any other IMaterial implementation makes DirectCast throw
            ' InvalidCastException.
            Dim material As RnD.Model.Material = DirectCast(aMaterial, RnD.Model.Material)
            ' Hands the business layer both the material's current InternalDTO and its
            ' InitialInternalDTO, with Nothing as the third argument.
            BusinessObjectFactory.Belmebex.Material.UpdateMaterial(material.InternalDTO, material.InitialInternalDTO, Nothing)
        End Sub
    End Class
End Namespace
