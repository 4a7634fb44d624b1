' Keeps the link between a competence and its document of the competence document type, the type
' being resolved through GetCompetenceDocumentType. UpdateCompetenceDocument removes every
' existing link of that type and, when a new document is supplied, adds a link to the requested
' version. It stamps that link with the current user and the client time zone's current time.
' GetCompetenceDocument requires the competence to exist and maps the first matching link's
' document to a DTO.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Security
Public Class CompetenceDocument
    Inherits DocumentBase
    Implements BusinessLayer.Interfaces.CompetenceManagement.ICompetenceDocument
#Region "Constructors"
    Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub
#End Region

#Region "Main Methods"
    Friend Sub UpdateCompetenceDocument(aCompetenceId As [Decimal], aNewDocument As DocumentHeaderDTO) Implements BusinessLayer.Interfaces.CompetenceManagement.ICompetenceDocument.UpdateCompetenceDocument
        Dim lDocType As DocumentTypeDTO = GetCompetenceDocumentType()

        ' Links whose RndvDc is Nothing, or whose document has another type, are left in place.
        For Each lDocument In Session.Context.RndvCmDc.Where(Function(x) x.CM = aCompetenceId)
            If lDocument.RndvDc IsNot Nothing AndAlso lDocument.RndvDc.DC_TP = lDocType.ID.Value Then
                Session.Context.RndvCmDc.RemoveFast(Session.Context, lDocument)
            End If
        Next

        ' Passing Nothing only clears the existing typed links.
        If aNewDocument IsNot Nothing Then
            ' aNewDocument must carry both ID and Version, because .Value is read on each.
            Dim lDocVersion = GetDocument(aNewDocument.ID.Value, aNewDocument.Version.Value)
            Session.Context.RndvCmDc.AddFast(Session.Context, New RndvCmDc With {.CM = aCompetenceId, .DC = lDocVersion.DC, .DC_VERSION = lDocVersion.VERSION,
                                             .ASSIGN_BY = Session.User.UserId, .ASSIGN_DATE = TimeZone.ClientTimeZoneNow(), .LAST_COMMENT = aNewDocument.LastComment})
        End If
    End Sub

    Public Function GetCompetenceDocument(aCompetenceId As [Decimal]) As DocumentHeaderDTO Implements BusinessLayer.Interfaces.CompetenceManagement.ICompetenceDocument.GetCompetenceDocument
        Dim lDocType As DocumentTypeDTO = GetCompetenceDocumentType()
        ' GetCompetence throws for an unknown id, whereas UpdateCompetenceDocument does no such
        ' check. If several links match, the first one is returned.
        Dim lReturnDoc As RndvCmDc = GetCompetence(aCompetenceId).RndvCmDc.Where(Function(x) x.RndvDc IsNot Nothing AndAlso x.RndvDc.DC_TP = lDocType.ID.Value).FirstOrDefault
        If lReturnDoc IsNot Nothing Then
            Dim lReturnDto As New DocumentHeaderDTO
            Common.CustomMapper.Map(lReturnDoc.RndvDc, lReturnDto)
            Return lReturnDto
        Else
            Return Nothing
        End If
    End Function
#End Region

#Region "Private Methods"
    Private Function GetCompetence(aCompetenceId As [Decimal]) As RndvCm
        Dim lReturn = Session.Context.RndvCm.FirstOrDefault(Function(x) x.CM = aCompetenceId)
        If lReturn Is Nothing Then
            ' The message comes from the translation key "CompetenceNotFound".
            Throw New BusinessException(GetTranslatedException("CompetenceNotFound"))
        End If
        Return lReturn
    End Function
#End Region
End Class
