Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Parameter
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Exceptions

Namespace ParameterProfile

  ''' <summary>
  ''' Access rights of one parameter profile version in one context (RndvPpAc), as the parameter
  ''' definition's access rights are kept.
  ''' </summary>
  Public Class ParameterProfileAccessRights
    Inherits AccessRight.AccessRights
    Implements IParameterProfileAccessRights

    Friend Sub New(aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

#Region " Get "

    ''' <summary>
    ''' A null or empty context key is looked up as a single space. Rows with UP of -1 or lower are
    ''' left out.
    ''' </summary>
    Friend Function GetHeaders(aId As Decimal?, aVersion As Decimal?, aContext As Decimal, aKey1 As String, aKey2 As String, aKey3 As String, aKey4 As String, aKey5 As String) As List(Of AccessRightDTO) Implements IParameterProfileAccessRights.GetHeaders
      Dim lKey1 = KeyOrSpace(aKey1), lKey2 = KeyOrSpace(aKey2), lKey3 = KeyOrSpace(aKey3), lKey4 = KeyOrSpace(aKey4), lKey5 = KeyOrSpace(aKey5)
      Dim lAccessRight = (From lAr In Me.Session.Context.RndvPpAc
                          Where lAr.PP = aId AndAlso lAr.VERSION = aVersion AndAlso lAr.CONTEXT = aContext AndAlso
                                lAr.CONTEXT_KEY1 = lKey1 AndAlso lAr.CONTEXT_KEY2 = lKey2 AndAlso lAr.CONTEXT_KEY3 = lKey3 AndAlso
                                lAr.CONTEXT_KEY4 = lKey4 AndAlso lAr.CONTEXT_KEY5 = lKey5 AndAlso lAr.UP > -1
                          Select lAr).ToList
      Return MapEntitites(lAccessRight)
    End Function

#End Region

#Region " Update "

    Friend Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aParameterProfile As ParameterProfileFullDTO)
      Dim lParameterProfile = Me.Session.Context.RndvPp.FindFast(Me.Session.Context, aParameterProfile.ObjectId, aParameterProfile.ObjectVersion, aParameterProfile.Context,
                                                                 KeyOrSpace(aParameterProfile.CONTEXT_KEY1), KeyOrSpace(aParameterProfile.CONTEXT_KEY2), KeyOrSpace(aParameterProfile.CONTEXT_KEY3),
                                                                 KeyOrSpace(aParameterProfile.CONTEXT_KEY4), KeyOrSpace(aParameterProfile.CONTEXT_KEY5))
      ' Fails before any access right is changed when no profile matches.
      If lParameterProfile Is Nothing Then
        Throw New BusinessException(GetTranslatedException("ParameterProfileAccessRights"))
      End If

      SetAccessRights(aNewAccessRights, aOldAccessRights, lParameterProfile)
    End Sub

#End Region

    Private Shared Function KeyOrSpace(aKey As String) As String
      Return If(String.IsNullOrEmpty(aKey), " ", aKey)
    End Function

  End Class

End Namespace
