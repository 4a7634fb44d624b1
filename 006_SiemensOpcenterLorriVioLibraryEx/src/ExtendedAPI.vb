Imports System.Data.Entity
Imports System.Linq.Expressions
Imports LorriVio.Logger
Imports RnD.API
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Customizations.API
Imports RnD.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.EF

Partial Public Class ExtendedAPI
Inherits AdvancedAPI
Implements IExtendedAPI

#Region "Constructors and Members"
Private ReadOnly mLogger As ILog
Private ReadOnly mBusinessObjectFactory As BusinessObjectFactory

''' <summary>
''' Public entry point. The other constructor is private, so each instance is built from an existing
''' IAPI and shares that API's factory instead of creating its own.
''' </summary>
Public Sub New(aApi As IAPI)
  ' Takes the factory from the given API's private field "_mBusinessObjectFactory", so both APIs
  ' use the factory it returns. The field name is matched as a string and must keep matching.
  Me.New(aApi.GetAncestorPrivateFieldValue(Of BusinessObjectFactory)("_mBusinessObjectFactory"))
End Sub

''' <summary>
''' The order is base constructor, then field assignment, then the Nothing check. Both fields are
''' therefore set, possibly to a missing factory, before the exception is thrown.
''' </summary>
Private Sub New(aObjFactory As BusinessObjectFactory)
  MyBase.New(aObjFactory)

  mBusinessObjectFactory = aObjFactory
  ' GetType returns the runtime type, so a derived class logs under its own type rather than under
  ' ExtendedAPI.
  mLogger = LogManager.GetLogger(Me.GetType())

  ' The base constructor has to run first, so it already receives a missing factory before this
  ' check throws.
  If aObjFactory Is Nothing Then
    Throw New ArgumentException("Object factory not correctly initialized! Could not initialize API!")
  End If
End Sub

''' <summary>
''' The logger every method in this class uses for debug, info and error messages.
''' </summary>
Protected ReadOnly Property Log As ILog
  Get
    Return mLogger
  End Get
End Property

''' <summary>
''' The same factory instance passed to the base constructor. GetIE uses it to load full info field
''' definitions.
''' </summary>
Protected ReadOnly Property lBusinessObjectFactory As BusinessObjectFactory
  Get
    Return mBusinessObjectFactory
  End Get
End Property
#End Region

#Region "Methods"
''' <summary>
''' Both Any and First are queried against the database, not the Local collection. A parent link
''' that has been added but not yet saved is therefore not found. Example: with a stored row RQ=10,
''' RQ_CHILD=25, a request with ID 25 yields 10, while a request with ID 10 yields Nothing.
''' </summary>
Public Function GetParentRequestId(aRequest As IRequest) As Decimal? Implements IExtendedAPI.GetParentRequestId
  Dim lChildRqRq As RndvRqRq
  ' ID must have a value. Nothing is returned when no link names this request as child. With
  ' several parent links, First takes whichever row the unordered query returns.
  If DatabaseContext.RndvRqRq.Any(Function(x) x.RQ_CHILD = aRequest.ID.Value) Then
    lChildRqRq = DatabaseContext.RndvRqRq.First(Function(x) x.RQ_CHILD = aRequest.ID.Value)
    Return lChildRqRq.RQ
  End If
  Return Nothing
End Function

Public Function GetRequestInfoField(aRequestId As Decimal, aIeShortDesc As String) As String Implements IExtendedAPI.GetRequestInfoField
  ' Assigning to the function name sets the return value. It stays Nothing unless one of the
  ' branches below overwrites it.
  GetRequestInfoField = Nothing
  ' Entities the context already tracks are checked first, so a value changed but not yet saved
  ' wins over the stored one. The database query runs only when nothing is tracked. The result
  ' is Nothing when neither has the field.
  Dim lRqIiTracked As RndvRqIi = DatabaseContext.RndvRqIi.Local.Where(Function(qry) qry.RQ = aRequestId AndAlso qry.II_SHORT_DESC = aIeShortDesc).FirstOrDefault()
  If lRqIiTracked Is Nothing Then
    ' With several rows for the same request and short description, FirstOrDefault takes whichever
    ' row the query returns first, since no order is given.
    Dim lRqIiDb = DatabaseContext.RndvRqIi.Where(Function(lRqIi) lRqIi.RQ = aRequestId AndAlso lRqIi.II_SHORT_DESC = aIeShortDesc).FirstOrDefault()
    If lRqIiDb IsNot Nothing Then
      GetRequestInfoField = lRqIiDb.IIVALUE
    End If
  Else
    GetRequestInfoField = lRqIiTracked.IIVALUE
  End If
End Function

