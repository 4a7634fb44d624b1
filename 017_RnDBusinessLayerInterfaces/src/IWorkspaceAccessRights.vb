' Reads and saves the access rights of a workspace keyed by id alone, with no version, saving the
' new list against the old one.
Imports System.ServiceModel
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IWorkspaceAccessRights

    Function GetHeaders(aId As Decimal?) As List(Of AccessRightDTO)

    Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aId As Decimal?)

End Interface
