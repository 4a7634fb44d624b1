' Serves request template data from the Entity Framework session context, covering paged and
' counted header scans, fully enriched template lists, header queries restricted by archive
' rights, and templates whose attribute links are resolved to the active attribute. Scan and count
' calls hand their filters to a dynamic query helper that is built on first use. Scanned ids
' become row predicates through a shared id-matching function passed as a delegate. Every query
' runs against the same session context that the constructor passes to the base class.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports System.Web.Http.OData.Query
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace RequestTemplate
  Partial Public Class RequestTemplates
    Inherits [Base].SessionObject
    Implements RnD.BusinessLayer.Interfaces.RequestTemplate.IRequestTemplates

#Region "Constructors"
    ''' <summary>
    ''' Friend, so only code in this assembly can create instances; the session it receives backs
    ''' every query below.
    ''' </summary>
    Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub
#End Region

#Region "Data Scanning"

    Public Function GetHeaders(ByVal aTaskFilters As List(Of RnD.BusinessLayer.Interfaces.Model.TaskFilterDTO), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer, Optional ByVal aScannedElements As Decimal() = Nothing, Optional ByVal aFilterExpression As String = Nothing) As RnD.BusinessLayer.Interfaces.Model.ODataWrapper(Of RnD.BusinessLayer.Interfaces.Model.RequestTemplateFullDTO) Implements RnD.BusinessLayer.Interfaces.RequestTemplate.IRequestTemplates.GetHeaders
      ' The shared id-matching function is wrapped as a delegate so the helper can build one row
      ' predicate per scanned id.
      Dim findSingleElementById = New Common.DynamicQueryHelper.FindSingleElementById(Of RequestTemplateRecord, Decimal)(AddressOf FindSingleElementByIdImplementation)
      Dim lScanningExpression As Expression(Of Func(Of RequestTemplateRecord, Boolean)) = Nothing
      If (aScannedElements IsNot Nothing) Then
        ' For ids {5, 7}, the delegate yields predicates x.RT = 5 and x.RT = 7; when no ids are
        ' given, Nothing is passed on to the helper.
        lScanningExpression = Common.DynamicQueryHelper.GetScanningExpression(aScannedElements, findSingleElementById)
      End If

      ' Uses the same mapper as GetCount, so the page contents and the count describe the same
      ' projection.
      Return DynamicQueryHelper.GetTemplateHeaders(Of RequestTemplateRecord, RnD.BusinessLayer.Interfaces.Model.RequestTemplateFullDTO)(aTaskFilters, Common.CustomMapper.RndvRt_FullDto, aOrderBy, aSkip, aTake, lScanningExpression, aFilterExpression)
    End Function

    Public Function GetCount(ByVal aTaskFilters As List(Of RnD.BusinessLayer.Interfaces.Model.TaskFilterDTO),
                             ByVal aOrderBy As String,
                             Optional ByVal aScannedElements As Decimal() = Nothing,
                             Optional ByVal aFilterExpression As String = Nothing) As Integer Implements RnD.BusinessLayer.Interfaces.RequestTemplate.IRequestTemplates.GetCount

      Dim findSingleElementById = New Common.DynamicQueryHelper.FindSingleElementById(Of RequestTemplateRecord, Decimal)(AddressOf FindSingleElementByIdImplementation)
      Dim lScanningExpression As Expression(Of Func(Of RequestTemplateRecord, Boolean))
      If (aScannedElements IsNot Nothing) Then
        lScanningExpression = Common.DynamicQueryHelper.GetScanningExpression(aScannedElements, findSingleElementById)
      End If

      ' Receives the same filters, ordering and scan expression as GetHeaders so the total matches
      ' the pages the caller receives.
      Return DynamicQueryHelper.GetCount(Of RequestTemplateRecord, RnD.BusinessLayer.Interfaces.Model.RequestTemplateFullDTO)(aTaskFilters, [EF].Common.CustomMapper.RndvRt_FullDto, aOrderBy, lScanningExpression, aFilterExpression)
    End Function