''' <summary>
''' Returns IIVALUE for the sample's info field with this short description. Example: a tracked row
''' SC=7, II_SHORT_DESC matching, IIVALUE "x" returns "x" without querying the database.
''' </summary>
Public Function GetSampleInfoField(aSampleId As Decimal, aIeShortDesc As String) As String Implements IExtendedAPI.GetSampleInfoField
  GetSampleInfoField = Nothing
  ' Look for localy tracked cards
  Dim lScIiTracked As RndvScIi = DatabaseContext.RndvScIi.Local.Where(Function(qry) qry.SC = aSampleId AndAlso qry.II_SHORT_DESC = aIeShortDesc).FirstOrDefault()
  If lScIiTracked Is Nothing Then
    ' Same lookup order as GetRequestInfoField: tracked entities first, then the database.
    Dim lScIiDb = DatabaseContext.RndvScIi.Where(Function(lScIi) lScIi.SC = aSampleId AndAlso lScIi.II_SHORT_DESC = aIeShortDesc).FirstOrDefault()
    If lScIiDb IsNot Nothing Then
      GetSampleInfoField = lScIiDb.IIVALUE
    End If
  Else
    GetSampleInfoField = lScIiTracked.IIVALUE
  End If
End Function

''' <summary>
''' Worksheet counterpart of GetRequestInfoField, keyed by WS. It follows the same tracked-first
''' order, and the result is Nothing when the field exists in neither place.
''' </summary>
Public Function GetWorksheetInfoField(aWorksheetId As Decimal, aIeShortDesc As String) As String Implements IExtendedAPI.GetWorksheetInfoField
  GetWorksheetInfoField = Nothing
  ' Looks only at entities this context already tracks, so an unsaved value for the worksheet is
  ' returned ahead of the stored one.
  Dim lWsIiTracked As RndvWsIi = DatabaseContext.RndvWsIi.Local.Where(Function(qry) qry.WS = aWorksheetId AndAlso qry.II_SHORT_DESC = aIeShortDesc).FirstOrDefault()
  If lWsIiTracked Is Nothing Then
    ' Runs only when nothing is tracked. A stored row found here is read as it is in the database.
    Dim lWsIiDb = DatabaseContext.RndvWsIi.Where(Function(lWsIi) lWsIi.WS = aWorksheetId AndAlso lWsIi.II_SHORT_DESC = aIeShortDesc).FirstOrDefault()
    If lWsIiDb IsNot Nothing Then
      GetWorksheetInfoField = lWsIiDb.IIVALUE
    End If
  Else
    GetWorksheetInfoField = lWsIiTracked.IIVALUE
  End If
End Function

''' <summary>
''' Returns the first match in card order, then field order. The result is Nothing for a missing
''' request, missing cards or no match.
''' </summary>
Public Function GetFirstInfoField(aRequest As IRequest, aIeShortDesc As String) As IInfoField Implements IExtendedAPI.GetFirstInfoField
  ' Walks only the in-memory object graph of the request. No database query runs, so only cards
  ' and fields already loaded on the request are seen.
  If aRequest IsNot Nothing AndAlso aRequest.InfoCards IsNot Nothing Then
    For Each lInfoCard In aRequest.InfoCards
      If lInfoCard.InfoFields IsNot Nothing Then
        For Each lInfoField In lInfoCard.InfoFields
          ' The loops stop at the first match, so a short description repeated across cards
          ' returns the field from the earliest card.
          If lInfoField.ShortDescription = aIeShortDesc Then
            Return lInfoField
          End If
        Next
      End If
    Next
  End If
  Return Nothing
End Function

''' <summary>
''' Sample counterpart of the request overload. It works on the loaded InfoCards only, and a Nothing
''' sample or card list gives Nothing.
''' </summary>
Public Function GetFirstInfoField(aSample As ISample, aIeShortDesc As String) As IInfoField Implements IExtendedAPI.GetFirstInfoField
  If aSample IsNot Nothing AndAlso aSample.InfoCards IsNot Nothing Then
    For Each lInfoCard In aSample.InfoCards
      If lInfoCard.InfoFields IsNot Nothing Then
        For Each lInfoField In lInfoCard.InfoFields
          If lInfoField.ShortDescription = aIeShortDesc Then
            Return lInfoField
          End If
        Next
      End If
    Next
  End If
  Return Nothing
End Function

Public Function GetFirstInfoField(aInfoCard As IInfoCard, aIeShortDesc As String) As IInfoField Implements IExtendedAPI.GetFirstInfoField
  ' aInfoCard itself is not checked and must not be Nothing.
  If aInfoCard.InfoFields IsNot Nothing Then
    ' Fields are scanned in collection order, and the first field whose ShortDescription equals
    ' aIeShortDesc is returned.
    For Each lInfoField In aInfoCard.InfoFields
      If lInfoField.ShortDescription = aIeShortDesc Then
        Return lInfoField
      End If
    Next
  End If
  Return Nothing
End Function

