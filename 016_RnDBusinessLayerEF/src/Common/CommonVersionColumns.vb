' Groups an active flag and a decimal version number with an associated entity.
Imports RnD.Common

Namespace Common
  Public Class CommonVersionColumns
    Property ACTIVE As RnD.Common.Enums.NullableBool
    Property VERSION As Decimal
    Property Entity As IEntity
  End Class
End Namespace