#End Region
#Region "Read Full Archive RT with RT Count"
    ''' <summary>
    ''' Loads every template into memory and then runs two further lookups per template, so the cost
    ''' grows with the number of templates; operators applied to the returned queryable run in
    ''' memory, not in the database.
    ''' </summary>
    Friend Function GetRequestTemplatesFull() As IQueryable(Of RnD.BusinessLayer.Interfaces.Model.RequestTemplateFullDTO) Implements RnD.BusinessLayer.Interfaces.RequestTemplate.IRequestTemplates.GetRequestTemplatesFull

      Dim lResult As New List(Of RnD.BusinessLayer.Interfaces.Model.RequestTemplateFullDTO)

      ' RT and VERSION are converted to Nullable(Of Decimal) to fit the DTO's nullable ID and
      ' ObjectVersion properties.
      Dim lRTs As List(Of RnD.BusinessLayer.Interfaces.Model.RequestTemplateFullDTO) = (From lUvrt In Session.Context.RndvRt
                                                                                       Select New RnD.BusinessLayer.Interfaces.Model.RequestTemplateFullDTO With {.ID = CType(lUvrt.RT, Nullable(Of Decimal)), .ObjectVersion = CType(lUvrt.VERSION, Nullable(Of Decimal)),
                                                                                                                                                               .Description = lUvrt.DESCRIPTION, .Status = lUvrt.SS}).ToList

      For Each lRT As RnD.BusinessLayer.Interfaces.Model.RequestTemplateFullDTO In lRTs
        ' Attributes and sample types are looked up by both template id and version, so each
        ' version gets its own set.
        lRT.Attributes = New RequestTemplateAttributes(Session).GetHeaders(lRT.ID, lRT.ObjectVersion)
        lRT.SampleTypes = New RequestTemplateSampleTypes(Session).GetFullRelations(lRT.ID, lRT.ObjectVersion)
        lResult.Add(lRT)
      Next

      Return lResult.AsQueryable

    End Function

#End Region

#Region "Unarchived Templates with Rt Count"

    Friend Function GetRequestTemplatesHeader(ByVal aOqo As ODataQueryOptions(Of RnD.BusinessLayer.Interfaces.Model.RequestTemplateFullDTO)) As System.Linq.IQueryable(Of RnD.BusinessLayer.Interfaces.Model.RequestTemplateFullDTO) Implements RnD.BusinessLayer.Interfaces.RequestTemplate.IRequestTemplates.GetRequestTemplatesHeader
      Dim result As System.Linq.IQueryable(Of RnD.BusinessLayer.Interfaces.Model.RequestTemplateFullDTO)

      'Filtering the read of archived templates
      Dim lRts As IQueryable(Of RnD.BusinessLayer.Interfaces.Model.RequestTemplateFullDTO)
      ' Holders of the archive right see every template; everyone else gets rows whose RT_CL is
      ' not "TR".
      If New Authorization.Authorized(Session).CheckAuthorization(FunctionalAccessRights.APPLIC.ARCHIVE, FunctionalAccessRights.FEATURE.REQ_TYPE, FunctionalAccessRights.TOPIC.REQ_TYPE) Then
        lRts = Session.Context.RndvRt.Select(Common.CustomMapper.RndvRt_FullDto)
      Else
        lRts = Session.Context.RndvRt.Where(Function(x) x.RT_CL <> "TR").Select(Common.CustomMapper.RndvRt_FullDto)
      End If

      ' With no OData options, the query is returned still unexecuted and unfiltered beyond the
      ' archive check.
      If aOqo Is Nothing Then
        result = lRts
      Else
        ' ApplyTo returns a non-generic IQueryable, so the result is cast back to the typed DTO
        ' query.
        result = CType(aOqo.ApplyTo(lRts).AsNoTracking.AsQueryable, IQueryable(Of RnD.BusinessLayer.Interfaces.Model.RequestTemplateFullDTO))
      End If
      Return result
    End Function

#End Region

#Region "Archived Templates with Attributes --> job 1"

    Friend Function GetRequestTemplatesHeaderAttribute() As IQueryable(Of RnD.BusinessLayer.Interfaces.Model.RequestTemplateFullDTO) Implements RnD.BusinessLayer.Interfaces.RequestTemplate.IRequestTemplates.GetRequestTemplatesHeaderAttribute

      ' The attribute link collection is included by a property name taken from a lambda, so links
      ' load with the templates; ToList materializes them so the loop can edit the entities.
      Dim lRTs As List(Of RequestTemplateRecord) = (From lUvst In Session.Context.RndvRt.Include(String.Format("{0}", RnD.Common.Utils.GetPropertyName(Of RequestTemplateRecord, ICollection(Of RndvRtAu))(Function(x) x.RndvRtAu)))
                                                    Select lUvst).ToList

      'Step 1: ADD the ARCHIVED ATTRIBUTES and overwrite actives attributes wit same code
      For Each lUvrt As RequestTemplateRecord In lRTs
        For Each lUvrtau As RndvRtAu In lUvrt.RndvRtAu
          ' A link with AU_VERSION -1 is resolved to whichever version of that attribute is
          ' currently active.
          If lUvrtau.AU_VERSION = -1 Then
            ' Entities already loaded in the context are checked first to avoid a database round
            ' trip; SingleOrDefault throws if two active rows share the same AU.
            Dim lUvau = Session.Context.RndvAu.Local.
                     SingleOrDefault(Function(x) x.AU = lUvrtau.AU AndAlso
                                                 x.ACTIVE = NullableBool.True)
            If lUvau Is Nothing Then
              ' Falls back to the database; if no active attribute exists there either, the link's
              ' RndvAu becomes Nothing.
              lUvau = Session.Context.RndvAu.SingleOrDefault(Function(x) x.AU = lUvrtau.AU AndAlso
                                                                         x.ACTIVE = NullableBool.True)
            End If
            lUvrtau.RndvAu = lUvau
          End If
        Next
      Next

      ' The compiled mapper is used because lRTs is an in-memory list, which needs a delegate
      ' rather than an expression for the database.
      Return lRTs.Select(Common.CustomMapper.RndvRt_FullDtoCompiled).AsQueryable
    End Function

#End Region

#Region "FindSingleElementById implementation"

    ''' <summary>
    ''' Returns an expression rather than a delegate so it can be translated into SQL; a scanned
    ''' element of 12 gives x.RT = 12.
    ''' </summary>
    Friend Shared Function FindSingleElementByIdImplementation(ByVal aScannedElement As Decimal) As Expression(Of Func(Of RequestTemplateRecord, Boolean))
      Return Function(x) x.RT = aScannedElement
    End Function

#End Region

    ''' <summary>
    ''' The helper is created on first access and then reused for every later scan or count on this
    ''' instance.
    ''' </summary>
    Private ReadOnly Property DynamicQueryHelper As Common.DynamicQueryHelper
      Get
        If mDynamicQuery Is Nothing Then
          mDynamicQuery = New Common.DynamicQueryHelper(Session)
        End If
        Return mDynamicQuery
      End Get
    End Property
  End Class
End Namespace
