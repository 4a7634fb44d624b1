' Keeps the link entities between a parent entity and its assigned documents in step with an
' edited list of document headers, and writes an audit description of the change onto the parent.
' UpdateAssignedDocuments compares the new and old header lists and calls Save only when they
' differ. Save first builds the history text through SetHistoryDetails and SetHistoryDescription,
' then adds missing links and deletes links left over from the old list. A link entity is looked
' up by the parent's primary key values followed by document ID and version, and new links get the
' parent keys copied by reflection.
Imports System.Data.Entity
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Documents
''' <summary>
''' TChildDc needs the New constraint because AddDocument creates link entities with New TChildDc.
''' </summary>
Public Class AssignedDocument(Of TChildDc As {Class, IDocumentEntity, New}, TParentInstance As {IEntity, IAuditable})
  Inherits BusinessObject
  Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(AssignedDocument(Of TChildDc, TParentInstance)))

  ''' <summary>
  ''' Link entity set taken from the session context once at construction; every lookup, add and
  ''' remove goes through it.
  ''' </summary>
  Private Property DocumentDbSet As DbSet(Of TChildDc)

#Region "Constructors"
  ''' <summary>
  '''   Initializes a new instance of the <see cref="AssignedDocument{TChildDC, TParentInstance}" /> class.
  ''' </summary>
  ''' <param name="aSession">A session</param>
  Public Sub New(aSession As ISession(Of RnDConnection))
    MyBase.New(aSession)
    DocumentDbSet = aSession.Context.Set(Of TChildDc)()
  End Sub

#End Region

  Friend Function UpdateAssignedDocuments(aNewDocuments As List(Of DocumentHeaderDTO), aOldDocuments As List(Of DocumentHeaderDTO),
                                          aParentInstance As TParentInstance, aHistoryWhats As Dictionary(Of DocumentsWhatType, What),
                                         Optional aWhatParameters As Dictionary(Of String, Object) = Nothing) As Boolean
    ' A False result means nothing was written to the context and no history was set.
    If Not CompareObjectsUtils.GetObjectComparer().Compare(aNewDocuments, aOldDocuments).Differences.Any() Then
      Return False
    End If

    Me.Save(aNewDocuments, aOldDocuments, aParentInstance, aHistoryWhats, aWhatParameters)

    Return True
  End Function

  ''' <summary>
  ''' Return list of documents that are configure to be assigned
  ''' </summary>
  Friend Function GetDocumentsFromConfigObject(aDocumentEntities As IEnumerable(Of IDocumentEntity)) As List(Of DocumentHeaderDTO)
    Dim documentHeaders = New List(Of DocumentHeaderDTO)()

    If aDocumentEntities Is Nothing Then
      Return documentHeaders
    End If

    For Each aDocumentEntity In aDocumentEntities
      ' Looks up the document by its DC value with a fixed second key of 1; entities whose
      ' document is not found are skipped, so the result can be shorter than the input.
      Dim documentEntity = Me.Session.Context.RndvDc.FindFast(Me.Session.Context, aDocumentEntity.DC, 1)

      If documentEntity IsNot Nothing Then
        ' ID and version come from the link entity, while the description comes from the looked-up
        ' document.
        Dim documentHeader As New DocumentHeaderDTO With {
            .ID = aDocumentEntity.DC,
            .Version = aDocumentEntity.DC_VERSION,
            .ShortDescription = documentEntity.DC_VALUE
        }

        documentHeaders.Add(documentHeader)
      End If
    Next

    Return documentHeaders
  End Function

