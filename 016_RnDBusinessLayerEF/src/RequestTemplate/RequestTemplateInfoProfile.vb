Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace RequestTemplate
''' <summary>
''' One info profile of a request template version, picked by its IP and sequence, with its
''' attributes.
''' </summary>
Public Class RequestTemplateInfoProfile
  Inherits BusinessObject
  Implements IRequestTemplateInfoProfile

  Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
    MyBase.New(aSession)
  End Sub

  ''' <summary>
  ''' Nothing when the template version has no such info profile.
  ''' </summary>
  Public Function GetFull(aRequestTemplateId As Decimal, aRequestTemplateVersion As Decimal, aInfoProfileId As Decimal, aSeq As Decimal) As RequestTemplateInfoProfileFullDTO Implements IRequestTemplateInfoProfile.GetFull
    Dim lInfoProfile = New RequestTemplateInfoProfiles(Session).GetFullRelations(aRequestTemplateId, aRequestTemplateVersion).
        FirstOrDefault(Function(x) x.IP = aInfoProfileId AndAlso x.Sequence = aSeq)
    If lInfoProfile IsNot Nothing Then
      lInfoProfile.Attributes = New RequestTemplateInfoProfileAttributes(Session).GetHeaders(aRequestTemplateId, aRequestTemplateVersion, aInfoProfileId, lInfoProfile.IP_Version, aSeq).ToList()
    End If
    Return lInfoProfile
  End Function

End Class
End Namespace
