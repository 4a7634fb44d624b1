' Implements Documents.IDocument with bodies that only throw, so the class holds interface
' contract definitions and performs no document work. The members cover creating documents and
' versions, paged and filtered header queries, file type and extension checks, phantom documents,
' updates and downloads addressed from several owners. Most throw NotSupportedException with a
' message, while the five Download members throw NotImplementedException with none, so a handler
' that catches only one type misses the other. MustInherit blocks direct creation and no member
' holds state.
Imports System.Runtime.CompilerServices
Imports System.ServiceModel
Imports System.ServiceModel.Web
Imports System.Web.Http.OData
Imports RnD.Common.Enums
Imports RnD.Common.Flow.Interfaces
Imports RnD.Common.Interfaces

Namespace Contracts
    Public MustInherit Class DocumentContracts
        Implements Documents.IDocument

        ''' <summary>
        ''' aDocumentTypeId and aFileTypeId default to Nothing for calls through this class, so a
        ''' document can be requested from file name, bytes and type text alone.
        ''' </summary>
        Public Function CreateNewDocument(aFileName As String, aFileData() As Byte, aFileType As String, Optional aDocumentTypeId As Decimal? = Nothing, Optional aFileTypeId As Decimal? = Nothing) As Model.DocumentDTO Implements Documents.IDocument.CreateNewDocument
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Takes non-nullable id and version, unlike the nullable parameters of CreateNewVersion in
        ''' the attribute and scheduler template contracts.
        ''' </summary>
        Public Function CreateNewVersion(aId As Decimal, aVersion As Decimal) As Model.DocumentDTO Implements Documents.IDocument.CreateNewVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetEditableVersion(aId As Decimal) As Model.DocumentDTO Implements Documents.IDocument.GetEditableVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
        ''' <summary>
        ''' aSkip and aTake are plain Integers with no defaults, so every caller gives both; results
        ''' come back in an ODataWrapper of DocumentDTO.
        ''' </summary>
        Public Function GetDocuments(aTaskFilters As List(Of Model.TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer) As Model.ODataWrapper(Of Model.DocumentDTO) Implements Documents.IDocument.GetDocuments
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Adds two optional arguments to the GetDocuments shape, aIncludeCount defaulting to False
        ''' and aFilterExpression to Nothing, and its wrapper holds DocumentHeaderDTO items instead.
        ''' </summary>
        Public Function GetDocumentHeaders(aTaskFilters As List(Of Model.TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aIncludeCount As Boolean = False, Optional aFilterExpression As String = Nothing) As Model.ODataWrapper(Of Model.DocumentHeaderDTO) Implements Documents.IDocument.GetDocumentHeaders
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Looks up by a list of file names and returns a plain query of headers rather than a
        ''' wrapper, with no paging arguments.
        ''' </summary>
        Public Function GetExistingFiles(aFileNames As List(Of String)) As IQueryable(Of Model.DocumentHeaderDTO) Implements Documents.IDocument.GetExistingFiles
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
        ''' <summary>
        ''' Widest query signature: besides filters, sort and paging it takes layout field names, an
        ''' optional Decimal array aScannedElements defaulting to Nothing, the count flag and a
        ''' filter expression.
        ''' </summary>
        Public Function GetHeaders(aTaskFilters As List(Of Model.TaskFilterDTO), aLayoutFields As List(Of String), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aScannedElements() As Decimal = Nothing, Optional aIncludeCount As Boolean = False, Optional aFilterExpression As String = Nothing) As Model.ODataWrapper(Of Model.DocumentDTO) Implements Documents.IDocument.GetHeaders
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Shares the filter, scanned-element and filter-expression arguments of GetHeaders but has
        ''' no paging, and returns a plain Integer.
        ''' </summary>
        Public Function GetCount(aTaskFilters As List(Of Model.TaskFilterDTO), aOrderBy As String, Optional aScannedElements() As Decimal = Nothing, Optional aFilterExpression As String = Nothing) As Integer Implements Documents.IDocument.GetCount
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
        ''' <summary>
        ''' GetFull and GetHeader below have identical parameters and return type, so only the name
        ''' selects which one an implementation serves.
        ''' </summary>
        Public Function GetFull(aDocument As Decimal, aDocumentVersion As Decimal) As Model.DocumentDTO Implements Documents.IDocument.GetFull
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetHeader(aDocument As Decimal, aDocumentVersion As Decimal) As Model.DocumentDTO Implements Documents.IDocument.GetHeader
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' The plural form returns a query of file types for a document type; GetFileType below
        ''' takes the same argument and returns a single FileTypeDTO.
        ''' </summary>
        Public Function GetFileTypes(aDocumentTypeId As Decimal) As IQueryable(Of Model.FileTypeDTO) Implements Documents.IDocument.GetFileTypes
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetFileType(aDocumentTypeId As Decimal) As Model.FileTypeDTO Implements Documents.IDocument.GetFileType
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
        ''' <summary>
        ''' Returns a Decimal, not a Boolean, for a document type and extension pair.
        ''' </summary>
        Public Function VerifyExtension(aDocumentType As Decimal, aExtension As String) As Decimal Implements Documents.IDocument.VerifyExtension
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function


        ''' <summary>
        ''' Needs both a file type id and an extension to produce the MIME type string.
        ''' </summary>
        Public Function GetMimeType(aFileTypeId As Decimal, aExtension As String) As String Implements Documents.IDocument.GetMimeType
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetDocumentTypesBasedOnObjectType(aObjectType As ObjectType) As IQueryable(Of Model.DocumentTypeDTO) Implements Documents.IDocument.GetDocumentTypesBasedOnObjectType
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Returns a list of Decimal versions for one document id.
        ''' </summary>
        Public Function GetDocumentVersions(aId As Decimal) As List(Of Decimal) Implements Documents.IDocument.GetDocumentVersions
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetAssignedDocument(aDocumentId As Decimal, aDocumentVersion As Decimal) As Model.DocumentDTO Implements Documents.IDocument.GetAssignedDocument
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' The batch form takes a list of ids and returns DTOs; GetPhantomDocumentVersion below
        ''' takes one id and returns a single version number.
        ''' </summary>
        Public Function GetPhantomDocuments(aIds As List(Of Decimal)) As List(Of Model.DocumentDTO) Implements Documents.IDocument.GetPhantomDocuments
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetPhantomDocumentVersion(aDocumentId As Decimal) As Decimal Implements Documents.IDocument.GetPhantomDocumentVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
        ''' <summary>
        ''' Receives both the new and the old DTO, the same pairing used by the attribute and
        ''' scheduler template update contracts.
        ''' </summary>
        Public Sub UpdateDocument(aNewDocument As Model.DocumentDTO, aOldDocument As Model.DocumentDTO) Implements Documents.IDocument.UpdateDocument
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' Takes the same file name, bytes and type text as CreateNewDocument, addressed by id and
        ''' version, but without the optional document and file type ids.
        ''' </summary>
        Public Sub UpdateDocumentFile(aId As Decimal, aVersion As Decimal, aFileName As String, aFileData() As Byte, aFileType As String) Implements Documents.IDocument.UpdateDocumentFile
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub


        ''' <summary>
        ''' Both this and GetDocumentTypeByDescription select by a description string rather than by
        ''' numeric id.
        ''' </summary>
        Public Function GetHeadersByDocumentType(aDocumentTypeDescription As String) As IQueryable(Of Model.DocumentHeaderDTO) Implements Documents.IDocument.GetHeadersByDocumentType
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
        Public Function GetDocumentTypeByDescription(aDocumentTypeDescr As String) As Model.DocumentTypeDTO Implements Documents.IDocument.GetDocumentTypeByDescription
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' objectType is a String here, whereas GetDocumentTypesBasedOnObjectType takes the
        ''' ObjectType enum.
        ''' </summary>
        Public Function GetDocumentsOfInfofield(id As Decimal, version As Decimal, objectType As String) As List(Of Model.DocumentDTO) Implements Documents.IDocument.GetDocumentsOfInfofield
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' aContentLength is a nullable Long, so a caller may pass Nothing for the length.
        ''' </summary>
        Public Sub VerifyExtensionSize(aContentLength As Long?, aFileTypeId As Decimal) Implements Documents.IDocument.VerifyExtensionSize
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' Addresses the cell through the seven key names that MethodKeysComparer compares: sample,
        ''' parameter group and node, parameter and node, method and node, followed by a cell id.
        ''' </summary>
        Public Sub DownloadDocumentFromMeCell(aDocId As Decimal, aDocVersion As Decimal, aSampleId As Decimal, aParameterGroupId As Decimal, aParameterGroupNode As Decimal, aParameterId As Decimal, aParameterNode As Decimal, aMethodId As Decimal, aMethodNode As Decimal, aCellId As Decimal) Implements Documents.IDocument.DownloadDocumentFromMeCell
            Throw New NotImplementedException()
        End Sub

        Public Sub DownloadDocument(aDocId As Decimal, aDocVersion As Decimal) Implements Documents.IDocument.DownloadDocument
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' The owner is given by a root type string, id and version, then an info card and an info
        ''' field, each paired with a node number.
        ''' </summary>
        Public Sub DownloadDocumentFromInfoField(aDocId As Decimal, aDocVersion As Decimal, aRootType As String, aRootId As Decimal, aRootVersion As Decimal, aInfoCard As Decimal, aInfoCardNodeNumber As Decimal, aInfoField As Decimal, aInfoFieldNodeNumber As Decimal) Implements Documents.IDocument.DownloadDocumentFromInfoField
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' The preview form identifies the cell by method definition id and version instead of a
        ''' sample's full key chain.
        ''' </summary>
        Public Sub DownloadDocumentFromMeCellPreview(aDocId As Decimal, aDocVersion As Decimal, aMethodDefId As Decimal, aMethodDefVersion As Decimal, aCellId As Decimal) Implements Documents.IDocument.DownloadDocumentFromMeCellPreview
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Uses info profile and info field definition ids and versions plus a sequence, the
        ''' definition-level counterpart of DownloadDocumentFromInfoField.
        ''' </summary>
        Public Sub DownloadDocumentFromInfoFieldDef(aDocId As Decimal, aDocVersion As Decimal, aInfoProfileId As Decimal, aInfoProfileVersion As Decimal, aInfoFieldDefId As Decimal, aInfoFieldDefVersion As Decimal, aSequence As Decimal) Implements Documents.IDocument.DownloadDocumentFromInfoFieldDef
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
