' Reads and updates the access-right records of a method definition, identified by id and version.
' GetHeaders queries the RndvMtAc view for rows matching MT and VERSION, with UP above -1, and
' maps them to DTOs. The interface method only delegates to it. Update first makes sure the parent
' method definition exists, then passes the new and old lists to the inherited SetAccessRights.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.MethodDefinition
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace MethodDefinition

    Public Class MethodDefinitionAccessRights
        Inherits EF.AccessRight.AccessRights
        Implements IMethodDefinitionAccessRights

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO)
            ' Rows whose UP is -1 or lower are left out of the headers, so callers never see them.
            Dim lAccessRights = (From lAr In Session.Context.RndvMtAc
                                 Where lAr.MT = aId AndAlso lAr.VERSION = aVersion AndAlso lAr.UP > -1).ToList()
            Return MapEntitites(lAccessRights)
        End Function

        Private Function GetHeaders1(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO) Implements IMethodDefinitionAccessRights.GetHeaders
            Return GetHeaders(aId, aVersion)
        End Function

        Friend Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aId As Decimal?, aVersion As Decimal?)
            Dim lMethodDefinitionParent = Session.Context.RndvMt.FindFast(Session.Context, aId, aVersion)
            ' The check comes before SetAccessRights, so no access rights are changed when the
            ' parent is missing.
            If lMethodDefinitionParent Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("MethodDefAccessRights")))
            End If
            SetAccessRights(aNewAccessRights, aOldAccessRights, lMethodDefinitionParent)
        End Sub
    End Class
End Namespace
