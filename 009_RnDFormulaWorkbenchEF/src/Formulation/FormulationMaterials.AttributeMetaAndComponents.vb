' Part of the FormulationMaterials class that prepares material attributes and component data. A
' private container holds attribute values split into material-level and BoM-level lists.
' InitAttributeToDefault fills a new formulation attribute: identity comes from the material,
' metadata from the attribute definition, and the value comes from an optional sync attribute. The
' LoadComponents overloads rebuild each material's component list from its specification and
' version, then refresh the display strings of its rolled-up quantities. The single-material
' overload walks the child tree depth-first.
Imports System.Data.Entity
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model.FWB
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.FWB.Calculations
Imports RnD.BusinessLayer.Interfaces.Core
Imports RnD.BusinessLayer.EF.Common.FWB
Imports RnD.FormulaWorkbench.EF.Infrastructure
Imports RnD.BusinessLayer.EF.Calculation
Imports RnD.Model.EF

Namespace Formulation

  Partial Public Class FormulationMaterials
    Inherits RnD.FormulaWorkbench.EF.Factory.FWBBusinessObject
    Implements IFormulationMaterials

#Region "Private Classes"

    ''' <summary>
    ''' Keeps attribute values for material and BoM attributes apart, so callers can ask for either
    ''' list or for both combined.
    ''' </summary>
    Private Class FormulationAttributesMeta

      Public Property MaterialAttributes As New List(Of Decimal)
      Public Property BoMAttributes As New List(Of Decimal)

      ''' <summary>
      ''' Keeps duplicates. For example, material {1,2} and BoM {2,3} give {1,2,2,3}.
      ''' </summary>
      Public Function GetAll() As List(Of Decimal)
        Return MaterialAttributes.Concat(BoMAttributes).ToList()
      End Function

      ''' <summary>
      ''' The same example gives {1,2,3}. Distinct keeps the first occurrence, so material values
      ''' come first.
      ''' </summary>
      Public Function GetAllUnique() As List(Of Decimal)
        Return MaterialAttributes.Concat(BoMAttributes).Distinct().ToList()
      End Function

      Public Function HasAny() As Boolean
        Return MaterialAttributes.Count > 0 Or BoMAttributes.Count > 0
      End Function

    End Class

#End Region

#Region "Private Methods"

    Private Sub InitAttributeToDefault([aMat] As FormulationMaterialDTO, [aAttributeDefinition] As AttributeDTO, ByRef [aNewAttribute] As FormulationAttributeDTO, ByVal [aType] As FormulationAttributeType,
                                        Optional aSyncAttribute As FormulationAttributeDTO = Nothing)

      With aNewAttribute
        .Request = aMat.Request
        .MaterialUniqueID = aMat.MaterialUniqueID
        .AttributeId = aAttributeDefinition.ID.Value
        .AttributeVersion = aAttributeDefinition.ObjectVersion.Value
        ' The sequence is one past the highest existing one, so a max of 4 gives 5 and an empty
        ' list gives 1. It only advances once the new attribute is added to aMat.Attributes.
        .AttributeSequence = If(aMat.Attributes.Count <> 0, aMat.Attributes.Max(Function(x) x.AttributeSequence) + 1D, 1D)
        .Format = aAttributeDefinition.Format
        .Type = aType
        ' A sync attribute supplies both Value and OriginalValue. Without one, the definition's
        ' default is used and OriginalValue stays Nothing.
        .Value = If(aSyncAttribute Is Nothing, aAttributeDefinition.DefaultValue, aSyncAttribute.Value)
        .ValueList = aAttributeDefinition.ValueList
        .ValueListType = aAttributeDefinition.ValueListType
        .OriginalValue = If(aSyncAttribute IsNot Nothing, aSyncAttribute.OriginalValue, Nothing)
      End With

    End Sub

    Private Sub LoadComponents(ByVal [aMaterials] As List(Of FormulationMaterialDTO))

      For Each lMat As FormulationMaterialDTO In aMaterials

        'rebuild the componentlist, to make sure we have the latest
        lMat.Components = MaterialComponents.BuildFormulationComponentList(lMat.Specification, lMat.SpecificationVersion)

        ' Rolled-up components are not rebuilt here; only their display string is refreshed.
        For Each lComp As FormulationRolledupComponentDTO In lMat.RolledupComponents

          ' The quantity is converted to Decimal with the invariant culture, then formatted with
          ' the component's own Format.
          lComp.StringRolledupQuantity = ValueFormatter.FormatResult(System.Convert.ToDecimal(lComp.RolledupQuantity.Value, System.Globalization.CultureInfo.InvariantCulture), Nothing, lComp.Format).StringValue

        Next

      Next

    End Sub

    Private Sub LoadComponents([aMaterial] As FormulationMaterialDTO)

      For Each lChildMat As FormulationMaterialDTO In aMaterial.Children

        ' Children are handled before their parent, so every descendant is refreshed first.
        LoadComponents(lChildMat)

      Next

      'rebuild the componentlist, to make sure we have the latest
      aMaterial.Components = MaterialComponents.BuildFormulationComponentList(aMaterial.Specification, aMaterial.SpecificationVersion)

      For Each lComp As FormulationRolledupComponentDTO In aMaterial.RolledupComponents

        lComp.StringRolledupQuantity = ValueFormatter.FormatResult(System.Convert.ToDecimal(lComp.RolledupQuantity.Value, System.Globalization.CultureInfo.InvariantCulture), Nothing, lComp.Format).StringValue

      Next

    End Sub

#End Region

  End Class

End Namespace