#Region "Private methods"

  ''' <summary>
  ''' Saves given documents if they are different by creating or deleting link entity between documents
  ''' </summary>
  ''' <param name="aNewDocumentList">The list of new values</param>
  ''' <param name="aOldDocumentList">The list of old values</param>
  ''' <param name="aParentInstance">The parent instance</param>
  Private Sub Save(aNewDocumentList As ICollection(Of DocumentHeaderDTO), aOldDocumentList As ICollection(Of DocumentHeaderDTO),
                   aParentInstance As TParentInstance, aHistoryWhats As Dictionary(Of DocumentsWhatType, What),
                   aWhatParameters As Dictionary(Of String, Object))

    ' History must be built before the loops, because the first loop removes matched headers from
    ' aOldDocumentList, and that change reaches the caller's list.
    Me.SetHistoryDetails(aNewDocumentList, aOldDocumentList, aParentInstance, aHistoryWhats, aWhatParameters)

    ' Insert/update new/updated values
    For Each docHeader In aNewDocumentList
      ' Example: old {(5,1),(7,2)} and new {(5,1),(9,-1)}: (5,1) is dropped from the old list,
      ' (9,-1) is linked if no link exists, and (7,2) stays behind and is deleted by the second
      ' loop.
      Dim oldObject = aOldDocumentList.FirstOrDefault(Function(x) x.ID.Value = docHeader.ID.Value AndAlso x.Version.Value = docHeader.Version.Value)
      If oldObject IsNot Nothing Then
        aOldDocumentList.Remove(oldObject)
      End If

      ' A link is added only when none is stored for this parent, ID and version, so headers
      ' already linked create no duplicate keys.
      If Me.GetDocumentEntity(aParentInstance, docHeader) Is Nothing Then
        Me.AddDocument(docHeader, aParentInstance)
      End If
    Next

    ' Remove left values
    For Each docHeader In aOldDocumentList
      Dim documentEntity = Me.GetDocumentEntity(aParentInstance, docHeader)
      If documentEntity IsNot Nothing Then
        Me.DocumentDbSet.RemoveFast(Me.Session.Context, documentEntity)
      End If
    Next

  End Sub

  ''' <summary>
  ''' Maps history updates
  ''' </summary>
  Private Sub SetHistoryDetails(aNewDocumentList As ICollection(Of DocumentHeaderDTO), aOldDocumentList As ICollection(Of DocumentHeaderDTO),
                                aParentInstance As TParentInstance, aHistoryWhats As Dictionary(Of DocumentsWhatType, What),
                                aWhatParameters As Dictionary(Of String, Object))
    ' Dictionary.Add throws ArgumentException if the old list holds the same ID and version twice.
    Dim hashedOldDocuments As New Dictionary(Of Tuple(Of Decimal, Decimal), String)
    For Each docHeader In aOldDocumentList
      Dim documentKey As Tuple(Of Decimal, Decimal) = New Tuple(Of Decimal, Decimal)(docHeader.ID.Value, docHeader.Version.Value)

      hashedOldDocuments.Add(documentKey, docHeader.ShortDescription)
    Next

    Dim addedDocuments As String = String.Empty
    For Each docHeader In aNewDocumentList
      Dim documentKey As Tuple(Of Decimal, Decimal) = New Tuple(Of Decimal, Decimal)(docHeader.ID.Value, docHeader.Version.Value)

      ' Matched pairs are removed, so afterwards the dictionary holds only the documents that were
      ' removed.
      If hashedOldDocuments.ContainsKey(documentKey) Then
        hashedOldDocuments.Remove(documentKey)
      Else
        ' A version of -1 prints as empty brackets: description D with version 3 gives "D[3]",
        ' with version -1 gives "D[]".
        Dim documentVersion As String = If(docHeader.Version.Value <> -1D, docHeader.Version.Value.ToString(), String.Empty)
        addedDocuments += $"{docHeader.ShortDescription}[{documentVersion}],"
      End If
    Next

    Dim removedDocuments As String = String.Empty
    For Each elem In hashedOldDocuments
      Dim documentVersion As String = If((elem.Key.Item2 <> -1D), elem.Key.Item2.ToString(), String.Empty)
      removedDocuments += $"{elem.Value}[{documentVersion}],"
    Next

    ' Drops the trailing separator, so two added documents read "D[3],E[]".
    addedDocuments = addedDocuments.TrimEnd(","c)
    removedDocuments = removedDocuments.TrimEnd(","c)

    aWhatParameters = If(aWhatParameters Is Nothing, New Dictionary(Of String, Object)(), aWhatParameters)

    ' When documents were both added and removed, a single DocumentsUpdated entry carries both
    ' lists. Otherwise at most one of the two calls below runs. The dictionary indexer throws
    ' KeyNotFoundException if the needed What is missing.
    If (Not String.IsNullOrEmpty(removedDocuments)) AndAlso (Not String.IsNullOrEmpty(addedDocuments)) Then
      Me.SetHistoryDescription(aParentInstance, addedDocuments, removedDocuments, aHistoryWhats(DocumentsWhatType.DocumentsUpdated), aWhatParameters)
    Else
      If (Not String.IsNullOrEmpty(removedDocuments)) Then
        Me.SetHistoryDescription(aParentInstance, removedDocuments, Nothing, aHistoryWhats(DocumentsWhatType.DocumentsRemoved), aWhatParameters)
      End If

      If (Not String.IsNullOrEmpty(addedDocuments)) Then
        Me.SetHistoryDescription(aParentInstance, addedDocuments, Nothing, aHistoryWhats(DocumentsWhatType.DocumentsAdded), aWhatParameters)
      End If
    End If

    ' Forces the parent to Modified so the audit fields set above are saved even when no other
    ' parent property changed.
    If Me.Session.Context.Entry(aParentInstance).State = Entity.EntityState.Unchanged Then
      Me.Session.Context.Entry(aParentInstance).State = Entity.EntityState.Modified
    End If

  End Sub

  Private Sub SetHistoryDescription(aParentInstance As TParentInstance, aUpdatedDocumentsListPart1 As String, aUpdatedDocumentsListPart2 As String, aWhat As What,
                                    aWhatParameters As Dictionary(Of String, Object))
    ' One list goes under DC_DESCRIPTIONS, two under DC_DESCRIPTIONS_A and DC_DESCRIPTIONS_R.
    ' Dictionary.Add throws if a caller-supplied parameter dictionary already has one of these
    ' keys.
    aParentInstance.WHAT = aWhat.GetDescription()
    If aUpdatedDocumentsListPart2 Is Nothing Then
      aWhatParameters.Add("DC_DESCRIPTIONS", aUpdatedDocumentsListPart1)
    Else
      aWhatParameters.Add("DC_DESCRIPTIONS_A", aUpdatedDocumentsListPart1) 'in case of added and removed documents
      aWhatParameters.Add("DC_DESCRIPTIONS_R", aUpdatedDocumentsListPart2) 'in case of added and removed documents
    End If

    aParentInstance.SetAuditWhatDescription(aParentInstance.WHAT, Me.Session, Nothing, aWhatParameters)
  End Sub

  ''' <summary>
  ''' Finds link entity between documents
  ''' </summary>
  Private Function GetDocumentEntity(aParentInstance As TParentInstance, aDocumentDto As DocumentHeaderDTO) As TChildDc
    ' Key order is the parent's primary ids, then document ID, then version. It must follow the
    ' link entity's key order for FindFast to match.
    Dim keys As List(Of Object) = New List(Of Object)()
    keys.AddRange(aParentInstance.GetPrimaryIds())
    keys.Add(aDocumentDto.ID.Value)
    keys.Add(aDocumentDto.Version.Value)

    Return DocumentDbSet.FindFast(Me.Session.Context, keys.ToArray())
  End Function

  ''' <summary>
  ''' Adds link entity between documents
  ''' </summary>
  Protected Sub AddDocument(aNewDocumentDto As DocumentHeaderDTO, aParentInstance As TParentInstance)
    Dim document As New TChildDc
    ' Parent keys are copied before DC and DC_VERSION, so the new link carries the same full key
    ' that GetDocumentEntity builds.
    Me.MapEntityKeys(document, aParentInstance)
    document.DC = aNewDocumentDto.ID.Value
    document.DC_VERSION = aNewDocumentDto.Version.Value

    DocumentDbSet.AddFast(Me.Session.Context, document)

  End Sub

  Private Sub MapEntityKeys(ByRef aItemFromDB As TChildDc, aParentInstance As TParentInstance)
    ' Each parent key is written to the link property of the same name. The link type needs a
    ' property for every parent key name, because GetProperty returns Nothing otherwise and
    ' SetValue then fails.
    For Each key As PrimaryKey In aParentInstance.GetPrimaryKey()
      Dim prop As Reflection.PropertyInfo = aItemFromDB.[GetType]().GetProperty(key.Name)
      prop.SetValue(aItemFromDB, key.Value)
    Next

  End Sub

#End Region

End Class
End Namespace
