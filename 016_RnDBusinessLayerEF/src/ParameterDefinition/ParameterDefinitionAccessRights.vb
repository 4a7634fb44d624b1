' Reads and updates the access rights of one parameter definition, identified by id and version,
' through the session's Entity Framework context. GetHeaders queries the access-right view and
' maps the rows with the inherited MapEntitites. Update first resolves the parameter definition
' entity and then hands the new and old lists to the inherited SetAccessRights.
Imports RnD.Model.EF
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.ParameterDefinition
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Exceptions

Namespace ParameterDefinition

  Public Class ParameterDefinitionAccessRights
    Inherits AccessRight.AccessRights
    Implements IParameterDefinitionAccessRights

    Friend Sub New(aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)

    End Sub

#Region " Get "

    ''' <summary>
    ''' Return the access rights for an parameter definition 
    ''' </summary>
    Friend Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO) Implements IParameterDefinitionAccessRights.GetHeaders

      ' Only rows for this id and version with UP greater than -1 are returned, so rows whose UP
      ' is negative never reach the DTO list.
      Dim lAccessRight = (From lAr In Me.Session.Context.RndvPrAc Where (lAr.PR = aId) AndAlso (lAr.VERSION = aVersion) AndAlso (lAr.UP > -1) Select lAr).ToList
      Return MapEntitites(lAccessRight)

    End Function

#End Region

#Region " Update "

    Friend Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aId As Decimal?, aVersion As Decimal?) Implements IParameterDefinitionAccessRights.Update

      ' The definition must exist before SetAccessRights runs, because that method receives the
      ' entity rather than the id and version.
      Dim lParameterDefinition = Me.Session.Context.RndvPr.FindFast(Me.Session.Context, aId, aVersion)
      If lParameterDefinition Is Nothing Then
        Throw New BusinessException(GetTranslatedException("ParameterDefinitionAccessRights"))
      End If

      'Use of generic method SetAccessRights
      SetAccessRights(aNewAccessRights, aOldAccessRights, lParameterDefinition)

    End Sub

#End Region

  End Class

End Namespace