''' <summary>
''' Assigns one sample of the given sample type to the request and returns it. If direct assignment
''' fails or returns nothing, the sample is looked up through GetNewlyAssignedSampleId.
''' </summary>
Public Function AssignSample(aRequest As IRequest, aSampleType As ITemplateInfo) As ISample Implements IExtendedAPI.AssignSample
  Dim lSample As ISample
  lSample = Nothing
  ' Both arguments are checked before logging, because aSampleType.ID and
  ' aRequest.ShortDescription are read in the log call below.
  If aRequest Is Nothing OrElse aSampleType Is Nothing Then
    Throw New InvalidOperationException("No request or no st to assign")
  End If

  ' AssignSamples takes a list of templates, so the single sample type is wrapped in a one-element
  ' list.
  Dim lTemplateInfos As New List(Of ITemplateInfo)
  lTemplateInfos.Add(aSampleType)
  ' Assignment errors are logged and not rethrown. The fallback below is then used instead.
  Try
    Me.Log.DebugFormat("Assigning st {0}, version {1} to request {2}", aSampleType.ID, aSampleType.Version, aRequest.ShortDescription)
    Dim lSamples = Me.Request.AssignSamples(aRequest, lTemplateInfos)
    If lSamples IsNot Nothing AndAlso lSamples.Any Then
      ' Only the first returned sample is used. Any further samples the call may return are
      ' ignored here.
      lSample = lSamples.First
    End If
  Catch ex As Exception
    Me.Log.Error("Sample assignment error", ex)
  End Try

  ' Reached when assignment threw or returned no samples. The sample is then looked up as the
  ' one newly assigned to the request.
  If lSample Is Nothing Then
    Dim lNewlyAssignedSampleId = Me.GetNewlyAssignedSampleId(aRequest)
    ' The fallback result comes straight from GetSample. Nothing in this method checks it again
    ' before returning.
    lSample = Me.Sample.GetSample(lNewlyAssignedSampleId)
  End If

  Return lSample
End Function

''' <summary>
''' Writes a request attribute value into the context without saving. The caller must save changes
''' for the row or edit to reach the database.
''' </summary>
Public Sub SaveRequestAttribute(aRequestId As Decimal, aAuShortDesc As String, aValue As String) Implements IExtendedAPI.SaveRequestAttribute
  Dim lAttribute As IAttribute
  ' GetAttribute resolves the short description to the attribute definition. Its ID and
  ' AttributeVersion key and version the row below.
  lAttribute = Me.GetAttribute(aAuShortDesc)
  ' The short description must resolve to an attribute, or lAttribute.ID fails. Tracked rows are
  ' searched first so that repeated calls before saving update the pending row rather than add a
  ' second one.
  Dim lRqAuEntry As RndvRqAu = DatabaseContext.RndvRqAu.Local.Where(Function(qry) ((qry.RQ = aRequestId) And (qry.AU = lAttribute.ID))).FirstOrDefault
  If lRqAuEntry Is Nothing Then
    ' The database is queried only when no tracked row matches. A row found here becomes tracked,
    ' so the VALUE assignment below is picked up on save.
    lRqAuEntry = DatabaseContext.RndvRqAu.Where(Function(lRqAu) ((lRqAu.RQ = aRequestId) AndAlso (lRqAu.AU = lAttribute.ID))).FirstOrDefault
  End If
  ' An existing row only gets its VALUE replaced; its version and sequence stay as they are.
  If lRqAuEntry IsNot Nothing Then
    lRqAuEntry.VALUE = aValue
  Else
    Me.Log.InfoFormat("Creating new atribute for rq {0}", aRequestId)
    Dim lNewRqAu As New RndvRqAu()
    lNewRqAu.RQ = aRequestId
    lNewRqAu.AU = lAttribute.ID.Value
    ' AttributeVersion is converted to Decimal, the type of the AU_VERSION column.
    lNewRqAu.AU_VERSION = CType(lAttribute.AttributeVersion, Decimal)
    ' The sequence is computed before Add, so the row being created is not counted among the
    ' tracked rows.
    lNewRqAu.AUSEQ = GetNextRqAuSequence(aRequestId)
    lNewRqAu.VALUE = aValue
    ' WHAT is filled with the enum's description text to mark how the row was created.
    lNewRqAu.WHAT = What.RqAuImportExport.GetDescription
    ' Add only stages the row in the context; it is written when the context saves changes.
    DatabaseContext.RndvRqAu.Add(lNewRqAu)
  End If
End Sub

Public Sub SaveSampleAttribute(aSampleId As Decimal, aAuShortDesc As String, aValue As String) Implements IExtendedAPI.SaveSampleAttribute
  Dim lAttribute As IAttribute
  lAttribute = Me.GetAttribute(aAuShortDesc)
  ' Same rules as SaveRequestAttribute, keyed by sample instead of request.
  Dim lScAuEntry As RndvScAu = DatabaseContext.RndvScAu.Local.Where(Function(qry) ((qry.SC = aSampleId) And (qry.AU = lAttribute.ID))).FirstOrDefault
  If lScAuEntry Is Nothing Then
    lScAuEntry = DatabaseContext.RndvScAu.Where(Function(lScAu) ((lScAu.SC = aSampleId) AndAlso (lScAu.AU = lAttribute.ID))).FirstOrDefault
  End If
  If lScAuEntry IsNot Nothing Then
    lScAuEntry.VALUE = aValue
  Else
    Me.Log.InfoFormat("Creating new atribute for sc {0}", aSampleId)
    Dim lNewScAu As New RndvScAu()
    lNewScAu.SC = aSampleId
    lNewScAu.AU = lAttribute.ID.Value
    lNewScAu.AU_VERSION = CType(lAttribute.AttributeVersion, Decimal)
    ' The sequence is taken before the new row is added to the context.
    lNewScAu.AUSEQ = GetNextScAuSequence(aSampleId)
    lNewScAu.VALUE = aValue
    ' Sample rows get their own WHAT description, separate from the request one.
    lNewScAu.WHAT = What.ScAuImportExport.GetDescription
    DatabaseContext.RndvScAu.Add(lNewScAu)
  End If
