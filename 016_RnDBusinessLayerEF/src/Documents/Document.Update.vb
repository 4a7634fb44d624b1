' Updates stored document versions and lists the documents linked to another object's info fields.
' Both update paths first load the stored entity by ID and version and stop with an exception if
' it is missing or the session's authorizer refuses it. The file update overwrites file name,
' content and type in one step and records an update event. The DTO update writes record fields
' only when a comparer finds differences, then always runs the attribute and access-right updates.
' The lookup gathers document keys per object type and loads each through GetDocument, stripping
' the file content.
Imports RnD.Common.Attributes
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Documents
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.EF.Utilities
Imports Telerik.Web.UI
Imports RnD.Customizations.Interfaces
Imports RnD.Common.Generics
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.ExportImport.Interfaces
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Extensions
Imports KellermanSoftware.CompareNetObjects

Namespace Documents
Partial Public Class Document
    Inherits BusinessObject
    Implements IDocument

    ''' <summary>Aktualisiert die Dokument-Datei von Objekten</summary>
    ''' <param name="aId">Die Obejketid</param>
    ''' <param name="aVersion">Die Objektversion</param>
    ''' <param name="aFileName">Der Dateiname</param>
    ''' <param name="aFileData">Die Inhalt in byte []</param>
    ''' <param name="aFileType">Der Dateityp</param>
    Public Sub UpdateDocumentFile(aId As Decimal, aVersion As Decimal, aFileName As String,
                                  aFileData As Byte(), aFileType As String) Implements IDocument.UpdateDocumentFile
        ' The ID and version together identify one stored document version, so a new file replaces
        ' the content of that version only.
        Dim lDocumentEf As RndvDc = Me.Session.Context.RndvDc.FindFast(Me.Session.Context, aId, aVersion)
        If lDocumentEf Is Nothing Then
            ' A missing record is reported as ArgumentException, while a refused authorization
            ' below is a BusinessException, so callers can tell the two failures apart.
            Throw New ArgumentException(String.Format(GetTranslatedException("DocumentNotFound")))
        End If
        ' Check authorization regarding this document
        Dim lAuth = Me.Session.Authorizer.GetDocumentAuthorization(lDocumentEf)
        If Not lAuth.IsAuthorized Then
            Throw New BusinessException(lAuth.AuthorizationResultMessage)
        End If
        ' All three file fields are overwritten together; a nothing value for any argument is
        ' assigned as given, with no check here.
        lDocumentEf.NAME = aFileName
        lDocumentEf.DATA = aFileData
        lDocumentEf.TOOLTIP = aFileType
        ' The timestamp uses the client's time zone helper, not server time.
        lDocumentEf.LAST_MODIFIED = TimeZone.ClientTimeZoneNow
        ' WHAT holds the description text of the DocumentTemplateVersionChanged value, not the
        ' value itself.
        lDocumentEf.WHAT = What.DocumentTemplateVersionChanged.GetDescription()
        ' The DocumentUpdated event is recorded against the same entity after its fields are set,
        ' so the event sees the new name and content.
        InsertEvent(lDocumentEf, EventType.DocumentUpdated)
    End Sub



    ''' <summary>Aktualisiert das Dokument-Objekt</summary>
    ''' <param name="aNewDocument">Der neue Wert des Dokument</param>
    ''' <param name="aOldDocument">Der alte Wert des Dokument</param>
    Public Overloads Sub UpdateDocument(aNewDocument As DocumentDTO, aOldDocument As DocumentDTO) Implements IDocument.UpdateDocument
        ' Authorization is judged on the stored record, not on the submitted DTO, so rights
        ' follow the values already saved.
        Dim lDocument As RndvDc = Me.Session.Context.RndvDc.FindFast(Me.Session.Context, aNewDocument.ID, aNewDocument.Version)
        ' The same not-found and authorization checks as UpdateDocumentFile run before anything is
        ' compared or written.
        If lDocument Is Nothing Then
            Throw New ArgumentException(String.Format(GetTranslatedException("DocumentNotFound")))
        End If
        ' Check authorization regarding this document
        Dim lAuth = Me.Session.Authorizer.GetDocumentAuthorization(lDocument)
        If Not lAuth.IsAuthorized Then
            Throw New BusinessException(lAuth.AuthorizationResultMessage)
        End If
        'Resultat der Objekt-Vergleich abrufen
        Dim lCompare = CompareObjectsUtils.GetObjectComparer(GetType(DocumentDTO)).Compare(aNewDocument, aOldDocument)
        'Prüfen ob es Unterschiede gibt
        If lCompare.Differences.Any Then
            ' The comparison result is passed on so the record update can work from the detected
            ' differences. If the two DTOs are equal, the record itself is left untouched.
            UpdateDocumentRecord(aNewDocument, lCompare)
        End If
        ' The entity is looked up again after the record update so the attribute update gets the
        ' current entity. Attributes and access rights are updated even when the record comparison
        ' found no differences, because they are not gated by the check above.
        Dim lDocumentEfFromNewObject = Me.Session.Context.RndvDc.FindFast(Me.Session.Context, aNewDocument.ID, aNewDocument.Version)

        ' Attribute updaten
        Attributes.Update(aNewDocument.Attributes.ToList, aOldDocument.Attributes.ToList, lDocumentEfFromNewObject)

        ' Access Rights anpassen
        AccessRights.Update(aNewDocument.AccessRights, aOldDocument.AccessRights, aNewDocument.ID.Value, aNewDocument.Version.Value)

    End Sub

    ''' <summary>
    ''' Gathers the keys of documents linked through info fields whose display type is
    ''' LinkedDocument, then turns each key into a DTO without file content. Keys are not
    ''' deduplicated, so a document linked from two info fields appears twice. Example: a
    ''' Specification with ID 5 and version 2 with two such info fields, each linking one document,
    ''' yields two keys and two DTOs.
    ''' </summary>
    Public Function GetDocumentsOfInfofield(id As Decimal, version As Decimal, objectType As String) _
        As List(Of DocumentDTO) Implements IDocument.GetDocumentsOfInfofield

        Dim lResult = New List(Of DocumentDTO)
        Dim lKeysOfDocuments = New List(Of GenericDTOKeys)

        'Objekttyp entnehmen
        Select Case objectType
            ' Only the Specification branch filters on the version argument; the other branches
            ' match by ID alone.
            Case "Specification"
                ' ToList runs the query before ForEach, so the link collections are walked in
                ' memory and each link row contributes its DC and DC_VERSION as one key.
                Session.Context.RndvSpIi.Where(Function(x) x.SP = id AndAlso x.SP_VERSION = version AndAlso x.DSP_TP = DisplayType.LinkedDocument AndAlso x.RndvSpIiDc.Any).Select(Function(x) x.RndvSpIiDc).ToList.ForEach(Sub(x)
                                                                                                                                                                                                                               For Each d In x
                                                                                                                                                                                                                                   lKeysOfDocuments.Add(New GenericDTOKeys With {.ID = d.DC, .Version = d.DC_VERSION})
                                                                                                                                                                                                                               Next
                                                                                                                                                                                                                           End Sub)
            Case "Sample"
                ' Same pattern as the Specification branch, keyed on SC and without a version
                ' filter.
                Session.Context.RndvScIi.Where(Function(x) x.SC = id AndAlso x.DSP_TP = DisplayType.LinkedDocument AndAlso x.RndvScIiDc.Any).Select(Function(x) x.RndvScIiDc).ToList.ForEach(Sub(x)
                                                                                                                                                                                                      For Each d In x
                                                                                                                                                                                                          lKeysOfDocuments.Add(New GenericDTOKeys With {.ID = d.DC, .Version = d.DC_VERSION})
                                                                                                                                                                                                      Next
                                                                                                                                                                                                  End Sub)
            Case "Request"
                ' Same pattern, keyed on RQ without a version filter.
                Session.Context.RndvRqIi.Where(Function(x) x.RQ = id AndAlso x.DSP_TP = DisplayType.LinkedDocument AndAlso x.RndvRqIiDc.Any).Select(Function(x) x.RndvRqIiDc).ToList.ForEach(Sub(x)
                                                                                                                                                                                                     For Each d In x
                                                                                                                                                                                                         lKeysOfDocuments.Add(New GenericDTOKeys With {.ID = d.DC, .Version = d.DC_VERSION})
                                                                                                                                                                                                     Next
                                                                                                                                                                                                 End Sub)
            Case "Worksheet"
                ' Same pattern, keyed on WS without a version filter.
                Session.Context.RndvWsIi.Where(Function(x) x.WS = id AndAlso x.DSP_TP = DisplayType.LinkedDocument AndAlso x.RndvWsIiDc.Any).Select(Function(x) x.RndvWsIiDc).ToList.ForEach(Sub(x)
                                                                                                                                                                                                     For Each d In x
                                                                                                                                                                                                         lKeysOfDocuments.Add(New GenericDTOKeys With {.ID = d.DC, .Version = d.DC_VERSION})
                                                                                                                                                                                                     Next
                                                                                                                                                                                                 End Sub)
            ' Any other object type string raises a BusinessException before any document is
            ' loaded.
            Case Else
                Throw New BusinessException("TODO @Alex")
        End Select

        ' Keys are resolved in the order collected, so the result follows query order and then
        ' link order within each info field.
        lKeysOfDocuments.ForEach(Sub(k)
                                     ' GetDocument can return nothing for a key, and that nothing
                                     ' value is added to the list as is.
                                     lResult.Add(GetDocument(k, False))
                                 End Sub)
        Return lResult
    End Function

    ''' <summary>
    ''' One stored document version as a DTO; its file content is left out unless aWithData is set.
    ''' </summary>
    Private Function GetDocument(aKeys As GenericDTOKeys, aWithData As Boolean) As DocumentDTO
        ' Loading is delegated to GetAssignedDocument; this wrapper only decides whether the
        ' content stays.
        Dim lResult = GetAssignedDocument(aKeys.ID, aKeys.Version)
        If lResult IsNot Nothing AndAlso Not aWithData Then
            ' Clearing Data keeps lists light: the metadata is returned but the file bytes are
            ' dropped.
            lResult.Data = Nothing
        End If
        Return lResult
    End Function

End Class
End Namespace
