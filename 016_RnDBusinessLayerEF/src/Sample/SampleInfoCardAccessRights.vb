' Manages the access rights of a sample info card through the shared access-rights base class and
' the session given to the constructor. Update passes new and previous DTOs with the parent info
' card row to SetAccessRights. GetHeaders reads the stored rows for one node and maps them to
' DTOs.
Imports RnD.BusinessLayer.Facade
Imports RnD.Common.Enums
Imports System.Data.Entity

Namespace Sample
    Public Class SampleInfoCardAccessRights
        Inherits EF.AccessRight.AccessRights
        Implements RnD.BusinessLayer.Interfaces.Sample.ISampleInfoCardAccessRights

        Friend Sub New(aSession As EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Overloads Sub Update(aNewAccessRightDtos As List(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO), aOldAccessRightDtos As List(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO), aParentEntity As RnD.Model.EF.RndvScIc) Implements RnD.BusinessLayer.Interfaces.Sample.ISampleInfoCardAccessRights.Update
            If aParentEntity Is Nothing Then
                ' A missing parent is rejected with a translated business exception before any
                ' base call, so SetAccessRights never receives Nothing as the parent.
                Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("InfoCardAccessRights"), aParentEntity?.DESCRIPTION))
            End If

            ' A Nothing old list becomes an empty list, so the base method compares the new DTOs
            ' against no prior rights.
            MyBase.SetAccessRights(aNewAccessRightDtos, If(aOldAccessRightDtos, New List(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO)()), aParentEntity)
        End Sub

        Public Overloads Function GetHeaders(aRequestId As Decimal?, aInfoCardId As Decimal?, aInfoCardNodeNumber As Decimal?) As IEnumerable(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO) Implements RnD.BusinessLayer.Interfaces.Sample.ISampleInfoCardAccessRights.GetHeaders
            ' A row is returned only when the request, info card and node all match.
            Dim lAcessRightsEntities = (From lAr In Session.Context.RndvScIcAc
                                        Where lAr.SC = aRequestId AndAlso lAr.IC = aInfoCardId AndAlso lAr.ICNODE = aInfoCardNodeNumber
                                        Select lAr).ToList

            Return MyBase.MapEntitites(lAcessRightsEntities)
        End Function

    End Class
End Namespace
