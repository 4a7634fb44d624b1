Imports RnD.Model.EF.ExtensionMethods
Imports PostSharp.Aspects
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.Common.Enums
Imports System.Data.Entity
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Utils
Imports RnD.BusinessLayer.EF.Documents
Imports RnD.Model.EF
Imports RnD.Common.Exceptions
Imports System.IO
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.ExtensionMethods

Namespace Sample
''' <summary>
''' Creates, links, unlinks and lists documents attached to a sample parameter, identified by
''' sample, parameter group, group node, parameter and parameter node. AddAndAssignDocument
''' validates and fills the incoming DTO, maps it to a link entity and a document header entity,
''' adds the header through AddDocument, sets initial access rights and then adds the link through
''' AssignDocumentToParameter. RemoveDocument checks the parameter authorization before removing a
''' link, and GetDocuments joins links with their headers. Every change is only added to
''' Session.Context and nothing here saves it. The access rights and time zone helpers are created
''' lazily from the session and shared by all methods of one instance.
''' </summary>
Public Class SampleParameterDocuments
    Inherits BusinessObject
    Implements ISampleParameterDocuments

    Private mDocumentAccessRights As DocumentAccessRights
    Private mTimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
    ''' <summary>
    ''' Compared in AssignDocumentToParameter with the document type description, using a
    ''' case-sensitive String.Compare.
    ''' </summary>
    Private mDocumenTypeResults As String = "Results"

    ''' <summary>
    ''' Created on first use from the session and then reused for the lifetime of this object.
    ''' </summary>
    Public ReadOnly Property AccessRights As DocumentAccessRights
        Get
            If mDocumentAccessRights Is Nothing Then mDocumentAccessRights = New DocumentAccessRights(Session)
            Return mDocumentAccessRights
        End Get
    End Property

    ''' <summary>
    ''' Created lazily like AccessRights; it supplies the client time zone "now" for creation,
    ''' assignment and start dates.
    ''' </summary>
    Private ReadOnly Property TimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
        Get
            If mTimeZone Is Nothing Then mTimeZone = New RnD.BusinessLayer.EF.Timezone.TimeZone(Session)
            Return mTimeZone
        End Get
    End Property

    Friend Sub New(aSession As Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Only Nothing is rejected, so an empty Description or Url passes. The message fills the
    ''' translated template with the property name taken from the lambda.
    ''' </summary>
    Private Sub CheckMandatoryProperties(ByVal aDocument As ParameterDocumentDTO)
        If aDocument.Document.DocumentTypeId Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("DocumentProperty"), GetPropertyName(Of ParameterDocumentDTO, Decimal?)(Function(x) x.Document.DocumentTypeId)))
        End If

        If aDocument.Document.Description Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("DocumentProperty"), GetPropertyName(Of ParameterDocumentDTO, String)(Function(x) x.Document.Description)))
        End If

        If aDocument.Document.Url Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("DocumentProperty"), GetPropertyName(Of ParameterDocumentDTO, String)(Function(x) x.Document.Url)))
        End If
    End Sub

    ''' <summary>
    ''' Returns the same DTO instance after filling its ids, dates, user and defaults. If a link
    ''' with the DTO's keys, document id and version already exists, the DTO is returned unchanged
    ''' and nothing is added.
    ''' </summary>
    Public Function AddAndAssignDocument(ByVal aDocument As RnD.BusinessLayer.Interfaces.Model.ParameterDocumentDTO) As RnD.BusinessLayer.Interfaces.Model.ParameterDocumentDTO Implements RnD.BusinessLayer.Interfaces.Sample.ISampleParameterDocuments.AddAndAssignDocument
        CheckMandatoryProperties(aDocument)

        If Session.Context.RndvScPaDc.FindFast(Session.Context, aDocument.SampleId, aDocument.ParameterGroup, aDocument.ParameterGroupNode, aDocument.Parameter, aDocument.ParameterNode, aDocument.DocumentId, aDocument.Version) IsNot Nothing Then Return aDocument

        Dim lDocumentType = Session.Context.RndvDcTp.FindFast(Session.Context, aDocument.Document.DocumentTypeId)

        If lDocumentType Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("DocumentTypeNotFound")))
        End If

        ' For example, a Url ending in "report.PDF" gives ".PDF" and then "PDF", which is matched
        ' case-insensitively. A Url without an extension gives an empty string, which only
        ' succeeds if an empty extension is configured.
        Dim lExtension As String = Path.GetExtension(aDocument.Document.Url).Replace(".", "")
        Dim lFileType = GetFileTypeOfExtension(lDocumentType, lExtension)
        aDocument.Document.FileTypeId = lFileType

        ' The new sequence value serves as both the link's DocumentId and the header ID, and a new
        ' document always starts at version 1.
        Dim lDcValue As Decimal = SequenceGenerator.GetSequence(Of RndvDc)()
        ' The code generator reads its own ClientTimeZoneNow, separately from lCreationDate, so
        ' the two instants can differ slightly.
        Dim lShortDescription = New DocumentCodeGenerator(Session).Generate(aDocument.Document, lDocumentType, TimeZone.ClientTimeZoneNow)
        Dim lCreationDate As DateTimeOffset = TimeZone.ClientTimeZoneNow()
        aDocument.DocumentId = lDcValue
        aDocument.Document.ShortDescription = lShortDescription
        aDocument.Version = 1
        aDocument.Document.ID = lDcValue
        aDocument.Document.Version = 1
        ' Name is copied from Description, which CheckMandatoryProperties has already required.
        aDocument.Document.Name = aDocument.Document.Description
        aDocument.Document.CreationDate = lCreationDate
        aDocument.Document.CreatedBy = Session.User.UserId
        aDocument.Document.LastModified = lCreationDate
        aDocument.AssignDate = lCreationDate
        aDocument.AssignedBy = Session.User.UserId
        aDocument.Document.DocumentType = New DocumentTypeDTO With {.Description = lDocumentType.DESCRIPTION, .ID = lDocumentType.DC_TP}
        ' The hash is computed over the Url string, not over any file content.
        aDocument.Document.DataHash = SHA1Crypter.ComputeSHA1Hash(aDocument.Document.Url)

        ' Lifecycle, lifecycle version and history logging come from the defaults for the Document
        ' object type.
        Dim lObjectDefaultValues = New ObjectDefaultValues(Session, ObjectType.Document)
        aDocument.Document.LifeCycle = lObjectDefaultValues.LifeCycle
        aDocument.Document.LifeCycleVersion = lObjectDefaultValues.LifeCycleVersion
        aDocument.Document.LogHistory = lObjectDefaultValues.LogHistory
        aDocument.Document.Status = 1000000D

        ' User names are filled on the DTO before mapping, so the mapped entities carry them.
        Dim lUserNameLoader = New UserNameLoader(Session)
        lUserNameLoader.Load(aDocument)

        ' The link and the header are mapped separately, and the header is attached through the
        ' navigation property. AssignDocumentToParameter reads DC_TP through it.
        Dim lScPaDc As RndvScPaDc = CType(CustomMapper.MapDto(aDocument), RndvScPaDc)

        Dim lRndvDc As New RndvDc
        CustomMapper.Map(aDocument.Document, lRndvDc)
        lScPaDc.RndvDc = lRndvDc

        AddDocument(lRndvDc)

        'Rights essere assegnati dopo che il documento è stato aggiunto alla sessione
        Dim lAccessRightsManager = New AccessRightsManager(Session)
        aDocument.Document.AccessRights = lAccessRightsManager.GetInitialAccessRights(ObjectType.Document)
        ' ID and Version were set above, so .Value cannot fail here. The initial rights are passed
        ' together with an empty list.
        AccessRights.Update(aDocument.Document.AccessRights, New List(Of AccessRightDTO), aDocument.Document.ID.Value, aDocument.Document.Version.Value)

        ' The link is added last, after the header and its rights.
        AssignDocumentToParameter(lScPaDc)

        Return aDocument
    End Function

    ''' <summary>
    ''' Requires the parameter to exist and to be authorized for this user, otherwise a
    ''' BusinessException is thrown. The removal event is inserted before the link lookup, so a
    ''' missing link throws only after that event has been requested.
    ''' </summary>
    Public Sub RemoveDocument(aDocument As ParameterDocumentDTO) Implements ISampleParameterDocuments.RemoveDocument
        Dim lScPa = Session.Context.RndvScPa.FindFast(Session.Context, aDocument.SampleId, aDocument.ParameterGroup, aDocument.ParameterGroupNode, aDocument.Parameter, aDocument.ParameterNode)
        If lScPa Is Nothing Then Throw New BusinessException(GetTranslatedException("ParameterNotFound"))
        Dim lParameterStub = New ParameterStub()
        CustomMapper.Map(lScPa, lParameterStub)
        Dim lAuthParameter As ObjectAuthorization = Session.Authorizer.GetParameterAuthorization(lParameterStub, False)
        If lAuthParameter.IsAuthorized = True Then

            ' The event carries the five key values of the parameter under the keys SC, PG,
            ' PGNODE, PA and PANODE.
            InsertEvent(lScPa, EventType.ObjectDocumentRemoved, New CustomKeyValuePair(Of String, Object)("SC", lScPa.SC), New CustomKeyValuePair(Of String, Object)("PG", lScPa.PG), New CustomKeyValuePair(Of String, Object)("PGNODE", lScPa.PGNODE), New CustomKeyValuePair(Of String, Object)("PA", lScPa.PA), New CustomKeyValuePair(Of String, Object)("PANODE", lScPa.PANODE))
            Dim lScPaDc = Session.Context.RndvScPaDc.FindFast(Session.Context, aDocument.SampleId, aDocument.ParameterGroup, aDocument.ParameterGroupNode, aDocument.Parameter, aDocument.ParameterNode, aDocument.DocumentId, aDocument.Version)

            If Not lScPaDc Is Nothing Then
                ' The audit description is set on the entity before it is removed from the
                ' context.
                lScPaDc.SetAuditWhatDescription(What.ScpaDcRemoved.ToString(), Session, lScPaDc, Nothing)
                Session.Context.RndvScPaDc.RemoveFast(Session.Context, lScPaDc)
            Else
                Throw New BusinessException(GetTranslatedException("ParameterDocumentNotFound"))
            End If
            'I blocchi seguenti sono necessari per evitare che uscisse a video il messaggio di "failure" 
            'nella funzione SaveChanges poiché Alldata cercava di cancellare righe che non esistevano più
            lScPa.WHAT = EnumExtensions.GetDescription(What.ScpaDcRemoved)
            ' lScPaDc is not Nothing here, because the Else branch above throws.
            lScPaDc.WHAT = EnumExtensions.GetDescription(What.ScpaDcRemoved)
        Else
            Throw New BusinessException(String.Format(GetTranslatedException("AuthorizationFailed"), lAuthParameter.AuthorizationResultMessage))
        End If
    End Sub

    ''' <summary>
    ''' Returns the links of one parameter joined with their document header on both DC and VERSION.
    ''' Because this is an inner join, links without a matching header are left out. Only the short
    ''' description, description, Url and type are filled on each Document.
    ''' </summary>
    Public Function GetDocuments(aSample As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?, aParameter As Decimal?, aParameterNode As Decimal?) As List(Of ParameterDocumentDTO) Implements ISampleParameterDocuments.GetDocuments
        Dim lScPaDcList As List(Of ParameterDocumentDTO) = (From lScPaDc As RndvScPaDc In Session.Context.RndvScPaDc
                                                            Where lScPaDc.SC = aSample AndAlso
                                                                  lScPaDc.PG = aParameterGroup AndAlso
                                                                  lScPaDc.PGNODE = aParameterGroupNode AndAlso
                                                                  lScPaDc.PA = aParameter AndAlso
                                                                  lScPaDc.PANODE = aParameterNode
                                                            Join lRndvDc As RndvDc In Session.Context.RndvDc On lScPaDc.DC Equals lRndvDc.DC And lScPaDc.VERSION Equals lRndvDc.VERSION
                                                            Select New ParameterDocumentDTO With
                                                                {
                                                                    .DocumentId = lScPaDc.DC,
                                                                    .Version = lScPaDc.VERSION,
                                                                    .Document = New DocumentDTO With
                                                                    {
                                                                        .ShortDescription = lRndvDc.DC_VALUE,
                                                                        .Description = lRndvDc.DESCRIPTION,
                                                                        .Url = lRndvDc.URL,
                                                                        .DocumentType = New DocumentTypeDTO With {.ID = lRndvDc.RndvDcTp.DC_TP, .Description = lRndvDc.RndvDcTp.DESCRIPTION}
                                                                    },
                                                                    .AssignDate = lScPaDc.ASSIGN_DATE,
                                                                    .AssignedBy = lScPaDc.ASSIGNED_BY,
                                                                    .LastComment = lScPaDc.LAST_COMMENT,
                                                                    .Parameter = lScPaDc.PA,
                                                                    .ParameterNode = lScPaDc.PANODE,
                                                                    .ParameterGroup = lScPaDc.PG,
                                                                    .ParameterGroupNode = lScPaDc.PGNODE,
                                                                    .SampleId = lScPaDc.SC
                                                                }).ToList

        ' Runs one user query for each returned link. When no user matches AssignedBy,
        ' AssignedByUsername stays unset.
        For Each lDocument As ParameterDocumentDTO In lScPaDcList
            Dim lUser = (From lUs In Session.Context.RndvUs
                         Where lUs.US = lDocument.AssignedBy).FirstOrDefault

            If lUser IsNot Nothing Then
                lDocument.AssignedByUsername = lUser.USERNAME

            End If
        Next

        Return lScPaDcList
    End Function

    ''' <summary>
    ''' Finds the first file type that is allowed for the document type and whose extension matches,
    ''' ignoring case. For example, "pdf" succeeds only if a file type with extension "pdf" is
    ''' linked to that document type; otherwise the exception names the extension and the type
    ''' description.
    ''' </summary>
    Private Function GetFileTypeOfExtension(ByVal aDocumentType As RndvDcTp, ByVal aExtension As String) As Decimal
        Dim lFL_TP = (From lRndvDcTpFltp In Session.Context.RndvDcTpFlTp
                      Join lRndvFlTpExt In Session.Context.RndvFlTpExt
                      On lRndvDcTpFltp.FL_TP Equals lRndvFlTpExt.FL_TP
                      Where lRndvFlTpExt.EXTENSION.ToLower = aExtension.ToLower AndAlso
                            lRndvDcTpFltp.DC_TP = aDocumentType.DC_TP
                      Select lRndvDcTpFltp).FirstOrDefault

        If lFL_TP Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("DocumentTypeExtension"), aExtension, aDocumentType.DESCRIPTION))
        End If

        Return lFL_TP.FL_TP
    End Function

    ''' <summary>
    ''' Marks the header as a document change, records the insert event with its ID and VERSION, and
    ''' adds it to the context.
    ''' </summary>
    Private Sub AddDocument(aRndvDc As RndvDc)
        aRndvDc.WHAT = EnumExtensions.GetDescription(What.Dc)
        InsertEvent(aRndvDc, EventType.InsertDocumentHeader, New CustomKeyValuePair(Of String, Object)("ID", aRndvDc.DC), New CustomKeyValuePair(Of String, Object)("VERSION", aRndvDc.VERSION))
        Session.Context.RndvDc.AddFast(Session.Context, aRndvDc)
    End Sub

    <Log()> _
    Private Sub AssignDocumentToParameter(aRndvScPaDc As RndvScPaDc)
        ' The value holds the document type's description, which is compared with
        ' mDocumenTypeResults below.
        Dim lExtension As String = Session.Context.RndvDcTp.FindFast(Session.Context, aRndvScPaDc.RndvDc.DC_TP).DESCRIPTION
        Dim lScPa = Session.Context.RndvScPa.FindFast(Session.Context, aRndvScPaDc.SC, aRndvScPaDc.PG, aRndvScPaDc.PGNODE, aRndvScPaDc.PA, aRndvScPaDc.PANODE)

        ' The link can only be added under an existing parameter.
        If lScPa Is Nothing Then Throw New BusinessException(GetTranslatedException("ParameterNotFound"))

        ' The link is marked as a document assignment before it is added.
        aRndvScPaDc.WHAT = EnumExtensions.GetDescription(What.ScpaDc)

        ' Only a type described exactly as "Results" affects the parameter. Its execution start
        ' date is set the first time, and later Results documents leave it unchanged.
        If String.Compare(lExtension, mDocumenTypeResults) = 0 Then

            If lScPa.EXEC_START_DATE Is Nothing Then
                lScPa.EXEC_START_DATE = TimeZone.ClientTimeZoneNow()
                lScPa.WHAT = EnumExtensions.GetDescription(What.EXEC_START_DATE)
            End If

        End If

        ' The link event is recorded against the parameter, using the same five keys as in
        ' RemoveDocument, before the link is added to the context.
        InsertEvent(lScPa, EventType.ObjectDocumentLinked, New CustomKeyValuePair(Of String, Object)("SC", lScPa.SC), New CustomKeyValuePair(Of String, Object)("PG", lScPa.PG), New CustomKeyValuePair(Of String, Object)("PGNODE", lScPa.PGNODE), New CustomKeyValuePair(Of String, Object)("PA", lScPa.PA), New CustomKeyValuePair(Of String, Object)("PANODE", lScPa.PANODE))
        Session.Context.RndvScPaDc.AddFast(Session.Context, aRndvScPaDc)

    End Sub

End Class

End Namespace
