' Reads and updates the access rights for one version of a request template, on top of the shared
' AccessRights base class. GetHeaders loads the rows for a template id and version, dropping rows
' whose UP is -1 or lower, and maps them to DTOs through the base class. The interface method only
' forwards to it. Update first confirms the template version exists and then passes the new and
' old rights lists to the base SetAccessRights.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.AccessRight

Namespace RequestTemplate
    Public Class RequestTemplateAccessRights
        Inherits AccessRights
        Implements Global.RnD.BusinessLayer.Interfaces.IRequestTemplateAccessRights

#Region "Constructors"

        Friend Sub New(aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region


        Friend Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO)
            ' ToList runs the query at once, so MapEntitites receives loaded entities.
            Dim lAccessRights = (From lAr In Session.Context.RndvRtAc
            Where lAr.RT = aId AndAlso lAr.VERSION = aVersion AndAlso
                 lAr.UP > -1
            Select lAr).ToList
            Return MapEntitites(lAccessRights)
        End Function

        Private Function IRequestTemplateAccessRights_GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO) Implements Global.RnD.BusinessLayer.Interfaces.IRequestTemplateAccessRights.GetHeaders
            Return GetHeaders(aId, aVersion)
        End Function

        Friend Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), _
                          aRtId As Decimal?, aRtVersion As Decimal?)
            Dim lRt = Session.Context.RndvRt.FindFast(Session.Context, aRtId, aRtVersion)
            ' A missing template stops the update before any rights are changed.
            If lRt Is Nothing Then
                Throw New Global.RnD.Common.Exceptions.BusinessException(GetTranslatedException("RequestTemplateAccessRights"))
            End If
            SetAccessRights(aNewAccessRights, aOldAccessRights, lRt)
        End Sub


    End Class
End Namespace
