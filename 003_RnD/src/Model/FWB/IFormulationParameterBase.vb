' Shared contract for formulation parameters: each points back to its owning material and exposes
' a settable quantity beside read-only contributed and rolled-up quantities, all nullable.
Imports RnD.Common
Imports RnD.Model.BaseTypes
Namespace Model.FWB

  Public Interface IFormulationParameterBase
    Inherits IStandardCustomizationObject
    Inherits BaseTypes.IRootId
    Inherits ICustomizationObjectWithParent

    ReadOnly Property Material As IFormulationMaterial
    ReadOnly Property Version As Decimal
    ReadOnly Property Sequence As Decimal
    ReadOnly Property ShortDescription As String

    Property Quantity As Double?
    ReadOnly Property ContributedQuantity As Double?

    ReadOnly Property RolledupQuantity As Double?
    ReadOnly Property Unit As String

  End Interface
End Namespace