End Sub
#End Region

#Region "Info field definitions"

' The post action custom function of the info field's definition, in the version the field uses.
' Tracked rows are searched first, then the database; Nothing when no definition matches.
Public Function GetInfoFieldPostAction(aInfoField As IInfoField) As String Implements IExtendedAPI.GetInfoFieldPostAction
  ' The info field must have both ID and InfoFieldVersion set, since .Value is read on each. The
  ' lookup matches the exact version, not the newest one.
  Dim lRndvIe As RndvIe = DatabaseContext.RndvIe.Local.Where(Function(qry) qry.IE = aInfoField.ID.Value AndAlso qry.VERSION = aInfoField.InfoFieldVersion.Value).FirstOrDefault()
  If lRndvIe Is Nothing Then
    lRndvIe = DatabaseContext.RndvIe.Where(Function(lIe) lIe.IE = aInfoField.ID.Value AndAlso lIe.VERSION = aInfoField.InfoFieldVersion.Value).FirstOrDefault()
  End If
  If lRndvIe Is Nothing Then
    Return Nothing
  End If
  Return lRndvIe.POSTACTION_CF
End Function

' The active info field definition with this short description, tracked rows first. A missing
' definition is a BusinessException, as for GetAttribute.
Private Function GetIE(aIeShortDesc As String) As RnD.BusinessLayer.Interfaces.Model.InfoFieldFullDTO
  ' Only rows whose ACTIVE equals NullableBool.True qualify. With several active rows of the same
  ' short description, FirstOrDefault takes whichever comes first.
  Dim lRndvIe As RndvIe = DatabaseContext.RndvIe.Local.Where(Function(qry) qry.SHORT_DESC = aIeShortDesc AndAlso qry.ACTIVE = NullableBool.True).FirstOrDefault()
  If lRndvIe Is Nothing Then
    lRndvIe = DatabaseContext.RndvIe.Where(Function(lIe) lIe.SHORT_DESC = aIeShortDesc AndAlso lIe.ACTIVE = NullableBool.True).FirstOrDefault()
  End If
  If lRndvIe Is Nothing Then
    Throw New Exceptions.BusinessException(String.Format("No active info field with short description '{0}' found in database!", aIeShortDesc))
  End If
  ' The entity found only supplies IE and VERSION. The returned DTO is loaded through the factory
  ' with those two keys.
  Return lBusinessObjectFactory.InfoFieldDefinition.GetFull(lRndvIe.IE, lRndvIe.VERSION)
End Function

#End Region

#Region "Attributes"

' Each getter returns the value of the attribute with this short description, the one with the
' lowest AUSEQ when there are several, or Nothing when the object has none. The list getters
' return every value in AUSEQ order. Tracked rows are searched first, then the database.
Public Function GetRequestAttribute(aRequestId As Decimal, aAuShortDesc As String) As String Implements IExtendedAPI.GetRequestAttribute
  ' If any tracked row matches, the database is not queried at all. Example: a tracked row with
  ' AUSEQ 3 hides stored rows with AUSEQ 1 and 2, so the tracked value is returned.
  Dim lAttribute As IAttribute = Me.GetAttribute(aAuShortDesc)
  ' OrderBy before Select keeps the values in ascending AUSEQ, so FirstOrDefault below yields the
  ' lowest sequence.
  Dim lValues = DatabaseContext.RndvRqAu.Local.Where(Function(qry) qry.RQ = aRequestId AndAlso qry.AU = lAttribute.ID.Value).OrderBy(Function(qry) qry.AUSEQ).Select(Function(qry) qry.VALUE).ToList()
  If Not lValues.Any Then
    lValues = DatabaseContext.RndvRqAu.Where(Function(lRqAu) lRqAu.RQ = aRequestId AndAlso lRqAu.AU = lAttribute.ID.Value).OrderBy(Function(lRqAu) lRqAu.AUSEQ).Select(Function(lRqAu) lRqAu.VALUE).ToList()
  End If
  Return lValues.FirstOrDefault()
End Function

