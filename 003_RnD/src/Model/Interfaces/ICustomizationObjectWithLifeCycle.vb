' Read-only life-cycle view of a customization object: modify permission, active flag, status, and
' life-cycle ID and version.
Imports RnD.Common

Namespace Model.Interfaces

  Public Interface ICustomizationObjectWithLifeCycle
    Inherits ICustomizationObject

    ReadOnly Property AllowModify As AllowModify
    ReadOnly Property IsActive As NullableBool
    ReadOnly Property Status As Decimal?
    ReadOnly Property LifeCycle As Decimal?
    ReadOnly Property LifeCycleVersion As Decimal?

  End Interface
End Namespace
