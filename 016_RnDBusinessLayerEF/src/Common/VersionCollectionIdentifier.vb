' Identifies an object by its object type and decimal id.
Imports RnD.Common

Namespace Common
  Public Class VersionCollectionIdentifier

    Public Property ObjectType As RnD.Common.Enums.ObjectType
    Public Property ObjectId As Decimal

  End Class
End Namespace