Public Function GetSampleAttribute(aSampleId As Decimal, aAuShortDesc As String) As String Implements IExtendedAPI.GetSampleAttribute
  ' Same rules as GetRequestAttribute, keyed by SC. An unknown short description fails inside
  ' GetAttribute or on lAttribute.ID.Value.
  Dim lAttribute As IAttribute = Me.GetAttribute(aAuShortDesc)
  Dim lValues = DatabaseContext.RndvScAu.Local.Where(Function(qry) qry.SC = aSampleId AndAlso qry.AU = lAttribute.ID.Value).OrderBy(Function(qry) qry.AUSEQ).Select(Function(qry) qry.VALUE).ToList()
  If Not lValues.Any Then
    lValues = DatabaseContext.RndvScAu.Where(Function(lScAu) lScAu.SC = aSampleId AndAlso lScAu.AU = lAttribute.ID.Value).OrderBy(Function(lScAu) lScAu.AUSEQ).Select(Function(lScAu) lScAu.VALUE).ToList()
  End If
  Return lValues.FirstOrDefault()
End Function

''' <summary>
''' Returns the first value of GetMtAttributes, which is Nothing when that list is empty.
''' </summary>
Public Function GetMtAttribute(aMethod As Decimal, aMethodTypeVersion As Decimal, aAuShortDesc As String) As String Implements IExtendedAPI.GetMtAttribute
  Return GetMtAttributes(aMethod, aMethodTypeVersion, aAuShortDesc).FirstOrDefault()
End Function

''' <summary>
''' Method attributes are keyed by ROOT_PARENT_ID and VERSION. When nothing matches, an empty list
''' is returned, not Nothing.
''' </summary>
Public Function GetMtAttributes(aMethod As Decimal, aMethodTypeVersion As Decimal, aAuShortDesc As String) As List(Of String) Implements IExtendedAPI.GetMtAttributes
  Dim lAttribute As IAttribute = Me.GetAttribute(aAuShortDesc)
  Dim lValues = DatabaseContext.RndvMtAu.Local.Where(Function(qry) qry.ROOT_PARENT_ID = aMethod AndAlso qry.VERSION = aMethodTypeVersion AndAlso qry.AU = lAttribute.ID.Value).OrderBy(Function(qry) qry.AUSEQ).Select(Function(qry) qry.VALUE).ToList()
  If Not lValues.Any Then
    lValues = DatabaseContext.RndvMtAu.Where(Function(lMtAu) lMtAu.ROOT_PARENT_ID = aMethod AndAlso lMtAu.VERSION = aMethodTypeVersion AndAlso lMtAu.AU = lAttribute.ID.Value).OrderBy(Function(lMtAu) lMtAu.AUSEQ).Select(Function(lMtAu) lMtAu.VALUE).ToList()
  End If
  Return lValues
End Function

''' <summary>
''' Sample type attributes use the same ROOT_PARENT_ID and VERSION keys as method attributes, read
''' from the sample type attribute set.
''' </summary>
Public Function GetSampleTypeAttribute(aSampleType As Decimal, aSampleTypeVersion As Decimal, aAuShortDesc As String) As String Implements IExtendedAPI.GetSampleTypeAttribute
  Dim lAttribute As IAttribute = Me.GetAttribute(aAuShortDesc)
  Dim lValues = DatabaseContext.RndvStAu.Local.Where(Function(qry) qry.ROOT_PARENT_ID = aSampleType AndAlso qry.VERSION = aSampleTypeVersion AndAlso qry.AU = lAttribute.ID.Value).OrderBy(Function(qry) qry.AUSEQ).Select(Function(qry) qry.VALUE).ToList()
  If Not lValues.Any Then
    lValues = DatabaseContext.RndvStAu.Where(Function(lStAu) lStAu.ROOT_PARENT_ID = aSampleType AndAlso lStAu.VERSION = aSampleTypeVersion AndAlso lStAu.AU = lAttribute.ID.Value).OrderBy(Function(lStAu) lStAu.AUSEQ).Select(Function(lStAu) lStAu.VALUE).ToList()
  End If
  Return lValues.FirstOrDefault()
End Function

''' <summary>
''' Lowest-AUSEQ value of GetParameterProfileAttributes, or Nothing when that list is empty.
''' </summary>
Public Function GetParameterProfileAttribute(aPp As Decimal, aVersion As Decimal, aAuShortDesc As String) As String Implements IExtendedAPI.GetParameterProfileAttribute
  Return GetParameterProfileAttributes(aPp, aVersion, aAuShortDesc).FirstOrDefault()
End Function

''' <summary>
''' Returns all values for the profile version in AUSEQ order. Tracked rows, when present, replace
''' the database result rather than merge with it.
''' </summary>
Public Function GetParameterProfileAttributes(aPp As Decimal, aVersion As Decimal, aAuShortDesc As String) As List(Of String) Implements IExtendedAPI.GetParameterProfileAttributes
  Dim lAttribute As IAttribute = Me.GetAttribute(aAuShortDesc)
  Dim lValues = DatabaseContext.RndvPpAu.Local.Where(Function(qry) qry.ROOT_PARENT_ID = aPp AndAlso qry.VERSION = aVersion AndAlso qry.AU = lAttribute.ID.Value).OrderBy(Function(qry) qry.AUSEQ).Select(Function(qry) qry.VALUE).ToList()
  If Not lValues.Any Then
    lValues = DatabaseContext.RndvPpAu.Where(Function(lPpAu) lPpAu.ROOT_PARENT_ID = aPp AndAlso lPpAu.VERSION = aVersion AndAlso lPpAu.AU = lAttribute.ID.Value).OrderBy(Function(lPpAu) lPpAu.AUSEQ).Select(Function(lPpAu) lPpAu.VALUE).ToList()
  End If
  Return lValues
