' Reads and changes the access rights of one document version, and leaves mapping and saving to
' the inherited access-rights base. GetHeaders loads the rows for the given id and version and
' turns them into DTOs. Update first looks up the document entity and then passes the new and old
' DTO lists to SetAccessRights with it.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Documents
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Globalization
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF

Namespace Documents
Public Class DocumentAccessRights
    Inherits AccessRight.AccessRights
    Implements IDocumentAccessRights

    Friend Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Public Function GetHeaders(aDocumentId As Decimal, aDocumentVersion As Decimal) As List(Of Global.RnD.BusinessLayer.Interfaces.Model.AccessRightDTO) Implements IDocumentAccessRights.GetHeaders

        ' Rows with UP of -1 or lower are left out. ToList runs the query at once, before mapping.
        Dim lAccessRightList = (From lAr In Session.Context.RndvDcAc Where lAr.DC = aDocumentId AndAlso lAr.VERSION = aDocumentVersion AndAlso lAr.UP > -1 Select lAr).ToList()

        Dim lDtoRoots As List(Of Global.RnD.BusinessLayer.Interfaces.Model.AccessRightDTO) = MapEntitites(lAccessRightList)

        Return lDtoRoots
    End Function

    Public Sub Update(aNewAccessRightDtos As List(Of Global.RnD.BusinessLayer.Interfaces.Model.AccessRightDTO), aOldAccessRightDtos As List(Of Global.RnD.BusinessLayer.Interfaces.Model.AccessRightDTO), aDocumentId As Decimal, aDocumentVersion As Decimal) Implements IDocumentAccessRights.Update
        Dim lDocument As RndvDc = Session.Context.RndvDc.FindFast(Session.Context, aDocumentId, aDocumentVersion)

        ' A missing document stops Update with a translated business exception before any rights
        ' are changed.
        If lDocument Is Nothing Then
            Throw New BusinessException(
                String.Format(GetTranslatedException("DocumentAccessRights"))
            )
        End If

        SetAccessRights(aNewAccessRightDtos, aOldAccessRightDtos, lDocument)

    End Sub
End Class
End Namespace
