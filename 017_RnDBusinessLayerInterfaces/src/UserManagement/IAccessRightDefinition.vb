' Declares one query that lists the access rights that can be assigned.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace UserManagement
    Public Interface IAccessRightDefinition
        Function GetAssignableAccessRights() As List(Of AccessRightDTO)
    End Interface
End Namespace
