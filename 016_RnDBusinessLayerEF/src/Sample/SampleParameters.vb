' Provides sample-parameter reads and reanalysis for the session's context. GetHeaders and GetAll
' build parameter DTOs from the RndvScPa view and set each DTO's reanalysis flag through
' IsReanalysisAllowed. GetAll also fills in specification and attribute details.
' ReanalyseParameter checks the stored execution start date, loads the life cycle, asks the
' session authorizer to approve the transition to the life cycle's status after reanalysis, and
' then delegates to an overload that takes a stub. Every query runs against the same
' Session.Context, so entities that are added but not yet saved are only visible through its
' change tracker.
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample
#If SUPPORTS_DBCC = False Then
''' <summary>
''' Here traditionally all methods / functions are implemented that have some relationship with sample parameters.
''' </summary>
Partial Public Class SampleParameters
    Inherits RnD.BusinessLayer.EF.Base.SavableBusinessObject(Of RnD.BusinessLayer.EF.Stubs.ParameterStubBase, RnD.BusinessLayer.EF.Stubs.ParameterStub, RnD.BusinessLayer.Interfaces.Model.ParameterFullDTO)
    Implements RnD.BusinessLayer.Interfaces.Sample.ISampleParameters

    ''' <summary>
    ''' Shared by all instances and used only to report a reanalysis that was skipped.
    ''' </summary>
    Private Shared ReadOnly Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(SampleParameters))

#Region " Private class members" '----------------

    Private mSampleParameterSpecs As RnD.BusinessLayer.EF.Sample.SampleParametersSpecs = Nothing

    'document direction machine identifiers may change.. be aware
    Protected Overridable Property mDocumenTypeResults As String = "Results"

    ''' <summary>
    ''' Creates the handler on first access with this object's session and reuses it on every later
    ''' call.
    ''' </summary>
    Private ReadOnly Property UnitPropertyHandler As RnD.BusinessLayer.EF.Unit.UnitPropertyHandler
        Get
            If _mUnitPropertyHandler Is Nothing Then
                _mUnitPropertyHandler = New Unit.UnitPropertyHandler(Me.Session)
            End If
            Return _mUnitPropertyHandler
        End Get
    End Property
    Private _mUnitPropertyHandler As RnD.BusinessLayer.EF.Unit.UnitPropertyHandler = Nothing

#End Region '--------------------------------------