End Function

''' <summary>
''' A parameter group node inside a sample is identified by SC, PG and PGNODE together. All three
''' and the attribute must match.
''' </summary>
Public Function GetParameterGroupAttribute(aSample As Decimal, aPg As Decimal, aPgNode As Decimal, aAuShortDesc As String) As String Implements IExtendedAPI.GetParameterGroupAttribute
  Dim lAttribute As IAttribute = Me.GetAttribute(aAuShortDesc)
  Dim lValues = DatabaseContext.RndvScPgAu.Local.Where(Function(qry) qry.SC = aSample AndAlso qry.PG = aPg AndAlso qry.PGNODE = aPgNode AndAlso qry.AU = lAttribute.ID.Value).OrderBy(Function(qry) qry.AUSEQ).Select(Function(qry) qry.VALUE).ToList()
  If Not lValues.Any Then
    lValues = DatabaseContext.RndvScPgAu.Where(Function(lPgAu) lPgAu.SC = aSample AndAlso lPgAu.PG = aPg AndAlso lPgAu.PGNODE = aPgNode AndAlso lPgAu.AU = lAttribute.ID.Value).OrderBy(Function(lPgAu) lPgAu.AUSEQ).Select(Function(lPgAu) lPgAu.VALUE).ToList()
  End If
  Return lValues.FirstOrDefault()
End Function

''' <summary>
''' Parameter rows add PA and PANODE to the parameter group keys, so six values must match,
''' including AU.
''' </summary>
Public Function GetParameterAttribute(aSample As Decimal, aPg As Decimal, aPgNode As Decimal, aPa As Decimal, aPaNode As Decimal, aAuShortDesc As String) As String Implements IExtendedAPI.GetParameterAttribute
  Dim lAttribute As IAttribute = Me.GetAttribute(aAuShortDesc)
  Dim lValues = DatabaseContext.RndvScPaAu.Local.Where(Function(qry) qry.SC = aSample AndAlso qry.PG = aPg AndAlso qry.PGNODE = aPgNode AndAlso qry.PA = aPa AndAlso qry.PANODE = aPaNode AndAlso qry.AU = lAttribute.ID.Value).OrderBy(Function(qry) qry.AUSEQ).Select(Function(qry) qry.VALUE).ToList()
  If Not lValues.Any Then
    lValues = DatabaseContext.RndvScPaAu.Where(Function(lPaAu) lPaAu.SC = aSample AndAlso lPaAu.PG = aPg AndAlso lPaAu.PGNODE = aPgNode AndAlso lPaAu.PA = aPa AndAlso lPaAu.PANODE = aPaNode AndAlso lPaAu.AU = lAttribute.ID.Value).OrderBy(Function(lPaAu) lPaAu.AUSEQ).Select(Function(lPaAu) lPaAu.VALUE).ToList()
  End If
  Return lValues.FirstOrDefault()
End Function

Public Function GetParameterAttribute(aPa As IParameter, aAuShortDesc As String) As String Implements IExtendedAPI.GetParameterAttribute
  ' Each nullable key on the parameter must have a value. Reading .Value on an empty one throws
  ' before any query runs.
  Return GetParameterAttribute(aPa.Sample.Value, aPa.ParameterGroup.Value, aPa.ParameterGroupNode.Value, aPa.Parameter.Value, aPa.ParameterNode.Value, aAuShortDesc)
End Function

Public Function GetParameterDefAttribute(aPr As Decimal, aVersion As Decimal, aAuShortDesc As String) As String Implements IExtendedAPI.GetParameterDefAttribute
  ' Returns the lowest-AUSEQ value, or Nothing when GetParameterDefAttributes returns an empty
  ' list.
  Return GetParameterDefAttributes(aPr, aVersion, aAuShortDesc).FirstOrDefault()
End Function

''' <summary>
''' Definition attributes are keyed by PR and VERSION. As with the other list getters, tracked rows
''' win over the database as a whole.
''' </summary>
Public Function GetParameterDefAttributes(aPr As Decimal, aVersion As Decimal, aAuShortDesc As String) As List(Of String) Implements IExtendedAPI.GetParameterDefAttributes
  Dim lAttribute As IAttribute = Me.GetAttribute(aAuShortDesc)
  Dim lValues = DatabaseContext.RndvPrAu.Local.Where(Function(qry) qry.PR = aPr AndAlso qry.VERSION = aVersion AndAlso qry.AU = lAttribute.ID.Value).OrderBy(Function(qry) qry.AUSEQ).Select(Function(qry) qry.VALUE).ToList()
  If Not lValues.Any Then
    lValues = DatabaseContext.RndvPrAu.Where(Function(lPrAu) lPrAu.PR = aPr AndAlso lPrAu.VERSION = aVersion AndAlso lPrAu.AU = lAttribute.ID.Value).OrderBy(Function(lPrAu) lPrAu.AUSEQ).Select(Function(lPrAu) lPrAu.VALUE).ToList()
  End If
  Return lValues
