' Exposes specification, frame, material, component, unit, bill-of-material and nutritional
' business objects through properties typed by interface, so callers depend only on the contracts.
' Some property types are qualified by sub-namespace, such as Frame.IFrame and
' BillOfMaterial.IBillOfMaterial. The unqualified specification helpers come from the imported
' Specifications namespace.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace Belmebex
    
''' <summary>
''' Every property is read-only. Callers reach each Belmebex business object through this one
''' factory.
''' </summary>
Public Interface IBelmebexBusinessObjectFactory
    ReadOnly Property Specification() As Specifications.ISpecification
    ReadOnly Property SpecificationType() As SpecificationType.ISpecificationType
    ReadOnly Property Frame() As Frame.IFrame
    ReadOnly Property Material() As Material.IMaterial
    ReadOnly Property MaterialAttributes() As Material.IMaterialAttributes
    ReadOnly Property MaterialPlants() As Material.IMaterialPlants
    ReadOnly Property Component() As Component.IComponent
    ReadOnly Property Allergen() As Component.IAllergen
    ReadOnly Property Synonym() As Component.ISynonym
    ReadOnly Property Unit() As Unit.IUnit
    ReadOnly Property Regulation() As Component.IRegulation
    ReadOnly Property Group() As Component.IGroup
    ''' <summary>
    ''' The square brackets escape Function, a Visual Basic keyword, so it can serve as a property
    ''' name.
    ''' </summary>
    ReadOnly Property [Function]() As Component.IFunction
    ReadOnly Property InfoFieldParameterSpecSet() As ISpecificationInfoFieldParameterSpecSet
    ReadOnly Property SpecificationAccessRights() As ISpecificationAccessRights
    ReadOnly Property SpecificationAttributes() As ISpecificationAttributes
    ReadOnly Property SpecificationInfoCards() As ISpecificationInfoCards
    ReadOnly Property SpecificationInfoField() As ISpecificationInfoField
    ReadOnly Property SpecificationSpreadSheetInfoField() As ISpecificationSpreadSheetInfoField
    ReadOnly Property SpecificationMaterial() As ISpecificationMaterial

    ReadOnly Property BillOfMaterial() As BillOfMaterial.IBillOfMaterial
    ''' <summary>
    ''' Explosion and component declaration are exposed separately, and
    ''' GetComponentDeclarationFromBillOfMaterialExplosion accepts the item that Explode returns.
    ''' </summary>
    ReadOnly Property BillOfMaterialExplosion() As BillOfMaterial.IBillOfMaterialExplosion
    ReadOnly Property NutritionalCalculation() As BillOfMaterial.INutritionalCalculation
    ReadOnly Property ComponentDeclaration() As BillOfMaterial.IComponentDeclaration
    ReadOnly Property SpecificationMaintainer() As ISpecificationMaintainer
    ReadOnly Property InfoFieldComponentList() As ComponentList.IInfoFieldComponentList
    ReadOnly Property SpecificationInfoCardAccessRights() As ISpecificationInfoCardAccessRights
    ReadOnly Property SpecificationInfoCardAttributes() As ISpecificationInfoCardAttributes
    ReadOnly Property SpecPPSG() As ISpecificationPPSG
    ''' <summary>
    ''' Declared without parentheses, which in Visual Basic is equivalent to the other property
    ''' declarations here.
    ''' </summary>
    ReadOnly Property SpecificationParameterSpecSet As Specifications.ISpecificationParameterSpecSet
End Interface

End Namespace
