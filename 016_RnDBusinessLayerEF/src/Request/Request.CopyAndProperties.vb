' Copies a request into a new one and supplies the helper objects the Request class creates on
' first use. CopyInternal keeps the source key, maps the source header into a full DTO, and reads
' the parent links before giving the record a new sequence key. It then links each parent to the
' copy, resets the record's dates, status and creator, and copies attributes, locations and info
' cards from the old key to the new one. After generating a request code, it adds the record and
' an event, and copies the formula workbench when the request has one. Each helper property builds
' its object from Session on first access and caches it in a private field.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Antlr4.Runtime
Imports AutoMapper
Imports RnD.AntlrFormulaParser.DependencyPropertiesServices
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ContextKeys
Imports RnD.BusinessLayer.EF.FWB.Factory
Imports RnD.BusinessLayer.EF.SampleType
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Factory
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Customizations.Interfaces.Dependencies
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Request
  Partial Friend Class Request
    Inherits RnD.BusinessLayer.EF.Base.BusinessObject
    Implements RnD.BusinessLayer.Interfaces.Request.IRequest

    ''' <summary>
    ''' Changes the passed record in place rather than cloning it: it gets a new RQ and reset
    ''' fields, and it is added to the context as a new entity, so callers must not expect it
    ''' unchanged afterwards.
    ''' </summary>
    Private Function CopyInternal(ByVal aCurrentRequest As RequestRecord) As RequestFullDTO
      Dim lMyRequest = aCurrentRequest
      ' Saves the source key before RQ is overwritten below, because the header, attributes,
      ' locations, info cards and workbench are all read from the old key.
      Dim lRequestRq As Decimal = lMyRequest.RQ
      Dim lRq As RequestFullDTO
      lRq = Mapper.Map(Of RequestHeaderDTO, RequestFullDTO)(GetHeader(lRequestRq))
      ' Must run before the key changes, since it filters on the current RQ to find each parent
      ' that lists the source as a child, along with the parent's template and version.
      Dim lRqRqs = (From lRqRq In Session.Context.RndvRqRq Where lRqRq.RQ_CHILD = lMyRequest.RQ Select Request = lRqRq.RQ, RequestTemplate = lRqRq.Request.RT, RequestTemplateVersion = lRqRq.Request.RT_VERSION).ToList()
      lMyRequest.RQ = SequenceGenerator.GetSequence(Of RequestRecord)()
      For Each lRqRqInfo In lRqRqs
        Dim lRt As Decimal? = lRqRqInfo.RequestTemplate
        Dim lRtVer As Decimal? = lRqRqInfo.RequestTemplateVersion
        Dim lChildRQ As Decimal = lRqRqInfo.Request
        ' Looks for a template-level link from the parent's template version to this request's
        ' template version; SingleOrDefault throws if more than one row matches.
        Dim lCurChildRTRT = Session.Context.RndvRtRt.SingleOrDefault(Function(lRtRt) lRtRt.RT = lRt AndAlso lRtRt.VERSION = lRtVer AndAlso lRtRt.RT_CHILD = lMyRequest.RT AndAlso lRtRt.RT_CHILD_VERSION = lMyRequest.RT_VERSION)
        Dim lSeq As Decimal
        ' The parent always has at least the source's own link row, so Max below has a value to
        ' return.
        If lCurChildRTRT Is Nothing Then
          ' With no template link, the copy goes after the parent's highest existing sequence: SEQ
          ' 1, 2, 3 gives 3, and the new row below gets 4.
          lSeq = (From lRqRq In Session.Context.RndvRqRq Where lRqRq.RQ = lChildRQ Select lRqRq.SEQ).Max()
        Else
          lSeq = lCurChildRTRT.SEQ
        End If
        Dim lNewRqRq = New RndvRqRq()
        ' lChildRQ holds the RQ column of the link row, meaning the parent, so the new row makes
        ' the copy a child of that same parent.
        lNewRqRq.RQ = lChildRQ
        lNewRqRq.RQ_CHILD = lMyRequest.RQ
        lNewRqRq.SEQ = lSeq + 1
        lNewRqRq.WHAT = What.Insert.GetDescription()
        Session.Context.RndvRqRq.AddFast(Session.Context, lNewRqRq)
      Next
      lMyRequest.WHAT = What.Copy.GetDescription()
      lMyRequest.SS = 1000000
      ' The session cache is keyed by life cycle, so the active version is looked up only on the
      ' first copy for a given LC; LC.Value throws if LC is Nothing.
      lMyRequest.LC_VERSION = Session.Cache.LifeCycleVersionCache.GetOrAdd(lMyRequest.LC.Value,
                                                                                           Function(aLifeCycle As Decimal)
                                                                                             Return GetLifeCycleVersion(lMyRequest.LC)
                                                                                           End Function)
      lMyRequest.EXEC_END_DATE = Nothing
      lMyRequest.EXEC_START_DATE = Nothing
      ' One client-time timestamp is used for the creation date, the sampling date and code
      ' generation, so all three agree.
      Dim clientNow = TimeZone.ClientTimeZoneNow
      lMyRequest.CREATION_DATE = clientNow
      lMyRequest.SAMPLING_DATE = clientNow
      lMyRequest.CREATED_BY = Session.User.UserId

      ' Each copy helper reads rows under the old key and writes them under the new one, and its
      ' result is placed on the header-based DTO.
      lRq.Attributes = Attributes.CopyAttributes(Session.Context.RndvRqAu, Function(x) x.RQ = lRequestRq, lMyRequest.RQ)
      lRq.LocationTypes = Locations.CopyRequestLocations(lRequestRq, lMyRequest.RQ)
      lRq.InfoCards = InfoCards.CopyInfoCards(lRequestRq, lMyRequest.RQ)

      Dim lCurrentRT = Session.Context.RndvRt.FindFast(Session.Context, New Object() {lMyRequest.RT, lMyRequest.RT_VERSION})
      ' The code comes from the header-based DTO, the copy's template version and the shared
      ' timestamp.
      lRq.ShortDescription = RequestCodeGenerator.Generate(lRq, lCurrentRT, clientNow)
      ' The code is stored on the record before the DTO is rebuilt on the next line, so the
      ' rebuilt DTO carries it.
      lMyRequest.RQ_VALUE = lRq.ShortDescription
      lRq = RndvRq_FullDtoCompiled(lMyRequest)
      Session.Context.RndvRq.AddFast(Session.Context, lMyRequest)
      ' The event carries the template version as an extra key-value pair.
      InsertEvent(lMyRequest, EventType.RequestCreated, New CustomKeyValuePair(Of String, Object)() {New CustomKeyValuePair(Of String, Object)("RT_VERSION", lMyRequest.RT_VERSION)})
      ' The workbench is copied only when the flag is exactly True, and the result is set on the
      ' rebuilt DTO.
      If lMyRequest.HAS_FORMULAWORKBENCH = NullableBool.True Then
        lRq.FormulaWorkbench = FormulaWorkbench.Copy(lRequestRq, lMyRequest.RQ)
      End If


      Return lRq
    End Function


    ''' <summary>
    ''' With no session task, this uses the first "rqCreateSc" preference of type "tk" and throws if
    ''' there is none. Otherwise the task id must parse as a decimal, and a matching task-list row
    ''' must exist. The user preference for that task type and short description then decides the
    ''' value, and First throws if no value comes back.
    ''' </summary>
    Friend Overridable ReadOnly Property RequestCreationUserPreference As RqCreateSc
      Get
        Dim lTK_TP As RndvMyTkList
        If Session.Task Is Nothing OrElse String.IsNullOrWhiteSpace(Session.Task.Task) Then
          Dim lPref As RndvPref = Session.Context.RndvPref.FirstOrDefault(Function(x) x.PREF_NAME = "rqCreateSc" AndAlso x.PREF_TP = "tk")
          If lPref Is Nothing Then
            Throw New BusinessException(GetTranslatedException("SessionTaskNotSpecified"))
          End If
          Return EnumConverter.ConvertRqCreateSc(lPref.PREF_VALUE)
        Else
          Dim lTk As Decimal = Decimal.Parse(Session.Task.Task)
          lTK_TP = Session.Context.RndvMyTkList.FirstOrDefault(Function(x) x.TK = lTk AndAlso x.TK_TP = Session.Task.TaskType)
          If lTK_TP Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("NoActiveTask"), lTk))
          End If
          Return EnumConverter.ConvertRqCreateSc(Session.User.Preferences.GetValue("rqCreateSc", lTK_TP.TK_TP, lTK_TP.SHORT_DESC).First.Value)
        End If
      End Get
    End Property


    Private mFormulationFavorites As IFormulationFavorites


    Private ReadOnly Property FormulationFavorites As IFormulationFavorites
      Get
        If mFormulationFavorites Is Nothing Then
          ' Each FWB property builds its own FWBIoCContainer on first use; the container is not
          ' shared between these properties.
          mFormulationFavorites = New FWBIoCContainer(Session).Instance.FormulationFavorites
        End If

        Return mFormulationFavorites
      End Get
    End Property

    Private mFormulationLayouts As IFormulationAssignedLayouts


    Private ReadOnly Property FormulationLayouts As IFormulationAssignedLayouts
      Get
        If mFormulationLayouts Is Nothing Then
          mFormulationLayouts = New FWBIoCContainer(Session).Instance.FormulationAssignedLayouts
        End If

        Return mFormulationLayouts
      End Get
    End Property

    Private mFormulaWorkbench As IFormulaWorkbench


    ''' <summary>
    ''' Created on first use by CopyInternal when the source request has a formula workbench.
    ''' </summary>
    Private ReadOnly Property FormulaWorkbench As IFormulaWorkbench
      Get
        If mFormulaWorkbench Is Nothing Then
          Dim fwbFactory As IFWBBusinessObjectFactory = New FWBIoCContainer(Session).Instance
          mFormulaWorkbench = fwbFactory.FormulaWorkbench
        End If

        Return mFormulaWorkbench
      End Get
    End Property

    Private mRequestChildElementCodeGenerator As RequestChildElementCodeGenerator

    Private ReadOnly Property RequestChildElementCodeGenerator As RequestChildElementCodeGenerator
      Get
        If mRequestChildElementCodeGenerator Is Nothing Then
          mRequestChildElementCodeGenerator = New RequestChildElementCodeGenerator(Session)
        End If
        Return mRequestChildElementCodeGenerator
      End Get
    End Property

    Private mTimeZone As Timezone.TimeZone
    ''' <summary>
    ''' Provides the client-time "now" that CopyInternal uses for its dates and its request code.
    ''' </summary>
    Private ReadOnly Property TimeZone As Timezone.TimeZone
      Get
        If mTimeZone Is Nothing Then
          mTimeZone = New Timezone.TimeZone(Session)
        End If
        Return mTimeZone
      End Get
    End Property
    Private mRequestCodeGenerator As RequestCodeGenerator
    ''' <summary>
    ''' Builds the request code that CopyInternal also writes into RQ_VALUE.
    ''' </summary>
    Private ReadOnly Property RequestCodeGenerator As RequestCodeGenerator
      Get
        If mRequestCodeGenerator Is Nothing Then
          mRequestCodeGenerator = New RequestCodeGenerator(Session)
        End If
        Return mRequestCodeGenerator
      End Get
    End Property
    Private mContextKeys As ContextKey

    Private ReadOnly Property ContextKeys As ContextKey
      Get
        If mContextKeys Is Nothing Then
          mContextKeys = New ContextKey(Session)
        End If
        Return mContextKeys
      End Get
    End Property

    Private mSample As Sample.Sample
    Private ReadOnly Property Sample As Sample.Sample
      Get
        If mSample Is Nothing Then
          mSample = New Sample.Sample(Session)
        End If

        Return mSample
      End Get
    End Property

    Private mSampleTypes As SampleTypes
    Private ReadOnly Property SampleTypes As SampleTypes
      Get
        If mSampleTypes Is Nothing Then
          mSampleTypes = New SampleType.SampleTypes(Session)
        End If

        Return mSampleTypes
      End Get
    End Property


    Private mRequestParameterProfiles As RequestParameterProfiles


    Private ReadOnly Property ParameterProfiles As RequestParameterProfiles
      Get
        If mRequestParameterProfiles Is Nothing Then
          mRequestParameterProfiles = New RequestParameterProfiles(Session)
        End If

        Return mRequestParameterProfiles
      End Get
    End Property


    Private mRequestInfoCards As RequestInfoCards


    ''' <summary>
    ''' Used by CopyInternal to copy info cards from the source key to the new key.
    ''' </summary>
    Private ReadOnly Property InfoCards As RequestInfoCards
      Get
        If mRequestInfoCards Is Nothing Then
          mRequestInfoCards = New RequestInfoCards(Session)
        End If

        Return mRequestInfoCards
      End Get
    End Property

    Private mRequestAttributes As RequestAttributes


    ''' <summary>
    ''' Used by CopyInternal to copy RndvRqAu rows that match the source key to the new key.
    ''' </summary>
    Private ReadOnly Property Attributes As RequestAttributes
      Get
        If mRequestAttributes Is Nothing Then
          mRequestAttributes = New RequestAttributes(Session)
        End If

        Return mRequestAttributes
      End Get
    End Property

    ''' <summary>
    ''' The active version of the lifecycle.
    ''' </summary>
    Private Function GetLifeCycleVersion(aLifeCycle As Decimal?) As Decimal
      ' Called only when the life cycle cache misses; Value throws if the life cycle is Nothing.
      Return VersionValidator.GetActiveVersion(Of RndvLc)(aLifeCycle.Value, -1D)
    End Function

  End Class
End Namespace
