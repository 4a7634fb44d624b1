' Carries a nullable ID and version plus an integer count on top of BaseDTO.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
    Public Class AssignedRequestTemplateDTO : Inherits BaseDTO

        Public Property ID As Decimal?
        Public Property Version As Decimal?
        Public Property Count As Integer

    End Class
End Namespace
