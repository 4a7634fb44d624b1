' Node of a formulation material tree: ParentMaterial points up and Materials lists the children,
' with Order and HierarchicalLevel read-only. Each node carries parameters, prices and calculated
' parameters, and is synchronizable with a root ID.
Imports RnD.Common
Imports RnD.Model.BusinessLayer.DataModel

Namespace Model.FWB

  Public Interface IFormulationMaterial
    Inherits IStandardCustomizationObject
    Inherits BaseTypes.IRootId
    Inherits BaseTypes.ISynchronizable

    ReadOnly Property Request As IRequest

    Property Specification As Decimal?
    Property SpecificationVersion As Decimal?
    ReadOnly Property Order As Decimal
    ReadOnly Property HierarchicalLevel As Decimal

    Property ParentMaterial As IFormulationMaterial
    Property MaterialValue As String
    Property Description As String
    ''' <summary>
    ''' Quantity is a non-nullable Double, unlike the nullable solver bounds below.
    ''' </summary>
    Property Quantity As Double
    Property MinQuantityForSolver As Double?
    Property MaxQuantityForSolver As Double?

    ''' <summary>
    ''' Rescaled, relative and rolled-up quantities are separate settable values; this contract does
    ''' not derive one from another.
    ''' </summary>
    Property RescaledQuantity As Double
    Property RelativeQuantity As Double
    Property RolledupQuantity As Double
    Property ItemChanged As NullableBool
    Property Unit As String
    Property IsMakeUp As NullableBool

    ReadOnly Property Materials As IReadOnlyCollection(Of IFormulationMaterial)
    ReadOnly Property Parameters As IReadOnlyCollection(Of IFormulationParameter)
    ReadOnly Property Prices As IReadOnlyCollection(Of IFormulationPrice)

    ReadOnly Property CalculatedParameters As IReadOnlyCollection(Of IFormulationCalculatedParameter)

  End Interface
End Namespace