End Function

' Same rules as SaveRequestAttribute: an existing row gets its VALUE replaced, else a row is
' staged with the attribute's current version and the next AUSEQ of the parameter group.
Public Sub SaveParameterGroupAttribute(aPg As IParameterGroup, aAuShortDesc As String, aValue As String) Implements IExtendedAPI.SaveParameterGroupAttribute
  Dim lAttribute As IAttribute = Me.GetAttribute(aAuShortDesc)
  ' The parameter group's Sample, ParameterGroup and ParameterGroupNode must all have values, or
  ' .Value throws.
  Dim lPgAuEntry As RndvScPgAu = DatabaseContext.RndvScPgAu.Local.Where(Function(qry) qry.SC = aPg.Sample.Value AndAlso qry.PG = aPg.ParameterGroup.Value AndAlso qry.PGNODE = aPg.ParameterGroupNode.Value AndAlso qry.AU = lAttribute.ID.Value).FirstOrDefault
  If lPgAuEntry Is Nothing Then
    lPgAuEntry = DatabaseContext.RndvScPgAu.Where(Function(lPgAu) lPgAu.SC = aPg.Sample.Value AndAlso lPgAu.PG = aPg.ParameterGroup.Value AndAlso lPgAu.PGNODE = aPg.ParameterGroupNode.Value AndAlso lPgAu.AU = lAttribute.ID.Value).FirstOrDefault
  End If
  If lPgAuEntry IsNot Nothing Then
    lPgAuEntry.VALUE = aValue
  Else
    Me.Log.InfoFormat("Creating new atribute for pg {0}", aPg.ShortDescription)
    Dim lNewPgAu As New RndvScPgAu()
    lNewPgAu.SC = aPg.Sample.Value
    lNewPgAu.PG = aPg.ParameterGroup.Value
    lNewPgAu.PGNODE = aPg.ParameterGroupNode.Value
    lNewPgAu.AU = lAttribute.ID.Value
    lNewPgAu.AU_VERSION = CType(lAttribute.AttributeVersion, Decimal)
    ' Computed before Add. The new row then joins Local, so the next new attribute on the same
    ' group gets a higher sequence.
    lNewPgAu.AUSEQ = GetNextScPgAuSequence(aPg)
    lNewPgAu.VALUE = aValue
    ' Parameter group rows are marked with their own WHAT description when created here.
    lNewPgAu.WHAT = What.ParameterGroupAttributeAdded.GetDescription
    DatabaseContext.RndvScPgAu.Add(lNewPgAu)
  End If
End Sub

Public Sub SaveParameterAttribute(aPa As IParameter, aAuShortDesc As String, aValue As String) Implements IExtendedAPI.SaveParameterAttribute
  Dim lAttribute As IAttribute = Me.GetAttribute(aAuShortDesc)
  ' Matches all five position keys of the parameter plus the attribute ID. Each key on aPa must
  ' have a value.
  Dim lPaAuEntry As RndvScPaAu = DatabaseContext.RndvScPaAu.Local.Where(Function(qry) qry.SC = aPa.Sample.Value AndAlso qry.PG = aPa.ParameterGroup.Value AndAlso qry.PGNODE = aPa.ParameterGroupNode.Value AndAlso qry.PA = aPa.Parameter.Value AndAlso qry.PANODE = aPa.ParameterNode.Value AndAlso qry.AU = lAttribute.ID.Value).FirstOrDefault
  If lPaAuEntry Is Nothing Then
    lPaAuEntry = DatabaseContext.RndvScPaAu.Where(Function(lPaAu) lPaAu.SC = aPa.Sample.Value AndAlso lPaAu.PG = aPa.ParameterGroup.Value AndAlso lPaAu.PGNODE = aPa.ParameterGroupNode.Value AndAlso lPaAu.PA = aPa.Parameter.Value AndAlso lPaAu.PANODE = aPa.ParameterNode.Value AndAlso lPaAu.AU = lAttribute.ID.Value).FirstOrDefault
  End If
  If lPaAuEntry IsNot Nothing Then
    lPaAuEntry.VALUE = aValue
  Else
    Me.Log.InfoFormat("Creating new atribute for pa {0}", aPa.ShortDescription)
    Dim lNewPaAu As New RndvScPaAu()
    lNewPaAu.SC = aPa.Sample.Value
    lNewPaAu.PG = aPa.ParameterGroup.Value
    lNewPaAu.PGNODE = aPa.ParameterGroupNode.Value
    lNewPaAu.PA = aPa.Parameter.Value
    lNewPaAu.PANODE = aPa.ParameterNode.Value
    lNewPaAu.AU = lAttribute.ID.Value
    lNewPaAu.AU_VERSION = CType(lAttribute.AttributeVersion, Decimal)
    ' Counts existing attribute rows of this parameter, whatever their attribute, so the sequence
    ' is shared across attributes.
    lNewPaAu.AUSEQ = GetNextScPaAuSequence(aPa)
    lNewPaAu.VALUE = aValue
    lNewPaAu.WHAT = What.ParameterAttributeAdded.GetDescription
    DatabaseContext.RndvScPaAu.Add(lNewPaAu)
  End If
