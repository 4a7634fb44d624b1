' Adds a decimal RQ value to the PpsgRowStub row data, exposed through IPpsgRowStub.
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Core
Imports RnD.Common.Enums

Namespace Stubs

Public Class RqPpsgRowStub
   Inherits PpsgRowStub
   Implements IPpsgRowStub

   Public Property RQ As Decimal

End Class
End Namespace
