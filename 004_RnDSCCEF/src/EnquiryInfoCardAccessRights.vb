' Lists the access rights of one info card node within an enquiry, filtering on EN, IC and ICNODE
' together. Saved rows are read from the database, and unsaved added rows are appended before all
' of them are mapped to DTOs.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Interfaces

Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.Common

Public Class EnquiryInfoCardAccessRights
    Inherits AccessRights
    Implements IEnquiryInfoCardAccessRights




    Sub New(ByVal aSession As ISession(Of Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

    Public Function GetHeaders(ByVal aEnquiryId As Decimal?, ByVal aInfoCardId As Decimal?, ByVal aInfoCardNode As Decimal?) _
        As IEnumerable(Of AccessRightDTO) Implements IEnquiryInfoCardAccessRights.GetHeaders
        Dim lList = (From lAr In Session.Context.RndvEnIcAc
                        Where lAr.EN = aEnquiryId AndAlso lAr.IC = aInfoCardId AndAlso lAr.ICNODE = aInfoCardNode
                        Select lAr).ToList
        ' Added entities are not yet in the database, so the same three-key filter is applied to
        ' the change tracker in memory, and saved rows are not listed twice.
        lList.AddRange(
            (From lEntity In Session.Context.ChangeTracker.Entries
             Where lEntity.State = EntityState.Added
             Select lEntity.Entity).OfType(Of Model.EF.RndvEnIcAc)() _
             .Where(Function(lAr) lAr.EN = aEnquiryId AndAlso lAr.IC = aInfoCardId AndAlso lAr.ICNODE = aInfoCardNode).ToList()
             )
        Return MapEntitites(lList)
    End Function

End Class