#Region " Constructor(s)" '------------------------

    ''' <summary>
    ''' Friend, so instances can only be created inside this assembly, with the session whose
    ''' context and configuration the methods use.
    ''' </summary>
    Friend Sub New(ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

#End Region '--------------------------------------

#Region " Properties" '----------------------------

#End Region '--------------------------------------

#Region " Methods" '-------------------------------

    Public Function GetHeaders(ByVal aSampleCode As Decimal?, ByVal aParameterGroup As Decimal?, ByVal aParameterGroupNode As Decimal?) As IQueryable(Of RnD.BusinessLayer.Interfaces.Model.ParameterHeaderDTO) _
        Implements RnD.BusinessLayer.Interfaces.Sample.ISampleParameters.GetHeaders
        ' The sample code must have a value, because .Value is read both here and in the
        ' change-tracker filter below.
        Dim lQuerySample = Me.Session.Context.RndvScPa.Where(Function(lUvscpa) lUvscpa.SC = aSampleCode.Value AndAlso
                                                                                 lUvscpa.PG = aParameterGroup AndAlso
                                                                                 lUvscpa.PGNODE = aParameterGroupNode)

        ' Executes the database query now with ToList, ordered by parameter node, so the result
        ' only holds rows that are already saved.
        Dim lDTOs As List(Of RnD.BusinessLayer.Interfaces.Model.ParameterFullDTO) = (From lUvscpa In lQuerySample
                                                                                     Order By lUvscpa.PANODE).
                                                                                                            Select(Common.CustomMapper.RndvScPa_FullDtoCompiled).ToList()

        ' Finds matching entities that are tracked as Added but not saved yet, which the database
        ' query above cannot return.
        Dim lNeAddveirt = From lUvscpa In Me.Session.Context.ChangeTracker.Entries(Of RnD.Model.EF.RndvScPa)()
                          Where lUvscpa.Entity.SC = aSampleCode.Value AndAlso
                                lUvscpa.Entity.PG = aParameterGroup AndAlso
                                lUvscpa.Entity.PGNODE = aParameterGroupNode AndAlso
                                lUvscpa.State = System.Data.Entity.EntityState.Added
        ' Maps tracked entities in memory with the same compiled mapper, so both sources produce
        ' the same DTO shape.
        Dim lDbEntityEntries As IEnumerable(Of RnD.BusinessLayer.Interfaces.Model.ParameterFullDTO) = From lUvscpa In lNeAddveirt
                                                                                                      Select Common.CustomMapper.RndvScPa_FullDtoCompiled(lUvscpa.Entity)
        ' Added entries are appended after the sorted rows, so the list is not ordered by
        ' parameter node as a whole.
        lDTOs.AddRange(lDbEntityEntries)

        For Each lParameter In lDTOs
            lParameter.ReanalysisAllowed = IsReanalysisAllowed(lParameter)
        Next

        ' Wraps the in-memory list, so any further query on the result runs in memory instead of
        ' in the database.
        Return lDTOs.AsQueryable()

    End Function

#End Region '--------------------------------------

#Region " Overrides" '-----------------------------

    Public Function ReanalyseParameter(ByVal aParameterFullDto As RnD.BusinessLayer.Interfaces.Model.ParameterFullDTO) As RnD.BusinessLayer.Interfaces.Model.ParameterFullDTO _
        Implements RnD.BusinessLayer.Interfaces.Sample.ISampleParameters.ReanalyseParameter

        ' Single throws unless exactly one row matches the full key of sample, group, group node,
        ' parameter and parameter node.
        Dim lPa = Me.Session.Context.RndvScPa.Where(Function(lUvscpa) lUvscpa.SC = aParameterFullDto.SampleId AndAlso
                                                                       lUvscpa.PG = aParameterFullDto.ParameterGroup AndAlso
                                                                       lUvscpa.PGNODE = aParameterFullDto.ParameterGroupNode AndAlso
                                                                       lUvscpa.PA = aParameterFullDto.Parameter AndAlso
                                                                       lUvscpa.PANODE = aParameterFullDto.ParameterNode).
                                                        Select(Function(lUvPa) lUvPa.EXEC_START_DATE).Single

        ' A parameter that was never started has nothing to reanalyse, so the DTO is returned
        ' unchanged and nothing is thrown.
        If Not lPa.HasValue Then
            Log.InfoFormat("Parameter '{0}' has no execution start date, reanalysis will not happen!", aParameterFullDto.ShortDescription)
            Return aParameterFullDto
        End If

        Dim lParameterStub As RnD.BusinessLayer.EF.Stubs.ParameterStub = New RnD.BusinessLayer.EF.Stubs.ParameterStub
        ' Copies the DTO into a stub because the authorizer and the inner overload both work on
        ' stubs.
        Common.CustomMapper.Map(aParameterFullDto, lParameterStub)
        Dim lLifeCycle As RnD.Model.EF.RndvLc = Me.Session.Context.RndvLc.FindFast(Me.Session.Context, lParameterStub.LifeCycle, lParameterStub.LifeCycleVersion)

        ' Decimal cannot be Nothing, so this starts at 0 and is handed to the authorizer and then
        ' on to the inner overload.
        Dim lAuthorisationStatus As Decimal = Nothing

        If lLifeCycle Is Nothing Then
            Throw New RnD.Common.Exceptions.BusinessException(String.Format(RnD.BusinessLayer.EF.Constants.CustomConstants.Culture, "Life cycle '{0}' with version '{1}' was not found.", lParameterStub.LifeCycle, lParameterStub.LifeCycleVersion))
        End If

        ' The target status comes from the life cycle, so without it there is no status to move
        ' to.
        If lLifeCycle.SS_AFTER_REANALYSIS.HasValue = False Then
            Throw New RnD.Common.Exceptions.BusinessException(String.Format(RnD.BusinessLayer.EF.Constants.CustomConstants.Culture, "The Life cycle '{0}' with version '{1}' does not have status after reanalysis specified.", lParameterStub.LifeCycle, lParameterStub.LifeCycleVersion))
        End If

        ' Keeps the current setting so that it can be restored right after the authorization call.
        Dim lIsAllowModifyCheckDisabled = Me.Session.Configuration.IsAllowModifyCheckDisabled
        'Status after reanalysis is clear -> set it
        Me.Session.Configuration.IsAllowModifyCheckDisabled = True
        ' The modify check is disabled only for this call, and the third argument is passed as
        ' False.
        Dim lAuth As RnD.BusinessLayer.EF.Authorization.ObjectAuthorization = Me.Session.Authorizer.SampleParameterTransitionAuthorised(lParameterStub, lLifeCycle.SS_AFTER_REANALYSIS.Value, False, lAuthorisationStatus)
        Me.Session.Configuration.IsAllowModifyCheckDisabled = lIsAllowModifyCheckDisabled


        ' On success the inner overload runs with the authorised status and True, and its result
        ' is mapped back into the caller's DTO.
        If lAuth.IsAuthorized Then
            'At this point, lParameterStub contains status after the reanalysis (otherwise it's not authorized)
            Common.CustomMapper.Map(ReanalyseParameter(lParameterStub, lAuthorisationStatus, True), aParameterFullDto)
        Else
            'authorisation indicates what is wrong (authority group not assigned, security problems, ...)
            Throw New RnD.Common.Exceptions.BusinessException(lAuth.AuthorizationResultMessage)

        End If
        ' Reached only after a successful reanalysis, because the else branch throws and the early
        ' return skips this line.
        Me.Chart.DeactivateChartDatapointsAfterReanalysis(aParameterFullDto)
        Return aParameterFullDto
    End Function

    ''' <summary>
    ''' Unlike GetHeaders, this reads only saved rows and uses the non-compiled mapper, then adds
    ''' more detail to each DTO.
    ''' </summary>
    Public Overloads Function GetAll(ByVal aSampleCode As Decimal?) As IEnumerable(Of RnD.BusinessLayer.Interfaces.Model.ParameterFullDTO) _
        Implements RnD.BusinessLayer.Interfaces.Sample.ISampleParameters.GetAll

        ' As in GetHeaders, a Nothing sample code fails when .Value is read.
        Dim lQuerySample = Me.Session.Context.RndvScPa.Where(Function(lUvscpa) lUvscpa.SC = aSampleCode.Value)
        Dim lDTOs As List(Of RnD.BusinessLayer.Interfaces.Model.ParameterFullDTO) = (From lUvscpa In lQuerySample
                                                                                     Order By lUvscpa.PANODE).
                                                                                                            Select(Common.CustomMapper.RndvScPa_FullDto).ToList()
        For Each lParameter In lDTOs
            ' AllSpecs gets every spec header for the parameter's full key, while Specs gets the
            ' one header chosen by the parameter's format.
            lParameter.AllSpecs = SampleParameterSpecs.GetSpecHeaders(lParameter.SampleId, lParameter.ParameterGroup, lParameter.ParameterGroupNode, lParameter.Parameter, lParameter.ParameterNode)
            lParameter.Specs = SampleParameterSpecs.GetHeader(lParameter.SampleId, lParameter.ParameterGroup, lParameter.ParameterGroupNode, lParameter.Parameter, lParameter.ParameterNode, lParameter.Format)
            ' Attributes are checked against the sample-parameter attributes preference layout.
            lParameter.HasAttributes = Me.Attributes.HasLayoutBasedAttributes(lParameter, RnD.Common.Enums.Preferences.SampleParameterAttributes)
            lParameter.ReanalysisAllowed = IsReanalysisAllowed(lParameter)
        Next
        ' The specs and flags were set on in-memory DTOs, so the result is a queryable over the
        ' list rather than a database query.
        Return lDTOs.AsQueryable()

    End Function


#End Region '--------------------------------------

End Class
#End If

End Namespace
