' Records download events for a document reached through an info field of an info profile.
' DownloadDocumentFromInfoFieldDef confirms the field is assigned to the profile, then loads the
' profile, the info entity and the document version. It writes two history entries: one against
' the assignment row and one against the document itself. A version of -1 stands for the phantom
' document. Its real version is picked by GetPhantomDocumentFromCandidates from candidates that
' GetPhantomDocumentCandidates builds out of every stored version.
Imports PostSharp.Extensibility
Imports PostSharp.Aspects
Imports System.Linq.Expressions

Imports RnD.BusinessLayer.Interfaces.Documents
Imports RnD.BusinessLayer.Attributes
Imports RnD.Common
Imports RnD.Common.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Session
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Common.Enums
Imports System.Data.Entity
Imports System.Data.Objects
Imports System.Reflection.MethodBase
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Documents
Partial Public Class Document
    Inherits BusinessObject
    Implements IDocument

#Region "Download document"

    ''' <summary>
    ''' Download a document from info field of info profile
    ''' </summary>
    Public Sub DownloadDocumentFromInfoFieldDef(ByVal aDocId As Decimal, ByVal aDocVersion As Decimal,
                                                ByVal aInfoProfileId As Decimal, ByVal aInfoProfileVersion As Decimal,
                                                ByVal aInfoFieldDefId As Decimal, ByVal aInfoFieldDefVersion As Decimal,
                                                ByVal aSequence As Decimal) Implements IDocument.DownloadDocumentFromInfoFieldDef

        ' The assignment is found by profile id and version, field id and sequence;
        ' aInfoFieldDefVersion plays no part in this lookup.
        Dim lInfoProfileIe = Session.Context.RndvIpIe.FindFast(Session.Context, aInfoProfileId, aInfoProfileVersion, aInfoFieldDefId, aSequence)
        If lInfoProfileIe Is Nothing Then
            ' Thrown before any history is written, so nothing is recorded for an unassigned
            ' field.
            Throw New KeyNotFoundException($"The InfoField is not assigned to the InfoProfile yet.")
        End If

        ' SHORT_DESC of this profile and of the entity below feed the history values.
        Dim lInfoProfile = Session.Context.RndvIp.FindFast(Session.Context, aInfoProfileId, aInfoProfileVersion)

        Dim lInfoEntity = Session.Context.RndvIe.FindFast(Session.Context, aInfoFieldDefId, aInfoFieldDefVersion)

        Dim lDocumentRndv As RndvDc
        'If is viewing phantom document
        Dim lValuesHistory As New Dictionary(Of String, Object)
        ' -1 asks for the phantom document, so the stored version comes from the candidate list
        ' instead of the caller.
        If aDocVersion = -1 Then
            'Get the phantom document
            Dim lAssignedDocumentDTO = GetPhantomDocument(aDocId)
            lDocumentRndv = Session.Context.RndvDc.FindFast(Session.Context, aDocId, lAssignedDocumentDTO.Version)
            lValuesHistory.Add("DC_VERSION", String.Empty) ' Add an empty value, to get a text like "Document version:", without any value
        Else
            lDocumentRndv = Session.Context.RndvDc.FindFast(Session.Context, aDocId, aDocVersion)
            lValuesHistory.Add("DC_VERSION", aDocVersion)
        End If

       
        lValuesHistory.Add("IE_SHORT_DESC", lInfoEntity.SHORT_DESC)
        ' This first entry is tied to the assignment row, with the document version and field
        ' description as values.
        InsertHistory(lInfoProfileIe, lDocumentRndv, What.PharmaDocumentDownloadFromInfoProfile, lValuesHistory)

        Dim lValuesHistoryDoc As New Dictionary(Of String, Object)

        lValuesHistoryDoc.Add("IE_SHORT_DESC", lInfoEntity.SHORT_DESC)
        lValuesHistoryDoc.Add("IP_SHORT_DESC", lInfoProfile.SHORT_DESC)
        ' This second entry is tied to the document itself and also names the profile, so the
        ' download appears in the document's own history.
        InsertHistory(lDocumentRndv, lDocumentRndv, What.PharmaDocumentDownload, lValuesHistoryDoc)
    End Sub

    Private Function GetPhantomDocument(ByVal aDocumentId As Decimal) As AssignedDocumentDTO
        ' Candidates are built first and then handed to the picker.
        Return GetPhantomDocumentFromCandidates(GetPhantomDocumentCandidates(aDocumentId))
    End Function

    ''' <summary>
    ''' Every stored version of the document, oldest first, each flagged Historic as its status is.
    ''' </summary>
    Private Function GetPhantomDocumentCandidates(ByVal aDocumentId As Decimal) As List(Of AssignedDocumentDTO)
        ' Ordering by VERSION ascending makes the candidate list oldest first.
        Dim lVersions = Session.Context.RndvDc.Where(Function(x) x.DC = aDocumentId).OrderBy(Function(x) x.VERSION).ToList()
        ' Status ids are collected once so that all statuses load in a single query rather than
        ' one per version.
        Dim lStatusIds = lVersions.Where(Function(x) x.SS.HasValue).Select(Function(x) x.SS.Value).Distinct().ToList()
        Dim lStatuses = Session.Context.RndvSs.Where(Function(x) lStatusIds.Contains(x.SS)).ToDictionary(Function(x) x.SS)
        Dim lCandidates As New List(Of AssignedDocumentDTO)
        For Each lVersion In lVersions
            Dim lCandidate As New AssignedDocumentDTO
            Common.CustomMapper.Map(lVersion, lCandidate)
            Dim lStatus As RndvSs = Nothing
            ' A version with no status, or whose status is not found, keeps Historic at its
            ' default.
            If lVersion.SS.HasValue AndAlso lStatuses.TryGetValue(lVersion.SS.Value, lStatus) Then
                lCandidate.Historic = lStatus.HISTORIC
            End If
            lCandidates.Add(lCandidate)
        Next
        Return lCandidates
    End Function


#End Region

End Class
End Namespace