End Sub

' Next AUSEQ of an object's attributes, as for samples and requests: the highest tracked or
' stored value plus one, 1 when there is none.
Private Function GetNextScPgAuSequence(aPg As IParameterGroup) As Decimal
  ' Tracked and stored rows are combined, so a row that is both tracked and stored appears twice.
  ' That is harmless for Max. Example: stored AUSEQ 1 and 2 plus a tracked new row with AUSEQ 3
  ' gives 4.
  Dim lPgAu As List(Of RndvScPgAu) = (From aPgAu In DatabaseContext.RndvScPgAu.Local Where aPgAu.SC = aPg.Sample.Value AndAlso aPgAu.PG = aPg.ParameterGroup.Value AndAlso aPgAu.PGNODE = aPg.ParameterGroupNode.Value).ToList()
  lPgAu.AddRange(DatabaseContext.RndvScPgAu.Where(Function(aPgAu) aPgAu.SC = aPg.Sample.Value AndAlso aPgAu.PG = aPg.ParameterGroup.Value AndAlso aPgAu.PGNODE = aPg.ParameterGroupNode.Value).ToList())
  ' Max on an empty list would throw, so the empty case returns 1 first.
  If lPgAu.Count = 0 Then Return 1
  Return lPgAu.Max(Function(aX) aX.AUSEQ) + 1
End Function

Private Function GetNextScPaAuSequence(aPa As IParameter) As Decimal
  ' Same method as for parameter groups, narrowed by PA and PANODE to a single parameter.
  Dim lPaAu As List(Of RndvScPaAu) = (From aPaAu In DatabaseContext.RndvScPaAu.Local Where aPaAu.SC = aPa.Sample.Value AndAlso aPaAu.PG = aPa.ParameterGroup.Value AndAlso aPaAu.PGNODE = aPa.ParameterGroupNode.Value AndAlso aPaAu.PA = aPa.Parameter.Value AndAlso aPaAu.PANODE = aPa.ParameterNode.Value).ToList()
  lPaAu.AddRange(DatabaseContext.RndvScPaAu.Where(Function(aPaAu) aPaAu.SC = aPa.Sample.Value AndAlso aPaAu.PG = aPa.ParameterGroup.Value AndAlso aPaAu.PGNODE = aPa.ParameterGroupNode.Value AndAlso aPaAu.PA = aPa.Parameter.Value AndAlso aPaAu.PANODE = aPa.ParameterNode.Value).ToList())
  If lPaAu.Count = 0 Then Return 1
  Return lPaAu.Max(Function(aX) aX.AUSEQ) + 1
End Function

''' <summary>
''' Method-level attribute sequence, keyed by seven values from sample down to method node. Each of
''' them must have a value on aMe.
''' </summary>
Private Function GetNextScMeAuSequence(aMe As IMethod) As Decimal
  Dim lMeAu As List(Of RndvScMeAu) = (From aMeAu In DatabaseContext.RndvScMeAu.Local Where aMeAu.SC = aMe.Sample.Value AndAlso aMeAu.PG = aMe.ParameterGroup.Value AndAlso aMeAu.PGNODE = aMe.ParameterGroupNode.Value AndAlso aMeAu.PA = aMe.Parameter.Value AndAlso aMeAu.PANODE = aMe.ParameterNode.Value AndAlso aMeAu.ME = aMe.Method.Value AndAlso aMeAu.MENODE = aMe.MethodNode.Value).ToList()
  lMeAu.AddRange(DatabaseContext.RndvScMeAu.Where(Function(aMeAu) aMeAu.SC = aMe.Sample.Value AndAlso aMeAu.PG = aMe.ParameterGroup.Value AndAlso aMeAu.PGNODE = aMe.ParameterGroupNode.Value AndAlso aMeAu.PA = aMe.Parameter.Value AndAlso aMeAu.PANODE = aMe.ParameterNode.Value AndAlso aMeAu.ME = aMe.Method.Value AndAlso aMeAu.MENODE = aMe.MethodNode.Value).ToList())
  If lMeAu.Count = 0 Then Return 1
  ' Example: tracked and stored rows with AUSEQ 1 and 5 give 6. Gaps in the sequence are not
  ' filled.
  Return lMeAu.Max(Function(aX) aX.AUSEQ) + 1
End Function

#End Region

End Class
