' Reads and updates the access rights of an enquiry on top of the shared AccessRights base.
' GetHeaders merges stored rows with unsaved added rows and maps them to DTOs. UpdateAccessRights
' loads the enquiry and passes the new and old access-right lists to SetAccessRights.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.SCC.Enquiry
Imports RnD.BusinessLayer.Interfaces.SCC.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.Common

Public Class EnquiryAccessRights
    Inherits AccessRights
    Implements IEnquiryAccessRights


    Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Public Function GetHeaders(ByVal aEnquiryId As Decimal?) As IEnumerable(Of AccessRightDTO) Implements IEnquiryAccessRights.GetHeaders
        Dim lList = (From lAr In Session.Context.RndvEnAc
                        Where lAr.EN = aEnquiryId
                        Select lAr).ToList
        ' A LINQ-to-Entities query reads only the database, so rows added in this session but not
        ' yet saved are taken from the change tracker; without this, rights created earlier in the
        ' same unit of work would be missing.
        lList.AddRange(
            (From lEntity In Session.Context.ChangeTracker.Entries
             Where lEntity.State = EntityState.Added
             Select lEntity.Entity).OfType(Of RndvEnAc)() _
             .Where(Function(lAr) lAr.EN = aEnquiryId).ToList()
             )
        Return MapEntitites(lList)
    End Function

    Public Sub UpdateAccessRights(ByVal aNewEnquiry As EnquiryFullDTO, ByVal aOldEnquiry As EnquiryFullDTO) Implements IEnquiryAccessRights.UpdateAccessRights
        'If the dto property is a nested list of dtos then:
        If CheckAndSetNestedProperty(aNewEnquiry.AccessRights, aOldEnquiry.AccessRights) Then
            'in this case the business object is a child of another business object
            Dim lBothListEmpty = aNewEnquiry.AccessRights Is Nothing AndAlso aOldEnquiry.AccessRights Is Nothing
            ' Update is skipped only when both lists are Nothing; if just one side is Nothing,
            ' Update still runs.
            If Not lBothListEmpty Then
                Update(aNewEnquiry.AccessRights, aOldEnquiry.AccessRights, aNewEnquiry.ID)
            End If
        End If
    End Sub

    Private Sub Update(ByVal aNewAccessRightDtos As List(Of AccessRightDTO), ByVal aOldAccessRightDtos As List(Of AccessRightDTO), ByVal aEnquiryId As Decimal?)

        ' If no enquiry matches the new DTO's ID, a translated BusinessException is thrown before
        ' any access right changes.
        Dim lEnquiry = Session.Context.RndvEn.FindFast(Session.Context, aEnquiryId)
        If lEnquiry Is Nothing Then Throw New BusinessException(GetTranslatedException("EnquiryAccessRigths"))

        SetAccessRights(aNewAccessRightDtos, aOldAccessRightDtos, lEnquiry)

    End Sub


End Class
