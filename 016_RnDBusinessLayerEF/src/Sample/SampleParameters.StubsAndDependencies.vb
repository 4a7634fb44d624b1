' Builds parameter stubs for one sample from a mixed parameter DTO and an RndvScPg row, checks
' required stub fields, and holds session-bound helper objects.
' GetParameterStubWithAssignmentFrequency calls GetParameterStubFromParameterDefinition, which
' verifies the parameter definition, maps the DTO and the row's context into a base stub, runs
' InitParameter and may attach methods chosen in the DTO. The caller then installs an
' assignment-frequency context on the Methods helper before asking it for the method details. Each
' helper property creates its object with the current Session on first read and reuses it
' afterwards, so state set on a helper, such as the Methods context resolver, carries over to
' later calls on this instance.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.BusinessLayer.Interfaces.Sample.Inherited.History
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample

    Partial Public Class SampleParameters
        Inherits SavableBusinessObject(Of ParameterStubBase, ParameterStub, ParameterFullDTO)
        Implements ISampleParameters

#Region "Private methods"

        ''' <summary>
        ''' The context source object and resolver are installed on the shared Methods helper before
        ''' InitParameterDetails runs, and they stay on that helper for later calls. Whatever
        ''' InitParameterDetails returns becomes the stub's method list. It receives the stub,
        ''' including any methods already attached from the DTO.
        ''' </summary>
        Private Function GetParameterStubWithAssignmentFrequency(ByVal aUvscpg As RndvScPg, ByVal aMixedParameterDTO As MixedParameterDTO) As ParameterStub
            Dim lParameterStub = GetParameterStubFromParameterDefinition(aMixedParameterDTO, aUvscpg)
            lParameterStub.ParameterGroup = aUvscpg.PG
            lParameterStub.ParameterGroupNode = aUvscpg.PGNODE
            ' The context is built over the current Session, and the mapper set on the next line
            ' forwards to CustomMapper.Map for stub-to-DTO conversion.
            Dim lContext = New AssignmentFrequency.CustomAssignmentFrequencyContext(Of ParameterStub, ParameterFullDTO, IParameter)(Session, True)
            lContext.SetMapper(Function(stub As ParameterStub, dto As ParameterFullDTO) CustomMapper.Map(stub, dto))
            lContext.SetContextSourceObject(lParameterStub)
            Methods.SetContextResolver(lContext.ContextResolver)
            Dim lMethods = Me.Methods.InitParameterDetails(lParameterStub, ModifyFlag.Insert)
            lParameterStub.Position = aMixedParameterDTO.Position
            lParameterStub.Methods = lMethods
            Return lParameterStub
        End Function

        ''' <summary>
        ''' Precondition: the definition and version must exist in RndvPr. Otherwise a
        ''' BusinessException is thrown whose translated message carries the DTO's ShortDescription
        ''' and version. The result is always flagged Insert and takes its template from the sample
        ''' record.
        ''' </summary>
        Private Function GetParameterStubFromParameterDefinition(
          ByVal aMixedParameterDTO As MixedParameterDTO,
          ByVal aUvscpg As RndvScPg
        ) As ParameterStub
            If Session.Context.RndvPr.FindFast(Session.Context, aMixedParameterDTO.ParameterDefinition, aMixedParameterDTO.ParameterDefinitionVersion) _
            Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("ParameterDefinitionDescNotFound"),
                                                    aMixedParameterDTO.ShortDescription, aMixedParameterDTO.ParameterDefinitionVersion))
            End If
            ' These writes change the caller's DTO object too, so the mapping below carries the
            ' row's sample, group and node.
            aMixedParameterDTO.Sample = aUvscpg.SC
            aMixedParameterDTO.ParameterGroup = aUvscpg.PG
            aMixedParameterDTO.ParameterGroupNode = aUvscpg.PGNODE

            ' Initialize ParameterStub
            Dim lParameterStubBase = New ParameterStubBase()
            ' Mapping comes first, so the row's profile version, context and context keys
            ' overwrite any values the mapper set.
            CustomMapper.Map(aMixedParameterDTO, lParameterStubBase)
            lParameterStubBase.ParameterProfileVersion = aUvscpg.PP_VERSION
            lParameterStubBase.Context = aUvscpg.CONTEXT
            lParameterStubBase.ContextKey1 = aUvscpg.CONTEXT_KEY1
            lParameterStubBase.ContextKey2 = aUvscpg.CONTEXT_KEY2
            lParameterStubBase.ContextKey3 = aUvscpg.CONTEXT_KEY3
            lParameterStubBase.ContextKey4 = aUvscpg.CONTEXT_KEY4
            lParameterStubBase.ContextKey5 = aUvscpg.CONTEXT_KEY5
            ' SingleOrDefault raises an exception if InitParameter yields more than one stub.
            Dim lParameterStub = InitParameter(lParameterStubBase, aMixedParameterDTO.ParameterDefinition, aMixedParameterDTO.ParameterDefinitionVersion, aMixedParameterDTO.ParameterSequence).SingleOrDefault()
            lParameterStub.SampleId = aUvscpg.SC
            ' The sample record is loaded only when the row's navigation is empty, and it is then
            ' cached on the row, so later calls with the same row skip the lookup before the
            ' template fields are read.
            If aUvscpg.RndvSc Is Nothing Then
                Dim lRndvSc As SampleSequenceRecord = Session.Context.RndvSc.Find(aUvscpg.SC)
                aUvscpg.RndvSc = lRndvSc
            End If
            lParameterStub.Template = aUvscpg.RndvSc.ST
            lParameterStub.TemplateVersion = aUvscpg.RndvSc.ST_VERSION
            lParameterStub.ModifyFlag = ModifyFlag.Insert
            lParameterStub.ParameterDefinitionVersion = aMixedParameterDTO.ParameterDefinitionVersion
            ' Methods are attached here only when ConfirmAssign is True and the DTO has at least
            ' one method. Otherwise the stub keeps what InitParameter gave it, and Position is not
            ' set in this method.
            If aMixedParameterDTO.ConfirmAssign = NullableBool.True _
            AndAlso Not aMixedParameterDTO.Methods Is Nothing _
            AndAlso aMixedParameterDTO.Methods.Any() Then
                Dim lMethodList = New List(Of MethodStub)
                ' Methods are added in ascending Position, e.g. DTO positions 3, 1, 2 are added as
                ' 1, 2, 3.
                Dim lOrderedMethods = aMixedParameterDTO.Methods.OrderBy(Function(x) x.Position)
                For Each lMixedMethodDTO As MixedMethodDTO In lOrderedMethods
                    ' Initialize new Methods
                    Dim lParameterMethod = Methods.GetInitialisedMethodStub()
                    ' The DTO is mapped first and the method definition record second, so for
                    ' fields both sources set, the definition's values win.
                    CustomMapper.Map(lMixedMethodDTO, lParameterMethod)
                    ' An unknown method definition or version aborts the whole parameter with a
                    ' translated BusinessException, and no partial method list is kept.
                    Dim method = Session.Context.RndvMt.FindFast(Session.Context, lMixedMethodDTO.MethodDefinition, lMixedMethodDTO.MethodDefinitionVersion)
                    If method Is Nothing Then
                        Throw New BusinessException(String.Format(GetTranslatedException("MethodDescNotFound"),
                                                            lMixedMethodDTO.ShortDescription, lMixedMethodDTO.MethodDefinitionVersion))
                    End If
                    CustomMapper.Map(method, lParameterMethod)
                    lParameterMethod.NodeNumber = 0
                    lParameterMethod.ModifyFlag = ModifyFlag.Insert
                    lParameterMethod.ManuallyAdded = NullableBool.True
                    lMethodList.Add(lParameterMethod)
                Next
                lParameterStub.Position = aMixedParameterDTO.Position
                lParameterStub.Methods = lMethodList
            End If
            Return lParameterStub
        End Function

        ''' <summary>
        ''' The four required fields are checked in order and the first failure decides the error:
        ''' undefined ConfirmUid, zero CalculationMethod, undefined ManuallyEntered, then undefined
        ''' AllowAnyMethod.
        ''' </summary>
        Private Shared Sub ValidateParameterValues(ByVal aParameterStub As ParameterStub)
            If aParameterStub.ConfirmUid = NullableBool.Undefined Then
                Throw New BusinessException(BusinessError.LabwareTrkIdEmpty)
            End If
            ' Zero is treated as an unset calculation method.
            If aParameterStub.CalculationMethod = 0 Then
                Throw New BusinessException(BusinessError.CalcMethod)
            End If
            If aParameterStub.ManuallyEntered = NullableBool.Undefined Then
                Throw New BusinessException(BusinessError.ManuallyEntered)
            End If
            If aParameterStub.AllowAnyMethod = NullableBool.Undefined Then
                Throw New BusinessException(BusinessError.AllowAnyMe)
            End If
        End Sub

        ''' <summary>
        ''' Only the five insert/create flags require ParameterVersion to have a value. Any other
        ''' flag passes without a check.
        ''' </summary>
        Private Shared Sub CheckParameterVersion(ByVal aParameterStub As ParameterStub)
            If aParameterStub.ModifyFlag = ModifyFlag.Create OrElse
                aParameterStub.ModifyFlag = ModifyFlag.InsertWithNodes OrElse
                aParameterStub.ModifyFlag = ModifyFlag.InsertNodesAndCreateAttributes OrElse
                aParameterStub.ModifyFlag = ModifyFlag.InsertAndCreateAttributes OrElse
                aParameterStub.ModifyFlag = ModifyFlag.Insert Then
                If Not aParameterStub.ParameterVersion.HasValue Then
                    Throw New BusinessException(BusinessError.PrVersion)
                End If
            End If
        End Sub

        ''' <summary>
        ''' AssignDate uses the client time-zone clock and AssignedBy uses the session user. ValueS,
        ''' ParameterClass and the five context keys start as empty strings rather than Nothing.
        ''' </summary>
        Private Function GetInitialisedParameterStub() As ParameterStub
            Dim lParameterStub As New ParameterStub
            lParameterStub.ValueF = Nothing
            lParameterStub.ValueS = String.Empty
            lParameterStub.ExecutionStartDate = Nothing
            lParameterStub.ExecutionEndDate = Nothing
            lParameterStub.Executor = Nothing
            lParameterStub.PlannedExecutor = Nothing
            lParameterStub.ManuallyEntered = NullableBool.False
            lParameterStub.AssignDate = TimeZone.ClientTimeZoneNow
            lParameterStub.AssignedBy = Session.User.UserId
            lParameterStub.ManuallyAdded = NullableBool.False
            lParameterStub.MethodDefinition = Nothing
            lParameterStub.MethodDefinitionVersion = Nothing
            lParameterStub.MethodDefinitionNrMeasurements = 0
            lParameterStub.Reanalysis = 0
            lParameterStub.ParameterClass = String.Empty
            lParameterStub.NodeNumber = 0
            lParameterStub.ContextKey1 = String.Empty
            lParameterStub.ContextKey2 = String.Empty
            lParameterStub.ContextKey3 = String.Empty
            lParameterStub.ContextKey4 = String.Empty
            lParameterStub.ContextKey5 = String.Empty
            Return lParameterStub
        End Function

        ''' <summary>
        ''' The sample's SAMPLING_DATE is used when the sample exists and the date is set. Otherwise
        ''' the client time-zone now is used, e.g. a missing sample or a Nothing sampling date both
        ''' give the current client time. Only properties of the argument are changed.
        ''' </summary>
        Private Sub InitialiseReferenceDate(ByRef aParameterProfile As ParameterStubBase)
            Dim thisSample = Session.Context.RndvSc.FindFast(Session.Context, aParameterProfile.SampleId)
            Dim referenceDate = If(thisSample Is Nothing, Nothing, thisSample.SAMPLING_DATE)
            aParameterProfile.ReferenceDate = If(referenceDate IsNot Nothing, referenceDate, TimeZone.ClientTimeZoneNow)
        End Sub

        ''' <summary>
        ''' Builds a "/" placeholder stub: the definition and version fill both the definition and
        ''' parameter fields, and delay, class and life cycle are cleared. Because the flag is
        ''' Insert, CheckParameterVersion fails for this stub when the DTO's
        ''' ParameterDefinitionVersion has no value. ManuallyEntered is not set here, so
        ''' ValidateParameterValues depends on its existing value.
        ''' </summary>
        Private Sub SetSlashParameterStub(ByVal lMixedParameterDTO As MixedParameterDTO, ByVal lParameterStub As ParameterStub)
            lParameterStub.ParameterDefinition = lMixedParameterDTO.ParameterDefinition
            lParameterStub.ParameterDefinitionVersion = lMixedParameterDTO.ParameterDefinitionVersion
            lParameterStub.Parameter = lMixedParameterDTO.ParameterDefinition
            lParameterStub.ParameterVersion = lMixedParameterDTO.ParameterDefinitionVersion
            lParameterStub.Delay = 0
            lParameterStub.DelayUnit = DelayUnit.Undefined
            lParameterStub.ParameterClass = String.Empty
            lParameterStub.LifeCycle = Nothing
            lParameterStub.LifeCycleVersion = Nothing
            lParameterStub.Description = "/"
            lParameterStub.ShortDescription = "/"
            lParameterStub.CalculationMethod = CalculationMethod.Sum
            lParameterStub.ConfirmUid = NullableBool.False
            lParameterStub.AllowAnyMethod = NullableBool.True
            lParameterStub.ManuallyAdded = NullableBool.True
            lParameterStub.ModifyFlag = ModifyFlag.Insert
        End Sub

#End Region

        ''' <summary>
        ''' Backing fields for the lazy properties below. Each stays Nothing until its property is
        ''' first read.
        ''' </summary>
        Private mHistory As History.History
        Private mHistoryManager As History.HistoryManager
        Private mAssignmentFrequency As RnD.BusinessLayer.EF.AssignmentFrequency.AssignmentFrequency
        Private mTimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
        Private mSampleParameterAttributes As SampleParameterAttributes
        Private mSampleParameterGroups As SampleParameterGroups
        Private mSampleParameterMethods As SampleParameterMethods
        Private mSampleMethodCells As SampleMethodCells
        Private mSampleParameterDocuments As SampleParameterDocuments
        Private mSample As Sample
        Private _mSampleParameterAccessRights As SampleParameterAccessRights
        Private mChart As RnD.BusinessLayer.EF.Chart.Chart

        ''' <summary>
        ''' Public and lazily created: the first read builds a History over the current Session, and
        ''' later reads return that same object.
        ''' </summary>
        Public ReadOnly Property HistoryObject As History.History
            Get
                If mHistory Is Nothing Then
                    mHistory = New History.History(Session)
                End If
                Return mHistory
            End Get
        End Property

        ''' <summary>
        ''' The HistoryManager is created over the current Session on first use and reused
        ''' afterwards.
        ''' </summary>
        Private ReadOnly Property HistoryManagerObject As History.HistoryManager
            Get
                If mHistoryManager Is Nothing Then
                    mHistoryManager = New History.HistoryManager(Session)
                End If
                Return mHistoryManager
            End Get
        End Property

        ''' <summary>
        ''' The AssignmentFrequency helper is created over the current Session on first use and
        ''' reused afterwards.
        ''' </summary>
        Private ReadOnly Property AssignmentFrequencyProp As RnD.BusinessLayer.EF.AssignmentFrequency.AssignmentFrequency
            Get
                If mAssignmentFrequency Is Nothing Then
                    mAssignmentFrequency = New RnD.BusinessLayer.EF.AssignmentFrequency.AssignmentFrequency(Session)
                End If
                Return mAssignmentFrequency
            End Get
        End Property

        ''' <summary>
        ''' Inside this class, the unqualified TimeZone in GetInitialisedParameterStub and
        ''' InitialiseReferenceDate refers to this property, which yields one helper created over
        ''' the current Session.
        ''' </summary>
        Private ReadOnly Property TimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
            Get
                If mTimeZone Is Nothing Then
                    mTimeZone = New RnD.BusinessLayer.EF.Timezone.TimeZone(Session)
                End If
                Return mTimeZone
            End Get
        End Property

        ''' <summary>
        ''' Public and lazily created: the first read builds the access-rights helper with the
        ''' current Session, and later reads return that same object.
        ''' </summary>
        Public ReadOnly Property SampleParameterAccessRights As SampleParameterAccessRights
            Get
                If _mSampleParameterAccessRights Is Nothing Then
                    _mSampleParameterAccessRights = New SampleParameterAccessRights(Session)
                End If
                Return _mSampleParameterAccessRights
            End Get
        End Property

        ''' <summary>
        ''' The attributes helper is built with the current Session on first read and reused
        ''' afterwards.
        ''' </summary>
        Private ReadOnly Property Attributes As SampleParameterAttributes
            Get
                If mSampleParameterAttributes Is Nothing Then
                    mSampleParameterAttributes = New SampleParameterAttributes(Session)
                End If
                Return mSampleParameterAttributes
            End Get
        End Property

        ''' <summary>
        ''' The parameter-group helper is built with the current Session on first read and reused
        ''' afterwards.
        ''' </summary>
        Private ReadOnly Property ParameterGroups As SampleParameterGroups
            Get
                If mSampleParameterGroups Is Nothing Then
                    mSampleParameterGroups = New SampleParameterGroups(Session)
                End If
                Return mSampleParameterGroups
            End Get
        End Property

        ''' <summary>
        ''' One helper serves the whole instance, so a context resolver set on it in
        ''' GetParameterStubWithAssignmentFrequency stays in effect until it is set again.
        ''' </summary>
        Private ReadOnly Property Methods As SampleParameterMethods
            Get
                If mSampleParameterMethods Is Nothing Then
                    mSampleParameterMethods = New SampleParameterMethods(Session)
                End If
                Return mSampleParameterMethods
            End Get
        End Property

        ''' <summary>
        ''' The method-cell helper is built with the current Session on first read and reused
        ''' afterwards.
        ''' </summary>
        Private ReadOnly Property MethodCells As SampleMethodCells
            Get
                If mSampleMethodCells Is Nothing Then
                    mSampleMethodCells = New SampleMethodCells(Session)
                End If
                Return mSampleMethodCells
            End Get
        End Property

        ''' <summary>
        ''' The specs helper is built with the current Session on first read and reused afterwards.
        ''' </summary>
        Private ReadOnly Property SampleParameterSpecs As SampleParametersSpecs
            Get
                If mSampleParameterSpecs Is Nothing Then
                    mSampleParameterSpecs = New SampleParametersSpecs(Session)
                End If
                Return mSampleParameterSpecs
            End Get
        End Property

        ''' <summary>
        ''' The documents helper is built with the current Session on first read and reused
        ''' afterwards.
        ''' </summary>
        Private ReadOnly Property Documents As SampleParameterDocuments
            Get
                If mSampleParameterDocuments Is Nothing Then
                    mSampleParameterDocuments = New SampleParameterDocuments(Session)
                End If
                Return mSampleParameterDocuments
            End Get
        End Property

        ''' <summary>
        ''' The Sample helper is built with the current Session on first read and reused afterwards.
        ''' </summary>
        Private ReadOnly Property Sample As Sample
            Get
                If mSample Is Nothing Then
                    mSample = New Sample(Session)
                End If
                Return mSample
            End Get
        End Property

        ''' <summary>
        ''' The Chart helper is built with the current Session on first read and reused afterwards.
        ''' </summary>
        Private ReadOnly Property Chart As RnD.BusinessLayer.EF.Chart.Chart
            Get
                If mChart Is Nothing Then
                    mChart = New RnD.BusinessLayer.EF.Chart.Chart(Session)
                End If
                Return mChart
            End Get
        End Property

    End Class
End Namespace
