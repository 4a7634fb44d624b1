' Handles the version lifecycle of a document: creating a new document, copying an existing
' version into a new one, and looking up editable, listed, phantom and assigned versions. The two
' creation methods first insert the DTO through InsertDocument. They then write access rights
' using the ID and Version that the insert leaves on the DTO. A version number of -1 marks a
' phantom document. GetPhantomDocuments and GetAssignedDocument send that value to
' GetPhantomDocument, and the DTOs they return carry Version -1.
Imports RnD.BusinessLayer.Interfaces.Documents
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Documents
    Partial Public Class Document
        Inherits BusinessObject
        Implements IDocument


        ''' <summary>
        ''' Turns each entity into a (DC, DC_VERSION) key pair. Null or empty input gives an empty
        ''' list, never Nothing.
        ''' </summary>
        Private Function GetDocumentIds(ByVal aDocumentEntities As IEnumerable(Of IDocumentEntity)) As List(Of GenericDTOKeys)
            Dim DocumentIds As New List(Of GenericDTOKeys)
            If aDocumentEntities Is Nothing OrElse Not aDocumentEntities.Any Then
                Return DocumentIds
            End If
            For Each Document As IDocumentEntity In aDocumentEntities
                DocumentIds.Add(New GenericDTOKeys() With {.ID = Document.DC, .Version = Document.DC_VERSION})
            Next
            Return DocumentIds
        End Function

        ''' <summary>
        ''' The file name is used as both Name and Description, and the file type string is stored
        ''' in ToolTip.
        ''' </summary>
        Friend Function CreateNewDocument(ByVal aFileName As String, _
                                          ByVal aFileData As Byte(), _
                                          ByVal aFileType As String, _
                                          Optional ByVal aDocumentTypeId As Decimal? = Nothing, _
                                          Optional ByVal aFileTypeId As Decimal? = Nothing) As DocumentDTO Implements IDocument.CreateNewDocument
            Dim NewDocument = CreateNewInstance()
            NewDocument.Name = aFileName
            NewDocument.Description = aFileName
            NewDocument.Data = aFileData
            NewDocument.ToolTip = aFileType
            NewDocument.DocumentTypeId = aDocumentTypeId
            NewDocument.FileTypeId = aFileTypeId
            ' Nothing as the second argument means no earlier version is being replaced, unlike
            ' CreateNewVersion.
            InsertDocument(NewDocument, Nothing)

            Dim AccessRightsManager As New AccessRight.AccessRightsManager(Me.Session)
            NewDocument.AccessRights = AccessRightsManager.GetInitialAccessRights(Enums.ObjectType.Document)
            ' This must run after InsertDocument, because ID.Value and Version.Value throw if the
            ' insert did not fill them. The empty list is the second argument to Update.
            AccessRights.Update(NewDocument.AccessRights, New List(Of AccessRightDTO), NewDocument.ID.Value, NewDocument.Version.Value)
            Return NewDocument
        End Function

        Friend Function CreateNewVersion(ByVal aId As Decimal, _
                                         ByVal aVersion As Decimal) As DocumentDTO Implements IDocument.CreateNewVersion

            Dim F As Decimal = aId
            ' The new version starts as a copy of the source header. Its effective dates are
            ' cleared and its creation date is reset to the current client time.
            Dim NewVersion = GetHeader(F, aVersion)

            If NewVersion Is Nothing Then
                Throw New ArgumentException(String.Format(GetTranslatedException("DocumentNotFound")))
            End If

            NewVersion.EffectiveFrom = Nothing
            NewVersion.EffectiveTill = Nothing
            NewVersion.CreationDate = TimeZone.ClientTimeZoneNow()

            ' Takes the highest version stored for this document, whichever version is being
            ' copied. For example, with versions 1, 2 and 5, copying version 2 yields version 6.
            ' Max returns Nothing when no rows exist.
            Dim MaxV = Session.Context.RndvDc.Where(Function(dc) dc.DC = F).Select(Function(doc) If(doc IsNot Nothing, CType(doc.VERSION, Decimal?), Nothing)).Max

            If Not MaxV.HasValue Then
                Throw New BusinessException(GetTranslatedException("GetMaxVersionDocument"))
            End If

            ' The source version number is kept before being overwritten, so InsertDocument can be
            ' told which version the new one replaces.
            Dim replacedVerId = NewVersion.Version

            NewVersion.Version = MaxV.Value + 1
            InsertDocument(NewVersion, replacedVerId)

            ' Access rights and attributes are read from the source (F, aVersion) and then written
            ' under the new version number.
            NewVersion.AccessRights = AccessRights.GetHeaders(F, aVersion)
            NewVersion.Attributes = Attributes.GetHeaders(F, aVersion)

            AccessRights.Update(NewVersion.AccessRights, New List(Of AccessRightDTO), NewVersion.ID.Value, NewVersion.Version.Value)

            ' FindFast can only find the new entity because InsertDocument has already run.
            ' Attributes and translations are attached to that entity.
            Dim NewDc = Session.Context.RndvDc.FindFast(Session.Context, NewVersion.ID, NewVersion.Version)
            Attributes.Update(NewVersion.Attributes.ToList, New List(Of AttributeDTO), NewDc)

            InsertTranslations(NewDc, aVersion)

            Return NewVersion
        End Function

        ''' <summary>
        ''' SingleOrDefault throws if more than one row of this document is both modifiable and
        ''' active. It returns Nothing when none is.
        ''' </summary>
        Friend Function GetEditableVersion(ByVal aId As Decimal) As DocumentDTO Implements IDocument.GetEditableVersion
            Dim F As Decimal = aId
            Dim Doc = Session.Context.RndvDc.SingleOrDefault(Function(x) x.DC = F AndAlso x.ALLOW_MODIFY = AllowModify.Yes _
                                                            AndAlso x.ACTIVE = NullableBool.True)
            If Doc IsNot Nothing Then
                Dim Res As New DocumentDTO
                CustomMapper.Map(Doc, Res)
                Return Res
            Else
                Return Nothing
            End If
        End Function

        Friend Function GetDocumentVersions(ByVal aId As Decimal) As List(Of Decimal) Implements IDocument.GetDocumentVersions
            Dim F = aId

            ' Returns version numbers in ascending order. An unknown id gives an empty list.
            Return Session.Context.RndvDc.Where(Function(x) x.DC = F).OrderBy(Function(y) y.VERSION).Select(Function(z) z.VERSION).ToList()

        End Function

        ''' <summary>
        ''' A null list gives an empty result. Ids without a phantom document are skipped. Data is
        ''' cleared, so only metadata is returned.
        ''' </summary>
        Friend Function GetPhantomDocuments(ByVal aIds As List(Of Decimal)) As List(Of DocumentDTO) Implements IDocument.GetPhantomDocuments

            Dim Res As New List(Of DocumentDTO)

            If aIds Is Nothing Then
                Return Res
            End If

            For Each Id In aIds
                Dim AssignedDocument = GetAssignedDocument(Id, -1)
                If AssignedDocument IsNot Nothing Then
                    AssignedDocument.Data = Nothing
                    Res.Add(AssignedDocument)
                End If
            Next

            Return Res

        End Function

        Friend Function GetDocumentDefaultValue(ByVal aInfoField As RndvIe) As String
            Dim LastId As Decimal = -1
            Dim LastVersion As Decimal = -1
            Dim r As String = ""
            ' A BusinessException from GetDocument is caught and produces an empty string.
            Try
                Dim Doc = GetDocument(LastId, LastVersion)
                If Doc IsNot Nothing Then
                    LastId = Doc.DC
                    LastVersion = -7
                Else
                    LastVersion = -99
                End If
            Catch ex As BusinessException
                Return String.Empty
            End Try
            Return r
        End Function

        Friend Function GetAssignedDocument(ByVal aDocumentId As Decimal, ByVal aDocumentVersion As Decimal) As DocumentDTO Implements IDocument.GetAssignedDocument

            ' Version -1 selects the phantom document. Attributes are read using the phantom's own
            ' stored version. After that, Version is overwritten with -1 so callers see the
            ' phantom marker. Data is copied separately from the mapping.
            If aDocumentVersion = -1 Then
                Dim PhantomDoc = GetPhantomDocument(aDocumentId)
                If PhantomDoc IsNot Nothing Then
                    Dim Res As DocumentDTO = AutoMapper.Mapper. _
                        Map(Of AssignedDocumentDTO, DocumentDTO)(PhantomDoc)
                    Res.Attributes = Attributes.GetHeaders(aDocumentId, Res.Version.Value)
                    Res.Data = PhantomDoc.Data
                    Res.Version = -1
                    Return Res
                Else
                    Return Nothing
                End If
            Else
                ' Any other version is an exact (id, version) lookup, returning Nothing when no
                ' such row exists.
                Dim OldDoc = Session.Context.RndvDc.FindFast(Session.Context, aDocumentId, aDocumentVersion)
                If OldDoc IsNot Nothing Then
                    Dim Res As New DocumentDTO
                    CustomMapper.Map(OldDoc, Res)
                    Res.Attributes = Attributes.GetHeaders(aDocumentId, aDocumentVersion)
                    Return Res
                Else
                    Return Nothing
                End If
            End If

        End Function

    End Class
End Namespace
