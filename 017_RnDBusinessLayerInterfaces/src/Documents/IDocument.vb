Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace Documents
    Public Interface IDocument
        ''' <summary>
        ''' The whole file is passed in memory as a byte array. The document type and file type ids
        ''' are optional.
        ''' </summary>
        Function CreateNewDocument(aFileName As String, aFileData As Byte(), aFileType As String, Optional aDocumentTypeId As Decimal? = Nothing, Optional aFileTypeId As Decimal? = Nothing) As DocumentDTO

        ''' <summary>
        ''' CreateNewVersion needs an id and a version. GetEditableVersion needs only the id.
        ''' </summary>
        Function CreateNewVersion(aId As Decimal, aVersion As Decimal) As DocumentDTO

        Function GetEditableVersion(aId As Decimal) As DocumentDTO

        ''' <summary>
        ''' aIncludeCount defaults to False. aFilterExpression is optional.
        ''' </summary>
        Function GetDocumentHeaders(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aIncludeCount As Boolean = False, Optional aFilterExpression As String = Nothing) As ODataWrapper(Of DocumentHeaderDTO)

        Function GetDocuments(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer) As ODataWrapper(Of DocumentDTO)

        Function GetExistingFiles(aFileNames As List(Of String)) As IQueryable(Of DocumentHeaderDTO)

        ''' <summary>
        ''' Adds layout fields to the filters and paging. GetCount mirrors it without paging or
        ''' layout.
        ''' </summary>
        Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aLayoutFields As List(Of String), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aScannedElements() As Decimal = Nothing, Optional aIncludeCount As Boolean = False, Optional aFilterExpression As String = Nothing) As ODataWrapper(Of DocumentDTO)
        Function GetCount(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, Optional aScannedElements() As Decimal = Nothing, Optional aFilterExpression As String = Nothing) As Integer

        Function GetHeadersByDocumentType(aDocumentTypeDescription As String) As IQueryable(Of DocumentHeaderDTO)

        ''' <summary>
        ''' GetFull and GetHeader take the same key and both return a DocumentDTO.
        ''' </summary>
        Function GetFull(aDocument As Decimal, aDocumentVersion As Decimal) As DocumentDTO

        Function GetHeader(aDocument As Decimal, aDocumentVersion As Decimal) As DocumentDTO

        Function GetFileTypes(aDocumentTypeId As Decimal) As IQueryable(Of FileTypeDTO)
        Function GetFileType(aFileTypeId As Decimal) As FileTypeDTO

        ''' <summary>
        ''' Checks the extension against a document type and returns a Decimal.
        ''' </summary>
        Function VerifyExtension(aDocumentType As Decimal, aExtension As String) As Decimal

        ''' <summary>
        ''' The MIME type is resolved from a file type id and an extension together.
        ''' </summary>
        Function GetMimeType(aFileTypeId As Decimal, aExtension As String) As String

        Function GetDocumentTypesBasedOnObjectType(aObjectType As ObjectType) As IQueryable(Of DocumentTypeDTO)
        Function GetDocumentTypeByDescription(aDocumentTypeDescr As String) As DocumentTypeDTO

        ''' <summary>
        ''' Returns the version numbers of a document as a list.
        ''' </summary>
        Function GetDocumentVersions(aId As Decimal) As List(Of Decimal)
        Function GetAssignedDocument(aDocumentId As Decimal, aDocumentVersion As Decimal) As DocumentDTO
        ''' <summary>
        ''' Phantom documents are fetched in bulk by id list. A single version is looked up by
        ''' document id.
        ''' </summary>
        Function GetPhantomDocuments(aIds As List(Of Decimal)) As List(Of DocumentDTO)
        Function GetPhantomDocumentVersion(aDocumentId As Decimal) As Decimal

        ''' <summary>
        ''' The edited document comes first and its previous state second.
        ''' </summary>
        Sub UpdateDocument(aNewDocument As DocumentDTO, aOldDocument As DocumentDTO)

        ''' <summary>
        ''' Replaces the file content on an existing id and version.
        ''' </summary>
        Sub UpdateDocumentFile(aId As Decimal, aVersion As Decimal, aFileName As String, aFileData As Byte(), aFileType As String)

        ''' <summary>
        ''' The owner's object type is passed as a string, not as an ObjectType.
        ''' </summary>
        Function GetDocumentsOfInfofield(id As Decimal, version As Decimal, objectType As String) As List(Of DocumentDTO)


        ''' <summary>
        ''' aContentLength is nullable, so the size may be unknown to the caller.
        ''' </summary>
        Sub VerifyExtensionSize(aContentLength As Long?, aFileTypeId As Decimal)
        ''' <summary>
        ''' Method for downloading a file without knowing which object contains it
        ''' </summary>
        ''' <param name="aDocId">Document ID for the search</param>
        ''' <param name="aDocVersion">Document ID Version for the search</param>
        Sub DownloadDocument(aDocId As Decimal, aDocVersion As Decimal)
        ''' <summary>
        ''' Method for downloading a file
        ''' </summary>
        ''' <param name="aDocId">Selected document ID</param>
        ''' <param name="aDocVersion">Selected document Version</param>
        ''' <param name="aSampleId">Sample Id on which the MeCell is</param>
        ''' <param name="aParameterGroupId">Parameter Group Id on which the MeCell is</param>
        ''' <param name="aParameterGroupNode">Parameter Group Node on which the MeCell is</param>
        ''' <param name="aParameterId">Parameter Id on which the MeCell is</param>
        ''' <param name="aParameterNode">Parameter Node on which the MeCell is</param>
        ''' <param name="aMethodId">Method Id on which the MeCell is</param>
        ''' <param name="aMethodNode">Method Node on which the MeCell is</param>
        ''' <param name="aCellId">ID of the Cell on which the document is located</param>
        Sub DownloadDocumentFromMeCell(aDocId As Decimal, aDocVersion As Decimal, aSampleId As Decimal, aParameterGroupId As Decimal, aParameterGroupNode As Decimal, aParameterId As Decimal, aParameterNode As Decimal, aMethodId As Decimal, aMethodNode As Decimal, aCellId As Decimal)
        ''' <summary>
        ''' Method for downloading a file inside the Method Definition molecule, inside the cell property for focus cell
        ''' </summary>
        ''' <param name="aDocId">Selected document ID</param>
        ''' <param name="aDocVersion">Selected document Version</param>
        ''' <param name="aMethodDefId">ID if the parent method definition</param>
        ''' <param name="aMethodDefVersion">Version of the parent method definition</param>
        ''' <param name="aCellId">ID of the cell on which the document is located</param>
        Sub DownloadDocumentFromMeCellPreview(aDocId As Decimal, aDocVersion As Decimal, aMethodDefId As Decimal, aMethodDefVersion As Decimal, aCellId As Decimal)

        ''' <summary>
        ''' Method for downloading a file inside an info field in the rq, sc, pp or parameter definitions
        ''' </summary>
        ''' <param name="aDocId">Document Id</param>
        ''' <param name="aDocVersion">Document Id version</param>
        ''' <param name="aRootType">Root object type, can be rq, pp, pd or sc</param>
        ''' <param name="aRootId">Root object ID</param>
        ''' <param name="aRootVersion">Root object version</param>
        ''' <param name="aInfoCard">Info Field parent Info Card ID</param>
        ''' <param name="aInfoCardNodeNumber">Info Field parent Info Card Node ID</param>
        ''' <param name="aInfoField">Info Field ID in which a document is located</param>
        ''' <param name="aInfoFieldNodeNumber">Info Field Node ID in which a document is located</param>
        Sub DownloadDocumentFromInfoField(aDocId As Decimal, aDocVersion As Decimal, aRootType As String, aRootId As Decimal, aRootVersion As Decimal, aInfoCard As Decimal, aInfoCardNodeNumber As Decimal, aInfoField As Decimal, aInfoFieldNodeNumber As Decimal)


        ''' <summary>
        ''' Like the other download methods, this is a Sub and returns no data to the caller.
        ''' </summary>
        Sub DownloadDocumentFromInfoFieldDef(aDocId As Decimal, aDocVersion As Decimal, aInfoProfileId As Decimal, aInfoProfileVersion As Decimal, aInfoFieldDefId As Decimal, aInfoFieldDefVersion As Decimal, aSequence As Decimal)
    End Interface

    Public Interface IDocumentAccessRights
        ''' <summary>
        ''' Access rights are listed per document id and version.
        ''' </summary>
        Function GetHeaders(aDocumentId As Decimal, aDocumentVersion As Decimal) As List(Of AccessRightDTO)
        ''' <summary>Saves the access rights: the new list against the old one.</summary>
        Sub Update(aNewAccessRightDtos As List(Of AccessRightDTO), aOldAccessRightDtos As List(Of AccessRightDTO), aDocumentId As Decimal, aDocumentVersion As Decimal)

    End Interface
    Public Interface IDocumentAttributes
        ''' <summary>
        ''' Attributes are read per document version. The assign, update and delete methods work on
        ''' a single AttributeDTO.
        ''' </summary>
        Function GetHeaders(aDocumentId As Decimal, aDocumentVersion As Decimal) As IQueryable(Of AttributeDTO)
        Function AssignAttribute(aAttributeDTO As AttributeDTO) As AttributeDTO
        Sub UpdateAttribute(aAttributeDTO As AttributeDTO)
        Sub DeleteAttribute(aAttributeDTO As AttributeDTO)
    End Interface
End Namespace
