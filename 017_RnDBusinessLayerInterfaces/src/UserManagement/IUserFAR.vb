' Declares functional access-right checks: a name-to-Boolean map for an application and feature, a
' single check by the APPLIC, FEATURE and TOPIC enums, and a list of all rights.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace UserManagement
    Public Interface IUserFAR

        Function GetFAR(ByVal application As String, ByVal feature As String) As Dictionary(Of String, Boolean)
        Function UserHasFar(ByVal application As FunctionalAccessRights.APPLIC, ByVal feature As FunctionalAccessRights.FEATURE, ByVal topic As FunctionalAccessRights.TOPIC) As Boolean
        Function GetAllFars() As List(Of UserFarDTO)
    End Interface
End Namespace
