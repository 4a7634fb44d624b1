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

Public Sub New(aApi As IAPI)
  ' Takes the factory from the given API's private field "_mBusinessObjectFactory", so both APIs
  ' use the factory it returns. The field name is matched as a string and must keep matching.
  Me.New(aApi.GetAncestorPrivateFieldValue(Of BusinessObjectFactory)("_mBusinessObjectFactory"))
End Sub

Private Sub New(aObjFactory As BusinessObjectFactory)
  MyBase.New(aObjFactory)

  mBusinessObjectFactory = aObjFactory
  mLogger = LogManager.GetLogger(Me.GetType())

  ' The base constructor has to run first, so it already receives a missing factory before this
  ' check throws.
  If aObjFactory Is Nothing Then
    Throw New ArgumentException("Object factory not correctly initialized! Could not initialize API!")
  End If
End Sub

Protected ReadOnly Property Log As ILog
  Get
    Return mLogger
  End Get
End Property

Protected ReadOnly Property lBusinessObjectFactory As BusinessObjectFactory
  Get
    Return mBusinessObjectFactory
  End Get
End Property
#End Region

#Region "Methods"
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
  GetRequestInfoField = Nothing
  ' Entities the context already tracks are checked first, so a value changed but not yet saved
  ' wins over the stored one. The database query runs only when nothing is tracked. The result
  ' is Nothing when neither has the field.
  Dim lRqIiTracked As RndvRqIi = DatabaseContext.RndvRqIi.Local.Where(Function(qry) qry.RQ = aRequestId AndAlso qry.II_SHORT_DESC = aIeShortDesc).FirstOrDefault()
  If lRqIiTracked Is Nothing Then
    Dim lRqIiDb = DatabaseContext.RndvRqIi.Where(Function(lRqIi) lRqIi.RQ = aRequestId AndAlso lRqIi.II_SHORT_DESC = aIeShortDesc).FirstOrDefault()
    If lRqIiDb IsNot Nothing Then
      GetRequestInfoField = lRqIiDb.IIVALUE
    End If
  Else
    GetRequestInfoField = lRqIiTracked.IIVALUE
  End If
End Function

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

Public Function GetWorksheetInfoField(aWorksheetId As Decimal, aIeShortDesc As String) As String Implements IExtendedAPI.GetWorksheetInfoField
  GetWorksheetInfoField = Nothing
  Dim lWsIiTracked As RndvWsIi = DatabaseContext.RndvWsIi.Local.Where(Function(qry) qry.WS = aWorksheetId AndAlso qry.II_SHORT_DESC = aIeShortDesc).FirstOrDefault()
  If lWsIiTracked Is Nothing Then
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
  If aRequest IsNot Nothing AndAlso aRequest.InfoCards IsNot Nothing Then
    For Each lInfoCard In aRequest.InfoCards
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
    For Each lInfoField In aInfoCard.InfoFields
      If lInfoField.ShortDescription = aIeShortDesc Then
        Return lInfoField
      End If
    Next
  End If
  Return Nothing
End Function

Public Function AssignSample(aRequest As IRequest, aSampleType As ITemplateInfo) As ISample Implements IExtendedAPI.AssignSample
  Dim lSample As ISample
  lSample = Nothing
  If aRequest Is Nothing OrElse aSampleType Is Nothing Then
    Throw New InvalidOperationException("No request or no st to assign")
  End If

  Dim lTemplateInfos As New List(Of ITemplateInfo)
  lTemplateInfos.Add(aSampleType)
  ' Assignment errors are logged and not rethrown. The fallback below is then used instead.
  Try
    Me.Log.DebugFormat("Assigning st {0}, version {1} to request {2}", aSampleType.ID, aSampleType.Version, aRequest.ShortDescription)
    Dim lSamples = Me.Request.AssignSamples(aRequest, lTemplateInfos)
    If lSamples IsNot Nothing AndAlso lSamples.Any Then
      lSample = lSamples.First
    End If
  Catch ex As Exception
    Me.Log.Error("Sample assignment error", ex)
  End Try

  ' Reached when assignment threw or returned no samples. The sample is then looked up as the
  ' one newly assigned to the request.
  If lSample Is Nothing Then
    Dim lNewlyAssignedSampleId = Me.GetNewlyAssignedSampleId(aRequest)
    lSample = Me.Sample.GetSample(lNewlyAssignedSampleId)
  End If

  Return lSample
End Function

Public Sub SaveRequestAttribute(aRequestId As Decimal, aAuShortDesc As String, aValue As String) Implements IExtendedAPI.SaveRequestAttribute
  Dim lAttribute As IAttribute
  lAttribute = Me.GetAttribute(aAuShortDesc)
  ' The short description must resolve to an attribute, or lAttribute.ID fails. Tracked rows are
  ' searched first so that repeated calls before saving update the pending row rather than add a
  ' second one.
  Dim lRqAuEntry As RndvRqAu = DatabaseContext.RndvRqAu.Local.Where(Function(qry) ((qry.RQ = aRequestId) And (qry.AU = lAttribute.ID))).FirstOrDefault
  If lRqAuEntry Is Nothing Then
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
    lNewRqAu.AU_VERSION = CType(lAttribute.AttributeVersion, Decimal)
    lNewRqAu.AUSEQ = GetNextRqAuSequence(aRequestId)
    lNewRqAu.VALUE = aValue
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
    lNewScAu.AUSEQ = GetNextScAuSequence(aSampleId)
    lNewScAu.VALUE = aValue
    lNewScAu.WHAT = What.ScAuImportExport.GetDescription
    DatabaseContext.RndvScAu.Add(lNewScAu)
  End If
End Sub
#End Region

End Class
