' Records history entries when a document is downloaded: directly, from a sample's method cell,
' from a method-definition cell preview, or from an info field under one of several root object
' types. Each public entry point loads the document and any context rows through FindFast on
' Session.Context, gathers display values into a dictionary, and hands them to InsertHistory.
' InsertHistory builds a description with HistoryManagerObject and attaches it to a parent entity
' through HistoryObject. Downloads that happen in a context write two entries, one on the context
' row and one on the document itself. A document version of -1 means the latest user version is
' resolved through GetPhantomDocument.
Imports KellermanSoftware.CompareNetObjects
Imports PostSharp.Patterns.Contracts
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Auth
Imports RnD.BusinessLayer.Interfaces.Documents
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Documents
Partial Public Class Document
    Inherits BusinessObject
    Implements IDocument


    ''' <summary>
    ''' Pulls every VERSION for the given DC into memory with ToList, then converts each value to
    ''' Decimal and orders them there, so the conversion is not part of the database query. For
    ''' versions 1, 3 and 2 the descending order is 3, 2, 1 and 3 is returned. With no rows,
    ''' FirstOrDefault over Decimal yields 0, so the result is 0 rather than Nothing.
    ''' </summary>
    Private Function GetDocumentHighestMinor(ByVal aDc As Decimal) As Decimal?
        Return (From lUvdc As RndvDc In Session.Context.RndvDc
                Where lUvdc.DC = aDc
                Select lUvdc.VERSION).ToList.Select(Function(aY) Convert.ToDecimal(aY)).OrderByDescending(Function(aX) aX).FirstOrDefault
    End Function

    ''' <summary>
    ''' Applies only the changed fields in a comparison result to a stored document version. The
    ''' stored row is copied into a fresh DTO, the differences are written onto that DTO, and the
    ''' DTO is mapped back, so fields the comparison does not cover keep their database values.
    ''' </summary>
    Private Sub UpdateDocumentRecord(ByVal aDocumentDTO As DocumentDTO, ByVal aComparisonResult As ComparisonResult)
        Dim lDocument = Session.Context.RndvDc.FindFast(Session.Context, aDocumentDTO.ID, aDocumentDTO.Version)

        ' An unknown ID and version pair stops here, before any mapping, event or change to the
        ' entity.
        If lDocument Is Nothing Then Throw New ArgumentException(String.Format(Me.GetTranslatedException("DocumentUserVersionNotFound")))

        Dim lDocumentNewDTO As New DocumentDTO
        CustomMapper.Map(lDocument, lDocumentNewDTO)

        ' Only the properties that differ in the comparison are set on the DTO; everything else
        ' still holds the values just read from the entity.
        aComparisonResult.SetObjectDifferenceOnly(lDocumentNewDTO)

        CustomMapper.Map(lDocumentNewDTO, lDocument)
        ' The WHAT column is set after mapping back so the DTO cannot overwrite it, marking the
        ' row as modified.
        lDocument.WHAT = What.Modified.GetDescription

        ' The update event is recorded against the entity after its new values and WHAT marker are
        ' in place.
        Me.InsertEvent(lDocument, EventType.DocumentUpdated)

        Session.Context.Entry(lDocument).CurrentValues.SetValues(lDocument)
    End Sub

    ''' <summary>
    ''' Writes one history entry for a document-related action onto a parent entity. The parent can
    ''' be the document itself or a context row such as a method cell or info field. The document,
    ''' the action name and the extra properties are used to get a description template, which is
    ''' then formatted with the document's DC_VALUE as argument {0}.
    ''' </summary>
    Private Sub InsertHistory(
            ByVal aParentObject As IEntity,
            ByVal aDocument As RndvDc,
            ByVal aWhat As What,
            ByVal aAdditionalWhatProperties As Dictionary(Of String, Object))

        ' A missing parent silently writes nothing. Callers pass FindFast results straight in, so
        ' an unknown parent row produces no entry instead of an exception here.
        If aParentObject Is Nothing Then Exit Sub

        ' The action is passed by its enum name, while the label stored with the entry below comes
        ' from its description attribute.
        Dim lWhatDescription As String = HistoryManagerObject.GetWhatDescription(aDocument, aWhat.ToString, Nothing, aAdditionalWhatProperties)

        HistoryObject.AddHistoryToEntity(aParentObject, aWhat.GetDescription, String.Format(lWhatDescription, aDocument.DC_VALUE), aWhat.ToString)
    End Sub

    ''' <summary>
    ''' The document is both the parent and the subject, so a single entry lands on the document. An
    ''' unknown ID and version pair writes nothing, because InsertHistory exits on a null parent.
    ''' </summary>
    Public Sub DownloadDocument(aDocId As Decimal, aDocVersion As Decimal) Implements IDocument.DownloadDocument
        Dim lDocument = Session.Context.RndvDc.FindFast(Session.Context, aDocId, aDocVersion)

        InsertHistory(lDocument, lDocument, What.Downloaded, Nothing)
    End Sub

    ''' <summary>
    ''' Records a download from a sample's method cell as two history entries: one on the cell
    ''' naming the document version, and one on the document naming the full sample, parameter
    ''' group, parameter, method and cell path.
    ''' </summary>
    Public Sub DownloadDocumentFromMeCell(aDocId As Decimal, aDocVersion As Decimal, aSampleId As Decimal, aParameterGroupId As Decimal, aParameterGroupNode As Decimal, aParameterId As Decimal, aParameterNode As Decimal, aMethodId As Decimal, aMethodNode As Decimal, aCellId As Decimal) Implements IDocument.DownloadDocumentFromMeCell
        ' Each lookup key extends its parent's key: sample, then group and node, then parameter
        ' and node, then method and node, then cell. These rows must exist, because their
        ' descriptions are read later without checks.
        Dim lSample = Session.Context.RndvSc.FindFast(Session.Context, aSampleId)
        Dim lParameterGroup = Session.Context.RndvScPg.FindFast(Session.Context, aSampleId, aParameterGroupId, aParameterGroupNode)
        Dim lParameter = Session.Context.RndvScPa.FindFast(Session.Context, aSampleId, aParameterGroupId, aParameterGroupNode, aParameterId, aParameterNode)
        Dim lMethod = Session.Context.RndvScMe.FindFast(Session.Context, aSampleId, aParameterGroupId, aParameterGroupNode, aParameterId, aParameterNode, aMethodId, aMethodNode)
        Dim lMethodCell = Session.Context.RndvScMeCell.FindFast(Session.Context, aSampleId, aParameterGroupId, aParameterGroupNode, aParameterId, aParameterNode, aMethodId, aMethodNode, aCellId)
        Dim lDocument As RndvDc
        Dim lMethodCellAdditionalWhatProperties As New Dictionary(Of String, Object)
        ' Example: aDocVersion 4 loads version 4 and records DC_VERSION as 4. With -1, the version
        ' comes from GetPhantomDocument(aDocId) and DC_VERSION is recorded as an empty string, so
        ' the entry carries no version number.
        If aDocVersion = -1 Then
            'aDocVersion does not contain the latest version of document, since that info is not available from the UI
            'Therefore -1 is sent and the latest user version is found.
            Dim lDocDTO = GetPhantomDocument(aDocId)
            lDocument = Session.Context.RndvDc.FindFast(Session.Context, aDocId, lDocDTO.Version)
            lMethodCellAdditionalWhatProperties.Add("DC_VERSION", String.Empty)
        Else
            lDocument = Session.Context.RndvDc.FindFast(Session.Context, aDocId, aDocVersion)
            lMethodCellAdditionalWhatProperties.Add("DC_VERSION", aDocVersion)
        End If


        lMethodCellAdditionalWhatProperties.Add("CELL_SHORT_DESC", lMethodCell.CELL_SHORT_DESC)

        ' This is the entry on the cell. It only needs the document version and the cell
        ' description, since the cell itself is the parent.
        InsertHistory(lMethodCell, lDocument, What.DocumentDownloadedFromMeCell, lMethodCellAdditionalWhatProperties)

        ' A separate dictionary is used so that the document's entry carries the sample hierarchy
        ' instead of the cell entry's DC_VERSION.
        Dim lDocumentAdditionalWhatProperties As New Dictionary(Of String, Object)

        lDocumentAdditionalWhatProperties.Add("SC_VALUE", lSample.SC_VALUE)
        lDocumentAdditionalWhatProperties.Add("PG_SHORT_DESC", lParameterGroup.PG_SHORT_DESC)
        lDocumentAdditionalWhatProperties.Add("PGNODE", lParameterGroup.PGNODE)
        lDocumentAdditionalWhatProperties.Add("PA_SHORT_DESC", lParameter.PA_SHORT_DESC)
        lDocumentAdditionalWhatProperties.Add("PANODE", lParameter.PANODE)
        lDocumentAdditionalWhatProperties.Add("ME_SHORT_DESC", lMethod.ME_SHORT_DESC)
        lDocumentAdditionalWhatProperties.Add("MENODE", lMethod.MENODE)
        lDocumentAdditionalWhatProperties.Add("CELL_SHORT_DESC", lMethodCell.CELL_SHORT_DESC)

        ' This second entry uses the same document row as the first, so both reflect the version
        ' resolved above.
        InsertHistory(lDocument, lDocument, What.DocumentDownloadFromMeCellEventAdded, lDocumentAdditionalWhatProperties) 'document from document manager
    End Sub

    ''' <summary>
    ''' Records a download from an info field under a request, sample, storage document, workflow,
    ''' study, plant or schedule root. For each of these root types it writes one entry on the info
    ''' field and one on the document, and both use the same property dictionary.
    ''' </summary>
    Public Sub DownloadDocumentFromInfoField(aDocId As Decimal, aDocVersion As Decimal, aRootType As String, aRootId As Decimal, aRootVersion As Decimal, aInfoCard As Decimal, aInfoCardNodeNumber As Decimal, aInfoField As Decimal, aInfoFieldNodeNumber As Decimal) Implements IDocument.DownloadDocumentFromInfoField
        Dim lDocumentAdditionalWhatProperties As New Dictionary(Of String, Object)
        Dim lDocument As RndvDc
        If aDocVersion = -1 Then
            'aDocVersion does not contain the latest version of document, since that info is not available from the UI
            'Therefore -1 is sent and the latest user version is found.
            Dim lDocDTO = GetPhantomDocument(aDocId)
            lDocument = Session.Context.RndvDc.FindFast(Session.Context, aDocId, lDocDTO.Version)
            lDocumentAdditionalWhatProperties.Add("DC_VERSION", String.Empty)
        Else
            lDocument = Session.Context.RndvDc.FindFast(Session.Context, aDocId, aDocVersion)
            lDocumentAdditionalWhatProperties.Add("DC_VERSION", aDocVersion)
        End If
        ' Only the input is lower-cased; each case compares against an ObjectType description
        ' exactly as it is returned. A root type that matches no case writes no history at all,
        ' even though the document was already loaded.
        Select Case aRootType.ToLower()
            ' Requests are keyed by root ID alone, so aRootVersion is ignored. The info field key
            ' is root, info card and node, then info field and node.
            Case EnumExtensions.GetDescription(ObjectType.Request)
                lDocumentAdditionalWhatProperties.Add("RQ_VALUE", Session.Context.RndvRq.FindFast(Session.Context, aRootId).RQ_VALUE)
                lDocumentAdditionalWhatProperties.Add("IC_SHORT_DESC", Session.Context.RndvRqIc.FindFast(Session.Context, aRootId, aInfoCard, aInfoCardNodeNumber).IC_SHORT_DESC)
                Dim lInfoField = Session.Context.RndvRqIi.FindFast(Session.Context, aRootId, aInfoCard, aInfoCardNodeNumber, aInfoField, aInfoFieldNodeNumber)
                lDocumentAdditionalWhatProperties.Add("ICNODE", aInfoCardNodeNumber)
                lDocumentAdditionalWhatProperties.Add("II_SHORT_DESC", lInfoField.II_SHORT_DESC)
                lDocumentAdditionalWhatProperties.Add("IINODE", aInfoFieldNodeNumber)

                InsertHistory(lInfoField, lDocument, What.DownloadedFromII, lDocumentAdditionalWhatProperties)
                ' Because the dictionary is shared, the document entry gets the same DC_VERSION
                ' and info-card and info-field descriptors as the info field entry, plus the
                ' request value.
                InsertHistory(lDocument, lDocument, What.DocumentDownloadFromRequestIIEventAdded, lDocumentAdditionalWhatProperties) 'document from document manager

            Case EnumExtensions.GetDescription(ObjectType.Sample)
                Dim lInfoField = Session.Context.RndvScIi.FindFast(Session.Context, aRootId, aInfoCard, aInfoCardNodeNumber, aInfoField, aInfoFieldNodeNumber)
                lDocumentAdditionalWhatProperties.Add("SC_VALUE", Session.Context.RndvSc.FindFast(Session.Context, aRootId).SC_VALUE)
                lDocumentAdditionalWhatProperties.Add("IC_SHORT_DESC", Session.Context.RndvScIc.FindFast(Session.Context, aRootId, aInfoCard, aInfoCardNodeNumber).IC_SHORT_DESC)
                lDocumentAdditionalWhatProperties.Add("ICNODE", aInfoCardNodeNumber)
                lDocumentAdditionalWhatProperties.Add("II_SHORT_DESC", lInfoField.II_SHORT_DESC)
                lDocumentAdditionalWhatProperties.Add("IINODE", aInfoFieldNodeNumber)

                InsertHistory(lInfoField, lDocument, What.DownloadedFromII, lDocumentAdditionalWhatProperties)
                InsertHistory(lDocument, lDocument, What.DocumentDownloadFromSampleIIEventAdded, lDocumentAdditionalWhatProperties) 'document from document manager

            ' Storage documents are versioned, so aRootVersion is part of every key in this
            ' branch, and the storage document's SP_VERSION is recorded alongside SP_VALUE.
            Case EnumExtensions.GetDescription(ObjectType.InternalStorageDocument) 'StorageDocument
                Dim lStorageDocument As RndvSp = Session.Context.RndvSp.FindFast(Session.Context, aRootId, aRootVersion)
                lDocumentAdditionalWhatProperties.Add("SP_VALUE", lStorageDocument.SP_VALUE)
                lDocumentAdditionalWhatProperties.Add("SP_VERSION", lStorageDocument.SP_VERSION)
                lDocumentAdditionalWhatProperties.Add("IC_SHORT_DESC", Session.Context.RndvSpIc.FindFast(Session.Context, aRootId, aRootVersion, aInfoCard, aInfoCardNodeNumber).IC_SHORT_DESC)
                ' This lookup takes the root ID and version, the info card and its node, and the
                ' info field node number.
                Dim lInfoField As RndvSpIi = Session.Context.RndvSpIi.FindFast(Session.Context, aRootId, aRootVersion, aInfoCard, aInfoCardNodeNumber, aInfoFieldNodeNumber)
                lDocumentAdditionalWhatProperties.Add("ICNODE", aInfoCardNodeNumber)
                lDocumentAdditionalWhatProperties.Add("II_SHORT_DESC", lInfoField.II_SHORT_DESC)
                lDocumentAdditionalWhatProperties.Add("IINODE", aInfoFieldNodeNumber)

                InsertHistory(lInfoField, lDocument, What.DownloadedFromII, lDocumentAdditionalWhatProperties)
                InsertHistory(lDocument, lDocument, What.DocumentDownloadFromStorageDocumentIIEventAdded, lDocumentAdditionalWhatProperties) 'document from document manager

            Case EnumExtensions.GetDescription(ObjectType.Workflow)
                ' Workflow roots follow the request pattern: root ID only, with WF_VALUE
                ' identifying the root in the history text.
                lDocumentAdditionalWhatProperties.Add("WF_VALUE", Session.Context.RndvWf.FindFast(Session.Context, aRootId).WF_VALUE)
                lDocumentAdditionalWhatProperties.Add("IC_SHORT_DESC", Session.Context.RndvWfIc.FindFast(Session.Context, aRootId, aInfoCard, aInfoCardNodeNumber).IC_SHORT_DESC)
                Dim lInfoField = Session.Context.RndvWfIi.FindFast(Session.Context, aRootId, aInfoCard, aInfoCardNodeNumber, aInfoField, aInfoFieldNodeNumber)
                lDocumentAdditionalWhatProperties.Add("ICNODE", aInfoCardNodeNumber)
                lDocumentAdditionalWhatProperties.Add("II_SHORT_DESC", lInfoField.II_SHORT_DESC)
                lDocumentAdditionalWhatProperties.Add("IINODE", aInfoFieldNodeNumber)

                InsertHistory(lInfoField, lDocument, What.DownloadedFromII, lDocumentAdditionalWhatProperties)
                InsertHistory(lDocument, lDocument, What.DocumentDownloadFromWorkflowIIEventAdded, lDocumentAdditionalWhatProperties) 'document from document manager

            Case EnumExtensions.GetDescription(ObjectType.Study)
                ' Study roots are identified in the history text by WS_VALUE, and their lookups
                ' take the root ID without a version.
                lDocumentAdditionalWhatProperties.Add("WS_VALUE", Session.Context.RndvWs.FindFast(Session.Context, aRootId).WS_VALUE)
                lDocumentAdditionalWhatProperties.Add("IC_SHORT_DESC", Session.Context.RndvWsIc.FindFast(Session.Context, aRootId, aInfoCard, aInfoCardNodeNumber).IC_SHORT_DESC)
                Dim lInfoField = Session.Context.RndvWsIi.FindFast(Session.Context, aRootId, aInfoCard, aInfoCardNodeNumber, aInfoField, aInfoFieldNodeNumber)
                lDocumentAdditionalWhatProperties.Add("ICNODE", aInfoCardNodeNumber)
                lDocumentAdditionalWhatProperties.Add("II_SHORT_DESC", lInfoField.II_SHORT_DESC)
                lDocumentAdditionalWhatProperties.Add("IINODE", aInfoFieldNodeNumber)

                InsertHistory(lInfoField, lDocument, What.DownloadedFromII, lDocumentAdditionalWhatProperties)
                InsertHistory(lDocument, lDocument, What.DocumentDownloadFromStudyIIEventAdded, lDocumentAdditionalWhatProperties) 'document from document manager

            Case EnumExtensions.GetDescription(ObjectType.Plant)
                ' Plant roots are identified by PL_VALUE, and their lookups take the root ID
                ' without a version.
                lDocumentAdditionalWhatProperties.Add("PL_VALUE", Session.Context.RndvPl.FindFast(Session.Context, aRootId).PL_VALUE)
                lDocumentAdditionalWhatProperties.Add("IC_SHORT_DESC", Session.Context.RndvPlIc.FindFast(Session.Context, aRootId, aInfoCard, aInfoCardNodeNumber).IC_SHORT_DESC)
                Dim lInfoField = Session.Context.RndvPlIi.FindFast(Session.Context, aRootId, aInfoCard, aInfoCardNodeNumber, aInfoField, aInfoFieldNodeNumber)
                lDocumentAdditionalWhatProperties.Add("ICNODE", aInfoCardNodeNumber)
                lDocumentAdditionalWhatProperties.Add("II_SHORT_DESC", lInfoField.II_SHORT_DESC)
                lDocumentAdditionalWhatProperties.Add("IINODE", aInfoFieldNodeNumber)

                InsertHistory(lInfoField, lDocument, What.DownloadedFromII, lDocumentAdditionalWhatProperties)
                InsertHistory(lDocument, lDocument, What.DocumentDownloadFromPlantIIEventAdded, lDocumentAdditionalWhatProperties) 'document from document manager

            Case EnumExtensions.GetDescription(ObjectType.Schedule)
                ' Schedule events have no value column, so the event's TITLE identifies the root
                ' instead.
                lDocumentAdditionalWhatProperties.Add("TITLE", Session.Context.RndvSchEv.FindFast(Session.Context, aRootId).TITLE)
                lDocumentAdditionalWhatProperties.Add("IC_SHORT_DESC", Session.Context.RndvSchEvIc.FindFast(Session.Context, aRootId, aInfoCard, aInfoCardNodeNumber).IC_SHORT_DESC)
                Dim lInfoField = Session.Context.RndvSchEvIi.FindFast(Session.Context, aRootId, aInfoCard, aInfoCardNodeNumber, aInfoField, aInfoFieldNodeNumber)
                lDocumentAdditionalWhatProperties.Add("ICNODE", aInfoCardNodeNumber)
                lDocumentAdditionalWhatProperties.Add("II_SHORT_DESC", lInfoField.II_SHORT_DESC)
                lDocumentAdditionalWhatProperties.Add("IINODE", aInfoFieldNodeNumber)

                InsertHistory(lInfoField, lDocument, What.DownloadedFromII, lDocumentAdditionalWhatProperties)
                InsertHistory(lDocument, lDocument, What.DocumentDownloadFromScheduleIIEventAdded, lDocumentAdditionalWhatProperties) 'document from document manager
        End Select
    End Sub

    ''' <summary>
    ''' Records a download from a cell in a method definition preview. The definition is looked up
    ''' by ID and version, and its cell by those plus the cell ID. As in the sample method cell
    ''' case, one entry goes on the cell and one on the document.
    ''' </summary>
    Public Sub DownloadDocumentFromMeCellPreview(aDocId As Decimal, aDocVersion As Decimal, aMethodDefId As Decimal, aMethodDefVersion As Decimal, aCellId As Decimal) Implements IDocument.DownloadDocumentFromMeCellPreview
        Dim lMethodDefintion = Session.Context.RndvMt.FindFast(Session.Context, aMethodDefId, aMethodDefVersion)
        Dim lMethodCell = Session.Context.RndvMtCell.FindFast(Session.Context, aMethodDefId, aMethodDefVersion, aCellId)
        ' A missing cell stops the call with KeyNotFoundException before any history is written.
        ' The method definition gets no such check, and its SHORT_DESC is read below.
        If lMethodCell Is Nothing Then
            Throw New KeyNotFoundException(String.Format("The parent MethodCell doesn't exist."))
        End If
        Dim lMethodCellAdditionalWhatProperties As New Dictionary(Of String, Object)
        Dim lDocument As RndvDc
        ' Same version rule as the other entry points: -1 resolves the latest user version and
        ' stores an empty DC_VERSION, while any other value is stored as given.
        If aDocVersion = -1 Then
            'aDocVersion does not contain the latest version of document, since that info is not available from the UI
            'Therefore -1 is sent and the latest user version is found.
            Dim lDocDTO = GetPhantomDocument(aDocId)
            lDocument = Session.Context.RndvDc.FindFast(Session.Context, aDocId, lDocDTO.Version)
            lMethodCellAdditionalWhatProperties.Add("DC_VERSION", String.Empty)
        Else
            lDocument = Session.Context.RndvDc.FindFast(Session.Context, aDocId, aDocVersion)
            lMethodCellAdditionalWhatProperties.Add("DC_VERSION", aDocVersion)
        End If

        lMethodCellAdditionalWhatProperties.Add("CELL_SHORT_DESC", lMethodCell.CELL_SHORT_DESC)

        ' The cell is the parent here, so the entry appears in the method definition cell's
        ' history.
        InsertHistory(lMethodCell, lDocument, What.DocumentDownloadedFromMethodCellPreview, lMethodCellAdditionalWhatProperties)

        Dim lMethodCellWithDFCAdditionalWhatProperties As New Dictionary(Of String, Object)

        ' The document's entry names the method definition and cell instead of a sample path,
        ' since a preview has no sample context.
        lMethodCellWithDFCAdditionalWhatProperties.Add("MT_SHORT_DESC", lMethodDefintion.SHORT_DESC)
        lMethodCellWithDFCAdditionalWhatProperties.Add("CELL_SHORT_DESC", lMethodCell.CELL_SHORT_DESC)

        InsertHistory(lDocument, lDocument, What.DocumentDownloadFromMeCellPreviewEventAdded, lMethodCellWithDFCAdditionalWhatProperties) 'document from document manager
    End Sub


End Class
End Namespace
