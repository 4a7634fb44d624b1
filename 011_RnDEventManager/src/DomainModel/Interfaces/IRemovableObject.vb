' Declares a contract for objects that can delete themselves on request.
Option Strict On
Option Explicit On


Namespace DomainModel.Interfaces

Public Interface IRemovableObject
  Sub Delete()
End Interface

End Namespace
