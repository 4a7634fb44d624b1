' Handles the plate business object: creating plates, assigning samples and method cells to wells,
' reading plate headers and full DTOs, updating changed plate data, and removing samples and
' method cells, all through the entity context held by the session. Creation runs in a fixed
' order: resolve the plate type, reserve a plate id, build and add the plate row, generate its
' code, create one sample per well identification and assign it to its wells, give the collected
' methods to a method-assignment custom function, then add attributes and info cards. Lookups such
' as GetPlate and GetPlateType check entities already tracked in memory before the database, so a
' plate created earlier in the same session can be found before it is saved. Sub-objects such as
' info cards, attributes, access rights, time zone and code generation are created lazily on first
' use and all share this instance's Session, so their changes go into the same context.
Imports System.Data.Entity
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid
Imports RnD.BusinessLayer.Interfaces.Plate
Imports RnD.BusinessLayer.Interfaces.Plate.DAL
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.ModificationHelpers
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Plate
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Enums.MethodDefinition
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Customizations.Interfaces
Imports RnD.CustomFunctionTypes
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports LorriVio.Logger.LogManager

Namespace Plate
    ''' <summary>
    ''' Represents a Business Object of a Plate.
    ''' </summary>
    Public Class Plate
        Inherits BusinessObject
        Implements IPlate

        ''' <summary>
        ''' Logger to use for this class
        ''' </summary>
        Private Shared Log As LorriVio.Logger.ILog = GetLogger(GetType(Plate))

        ''' <summary>
        ''' Holds a reference to the Sample business object.
        ''' </summary>
        Private mSample As RnD.BusinessLayer.EF.Sample.Sample

        ''' <summary>
        ''' Return the Sample BO for usage inside the Plate functionality
        ''' </summary>
        Private ReadOnly Property Sample() As RnD.BusinessLayer.EF.Sample.Sample
            Get
                ' The Sample business object is created on first use with this plate's Session, so
                ' samples it creates are added to the same context as the plate and its wells, and
                ' one instance is reused for every sample created by this plate object.
                If mSample Is Nothing Then
                    mSample = New EF.Sample.Sample(Session)
                End If
                Return mSample
            End Get
        End Property

        ''' <summary>
        ''' Backing field for the lazily created helper that resolves and runs the plate custom
        ''' functions (common functions and remove-sample hook); it stays Nothing until the property
        ''' below is first read.
        ''' </summary>
        Private mPlateCustomFunctions As PlateCustomFunctions

        ''' <summary>
        ''' Created on first access with the shared Session and then reused, so every
        ''' custom-function call from this plate object goes through a single helper instance.
        ''' </summary>
        Private ReadOnly Property PlateCustomFunctions() As PlateCustomFunctions
            Get
                If mPlateCustomFunctions Is Nothing Then mPlateCustomFunctions = New PlateCustomFunctions(Session)
                Return mPlateCustomFunctions
            End Get
        End Property

        ''' <summary>
        ''' Friend constructor: only code in this assembly can create a plate object, and the
        ''' session passed to the base class supplies the context, cache, user and authorizer used
        ''' by every member.
        ''' </summary>
        Friend Sub New(ByVal aSession As EF.Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Checks required comments on the incoming plate's info cards and attributes against the
        ''' plate aPlId; each collection is checked only when it is present, so a DTO with neither
        ''' passes without any check.
        ''' </summary>
        Friend Sub CheckRequiredComments(aNewPlate As PlateFullDTO, aPlId As Decimal?) Implements IPlate.CheckRequiredComments
            If aNewPlate.InfoCards IsNot Nothing Then
                InfoCards.CheckCommentRequired(aNewPlate.InfoCards.ToList(), aPlId)
            End If

            If aNewPlate.Attributes IsNot Nothing Then
                ' Builds one AttributeHelper per attribute, with PathIds set to ID, then Sequence
                ' or 0 when it has none, then ObjectVersion; for example attribute 12 at version 3
                ' without a sequence gives the path {12, 0, 3}. ID and ObjectVersion must have
                ' values, since reading Value on an empty Nullable throws
                ' InvalidOperationException. The Select is deferred and runs only when ToList is
                ' called below.
                Dim lAttributeHelpers = aNewPlate.Attributes.Select(Function(lPlAu) New AttributeHelper() With {
                            .AttributeId = lPlAu.ID.Value,
                            .AttributeVersion = lPlAu.ObjectVersion.Value,
                            .Comment = lPlAu.Comment,
                            .Value = lPlAu.Value,
                            .PathIds = {lPlAu.ID.Value, If(lPlAu.Sequence.HasValue, lPlAu.Sequence.Value, 0D), lPlAu.ObjectVersion.Value}
                            })
                ' The helpers are materialised into a list here, and only then are the selector
                ' lambdas above actually run.
                Attributes.CheckCommentRequired(Of RndvPlAu)(lAttributeHelpers.ToList(), aPlId)
            End If
        End Sub

        ''' <summary>
        ''' Name of the custom function script that is resolved after plate creation to evaluate the
        ''' methods assigned to the new plate's wells.
        ''' </summary>
        Private mMethodAssignmentCustomFunctionName As String = "AssignMethodsToPlate.vb"
        ''' <summary>
        ''' Name of the custom function script that RemoveSampleFromPlate hands the actual sample
        ''' removal to.
        ''' </summary>
        Private mRemoveSampleCustomFunctionName As String = "RemoveSampleFromPlate.vb"
        ''' <summary>
        ''' Name of the common custom function script that supplies both the free-well count and the
        ''' list of well types that receive samples when a plate is created.
        ''' </summary>
        Private mPlateCommonCustomFunctionName As String = "PlateCommonFunctions.vb"
        ''' <summary>Short description of the plate attribute that holds the plate's method list task id.</summary>
        Private mPlateMeListTaskIdAttribute As String = "PlateMeListTaskId"

        ''' <summary>
        ''' The count comes only from the common custom function: the helper resolves the script by
        ''' name and then runs its free-wells-count entry point with every argument passed through
        ''' unchanged, so this class adds no logic of its own here.
        ''' </summary>
        Friend Function GetPlateFreeWellsCount(aPlateId As Decimal, aPlateType As Decimal, aPlateTypeVersion As Decimal, aRowNr As Decimal, aColNr As Decimal, aManualAssign As Boolean) As Integer Implements IPlate.GetPlateFreeWellsCount
            Dim lCustomFunction = PlateCustomFunctions.TryGetPlateCommonCustomFunction(mPlateCommonCustomFunctionName)
            Return PlateCustomFunctions.TryExecuteGetPlateFreeWellsCountCustomFunction(lCustomFunction, mPlateCommonCustomFunctionName, aPlateId, aPlateType, aPlateTypeVersion, aRowNr, aColNr, aManualAssign)
        End Function

        ''' <summary>
        ''' When no well is defined at that row and column for the given plate type and version, an
        ''' empty DTO is returned rather than Nothing, so callers cannot use a null check to find
        ''' out whether the well exists.
        ''' </summary>
        Friend Function GetPlateTypeWell(aPlateTypeId As Decimal, aPlateTypeVersion As Decimal, aRowNr As Decimal, aColumnNr As Decimal) As PlateTypeWellDTO Implements IPlate.GetPlateTypeWell
            Dim lPltWell = Session.Context.RndvPltWell.FindFast(Session.Context, aPlateTypeId, aPlateTypeVersion, aRowNr, aColumnNr)
            Dim lReadValue As New PlateTypeWellDTO()
            If lPltWell IsNot Nothing Then CustomMapper.Map(lPltWell, lReadValue)
            Return lReadValue
        End Function

        ''' <summary>
        ''' Entry point for creating a plate from a plate type id and version. It resolves the type,
        ''' throws PlateTypeNotFound when no type is found, takes a new plate id from the sequence,
        ''' and passes an empty extended parameter list to CreatePlateInternal, which does the
        ''' actual work.
        ''' </summary>
        Friend Function CreatePlate(aPlateType As Decimal?, aPlateTypeVersion As Decimal?, aTaskType As String, aTask As String, taskFilterDtos As List(Of TaskFilterDTO)) As PlateFullDTO Implements IPlate.CreatePlate
            Dim result As New PlateFullDTO

            ''''''''''''''''''''''''''''''''''''
            ' Check preconditions
            Dim lPlateTypeToUse As RndvPlt = GetValidatedPlateType(aPlateType, aPlateTypeVersion)
            ' GetValidatedPlateType returns Nothing when the type lookup finds no row, so this
            ' check is the only guard against creating a plate from an unknown type.
            If lPlateTypeToUse Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("PlateTypeNotFound")))

            Dim lParams As New InitializerStub()
            ' The plate id is taken from the sequence before any row exists, so the same id can be
            ' used for the plate record, the well assignments, the method cells and the info cards
            ' created in the same call.
            lParams.PlateId = SequenceGenerator.GetSequence(Of RndvPl)()
            lParams.Template = aPlateType
            ' The version comes from the resolved plate type rather than from aPlateTypeVersion,
            ' because GetValidatedPlateType may have replaced the requested version with the one
            ' TryGetActiveVersion returned.
            lParams.TemplateVersion = lPlateTypeToUse.VERSION
            Dim lExtendedParameters As New List(Of ExtendedParameter)()

            result = CreatePlateInternal(lParams, lPlateTypeToUse, aTaskType, aTask, lExtendedParameters)

            Return result
        End Function

        ''' <summary>
        '''     Creates a new plate of the same plate type as the given plate and links it to the same requests
        ''' </summary>
        Friend Function CreatePlateWithSamePlateType(id As Decimal?, taskType As String, task As String) As PlateFullDTO Implements IPlate.CreatePlateWithSamePlateType
            ' Loads the source plate and calls CheckNullable on its plate type and type version
            ' before they are read with Value below; the plate id must point to an existing plate,
            ' since the lookup result is used without a null check.
            Dim lPlate As RndvPl = Session.Context.RndvPl.FindFast(Session.Context, id)
            RnD.Common.Utils.CheckNullable(lPlate.PT, lPlate.PT_VERSION)

            ' Requests linked to the source plate
            Dim lRequests = Session.Context.RndvRqPl _
                .Where(Function(lRqPl) lRqPl.PL = id) _
                .Select(Function(lRqPl) New With {.RequestId = lRqPl.RQ,
                                                  .Version = lRqPl.RndvRq.RT_VERSION,
                                                  .RequestTemplate = lRqPl.RndvRq.RT}) _
                .ToList()

            ' The new plate uses the source plate's type id but not its PT_VERSION; the version is
            ' resolved again below.
            Dim lPlateTypeId As Decimal = lPlate.PT.Value
            Dim lVersionValidator = New ObjectVersionValidator(Session)
            ' Resolves the current active version of the plate type, so if the type has been
            ' versioned since the source plate was made, the new plate is built from the newer
            ' version.
            Dim lPlateTypeVersion As Decimal = lVersionValidator.GetActiveVersion(Of RndvPlt)(lPlateTypeId, -1D)
            ' Creates the new plate with no task type, task or task filters; everything creation
            ' needs comes from the plate type.
            Dim result As PlateFullDTO = CreatePlate(lPlateTypeId, lPlateTypeVersion, Nothing, Nothing, Nothing)

            ' Links the new plate to every request the source plate was linked to. The request
            ' list was materialised before the new plate was created, so the links added in this
            ' loop are not part of the list being iterated.
            For Each lRequest In lRequests
                Dim lRequestId As Decimal = lRequest.RequestId
                ' The next sequence number comes from the highest SEQ stored for that request; the
                ' source plate's own link is part of that set, so Max has at least one row. For
                ' example, a request linked to plates with SEQ 1 and 2 gets the new plate at SEQ
                ' 3.
                Dim lMaxSeq As Decimal = Session.Context.RndvRqPl _
                    .Where(Function(lRqPl) lRqPl.RQ = lRequestId) _
                    .Select(Function(lRqPl) lRqPl.SEQ).Max()
                Dim lNewRqPl As New RndvRqPl() With {
                    .RQ = lRequestId,
                    .PL = result.ID.Value,
                    .SEQ = lMaxSeq + 1
                }
                ' The new request-plate link is added to the session context together with the
                ' plate created above.
                Session.Context.RndvRqPl.AddFast(Session.Context, lNewRqPl)
            Next

            Return result
        End Function

        ''' <summary>
        '''     Main logic for Plate Creation
        ''' </summary>
        Private Function CreatePlateInternal(aParams As InitializerStub,
                                             aPlateType As RndvPlt,
                                             aTaskType As String,
                                             aTask As String,
                                             aExtendedParameters As List(Of ExtendedParameter),
                                             Optional aInfoCards As ICollection(Of InfoCardStub) = Nothing) _
            As PlateFullDTO
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Create Result
            Dim result As New PlateFullDTO()

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Query template sampleplate
            Dim lSampleLay As New EF.PlateType.PlateTypeInformation(Session, aParams.Template.Value, aParams.TemplateVersion.Value)

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Check whether a date is provided, if not, take Sysdate() as default
            Dim lRefDate As DateTimeOffset =
                    If(aParams.ReferenceDate.HasValue, aParams.ReferenceDate.Value, TimeZone.ClientTimeZoneNow())

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Calculate Plate Code, Initialize Result-List and other properties
            Log.Info("Initializing the result DTO with header info")
            ' Creates the plate entity from the reserved id and the plate type and adds it to the
            ' context; its code (PL_VALUE) is still Nothing at this point.
            Dim lPlate = CreatePlateRecord(aParams.PlateId, aPlateType, aTaskType, aTask)
            ' The entity is mapped into the result before the code is generated, because
            ' GeneratePlateCode reads TemplateId and TemplateVersion from this DTO.
            CustomMapper.Map(lPlate, result)
            ' The generated code is written to the entity, not to the result, which is why
            ' ShortDescription is copied back from PL_VALUE at the end of this method.
            lPlate.PL_VALUE = GeneratePlateCode(result, lRefDate)
            ' The plate code is placed in the initializer parameters so that the info card
            ' initializers run later in this method can see it.
            aParams.ShortDescription = lPlate.PL_VALUE
            ' Samples are created only after the code is set, because the method-assignment hook
            ' called at the end of sample assignment receives the plate's PL_VALUE.
            result.Samples = CreateAndAssignSamplesToPlate(lPlate)

            '''''''''''''''''''''''''''''''''''''''''''
            '   Create Attributes and samples with attributes
            result.Attributes = TryCast(Attributes.AddAttributes(lPlate, aPlateType), List(Of AttributeDTO))
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Create InfoCards
            Dim lCreatedInfoCardStubs As ICollection(Of InfoCardStub)

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' When there are no plate info cards the Initializers are needed
            If aInfoCards Is Nothing Then
                ' With no caller-supplied info cards, a custom assignment frequency context is
                ' built whose source object is the plate DTO being created, with a mapper that
                ' deep-copies it; its resolver is given to InfoCards, so the initializers work on
                ' a copy of the new plate rather than on the live result.
                Dim lCfa = New AssignmentFrequency.CustomAssignmentFrequencyContext(Of PlateFullDTO, PlateFullDTO, RnD.Model.IPlate) _
                        (Session, True)
                ' SetMapper returns the context itself, which allows the chained
                ' SetContextSourceObject call.
                lCfa.SetMapper(Sub(src, dst) DeepCopy.Copy(src, dst)).SetContextSourceObject(result)
                InfoCards.SetContextResolver(lCfa.ContextResolver)

                ' Builds the info card stubs for insertion from the initializer parameters, which
                ' by now carry the plate id, template, template version and plate code.
                lCreatedInfoCardStubs = InfoCards.InitializeDetails(aParams, ModifyFlag.Insert, Nothing)
                ' The context is disposed once the stubs are built, since the resolver is only
                ' needed while the initializers run.
                lCfa.Dispose()
            Else
                ' Caller-supplied stubs are used as they are. CreatePlate never passes aInfoCards,
                ' so on that path this branch is never taken.
                lCreatedInfoCardStubs = aInfoCards
            End If
            ' persists the created entities in DB
            Dim lCreatedInfoCards As IEnumerable(Of InfoCardFullDTO) = InfoCards.CreateDetails(lCreatedInfoCardStubs)

            ' The DirectCast requires CreateDetails to return a List(Of InfoCardFullDTO) at run
            ' time; any other enumerable type would raise InvalidCastException here.
            InfoCards.PopulateAdditionalProperties(DirectCast(lCreatedInfoCards, List(Of InfoCardFullDTO)))
            ' The in-memory list is exposed as an IQueryable to match the InfoCards property; no
            ' database query comes from it.
            result.InfoCards = lCreatedInfoCards.AsQueryable()

            ' Set Shortdescription to result dto
            result.ShortDescription = lPlate.PL_VALUE

            ' The returned DTO holds the header, samples, attributes and info cards of a plate
            ' that exists only in the context until the session saves it.
            Return result
        End Function

        ''' <summary>
        '''     Plate Create functionality
        ''' </summary>
        ''' <returns>The created plate entity</returns>
        Private Function CreatePlateRecord(aPlateId As Decimal,
                                           aPlateType As RndvPlt,
                                           aTaskType As String,
                                           aTask As String,
                                           Optional aPreference As PlCreateSc = Nothing) As RndvPl

            ' The default and common values are set first and the plate type values are copied
            ' over them, so a lifecycle configured on the plate type replaces the default
            ' lifecycle from the object cache.
            Dim lPlate As RndvPl = PopulateDefaultAndCommonInformation(aPlateId)
            lPlate = FillPlateWithInformation(lPlate, aPlateType)
            ' The finished entity is added to the context's plate set; the event below is inserted
            ' only after the entity is registered there.
            Session.Context.RndvPl.AddFast(Session.Context, lPlate)

            ' The PlateCreated event records the plate type version the plate was built from as an
            ' extra key.
            InsertEvent(lPlate, EventType.PlateCreated,
                        New CustomKeyValuePair(Of String, Object)("PT_VERSION", lPlate.PT_VERSION))

            Return lPlate
        End Function

        ''' <summary>
        '''     Sets the plate name, load date and other default and common information
        ''' </summary>
        ''' <param name="aPlateId"></param>
        Private Function PopulateDefaultAndCommonInformation(ByVal aPlateId As Decimal) As RndvPl
            ' Defaults are applied before the id and creation fields, so none of the assignments
            ' below can be overwritten by them.
            Dim lPlate As New RndvPl()
            SetPlateDefaultValues(lPlate)
            lPlate.PL = aPlateId
            ' PL_VALUE starts as Nothing and stays so until CreatePlateInternal stores the
            ' generated plate code.
            lPlate.PL_VALUE = Nothing
            ' The creation date uses the client time zone's current time, the same source used for
            ' the reference date when no date is supplied.
            lPlate.CREATION_DATE = TimeZone.ClientTimeZoneNow()
            ' The creating user is the user of the current session.
            lPlate.CREATED_BY = Session.User.UserId

            Return lPlate
        End Function

        ''' <summary>
        ''' Initializes the plate entity with its default values
        ''' </summary>
        Private Sub SetPlateDefaultValues(ByVal aPlate As RndvPl)
            ' The plate defaults come from the cached object settings for ObjectType.Plate: the
            ' default lifecycle and the LOG_HS value.
            Dim lRndvObjects As RndvObjects = Session.Cache.GetRndvObjects(ObjectType.Plate, Session.Context)

            aPlate.LC = lRndvObjects.DEF_LC
            aPlate.LOG_HS = lRndvObjects.LOG_HS

            ' The current version of the default lifecycle is read from the session cache.
            Dim lActiveVersion As Decimal = Session.Cache.GetCurrentLifeCycleVersion(aPlate.LC, Session.Context)
            ' The Decimal is used as a condition, so zero converts to False: LC_VERSION is set
            ' only when the cache returns a non-zero version and is otherwise left unset.
            If lActiveVersion Then aPlate.LC_VERSION = lActiveVersion

            ' Every new plate starts with SS set to this fixed value, whatever its plate type.
            aPlate.SS = 1000000D
            ' New plates start modifiable and active.
            aPlate.ALLOW_MODIFY = AllowModify.Yes
            aPlate.ACTIVE = NullableBool.True
        End Sub

        ''' <summary>
        ''' Add the corresponding values and entities for the Plate
        ''' </summary>
        Private Function FillPlateWithInformation(ByVal aPlate As RndvPl, ByVal aPlateType As RndvPlt) As RndvPl

            ' With no plate type, only the WHAT audit text below is set; CreatePlate guarantees a
            ' type, so on that path the copy always happens.
            If aPlateType IsNot Nothing Then
                ' Copies identity, description, grid size, plate type flags, custom function
                ' references and the three well layouts with their versions from the plate type,
                ' so the plate keeps the layout versions that applied when it was created.
                With aPlate
                    .PT = aPlateType.PT
                    .PT_VERSION = aPlateType.VERSION
                    .DESCRIPTION = aPlateType.DESCRIPTION
                    .PT_SHORT_DESC = aPlateType.SHORT_DESC
                    .ROW_MAX = aPlateType.ROW_MAX
                    .COL_MAX = aPlateType.COL_MAX
                    ' A new plate is always created as not complete.
                    .COMPLETE = NullableBool.False

                    .PL_TP = aPlateType.PL_TP
                    .ALLOW_ANY_IP = aPlateType.ALLOW_ANY_IP
                    .RESULTVALIDATION_CF = aPlateType.RESULTVALIDATION_CF
                    .PLATEHEADER_CF = aPlateType.PLATEHEADER_CF

                    .WELL_ASSIGNMENT_LY = aPlateType.WELL_ASSIGNMENT_LY
                    .WELL_ASSIGNMENT_LY_VERSION = aPlateType.WELL_ASSIGNMENT_LY_VERSION
                    .WELL_DATA_ENTRY_LY = aPlateType.WELL_DATA_ENTRY_LY
                    .WELL_DATA_ENTRY_LY_VERSION = aPlateType.WELL_DATA_ENTRY_LY_VERSION
                    .WELL_VALIDATION_LY = aPlateType.WELL_VALIDATION_LY
                    .WELL_VALIDATION_LY_VERSION = aPlateType.WELL_VALIDATION_LY_VERSION

                    ' When the plate type names its own plate lifecycle, it replaces the default
                    ' lifecycle and LC_VERSION becomes that lifecycle's active version. Inside
                    ' this branch PL_LC is never Nothing, so the If expression always picks PL_LC.
                    If Not aPlateType.PL_LC Is Nothing Then
                        .LC = aPlateType.PL_LC
                        .LC_VERSION =
                            VersionValidator.GetActiveVersion(Of RndvLc)(If(aPlateType.PL_LC, aPlate.LC.Value), -1D)
                    End If
                End With
            End If
            ' The audit text is set for every created plate, with or without a plate type.
            aPlate.WHAT = What.IN044_Plate_created.GetDescription()
            Return aPlate
        End Function

        ''' <summary>
        ''' The well types that receive samples on creation come from the common custom function;
        ''' this class does not decide them itself.
        ''' </summary>
        Private Function GetConfigControlSamples(aPlateType As Decimal, aPlateTypeVersion As Decimal) As List(Of Decimal)
            Dim lFunc = PlateCustomFunctions.TryGetPlateCommonCustomFunction(mPlateCommonCustomFunctionName)
            Return PlateCustomFunctions.TryExecuteGetConfigControlSamplesCustomFunction(lFunc, mPlateCommonCustomFunctionName, aPlateType, aPlateTypeVersion)
        End Function

        ''' <summary>
        ''' Selects the wells of the given plate type version whose well type is in the configured
        ''' list and that have a sample type, a sample type version and an identification. The
        ''' Contains on the in-memory list becomes an IN condition in the query, so an empty list
        ''' gives no wells and the plate is created without samples.
        ''' </summary>
        Private Function GetFreeWells(aPlateTypeID As Decimal, aPlateTypeVersion As Decimal) As List(Of RndvPltWell)
            Dim lConfigControlSamples = GetConfigControlSamples(aPlateTypeID, aPlateTypeVersion)
            Dim lFreeWells = (From x In Session.Context.RndvPltWell
                              Where x.PT = aPlateTypeID AndAlso
                                    lConfigControlSamples.Contains(x.WELL_TP) AndAlso
                                    x.VERSION = aPlateTypeVersion AndAlso
                                    x.ST IsNot Nothing AndAlso
                                    x.ST_VERSION IsNot Nothing AndAlso
                                    x.IDENTIFICATION IsNot Nothing
                              Order By x.IDENTIFICATION
                              Select x).ToList()
            ' The wells come back sorted by IDENTIFICATION, so samples are created and returned in
            ' identification order.
            Return lFreeWells
        End Function

        ''' <summary>
        ''' Wells that share an IDENTIFICATION share one sample: the first such well creates it and
        ''' every later one reuses it. For example, wells A1 and B1 both identified as X get one
        ''' sample, created at A1 and assigned to both wells.
        ''' </summary>
        Private Function CreateAndAssignSamplesToPlate(ByVal aPlate As RndvPl) As IEnumerable(Of SampleFullDTO)
            '''''''''''''''''''''''''''''''''''
            ' get free wells
            Dim lFreeWells = GetFreeWells(aPlate.PT, aPlate.PT_VERSION)
            ' Maps each well identification to the sample already created for it, so that repeated
            ' identifications reuse one sample.
            Dim lSampleIds As New Dictionary(Of Decimal, SampleFullDTO)
            ' to store all the methods that are assigned to the plate
            Dim lMethods As New List(Of RndvScMe)
            ' stores the samples that are created and populates to the UI
            Dim lSamples As New List(Of SampleFullDTO)
            Dim lSampleWithIdentification As SampleFullDTO
            ' Create Sample if not already created
            For Each lFreeWell In lFreeWells
                ' Reset on every well, so a sample found for one identification is never carried
                ' over to the next well.
                lSampleWithIdentification = Nothing
                If lSampleIds.ContainsKey(lFreeWell.IDENTIFICATION) Then
                    lSampleWithIdentification = lSampleIds(lFreeWell.IDENTIFICATION)
                End If
                If lSampleWithIdentification Is Nothing Then
                    ' A new sample is created from the well's sample type and version and recorded
                    ' in both the lookup and the result list, so the result holds each sample once
                    ' even when it fills several wells.
                    lSampleWithIdentification = CreateSample(lFreeWell.ST, lFreeWell.ST_VERSION)
                    lSampleIds.Add(lFreeWell.IDENTIFICATION, lSampleWithIdentification)
                    lSamples.Add(lSampleWithIdentification)
                Else
                    ' A reused sample must match the later well's sample type. For example, if
                    ' identification X first created a sample of type 5 and a later X well
                    ' specifies type 7, creation stops with SampleTypeinPlateMissconfig.
                    If lSampleWithIdentification.TemplateId.HasValue And lFreeWell.ST.HasValue AndAlso lSampleWithIdentification.TemplateId <> lFreeWell.ST Then
                        Throw New BusinessException(String.Format(GetTranslatedException("SampleTypeinPlateMissconfig"), lSampleWithIdentification.TemplateId, lFreeWell.ST))
                    End If
                End If
                '''''''''''''''''''''''''''''''''''''''''''
                '   Add the sample inside the well
                AssignSampleOnPlateCreation(lFreeWell, aPlate.PL, lSampleWithIdentification.ID, lMethods)

            Next
            ' The method-assignment hook runs once, after all wells are filled, and receives every
            ' distinct method collected across the wells.
            CallCustHookForMethodAssignmentOnCreate(aPlate, lMethods)
            ' Only the distinct samples are returned, not one entry per well.
            Return lSamples
        End Function

        ''' <summary>
        ''' Converts the plate type well into a DTO, checks the well and inserts the sample
        ''' assignment, then writes method cells for wells that define a method.
        ''' </summary>
        Private Sub AssignSampleOnPlateCreation(aPlateTypeWell As RndvPltWell, aPlateId As Decimal,
                                                aSampleId As Decimal, aListOfMethods As List(Of RndvScMe))
            Dim lWell = New PlateTypeWellDTO()
            CustomMapper.Map(aPlateTypeWell, lWell)
            AssignSampleWithValidation(aPlateId, lWell, aSampleId)
            ' Fetch the Primary or First Fixed method for the well
            Dim lMethodToAdd = AssignMethodsIfNotRack(aPlateId, aSampleId, lWell, aListOfMethods)
            ' AssignMethodsIfNotRack returns Nothing for a method already collected, so each
            ' method entity appears only once in the list given to the hook.
            If lMethodToAdd IsNot Nothing Then aListOfMethods.Add(lMethodToAdd)
        End Sub

        ''' <summary>
        ''' Creates a Sample with the fetched Sample Type.
        ''' </summary>
        ''' <param name="aSampleType">Sample Type ID.</param>
        ''' <param name="aSampleTypeVersion">Sample Type Version.</param>
        Private Function CreateSample(aSampleType As Decimal?, aSampleTypeVersion As Decimal?) As SampleFullDTO

            ' Sample creation is delegated to the Sample business object with the ManualAssignment
            ' creation page; no extra parameters are passed.
            Dim result As SampleFullDTO = Sample.Create(aSampleType, aSampleTypeVersion, ScCreatePg.ManualAssignment, Nothing)

            ' A sample without an id cannot be placed in a well or referenced by events, so
            ' creation stops here.
            If Not result.ID.HasValue Then
                Throw New BusinessException(String.Format(GetTranslatedException("InvalidSampleTypeID"), result.ID))
            End If

            ' The sample is loaded again from the context by its new id so that a PlSampleCreated
            ' event can be inserted for it.
            Dim lSampleToRead As SampleSequenceRecord = Session.Context.RndvSc.FindFast(Session.Context, result.ID.Value)
            InsertEvent(lSampleToRead, EventType.PlSampleCreated)

            Return result
        End Function

        ''' <summary>
        ''' Checks if a Method is assigned to a well In a non-Rack Plate, and returns it if True. 
        ''' Exactly Assigning now and will insert the record to the database
        ''' </summary>
        ''' <param name="aPlateID">ID of the Plate </param>
        ''' <param name="aSampleId">ID of the Sample </param>
        ''' <param name="aWell"> Well Information whether it has an Assigned Method </param>
        Public Function AssignMethodsIfNotRack(aPlateID As Decimal, aSampleId As Decimal, aWell As PlateTypeWellDTO,
                                               aMethods As List(Of RndvScMe)) As RndvScMe
            ' Only wells with a positive method definition id get method cells. Cells are written
            ' for every such well, even when its method was already collected; only the returned
            ' value is filtered for duplicates.
            If aWell.MethodDefinitionId > 0 Then
                Dim lMethodForWell = GetMethodForWell(aPlateID, aSampleId, aWell)
                AssignMethodsCells(aPlateID, aSampleId, aWell, lMethodForWell)
                ' Contains compares the entity against the methods gathered so far, so a method
                ' used by several wells is returned only the first time.
                If Not aMethods.Contains(lMethodForWell) Then Return lMethodForWell
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Converts the collected methods into customization objects and passes them with the plate
        ''' to the creation variant of the method-assignment hook. The hook must exist even when no
        ''' methods were collected, because resolving it throws CustomFunctionNotFound when it is
        ''' missing.
        ''' </summary>
        Public Sub CallCustHookForMethodAssignmentOnCreate(aPlate As RndvPl, aMethods As List(Of RndvScMe))
            Dim lCustomizationMethods As List(Of RnD.Model.IMethod) = GetMethodEntitiesForCustomization(aPlate.PL, aMethods)
            ' Custom function check for enabling the custom assignment
            Dim lCustomFunction = TryGetPlateMethodAsssignmentCustomFunction()
            TryExecutePlateMethodAssignmentCustomFunction(lCustomFunction, aPlate, lCustomizationMethods, True)
        End Sub
        ''' <summary>
        ''' Each method entity is mapped to a MethodHeaderDTO and wrapped by the session's
        ''' customization object factory; the result list keeps the order of aMethods.
        ''' </summary>
        Private Function GetMethodEntitiesForCustomization(aPlateId As Decimal,
                                                           aMethods As List(Of RndvScMe)) As List(Of RnD.Model.IMethod)
            Dim lMethodCusObjList As New List(Of RnD.Model.IMethod)
            For Each lMethods As RndvScMe In aMethods
                Dim lMethodsDto As New MethodHeaderDTO
                CustomMapper.Map(lMethods, lMethodsDto)
                Dim lMethodsToCustomize As RnD.Model.ICustomizationObject =
                        Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(lMethodsDto)
                lMethodCusObjList.Add(lMethodsToCustomize)
            Next
            Return lMethodCusObjList
        End Function

        ''' <summary>
        ''' Validation runs before the insert, so a failed check throws before any plate-sample row
        ''' is added.
        ''' </summary>
        Public Sub AssignSampleWithValidation(aPlateId As Decimal,
                                              aPlateTypeWell As PlateTypeWellDTO, aSampleId As Decimal)
            ValidationsCheck(aPlateId, aPlateTypeWell, aSampleId)
            AssignSample(aPlateId, aPlateTypeWell, aSampleId)
        End Sub

        ''' <summary>
        ''' Adds the plate-sample row for the well's row, column, well type and fixed position
        ''' without any checks; callers that need the occupancy, bounds and authorization checks
        ''' must go through AssignSampleWithValidation.
        ''' </summary>
        Public Sub AssignSample(aPlateId As Decimal,
                                aPlateTypeWell As PlateTypeWellDTO, aSampleId As Decimal)
            Dim lNewPlScEntity As New RndvPlSc() With {
                .PL = aPlateId,
                .ROWNR = aPlateTypeWell.RowNumber,
                .COLNR = aPlateTypeWell.ColumnNumber,
                .SC = aSampleId,
                .WELL_TP = aPlateTypeWell.WellType,
                .FIXED_POSITION = aPlateTypeWell.FixedPosition
            }

            ' The audit text marks the row as a sample assigned to a plate.
            lNewPlScEntity.WHAT = What.IN045_Sampl_assigned_to_plate.GetDescription()
            Session.Context.RndvPlSc.AddFast(Session.Context, lNewPlScEntity)
        End Sub

        ''' <summary>
        ''' Adds a link from the request to the plate with the next sequence number.
        ''' </summary>
        Public Sub AssignRequest(aPlateId As Decimal, aRequestId As Decimal)
            Dim lSeq As Integer = 0
            ' Request-plate links already tracked in memory for the request are looked at first.
            Dim lPlRq = Session.Context.RndvRqPl.Local.Where(Function(x) x.RQ = aRequestId)
            ' With nothing tracked, the number of links stored for the request is used as the
            ' base. For example, two stored links give SEQ 3; with tracked links whose highest SEQ
            ' is 4, the new link gets SEQ 5.
            If lPlRq.Count = 0 Then
                lSeq = Session.Context.RndvRqPl.Where(Function(x) x.RQ = aRequestId).Count()
            Else
                lSeq = lPlRq.Select(Function(x) x.SEQ).ToList().Max
            End If
            Dim lNewPlRq As RndvRqPl =
                    New RndvRqPl() With {.PL = aPlateId, .RQ = aRequestId, .SEQ = lSeq + 1}
            lNewPlRq.WHAT = What.IN098_Request_assign.GetDescription()
            Session.Context.RndvRqPl.AddFast(Session.Context, lNewPlRq)
        End Sub

        ''' <summary>
        ''' all validations before Assigning sample to Plate
        ''' </summary>
        ''' <param name="aPlateId">ID of the Plate </param>
        ''' <param name="aPlateTypeWell">Plate Type Well </param>
        ''' <param name="aSampleId">ID of the Sample </param>
        Private Sub ValidationsCheck(aPlateId As Decimal?,
                                     aPlateTypeWell As PlateTypeWellDTO, aSampleId As Decimal)
            ' Prefix shared by every message raised in these checks.
            Const lErrAssignToPlate As String = "Cannot assign Sample to Plate"

            ' Get ROWNR Nad COLNR value
            Dim lPlNrNr As Decimal = aPlateTypeWell.RowNumber
            Dim lPlColNr As Decimal = aPlateTypeWell.ColumnNumber

            '''''''''''''''''''''''''''''''''''
            ' Check preconditions.
            CheckPositiveIds(aPlateId, $"{lErrAssignToPlate} without a valid Plate ID.")
            ' Plate id, row number and sample id must each have a value greater than zero; zero or
            ' a missing value throws CurrentValue with the matching message.
            CheckPositiveIds(lPlNrNr, $"{lErrAssignToPlate} without a valid Plate row number.")
            CheckPositiveIds(aSampleId, $"{lErrAssignToPlate} without a valid Sample ID.")
            ' The plate must exist in the context; its ROW_MAX and COL_MAX set the bounds checked
            ' below.
            Dim lPlate = Session.Context.RndvPl.FindFast(Session.Context, aPlateId)

            ' Thrown before the authorization check, so an unknown plate id gives the
            ' missing-plate message rather than an authorization error.
            CheckNotNothing(lPlate, $"{lErrAssignToPlate} without an existing Plate.")

            '''''''''''''''''''''''''''''''''''
            ' Check authorization
            If Not Session.Authorizer.GetPlateAuthorization(aPlateId.Value).IsAuthorized Then
                Throw New BusinessException(String.Format(GetTranslatedException("PlateAuthorization"), lErrAssignToPlate,
                                                          aPlateId))
            End If

            ''''''''''''''''''''''''''''''''''
            ' Check Row and Col numbers are in the Row Max and Col Max
            If lPlate.ROW_MAX < lPlNrNr Then _
                Throw New BusinessException(
                    String.Format(GetTranslatedException("RowNumberPlate"), lErrAssignToPlate, lPlNrNr, lPlate.ROW_MAX,
                                  aPlateId))
            ' The bounds are inclusive: on a plate with COL_MAX 12, column 12 passes and column 13
            ' throws ColNumberPlate, and the row check above works the same way against ROW_MAX.
            If lPlate.COL_MAX < lPlColNr Then _
                Throw New BusinessException(
                    String.Format(GetTranslatedException("ColNumberPlate"), lErrAssignToPlate, lPlColNr,
                                  lPlate.COL_MAX, aPlateId))
            '''''''''''''''''''''''''''''''''''
            ' Check whether the Sample already exists or not
            Dim lSample = Session.Context.RndvSc.FindFast(Session.Context, aSampleId)
            ' The sample must already exist; this method never creates one.
            CheckNotNothing(lSample, $"{lErrAssignToPlate} without an existing Sample.")

            '''''''''''''''''''''''''''''''''''
            ' Check whether the Well is free
            Dim lPlSc As RndvPlSc =
                            Session.Context.RndvPlSc.FindFast(Session.Context, aPlateId, lPlNrNr,
                                                              lPlColNr)

            ' A well already holding a sample at that plate, row and column throws PlateNotEmpty;
            ' wells that share a sample sit at different positions, so they pass this check.
            If lPlSc IsNot Nothing Then _
                Throw New BusinessException(
                    String.Format(GetTranslatedException("PlateNotEmpty"), lErrAssignToPlate, aPlateId, lPlNrNr,
                                  lPlColNr))

        End Sub

        ''' <summary>
        ''' Fetches the Primary Method from the Well and returns it
        ''' </summary>
        ''' <param name="aPlateID">ID of the Plate </param>
        ''' <param name="aSampleId">ID of the Sample </param>
        ''' <param name="aPlateTypeWell"></param>
        Private Function GetMethodForWell(aPlateID As Decimal, aSampleId As Decimal,
                                          aPlateTypeWell As PlateTypeWellDTO) As RndvScMe
            ' The method node is the well's method sequence scaled by one million; for example,
            ' MethodSequence 2 looks for MENODE 2000000 on the sample.
            Dim lMethodNode As Decimal = 1000000D * aPlateTypeWell.MethodSequence
            ' Getting all the method or single method associated with a PlateWell
            Dim lMethods = Session.Context.RndvScMe.Local.Where(Function(x) x.SC = aSampleId AndAlso
                                                                            x.ME = aPlateTypeWell.MethodDefinitionId AndAlso
                                                                            x.MENODE = lMethodNode).ToList()
            ' Methods tracked in memory are searched first, so methods added to the sample in this
            ' session and not yet saved are found; the database is queried only when none are
            ' tracked.
            If lMethods.Count = 0 Then _
                lMethods =
                    Session.Context.RndvScMe.Where(Function(x) x.SC = aSampleId AndAlso x.ME = aPlateTypeWell.MethodDefinitionId _
                                                               AndAlso
                                                               x.MENODE = lMethodNode).ToList()

            ' A well that defines a method the sample does not have stops the operation, with the
            ' definition, node, position and sample in the message.
            If lMethods.Count = 0 _
                Then _
                Throw _
                    New BusinessException(
                        String.Format(GetTranslatedException("PlateWellMethodNotFound"),
                                      aPlateTypeWell.MethodDefinitionId,
                                      lMethodNode,
                                      aPlateTypeWell.RowNumber,
                                      aPlateTypeWell.ColumnNumber, aSampleId))

            ' The first match is used; when more than one matches, a warning is logged and
            ' processing continues instead of failing.
            Dim lMethod As RndvScMe = lMethods.First
            If lMethods.Count <> 1 Then
                Dim lMessage As String =
                        $"The method {lMethod.ME_SHORT_DESC} is assigned multiple times with the same MENODE = {aPlateTypeWell.MethodSequence} for sample {aSampleId}This is consider as a missconfiguration and it will always use the first one"
                Log.Warn(lMessage)
            End If

            Return lMethod
        End Function

        ''' <summary>
        ''' Assigns the Method Cells of the Method of Plate Well
        ''' </summary>
        ''' <param name="aPlateId">  ID of the Plate</param>
        ''' <param name="aSampleId">  ID of the Sample</param>
        ''' <param name="aPlateWell">Plate Type Well</param>
        ''' <param name="aMethodForWell">Details of the Method on the Plate Well</param>
        Friend Sub AssignMethodsCells(aPlateId As Decimal, aSampleId As Decimal,
                                      aPlateWell As PlateTypeWellDTO, aMethodForWell As RndvScMe)

            ' Get matching Method Cells from the Well of the Plate Layout
            Dim lMethodCells As List(Of RndvPltMtCells) =
                    Session.Context.RndvPltMtCells.Where(Function(x) x.PT = aPlateWell.PlateTypeId AndAlso
                                                                    x.VERSION = aPlateWell.PlateTypeVersion AndAlso
                                                                    x.X_COORDINATE = aPlateWell.RowNumber AndAlso
                                                                    x.Y_COORDINATE = aPlateWell.ColumnNumber) _
                        .ToList()
            ' Fetch Specific Cell and Assign with the Method
            For Each lCell As RndvPltMtCells In lMethodCells
                ' Writes one plate-sample-method cell row for each method cell configured on the
                ' plate type at this well, matching X_COORDINATE to the row and Y_COORDINATE to
                ' the column, and copies the method's keys from the sample method. With no cells
                ' configured for the well, nothing is inserted.
                Dim lNewPlScMeCellEntity As New RndvPlScMeCell() With {
                            .PL = aPlateId,
                            .ROWNR = aPlateWell.RowNumber,
                            .COLNR = aPlateWell.ColumnNumber,
                            .SC = aSampleId,
                            .PG = aMethodForWell.PG,
                            .PGNODE = aMethodForWell.PGNODE,
                            .PA = aMethodForWell.PA,
                            .PANODE = aMethodForWell.PANODE,
                            .ME = aMethodForWell.ME,
                            .MENODE = aMethodForWell.MENODE,
                            .CELL = lCell.CELL,
                            .REANALYSIS = If(aMethodForWell.REANALYSIS.HasValue, aMethodForWell.REANALYSIS.Value, 0D)
                    }

                ' Each cell row is added to the context; nothing is saved here.
                Session.Context.RndvPlScMeCell.AddFast(Session.Context, lNewPlScMeCellEntity)
            Next
        End Sub

        ''' <summary>
        ''' The plate type is read from the TemplateId and TemplateVersion of the DTO, which must
        ''' already be mapped from the plate entity, and is passed to the code generator together
        ''' with the reference date.
        ''' </summary>
        Private Function GeneratePlateCode(aContext As PlateFullDTO, aReferenceDate As DateTimeOffset) As String
            Dim lPltType = GetPlateType(aContext.TemplateId, aContext.TemplateVersion)
            Return PlateCodeGenerator.Generate(aContext, lPltType, aReferenceDate)
        End Function

        ''' <summary>
        ''' Both arguments must have values, since they are read through Value. SingleOrDefault
        ''' throws if more than one tracked plate type matches the same id and version.
        ''' </summary>
        Friend Function GetPlateType(aPlateTypeId As Decimal?, aPlateTypeVersion As Decimal?) As RndvPlt
            ' This method can be called before the object is flushed to the database. This is the reason why the
            ' OVA cache cannot be used. Also the method should not retrieve from the database a version of the plate type
            ' other than the one locally stored
            Dim lPlateType =
                    Session.Context.RndvPlt.Local.SingleOrDefault(
                        Function(x) x.PT = aPlateTypeId.Value AndAlso x.VERSION = aPlateTypeVersion.Value)

            If lPlateType Is Nothing Then
                Dim lPlateTypes =
                        Session.Context.ChangeTracker.Entries(Of RndvPlt)() _
                            .Where(
                                Function(x) x.State = EntityState.Added AndAlso x.Entity.PT = aPlateTypeId.Value AndAlso x.Entity.VERSION = aPlateTypeVersion.Value)
                lPlateTypes.Select(Function(x) x.Entity).SingleOrDefault()
            End If

            ' Falls back to the database when no tracked entity was found.
            If lPlateType Is Nothing Then
                lPlateType = Session.Context.RndvPlt.FindFast(Session.Context, aPlateTypeId, aPlateTypeVersion)
            End If

            ' A plate type that cannot be found is logged and then reported as
            ' PlateTypeDescNotFound.
            If lPlateType Is Nothing Then
                Dim lMessage = $"PlateType '{aPlateTypeId}' was not found in the database!"
                Log.ErrorFormat(lMessage)
                Throw New BusinessException(String.Format(GetTranslatedException("PlateTypeDescNotFound"),
                                                          aPlateTypeId))
            End If
            Return lPlateType
        End Function

        ''' <summary>
        ''' Resolves the method-assignment script by name; when it is not available, plate creation
        ''' fails with CustomFunctionNotFound.
        ''' </summary>
        Private Function TryGetPlateMethodAsssignmentCustomFunction() As IPlateMethodAssignment
            Dim lCustomFunction =
                    CustomFunctionResolver.GetCustomFunction(Of IPlateMethodAssignment)(mMethodAssignmentCustomFunctionName)
            If lCustomFunction Is Nothing Then _
                Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"),
                                                           mMethodAssignmentCustomFunctionName))
            Return lCustomFunction
        End Function

        ''' <summary>
        ''' The creation flag chooses which hook entry point runs; both receive the plate code and
        ''' the customization objects.
        ''' </summary>
        Private Sub TryExecutePlateMethodAssignmentCustomFunction(lCustomFunction As IPlateMethodAssignment,
                                                                  lPlate As RndvPl,
                                                                  lMethodEntitiesForCustomization As List(Of RnD.Model.IMethod),
                                                                  Optional aIsCreation As Boolean = False)
            ' Custom function execution
            Try
                ' The stopwatch scope is disposed even when the custom code throws, because it is
                ' held in a Using block.
                Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                    If aIsCreation Then
                        lCustomFunction.EvaluateMethodsAssignedToPlateOnCreation(lPlate.PL_VALUE,
                                                                                 lMethodEntitiesForCustomization)
                    Else
                        lCustomFunction.EvaluateAssignMethodsToPlate(lPlate.PL_VALUE,
                                                                     lMethodEntitiesForCustomization)
                    End If
                End Using
            Catch ex As Exception
                Dim lMessage =
                        $"Custom function invocation '{mMethodAssignmentCustomFunctionName}' of type '{ GetType(IPlateMethodAssignment).Name}' failed!"
                Log.Error(lMessage, ex)
                Throw _
                    New BusinessException(
                        String.Format(GetTranslatedException("CustomFunctionInvocation"),
                                      mMethodAssignmentCustomFunctionName, GetType(IPlateMethodAssignment).Name))
            End Try
        End Sub

        ''' <summary>
        ''' Both the id and the version are required. When TryGetActiveVersion returns a version,
        ''' that one is loaded; otherwise the requested version is used. For example, a request for
        ''' version 2 when the returned version is 3 loads version 3. Nothing is returned if no row
        ''' matches.
        ''' </summary>
        Private Function GetValidatedPlateType(aPlateType As Decimal?, aPlateTypeVersion As Decimal?) As RndvPlt
            Dim lVersion As Decimal
            ' Get the plate type information
            If aPlateType Is Nothing OrElse aPlateTypeVersion Is Nothing Then _
                Throw New BusinessException(GetTranslatedException("PlateRequirements"))

            Dim lPltVersion = VersionValidator.TryGetActiveVersion(Of RndvPlt)(aPlateType.Value, aPlateTypeVersion.Value)
            If lPltVersion IsNot Nothing Then
                lVersion = lPltVersion.Version
            Else
                lVersion = aPlateTypeVersion.Value
            End If

            Dim lTmpPlateType As RndvPlt =
                    Session.Context.RndvPlt.FindFast(Session.Context, aPlateType, lVersion)

            Return lTmpPlateType
        End Function

        ''' <summary>
        ''' True when the plate already has at least one info card from the given info profile; used
        ''' to hide Once-frequency profiles from the selection list.
        ''' </summary>
        Private Function AlreadyExist(ByVal aPlateId As Decimal, ByVal aInfoProfileId As Decimal) As Boolean
            Dim lRndvPlIc = Session.Context.RndvPlIc.Where(Function(x) x.PL = aPlateId AndAlso x.IC = aInfoProfileId).ToList()
            Return lRndvPlIc.Count() > 0
        End Function

        ''' <summary>
        ''' Updates a Plate entity based on latest Dto information
        ''' </summary>
        ''' <param name="aPlateHeaderDTO">
        ''' <see cref="PlateHeaderDTO"/>
        ''' </param>
        ''' <param name="aComparisonResult">
        ''' <see cref="ComparisonResult"/>
        ''' </param>
        Private Sub UpdatePlateRecord(aPlateHeaderDTO As PlateHeaderDTO, aComparisonResult As ComparisonResult)
            ' Builds a header DTO from the stored plate, passes it with the comparison result to
            ' SetObjectDifferenceOnly, and maps that DTO back onto the entity, so only the
            ' compared differences reach the stored plate.
            Dim lPlate = GetPlate(aPlateHeaderDTO.ID)
            Dim lDbPlateHeaderDTO As New PlateHeaderDTO
            CustomMapper.Map(lPlate, lDbPlateHeaderDTO)
            SetObjectDifferenceOnly(aComparisonResult, lDbPlateHeaderDTO)
            CustomMapper.Map(lDbPlateHeaderDTO, lPlate)

            ' An update event is inserted with the plate type version as an extra key after the
            ' audit text is set.
            lPlate.WHAT = What.IN046_Plate_updated.GetDescription()
            InsertEvent(lPlate, EventType.PlateUpdated, New CustomKeyValuePair(Of String, Object)("PT_VERSION", lPlate.PT_VERSION))
            Session.Context.Entry(lPlate).CurrentValues.SetValues(lPlate)
        End Sub

        ''' <summary>
        ''' Looks for the plate in the tracked entities first, then among entities in Added state,
        ''' then in the database, so a plate created in this session can be found before it is
        ''' saved. SingleOrDefault throws if more than one tracked plate has the same id.
        ''' </summary>
        Friend Function GetPlate(aPlateId As Decimal) As RndvPl
            Dim lPlate As RndvPl = Session.Context.RndvPl.Local.SingleOrDefault(Function(x) x.PL = aPlateId)

            If lPlate Is Nothing Then
                Dim lEntityToOfflineSave =
                        Session.Context.ChangeTracker.Entries(Of RndvPl)() _
                            .Where(Function(x) x.State = EntityState.Added AndAlso x.Entity.PL = aPlateId)
                lPlate = lEntityToOfflineSave.Select(Function(x) x.Entity).SingleOrDefault()
            End If

            If lPlate Is Nothing Then lPlate = Session.Context.RndvPl.FindFast(Session.Context, aPlateId)

            ' An unknown plate id always ends in PlateNotFound, so callers never receive Nothing.
            If lPlate Is Nothing Then Throw New BusinessException(GetTranslatedException("PlateNotFound"))

            Return lPlate
        End Function

        ''' <summary>
        ''' Nothing happens when no sample is assigned at the given position. Otherwise the sample
        ''' code, row and column are written into the audit description before the row is removed,
        ''' since they cannot be read from it afterwards.
        ''' </summary>
        Public Sub RemoveSample(aPlateId As Decimal, aRowNr As Decimal, aColNr As Decimal) Implements IPlate.RemoveSample
            Dim lPlSc As RndvPlSc = Session.Context.RndvPlSc.FindFast(Session.Context, aPlateId, aRowNr, aColNr)

            If lPlSc IsNot Nothing Then
                ' The assigned sample must exist, because its SC_VALUE is read without a null
                ' check.
                Dim lSc As SampleSequenceRecord = Session.Context.RndvSc.FindFast(Session.Context, lPlSc.SC)
                lPlSc.WHAT = What.IN051_Sampl_removed_from_plate.GetDescription()
                Dim lCustomKeys As New Dictionary(Of String, Object)
                lCustomKeys.Add("SC_VALUE", lSc.SC_VALUE)
                lCustomKeys.Add("ROWNR", lPlSc.ROWNR)
                lCustomKeys.Add("COLNR", lPlSc.COLNR)

                lPlSc.SetAuditWhatDescription(lPlSc.WHAT, Session, Nothing, lCustomKeys)
                Session.Context.RndvPlSc.RemoveFast(Session.Context, lPlSc)
            End If
        End Sub

        Public Sub RemoveMethodCellsFromPlate(aPlateId As Decimal, aSampleId As Decimal, aRowNr As Decimal,
                                              aColumnNr As Decimal) Implements IPlate.RemoveMethodCellsFromPlate
            ' GetPlate throws for an unknown plate; the plate entity is used as the owner of the
            ' removal events below.
            Dim lCell As RndvPl = GetPlate(aPlateId)

            Dim lRemoveCell = Session.Context.RndvPlScMeCell _
                .Where(
                    Function(lPlSc) lPlSc.PL = aPlateId AndAlso lPlSc.SC = aSampleId AndAlso lPlSc.ROWNR = aRowNr _
                                    AndAlso lPlSc.COLNR = aColumnNr)
            If lRemoveCell IsNot Nothing Then
                ' The matching cells are materialised first, so removing rows does not change the
                ' collection being iterated; one PlateCellRemoved event is written for each cell
                ' before it is removed.
                For Each lCellRow In lRemoveCell.ToList()
                    InsertEvent(lCell, EventType.PlateCellRemoved,
                                New CustomKeyValuePair(Of String, Object)("PL", aPlateId),
                                New CustomKeyValuePair(Of String, Object)("SC", aSampleId),
                                New CustomKeyValuePair(Of String, Object)("PG", lCellRow.PG),
                                New CustomKeyValuePair(Of String, Object)("PGNODE", lCellRow.PGNODE),
                                New CustomKeyValuePair(Of String, Object)("PA", lCellRow.PA),
                                New CustomKeyValuePair(Of String, Object)("SC", lCellRow.SC),
                                New CustomKeyValuePair(Of String, Object)("ME", lCellRow.ME),
                                New CustomKeyValuePair(Of String, Object)("MENODE", lCellRow.MENODE))
                    Session.Context.RndvPlScMeCell.RemoveFast(Session.Context, lCellRow)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Throws a translated PlateAuthorization error naming the operation and plate when the
        ''' session user is not authorized for the plate.
        ''' </summary>
        Friend Sub CheckAuthorization(aPlateId As Decimal, aOperationErrorBaseMessage As String)

            If Not Session.Authorizer.GetPlateAuthorization(aPlateId).IsAuthorized Then _
                Throw New BusinessException(String.Format(GetTranslatedException("PlateAuthorization"),
                                                          aOperationErrorBaseMessage, aPlateId))
        End Sub

        ''' <summary>
        ''' Both a missing value and any value of zero or less fail; for example, 0 throws and 1
        ''' passes.
        ''' </summary>
        Private Sub CheckPositiveIds(ByVal aId As Decimal?, ByVal aErrorMessage As String)
            If aId Is Nothing OrElse aId <= 0 Then _
                Throw New BusinessException(String.Format(GetTranslatedException("CurrentValue"), aErrorMessage, aId))
        End Sub

        ''' <summary>
        ''' Throws the given message untranslated when the object is Nothing.
        ''' </summary>
        Private Sub CheckNotNothing(ByVal aObject As Object, ByVal aErrorMessage As String)
            If aObject Is Nothing Then Throw New BusinessException(aErrorMessage)
        End Sub

#Region "Plate Detail Screen"

        ''' <summary>
        ''' Only the column and row definitions of the plate detail header are copied into a new
        ''' PlateHeader.
        ''' </summary>
        Public Function GetPlateHeadersPlain(aPlateId As Decimal) As IPlateHeader Implements IPlate.GetPlateHeadersPlain
            Dim lPlateHeader As RnD.Model.IPlateHeader = New PlateDetailsReader(Session).GetPlateDetailsHeader(aPlateId)
            Return New PlateHeader() With {.Columns = lPlateHeader.Columns, .Rows = lPlateHeader.Rows}
        End Function

#End Region

        ''' <summary>
        ''' With no plate id, an empty list is returned. Otherwise the saved plate-sample rows come
        ''' first, followed by rows in Added state in the change tracker, so samples assigned in
        ''' this session but not yet saved are included.
        ''' </summary>
        Public Function GetSamples(aPlateId As Decimal?) As IEnumerable(Of Decimal) Implements IPlate.GetSamples
            Dim lSamples As IEnumerable(Of Decimal)
            If Not aPlateId.HasValue Then
                lSamples = New List(Of Decimal)()
            Else
                Dim lSampleIds = Session.Context.RndvPlSc.Where(Function(lRndvPlSc) lRndvPlSc.PL = aPlateId.Value AndAlso
                                                                                    lRndvPlSc.SC.HasValue).[Select](
                    Function(x) x.SC.Value).ToList()
                Dim newEntities = Session.Context.ChangeTracker.Entries(Of RndvPlSc)() _
                    .Where(Function(x) x.State = EntityState.Added AndAlso x.Entity.PL = aPlateId.Value AndAlso
                                       x.Entity.SC.HasValue) _
                    .Select(Function(x) x.Entity.SC.Value)
                lSampleIds.AddRange(newEntities)
                lSamples = lSampleIds
            End If


            Return lSamples
        End Function

        ''' <summary>
        ''' Maps the plate header into a full DTO but leaves InfoCards as an empty list; attributes,
        ''' access rights and layout descriptions are loaded, and info cards must be fetched
        ''' separately.
        ''' </summary>
        Public Function GetInfoDetailsLazy(ByVal aPlateId As Decimal) As PlateFullDTO Implements IPlate.GetInfoDetailsLazy

            Dim lResult As PlateFullDTO = AutoMapper.Mapper.Map(Of PlateHeaderDTO, PlateFullDTO)(GetHeader(aPlateId))

            If lResult IsNot Nothing Then
                lResult.InfoCards = New List(Of InfoCardFullDTO)()

                lResult.Attributes = Attributes.GetHeaders(aPlateId)

                lResult.AccessRights = AccessRights.GetHeaders(aPlateId)

                GetLayoutDescriptions(lResult)

            End If

            ' Runs even when lResult is Nothing, so the mapped header must not be Nothing at this
            ' point.
            lResult = AppendAdditionalPlateAttributes(lResult)

            Return lResult
        End Function

        ''' <summary>
        ''' For each of the three well layouts, the active version is resolved and that layout row
        ''' is read; a layout with no row at that version gets an empty short description instead of
        ''' Nothing.
        ''' </summary>
        Public Sub GetLayoutDescriptions(ByVal aResult As PlateFullDTO)
            Dim lVersionValidator = New ObjectVersionValidator(Session)
            Dim lWellAssignmentVersion As Decimal = lVersionValidator.GetActiveVersion(Of RndvLy)(aResult.WellAssignmentLayoutId, -1D)
            Dim lWellDataEntryVersion As Decimal = lVersionValidator.GetActiveVersion(Of RndvLy)(aResult.WellDataEntryLayoutId, -1D)
            Dim lWellValidationVersion As Decimal = lVersionValidator.GetActiveVersion(Of RndvLy)(aResult.WellValidationLayoutId, -1D)

            ' Get layout descriptions
            Dim lWellAssignmentLayout = Session.Context.RndvLy _
                                                .Where(
                                                    Function(x) x.LY = aResult.WellAssignmentLayoutId AndAlso
                                                                x.VERSION = lWellAssignmentVersion).FirstOrDefault()
            Dim lWellDataEntryLayout = Session.Context.RndvLy _
                                                .Where(
                                                    Function(x) x.LY = aResult.WellDataEntryLayoutId AndAlso
                                                                x.VERSION = lWellDataEntryVersion).FirstOrDefault()
            Dim lWellValidationLayout = Session.Context.RndvLy _
                                                .Where(
                                                    Function(x) x.LY = aResult.WellValidationLayoutId AndAlso
                                                                x.VERSION = lWellValidationVersion).FirstOrDefault()
            aResult.WellAssignmentLayoutShortDesc = If(lWellAssignmentLayout IsNot Nothing, lWellAssignmentLayout.SHORT_DESC, String.Empty)
            aResult.WellDataEntryLayoutShortDesc = If(lWellDataEntryLayout IsNot Nothing, lWellDataEntryLayout.SHORT_DESC, String.Empty)
            aResult.WellValidationLayoutShortDesc = If(lWellValidationLayout IsNot Nothing, lWellValidationLayout.SHORT_DESC, String.Empty)
        End Sub

        ''' <summary>
        ''' aPlateId must have a value, since Value is read at once; unlike GetInfoDetailsLazy, this
        ''' loads the info cards as well.
        ''' </summary>
        Public Function GetFull(aPlateId As Decimal?) As PlateFullDTO Implements IPlate.GetFull
            Dim result As New PlateFullDTO

            Dim lPlate As RndvPl = GetPlate(aPlateId.Value)

            CustomMapper.Map(lPlate, result)

            ' Load additional UserNames
            Dim lUserNameLoader = New UserNameLoader(Session)
            lUserNameLoader.Load(result)

            If result IsNot Nothing Then
                result.Attributes = Attributes.GetHeaders(aPlateId).ToList()
                result.InfoCards = InfoCards.GetAll(aPlateId)

                result.AccessRights = AccessRights.GetHeaders(aPlateId)

                GetLayoutDescriptions(result)
            End If

            ' Adds the plate id attribute setting and the worklist task id after the attributes
            ' are loaded, since the task id is read from them.
            result = AppendAdditionalPlateAttributes(result)
            Return result
        End Function

        ''' <summary>
        ''' Reads the PlateIdAttribute setting from the system table and throws when it is not
        ''' defined. The worklist task id is the value of the attribute whose short description is
        ''' PlateMeListTaskId, or Nothing when the plate has no such attribute. Attributes must not
        ''' be Nothing, as Where is called on it.
        ''' </summary>
        Private Function AppendAdditionalPlateAttributes(ByVal lResult As PlateFullDTO) As PlateFullDTO
            Dim lPlateIdAttribute As String = Session.Context.RndvSystem _
                .Where(Function(lRndvSystem) lRndvSystem.SETTING_NAME = "PlateIdAttribute") _
                .Select(Function(lRndvSystem) lRndvSystem.SETTING_VALUE).FirstOrDefault()

            If lPlateIdAttribute Is Nothing Then Throw New BusinessException(GetTranslatedException("PlateIdAttributeNotDefinedInSystemTable"))

            Dim lPMTaskIdAttr As AttributeDTO = lResult.Attributes.Where(Function(x) x.ShortDescription = mPlateMeListTaskIdAttribute).FirstOrDefault()
            Dim lPMTaskId As String = If(lPMTaskIdAttr IsNot Nothing, lPMTaskIdAttr.Value, Nothing)
            lResult.PlateIdAttribute = lPlateIdAttribute
            lResult.PlateWorklistTaskId = lPMTaskId

            Return lResult
        End Function

        ''' <summary>
        ''' Maps the plate entity into a header DTO and fills in the user names referenced by it.
        ''' </summary>
        Public Function GetHeader(aPlateId As Decimal) As PlateHeaderDTO Implements IPlate.GetHeader
            Dim lPlate As RndvPl = GetPlate(aPlateId)

            Dim lResult As New PlateHeaderDTO
            CustomMapper.Map(lPlate, lResult)

            ' Load additional UserNames
            Dim lUserNameLoader = New UserNameLoader(Session)
            lUserNameLoader.Load(lResult)
            Return lResult
        End Function

        ''' <summary>
        ''' Lists the info profiles configured on the plate's type and version that can still be
        ''' added: Manual profiles always, Once profiles only while the plate has no card from them.
        ''' A profile configured more than once is listed once.
        ''' </summary>
        Public Function GetConfiguredInfoProfiles(aID As Decimal, Optional aVersion As Decimal = 0) As List(Of InfoProfileHeaderDTO) Implements IPlate.GetConfiguredInfoProfiles
            Dim lPlate = GetPlate(aID)

            ' Getting the list of info profiles
            Dim lRndvPltIpList = Session.Context.RndvPltIp.Where(Function(x) x.PT = lPlate.PT.Value AndAlso x.VERSION = lPlate.PT_VERSION.Value).ToList()
            Dim lInfoProfiles As New List(Of InfoProfileHeaderDTO)

            For Each lIp As RndvPltIp In lRndvPltIpList
                ' For example, a Once profile whose card already exists on the plate is left out,
                ' while a Manual profile is offered again each time.
                If lIp.FREQ_TP = FrequencyType.Manual Or (lIp.FREQ_TP = FrequencyType.Once And Not AlreadyExist(aID, lIp.IP)) Then
                    If Not lInfoProfiles.Where(Function(x) x.ID.Value = lIp.IP).Any() Then
                        Dim lInfoProfile As RndvIp
                        ' The info profile entity is reached through the navigable wrapper around
                        ' the plate type configuration row.
                        lInfoProfile = (New NavigableRndvPltIp(Session, lIp, True)).RndvIp
                        Dim lInfoProfileToAdd As New InfoProfileHeaderDTO
                        CustomMapper.Map(lInfoProfile, lInfoProfileToAdd)
                        lInfoProfiles.Add(lInfoProfileToAdd)
                    End If
                End If
            Next

            Return lInfoProfiles
        End Function

        ''' <summary>
        ''' The initializer parameters carry the plate id and, as short description, the plate's
        ''' DESCRIPTION; info card creation is left entirely to the info card sub-object.
        ''' </summary>
        Public Function AddInfoCards(aInfoProfiles As List(Of GenericDTOKeys), aId As Decimal, Optional aVersion As Decimal = 0) As AssignInfoCardResponseDTO Implements IPlate.AddInfoCards
            Dim lInitData = New InitializerStub
            Dim lPlate = GetPlate(aId)
            lInitData.PlateId = aId
            lInitData.ShortDescription = lPlate.DESCRIPTION
            Return InfoCards.CreateInfoCards(aInfoProfiles, lInitData)
        End Function

        ''' <summary>
        ''' Deletion is left to the plate info card sub-object.
        ''' </summary>
        Public Sub DeleteInfoCard(aInfoCard As InfoCardHeaderDTO) Implements IPlate.DeleteInfoCard
            InfoCards.DeleteInfoCard(aInfoCard)
        End Sub

        ''' <summary>
        ''' The plate must exist, the user must be authorized, and the sample must exist; the
        ''' removal itself is done by the remove-sample custom function, and this method only sets
        ''' the audit text and records a PlateSampleRemoved event with the plate and sample ids.
        ''' </summary>
        Public Sub RemoveSampleFromPlate(aPlateId As Decimal, aSampleId As Decimal) Implements IPlate.RemoveSampleFromPlate
            Dim lPlate As RndvPl = GetPlate(aPlateId)
            CheckAuthorization(aPlateId, "Cannot remove Sample from Plate")
            Dim lSample = Session.Context.RndvSc.Where(Function(lSc) lSc.SC = aSampleId)
            If lSample.Count = 0 Then _
                    Throw _
                        New BusinessException(GetTranslatedException("SampleNotFound")
                                              )
            Dim lCustomFunctionName As String = mRemoveSampleCustomFunctionName
            Dim lCustomFunction = PlateCustomFunctions.TryGetRemoveSampleCustomFunction(lCustomFunctionName)
            PlateCustomFunctions.TryExecutePlateSampleRemoveCustomFunction(lCustomFunction, lPlate, aSampleId, lCustomFunctionName)
            lPlate.WHAT = What.IN051_Sampl_removed_from_plate.GetDescription()
            InsertEvent(lPlate, EventType.PlateSampleRemoved, New CustomKeyValuePair(Of String, Object)("PL", lPlate.PL),
                        New CustomKeyValuePair(Of String, Object)("SC", aSampleId))
        End Sub

        ''' <summary>
        '''     Update the standard Plate properties like Name, Owner, ...
        ''' </summary>
        ''' <param name="aNewPlate"></param>
        ''' <param name="aOldPlate"></param>
        Friend Sub UpdatePlateStandardProperties(ByVal aNewPlate As PlateFullDTO, ByVal aOldPlate As PlateFullDTO) Implements IPlate.UpdatePlateStandardProperties
            ' The new DTO is mapped to a stub only to get the plate id for the authorization
            ' check; an unauthorized user gets the authorizer's own message.
            Dim lPlate As New PlateStub
            CustomMapper.Map(aNewPlate, lPlate)
            Dim lAuthorization As ObjectAuthorization = Session.Authorizer.GetPlateAuthorization(lPlate.PlateId)
            If Not lAuthorization.IsAuthorized Then
                Throw New BusinessException(lAuthorization.AuthorizationResultMessage)
            End If

            'Compare old and new object to generate a ComparisonResult
            Dim lComparisonResult As ComparisonResult =
                CompareObjectsUtils.GetObjectComparer(GetType(PlateFullDTO)).Compare(aNewPlate, aOldPlate)

            'Check if differences exist
            If lComparisonResult.Differences.Any Then
                ' The record is written only when the comparer finds differences, so an unchanged
                ' DTO inserts no update event.
                UpdatePlateRecord(aNewPlate, lComparisonResult)
            End If
        End Sub

        ''' <summary>
        '''     Executes the Update of Plate related data, following the next order:
        '''     1. Standard Plate Properties.
        '''     2. Plate Attributes.
        '''     3. Plate Access Rights.
        '''     4. Plate Info Cards.
        ''' </summary>
        ''' <param name="aNewPlate"></param>
        ''' <param name="aOldPlate"></param>
        Public Sub UpdatePlate(ByVal aNewPlate As PlateFullDTO, ByVal aOldPlate As PlateFullDTO) Implements IPlate.UpdatePlate
            'Update standard Plate properties
            UpdatePlateStandardProperties(aNewPlate, aOldPlate)

            'Update Attributes
            Attributes.UpdateAttributes(aNewPlate, aOldPlate)

            'Update Access Rights
            AccessRights.UpdateAccessRights(aNewPlate, aOldPlate)

            'Update Info Cards
            If Me.CheckAndSetNestedProperty(Of InfoCardFullDTO)(aNewPlate.InfoCards, aOldPlate.InfoCards) Then
                ' Info cards are updated only when at least one side has a collection.
                If Not (aNewPlate.InfoCards Is Nothing AndAlso aOldPlate.InfoCards Is Nothing) Then
                    InfoCards.UpdateInfoCards(aNewPlate.InfoCards.ToList(), aOldPlate.InfoCards.ToList(), aNewPlate.ID, aNewPlate)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reads the plate detail header and converts it into the grid header format.
        ''' </summary>
        Public Function GetPlateDetailsHeaders(aPlateId As Decimal) As RnDSuiteMatrixHeaderDTO Implements IPlate.GetPlateDetailsHeaders
            Dim lDal As PlateDetailsReader = New PlateDetailsReader(Session)
            Dim lPlateHeader As RnD.Model.IPlateHeader = lDal.GetPlateDetailsHeader(aPlateId)
            Dim lHeaderSource As PlateDetailsHeaderSource = New PlateDetailsHeaderSource()
            Return lHeaderSource.PopulateHeader(lPlateHeader)
        End Function

        ''' <summary>
        ''' The well layout definition for the given layout is read first, because the plate detail
        ''' data query is built from it.
        ''' </summary>
        Public Function GetPlateDetailsData(aPlateId As Decimal, aWellLayoutID As Decimal) As PlateDetailsDataDTO Implements IPlate.GetPlateDetailsData
            Dim lDal As PlateDetailsReader = New PlateDetailsReader(Session)
            Dim lDefinition As PlateWellLayoutDefinition = lDal.GetPlateWellLayoutDefinition(aPlateId, aWellLayoutID)
            Return lDal.GetPlateDetailsData(aPlateId, lDefinition)
        End Function

#Region "Sub-Objects"

        '''<summary>holds a reference to the SampleMethodCells Instance.</summary>
        Private mMethodCells As RnD.BusinessLayer.EF.Sample.SampleMethodCells

        ''' <summary>
        ''' holds a reference to the time zone helper.
        ''' </summary>
        Private mTimeZone As EF.Timezone.TimeZone

        ''' <summary>
        ''' Lazily created on first access with the shared Session, like the other sub-object
        ''' properties below.
        ''' </summary>
        Private ReadOnly Property MethodCells() As RnD.BusinessLayer.EF.Sample.SampleMethodCells
            Get
                If mMethodCells Is Nothing Then mMethodCells = New RnD.BusinessLayer.EF.Sample.SampleMethodCells(Session)
                Return mMethodCells
            End Get
        End Property

        ''' <summary>
        ''' Gives the client-time-zone clock used for creation dates and for the default reference
        ''' date of plate codes.
        ''' </summary>
        Private ReadOnly Property TimeZone() As EF.Timezone.TimeZone
            Get
                If mTimeZone Is Nothing Then mTimeZone = New EF.Timezone.TimeZone(Session)
                Return mTimeZone
            End Get
        End Property

        Private mPlateCodeGenerator As PlateCodeGenerator

        ''' <summary>
        ''' The code generator is created once per plate object and reused for every plate code
        ''' generated by it.
        ''' </summary>
        Private ReadOnly Property PlateCodeGenerator() As PlateCodeGenerator
            Get
                If mPlateCodeGenerator Is Nothing Then mPlateCodeGenerator = New PlateCodeGenerator(Session)
                Return mPlateCodeGenerator
            End Get
        End Property

        '''<summary>holds a reference to an instance of this sub-object.</summary>
        Private mPlateInfoCards As PlateInfoCards
        ''' <summary>
        ''' The info card sub-object is shared by creation, reading, update and deletion, so context
        ''' resolvers set during creation stay attached to this instance.
        ''' </summary>
        Private ReadOnly Property InfoCards() As PlateInfoCards
            Get
                If mPlateInfoCards Is Nothing Then mPlateInfoCards = New PlateInfoCards(Session)
                Return mPlateInfoCards
            End Get
        End Property

        '''<summary>holds a reference to an instance of this sub-object.</summary>
        Private mPlateAccessRights As PlateAccessRights

        Private ReadOnly Property AccessRights() As PlateAccessRights
            Get
                If mPlateAccessRights Is Nothing Then mPlateAccessRights = New PlateAccessRights(Session)
                Return mPlateAccessRights
            End Get
        End Property

        '''<summary>holds a reference to an instance of this sub-object.</summary>
        Private mPlateAttributes As PlateAttributes
        Private ReadOnly Property Attributes() As PlateAttributes
            Get
                If mPlateAttributes Is Nothing Then mPlateAttributes = New PlateAttributes(Session)
                Return mPlateAttributes
            End Get
        End Property

        '''<summary>holds a reference to an instance of this sub-object.</summary>
        Private mEquipment As EF.Equipment.Equipment
        Private ReadOnly Property Equipment() As EF.Equipment.Equipment
            Get
                If mEquipment Is Nothing Then mEquipment = New EF.Equipment.Equipment(Session)
                Return mEquipment
            End Get
        End Property

        ''' <summary>
        ''' Unlike the other sub-objects, this one is created while the plate object is being
        ''' constructed. VB runs instance field initializers after the base constructor, so Session
        ''' is already set when it is used here.
        ''' </summary>
        Private mMethodSheetEvaluator As EF.MethodDefinition.MethodSheetEvaluator =
                New EF.MethodDefinition.MethodSheetEvaluator(Session)

        ''' <summary>
        ''' holds a reference to the object value list in order to retrieve possible values of a method cell
        ''' </summary>
        Private mValueList As EF.MethodDefinition.MethodCellValueList

        Private ReadOnly Property ValueList As EF.MethodDefinition.MethodCellValueList
            Get
                If mValueList Is Nothing Then mValueList = New EF.MethodDefinition.MethodCellValueList(Session)
                Return mValueList
            End Get
        End Property

#End Region


#Region "Properties"

        ''' <summary>
        ''' The RndvScMe and RndvScMeCell column names are read through lambda expressions once per
        ''' plate object, so renaming a property changes these strings with it.
        ''' </summary>
        Private mRndvScMePGPropertyName As String =
            RnD.Common.Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x As RndvScMe) x.PG)

        Private mRndvScMePGNODEPropertyName As String =
            RnD.Common.Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x As RndvScMe) x.PGNODE)

        Private mRndvScMePAPropertyName As String =
            RnD.Common.Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x As RndvScMe) x.PA)

        Private mRndvScMePANODEPropertyName As String =
            RnD.Common.Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x As RndvScMe) x.PANODE)

        Private mRndvScMeMEPropertyName As String =
            RnD.Common.Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x As RndvScMe) x.ME)

        Private mRndvScMeMENODEPropertyName As String =
            RnD.Common.Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x As RndvScMe) x.MENODE)

        Private mRndvScMeCellCELLPropertyName As String =
            RnD.Common.Utils.GetPropertyName(Of RndvScMeCell, Decimal)(Function(x As RndvScMeCell) x.CELL)

#End Region
    End Class
End Namespace
