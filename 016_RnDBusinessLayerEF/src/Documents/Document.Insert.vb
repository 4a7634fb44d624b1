' Creates new document records and copies document versions. CreateNewInstance fills a fresh
' DocumentDTO with a sequence id, a generated code, version 1, and life-cycle and history defaults
' from an RndvObjects row. InsertDocument maps that DTO to an RndvDc entity and sets its
' life-cycle version, starting status and status flags. It records either a creation event or a
' copy event, adds the entity to the context, and maps the stored values back into the DTO.
' InsertTranslations carries language rows over to a new version. The version helpers read the
' highest stored VERSION of a document.
Imports Newtonsoft.Json
Imports PostSharp.Aspects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Documents
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Converters
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Documents
Partial Public Class Document
 Inherits BusinessObject
 Implements IDocument

 ''' <summary>The entity property that holds the document title in the default language.</summary>
 Private Const mLocalizableMainProperty As String = "DESCRIPTION_MAIN"

 ''' <summary>
 ''' Returns Nothing when no assigned document exists; otherwise it adds the access-right headers
 ''' for that id and version, and fills user names through a UserNameLoader bound to the same
 ''' Session.
 ''' </summary>
 Friend Function GetFullAssignedDocument(ByVal aDocumentId As Decimal, ByVal aDocumentVersion As Decimal) As DocumentDTO
  Dim lResult As DocumentDTO = GetAssignedDocument(aDocumentId, aDocumentVersion)
  If lResult IsNot Nothing Then
   lResult.AccessRights = AccessRights.GetHeaders(aDocumentId, aDocumentVersion).ToList()
   Dim lNameLoader As Common.UserNameLoader = New Common.UserNameLoader(Session)
   lNameLoader.Load(lResult)
  End If
  Return lResult
 End Function

 ''' <summary>
 ''' Gives -1 when there is no phantom document; otherwise reads Version.Value, which requires the
 ''' phantom row to carry a version.
 ''' </summary>
 Friend Function GetPhantomDocumentVersion(ByVal aDocumentId As Decimal) As Decimal Implements IDocument.GetPhantomDocumentVersion
  Dim lResult As AssignedDocumentDTO = GetPhantomDocument(aDocumentId)
  If lResult IsNot Nothing Then
   Return lResult.Version.Value
  End If
  Return -1
 End Function

 Private Function CreateNewInstance() As DocumentDTO
  ' Defaults for LifeCycle and LogHistory come from the RndvObjects row whose OBJECT is 2, so that
  ' row must exist.
  Dim lObject As RndvObjects = Session.Context.RndvObjects.Where(Function(lRndLc As RndvObjects) CInt(lRndLc.OBJECT) = 2).FirstOrDefault
  Dim lTimeNow As DateTimeOffset = TimeZone.ClientTimeZoneNow()
  ' CreationDate and LastModified share one timestamp, while the code generator receives its own
  ' ClientTimeZoneNow call.
  Return New DocumentDTO With {.CreationDate = lTimeNow,
   .CreatedBy = Session.User.UserId,
   .ID = SequenceGenerator.GetSequence(Of RndvDc)(),
   .ShortDescription = (New DocumentCodeGenerator(Session)).Generate(TimeZone.ClientTimeZoneNow()),
   .Version = 1,
   .LifeCycle = lObject.DEF_LC,
   .LogHistory = lObject.LOG_HS,
   .LastModified = lTimeNow}
 End Function

 Private Sub InsertDocument(ByVal aNewDocument As DocumentDTO, Optional ByVal aBaseEntityVersion As Decimal? = Nothing)
  Dim lConvertedEntity As RndvDc = New RndvDc
  Common.CustomMapper.Map(aNewDocument, lConvertedEntity)
  ' The active version of the entity's life cycle becomes LC_VERSION, and the status transition
  ' below is looked up within that version.
  Dim lLcVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(lConvertedEntity.LC, -1)
  lConvertedEntity.LC_VERSION = lLcVersion
  ' The starting status is the SS_TO of the transition leaving status 1000002 in this life-cycle
  ' version; a missing row makes the next query fail.
  Dim lDefSs As RndvLcTr =
   (From lSs As RndvLcTr In Session.Context.RndvLcTr
    Where lSs.LC = aNewDocument.LifeCycle AndAlso lSs.VERSION = lLcVersion AndAlso lSs.SS_FROM = 1000002D
    Select lSs).FirstOrDefault()

  Dim lSsFlags As RndvSs = (From lFlags As RndvSs In Session.Context.RndvSs
   Where lFlags.SS = lDefSs.SS_TO
   Select lFlags).FirstOrDefault()

  ' Copying ALLOW_MODIFY and ACTIVE from the status row keeps the new record's flags consistent
  ' with its starting status.
  lConvertedEntity.SS = lSsFlags.SS
  lConvertedEntity.ALLOW_MODIFY = lSsFlags.ALLOW_MODIFY
  lConvertedEntity.ACTIVE = lSsFlags.ACTIVE


  ' Only an active life-cycle row is read, and only its DESCRIPTION is used, on the last line.
  Dim lLifeCycleEntity As RndvLc = (From lLifeCycle As RndvLc In Session.Context.RndvLc
   Where ((lLifeCycle.LC = aNewDocument.LifeCycle And CInt(lLifeCycle.ACTIVE) = 1))
   Select lLifeCycle).FirstOrDefault

  ' A base version means a copy: the same document id is read at that older version. The title
  ' prefers the non-empty DESCRIPTION_MAIN value over DESCRIPTION, and the audit data records the
  ' base version.
  If aBaseEntityVersion.HasValue Then
   Dim lBaseDocument As RndvDc = Session.Context.RndvDc.FindFast(Session.Context, aNewDocument.ID.Value, aBaseEntityVersion.Value)
   Dim lCopyTitle As String = lBaseDocument.GetValueOfPrivateProperty(mLocalizableMainProperty)
   If lCopyTitle IsNot Nothing AndAlso lCopyTitle <> String.Empty Then
    lConvertedEntity.DESCRIPTION = lCopyTitle
   Else
    lConvertedEntity.DESCRIPTION = lBaseDocument.DESCRIPTION
   End If
   Dim additionalData As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
   additionalData.Add(WhatDescriptionProperties.BaseEntityVersion.GetDescription, aBaseEntityVersion)
   lConvertedEntity.SetAuditWhatDescription(What.CopyDocument.GetDescription(), Session, Nothing, additionalData)

   lConvertedEntity.WHAT = What.CopyDocument.GetDescription()
   Me.InsertEvent(lConvertedEntity, EventType.CopyDocument)
  Else
   lConvertedEntity.WHAT = What.DocumentCreated.GetDescription()
   Me.InsertEvent(lConvertedEntity, EventType.DocumentCreated)
  End If
  Session.Context.RndvDc.AddFast(Session.Context, lConvertedEntity)
  ' Mapping back lets the caller see the values set here, such as SS, LC_VERSION and the flags.
  Common.CustomMapper.Map(lConvertedEntity, aNewDocument)
  aNewDocument.LifeCycleDescription = lLifeCycleEntity.DESCRIPTION
 End Sub

 ''' <summary>
 ''' Each language row of the old version is duplicated under the new VERSION of the same DC. ToList
 ''' runs the query before the copies are built in memory, and they are only added to the context
 ''' here.
 ''' </summary>
 Friend Sub InsertTranslations(ByVal aRndvDc As RndvDc, ByVal aOldVersion As Decimal)
  Dim lTranslations As IEnumerable(Of RndvDcLang) =
   (From lDocTr As RndvDcLang In Session.Context.RndvDcLang
    Where lDocTr.DC = aRndvDc.DC AndAlso lDocTr.VERSION = aOldVersion
    Select lDocTr).ToList.Select(Function(x) New RndvDcLang With {.DC = aRndvDc.DC,
                         .VERSION = aRndvDc.VERSION,
                         .LANG_ID = x.LANG_ID,
                         .DESCRIPTION = x.DESCRIPTION
                        })
  Session.Context.RndvDcLang.AddRange(lTranslations)
 End Sub

 Friend Function GetDocument(ByVal aDc As Decimal, ByVal aDocVersion As Decimal) As RndvDc
  Dim lCurrentVersion As Decimal = GetCurentVersion(aDc)
  If lCurrentVersion = -1 Then
   Dim lResult As Decimal = -99
  End If
  Dim lMaxhOLVers As Decimal = GetVersion(aDc)
  Dim lMaxI As Decimal? = GetDocumentHighestMinor(aDc)
  If lMaxI.HasValue Then
   Dim lMaxIDbl As Decimal = DecimalConverter.ToNotNullable(lMaxI)
  End If
  Return Nothing
 End Function

 ''' <summary>
 ''' Turns the "no rows" result of -1 into -99.
 ''' </summary>
 Private Function GetVersion(aDc As Decimal) As Decimal
  Dim lCurrentVersion As Decimal = GetCurentVersion(aDc)
  Return If(lCurrentVersion = -1, -99D, lCurrentVersion)
 End Function

 Private Function GetCurentVersion(ByVal aDc As Decimal) As Decimal
  ' Ordering by VERSION descending makes the first row the highest stored version.
  Dim lDocument As RndvDc = Session.Context.RndvDc.Where(Function(lDoc) lDoc.DC = aDc).OrderByDescending(Function(lDoc) lDoc.VERSION).FirstOrDefault
  If lDocument Is Nothing Then
   ' With no row at all, -1 is reported.
   Return -1
  Else
   Return lDocument.VERSION
  End If
 End Function


End Class
End Namespace
