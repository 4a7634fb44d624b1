Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.InfoFieldDefinition
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Enums
Imports PostSharp.Patterns.Diagnostics

Namespace InfoFieldDefinition
    ''' <summary>
    ''' Business logic for InfoFieldDefinition AccessRights
    ''' </summary>
    Public Class InfoFieldDefinitionAccessRights
        Inherits AccessRight.AccessRights
        Implements IInfoFieldDefinitionAccessRights

        ''' <summary>
        ''' Constructor for InfoFieldDefinitionAccessRights.
        ''' </summary>
        ''' <param name="aSession">The session instance</param>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Gets access rights for specified InfoFieldDefinition
        ''' </summary>
        ''' <param name="aId">The IE (or if null associated topic definition's IE)</param>
        ''' <param name="aVersion">The version (or if null associated topic definition's version)</param>
        Friend Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO) Implements IInfoFieldDefinitionAccessRights.GetHeaders
            ' Only rows for the given IE and version with UP greater than -1 are returned. Others
            ' are left out of the result.
            Dim InfoFieldAccessRights As List(Of RndvIeAc) = Session.Context.RndvIeAc.Where(Function(lAr) lAr.IE = aId AndAlso lAr.VERSION = aVersion AndAlso lAr.UP > -1).ToList()
            Return MapEntitites(InfoFieldAccessRights)
        End Function

        ''' <summary>
        ''' Updates infofield definition access rights
        ''' </summary>
        ''' <param name="aNewAccessRights">The list of access rights to be created and updated</param>
        ''' <param name="aOldAccessRights">The list of access rights to be deleted</param>
        ''' <param name="aId">The information field definition IE</param>
        ''' <param name="aVersion">The information field definition version</param>
        Friend Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aId As Decimal?, aVersion As Decimal?) Implements IInfoFieldDefinitionAccessRights.Update
            ' The definition is looked up first so that no rights are written for an IE and
            ' version that does not exist.
            Dim InfoFieldDef As RndvIe = Session.Context.RndvIe.FindFast(Session.Context, aId, aVersion)
            ' The message text comes from the translated exception keyed InfoFieldDefAccessRights.
            If (InfoFieldDef Is Nothing) Then Throw New BusinessException(String.Format(GetTranslatedException("InfoFieldDefAccessRights")))
            ' New rights are created or updated and old ones deleted against this definition
            ' entity.
            SetAccessRights(aNewAccessRights, aOldAccessRights, InfoFieldDef)
        End Sub
    End Class
End Namespace
