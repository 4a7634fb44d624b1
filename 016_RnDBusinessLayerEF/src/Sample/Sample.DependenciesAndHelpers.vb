' This part of the Sample business object supplies its collaborators and the helpers it uses while
' creating samples. Each collaborator is built from the shared Session the first time it is read,
' then cached in a private field. GenerateSampleCode keeps an existing SC_VALUE; without one, it
' builds a code through the request-based generator when a request id is given, or through the
' plain sample generator otherwise. SetSampleDefaultValues fills lifecycle, history and state
' defaults from the cached sample-type definition, and GetValidatedSampleType resolves a sample
' type at its active version. SampleSubSampleHandler is the only dependency not created here, so
' it returns Nothing until a caller assigns it.
#Region "Imports"

Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Sample
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Common.Enums.Workflows

#End Region

Namespace Sample
    Partial Public Class Sample
        Inherits BusinessObject
        Implements ISample

#Region "Private members"

        ''' <summary>
        ''' Backing fields for the lazy properties below; each stays Nothing until its property is
        ''' first read, and that one instance is then reused for the life of this Sample.
        ''' </summary>
        Private mSampleAccessRights As SampleAccessRights
        Private mTimeZone As Timezone.TimeZone
        Private mRequest As Request.Request
        Private mRequestChildElementCodeGenerator As Request.RequestChildElementCodeGenerator
        Private mSampleCodeGenerator As SampleCodeGenerator
        Private mSampleParameterGroups As SampleParameterGroups
        Private mContextKeys As ContextKeys.ContextKey
        Private mSampleType As SampleType.SampleType
        Private mSopDocumentAssigner As SampleType.SampleTypeSOPDocument
        Private mHistoryManager As History.HistoryManager
        Private mHistory As History.History
        Private mSamples As Samples
        Private mSampleTypes As SampleType.SampleTypes
        Private mSampleSubSampleHandler As SampleSubSampleHandler
        Private mSampleChildElementCodeGenerator As Request.SampleChildElementCodeGenerator
        Private mSampleInfoCards As SampleInfoCards

        ''' <summary>
        ''' Built on first read with the current Session; every later read returns the same instance
        ''' instead of building a new one.
        ''' </summary>
        Private ReadOnly Property AccessRights As SampleAccessRights
            Get
                If mSampleAccessRights Is Nothing Then
                    mSampleAccessRights = New SampleAccessRights(Session)
                End If
                Return mSampleAccessRights
            End Get
        End Property

        Private ReadOnly Property TimeZone As Timezone.TimeZone
            Get
                If mTimeZone Is Nothing Then
                    mTimeZone = New Timezone.TimeZone(Session)
                End If
                Return mTimeZone
            End Get
        End Property
        Private ReadOnly Property Request As Request.Request
            Get
                If mRequest Is Nothing Then
                    mRequest = New Request.Request(Session)
                End If
                Return mRequest
            End Get
        End Property
        Private ReadOnly Property RequestChildElementCodeGenerator As Request.RequestChildElementCodeGenerator
            Get
                If mRequestChildElementCodeGenerator Is Nothing Then
                    mRequestChildElementCodeGenerator = New Request.RequestChildElementCodeGenerator(Session)
                End If
                Return mRequestChildElementCodeGenerator
            End Get
        End Property
        Private ReadOnly Property SampleCodeGenerator As SampleCodeGenerator
            Get
                If mSampleCodeGenerator Is Nothing Then
                    mSampleCodeGenerator = New SampleCodeGenerator(Session)
                End If
                Return mSampleCodeGenerator
            End Get
        End Property
        ''' <summary>
        ''' The short description of the sample gets generated, unless the sample already has one.
        ''' </summary>
        ''' <param name="aRequestId">optional parameter, if sample child element is in request context</param>
        Private Function GenerateSampleCode(ByVal aSample As SampleSequenceRecord, ByVal aSampleType As SampleTypeRecord,
                                            ByVal aRequestId As Decimal?, ByVal aReferenceDate As DateTimeOffset) As String
            Log.InfoFormat("The ShortDescription for the SampleId = '{0}' is not specified, will be generated",
                           aSample.SC)

            Dim lSampleCode As String
            ' A non-empty SC_VALUE is returned unchanged, so neither generator runs for a sample
            ' that already carries a code.
            If String.IsNullOrEmpty(aSample.SC_VALUE) Then
                If aRequestId.HasValue Then
                    ' The query is only composed here; Min and FirstOrDefault below each run it
                    ' against the database.
                    Dim lRequestSamples = From x In Session.Context.RndvRqSc
                                          Where x.RQ = aRequestId.Value

                    ' If no samples are linked to the request, Min over an empty set of
                    ' non-nullable values throws, so the InconsistencyException below is not
                    ' reached in that case.
                    Dim lMinSampleCodeSeq As Decimal = lRequestSamples.Min(Function(x) x.SEQ)

                    ' Picks the link row with the lowest SEQ and follows it to its request record;
                    ' for SEQ values 3, 1 and 2, the row with 1 is used.
                    Dim lRndvScSc = lRequestSamples.FirstOrDefault(Function(x) x.SEQ = lMinSampleCodeSeq).RndvRq

                    If lRndvScSc Is Nothing Then
                        Throw New InconsistencyException(
                            String.Format(GetTranslatedException("RequestDescNotFound"), aRequestId))
                    End If

                    ' The template is loaded at the exact RT_VERSION stored on the request record,
                    ' not at a current version.
                    Dim lRndvRt As RequestTemplateRecord = Session.Context.RndvRt.FindFast(Session.Context, lRndvScSc.RT,
                                                                            lRndvScSc.RT_VERSION)
                    ' The full request header is loaded first, and the request record's fields are
                    ' then mapped onto it, so the generator sees both.
                    Dim lRequestHeader = Request.GetFull(lRndvScSc.RQ)
                    CustomMapper.Map(lRndvScSc, lRequestHeader)

                    Dim lSample = New SampleFullDTO
                    CustomMapper.Map(aSample, lSample)
                    ' In request context the code can depend on the request header and template as
                    ' well as on the sample, sample type and reference date.
                    lSampleCode = RequestChildElementCodeGenerator.Generate(lRequestHeader, lRndvRt, lSample,
                                                                            aSampleType, aReferenceDate)
                Else

                    ' Without a request, only the sample, its type and the reference date drive
                    ' the generated code.
                    Dim lSampleArg = New SampleFullDTO
                    CustomMapper.Map(aSample, lSampleArg)
                    lSampleCode = SampleCodeGenerator.Generate(lSampleArg, aSampleType, aReferenceDate)
                End If
            Else
                lSampleCode = aSample.SC_VALUE
            End If
            Return lSampleCode
        End Function

        ''' <summary>
        ''' Fills defaults on a new sample record. A caller-supplied LC is kept, but LOG_HS,
        ''' LC_VERSION, ACTIVE, SS and ALLOW_MODIFY are always overwritten.
        ''' </summary>
        Private Sub SetSampleDefaultValues(ByVal aSample As SampleSequenceRecord)

            ' The cached definition for ObjectType.SampleType supplies both the default lifecycle
            ' and the history flag.
            Dim lObjectDef = Session.Cache.GetRndvObjects(ObjectType.SampleType, Session.Context)

            If aSample.LC Is Nothing Then
                aSample.LC = lObjectDef.DEF_LC
            End If

            ' LOG_HS is copied even when the caller set it, so the definition always decides
            ' whether history is logged.
            aSample.LOG_HS = lObjectDef.LOG_HS

            ' This must run after LC is settled, because the version looked up is the current one
            ' of whichever lifecycle the sample ended up with; any LC_VERSION the caller set is
            ' replaced.
            Dim lVersion = Session.Cache.GetCurrentLifeCycleVersion(aSample.LC, Session.Context)
            aSample.LC_VERSION = lVersion

            aSample.ACTIVE = NullableBool.False
            '' Set default Sample sequence to 1000000 as default
            aSample.SS = 1000000
            aSample.ALLOW_MODIFY = AllowModify.Yes

        End Sub

        ''' <summary>
        ''' Both id and version are required; a missing one raises a BusinessException before any
        ''' lookup.
        ''' </summary>
        Private Function GetValidatedSampleType(ByVal aSampleTypeId As Decimal?,
                                                ByVal aSampleTypeVersion As Decimal?) As SampleTypeRecord
            If Not aSampleTypeId.HasValue OrElse Not aSampleTypeVersion.HasValue Then
                Throw New BusinessException(GetTranslatedException("SampleTypeRequiredInfo"))
            End If

            ' The record is fetched at the version VersionValidator returns for this id and
            ' version, which need not be the version the caller passed.
            Dim lSampleTypeVersion = VersionValidator.GetActiveVersion(Of SampleTypeRecord)(aSampleTypeId.Value, aSampleTypeVersion.Value)

            Dim lSampleType = Session.Context.RndvSt.FindFast(Session.Context, aSampleTypeId, lSampleTypeVersion)

            Return lSampleType
        End Function

        ''' <summary>
        ''' True when at least one link row joins this sample to the info card id; duplicates still
        ''' give True. The matching rows are loaded into a list before counting.
        ''' </summary>
        Private Function AlreadyExist(ByVal aSampleID As Decimal, aInfoProfileId As Decimal) As Boolean
            Return (From x In Session.Context.RndvScIc
                    Where x.SC = aSampleID AndAlso
                        x.IC = aInfoProfileId).ToList.Count > 0
        End Function

#End Region

#Region "Lazy loaded dependencies"

        ''' <summary>
        ''' Same lazy pattern as above: created on first read with Session, then cached.
        ''' </summary>
        Private ReadOnly Property ParameterGroups As SampleParameterGroups
            Get
                If mSampleParameterGroups Is Nothing Then
                    mSampleParameterGroups = New SampleParameterGroups(Session)
                End If
                Return mSampleParameterGroups
            End Get
        End Property

        Private ReadOnly Property ContextKeys As ContextKeys.ContextKey
            Get
                If mContextKeys Is Nothing Then
                    mContextKeys = New ContextKeys.ContextKey(Session)
                End If
                Return mContextKeys
            End Get
        End Property

        Private ReadOnly Property SampleType As SampleType.SampleType
            Get
                If mSampleType Is Nothing Then
                    mSampleType = New SampleType.SampleType(Session)
                End If
                Return mSampleType
            End Get
        End Property

        ''' <summary>
        ''' The return type is written with its full namespace, while the field and constructor use
        ''' the shorter SampleType path; both name the same SOP document type.
        ''' </summary>
        Private ReadOnly Property SopDocumentAssigner As RnD.BusinessLayer.EF.SampleType.SampleTypeSOPDocument
            Get
                If mSopDocumentAssigner Is Nothing Then
                    mSopDocumentAssigner = New SampleType.SampleTypeSOPDocument(Session)
                End If
                Return mSopDocumentAssigner
            End Get
        End Property
        ''' <summary>
        ''' The history manager is cached separately from HistoryObject below; each is built
        ''' independently on first use.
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
        ''' Public, unlike the other lazy dependencies, so outside code reads the same cached
        ''' History instance this Sample uses.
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
        ''' Collection-level sample object, created once per Sample instance on first read.
        ''' </summary>
        Private ReadOnly Property Samples As Samples
            Get
                If mSamples Is Nothing Then
                    mSamples = New Samples(Session)
                End If
                Return mSamples
            End Get
        End Property

        Private ReadOnly Property SampleTypes As SampleType.SampleTypes
            Get
                If mSampleTypes Is Nothing Then
                    mSampleTypes = New SampleType.SampleTypes(Session)
                End If
                Return mSampleTypes
            End Get
        End Property

        ''' <summary>
        ''' Not lazily created: the getter returns whatever was last assigned, and Nothing if no
        ''' caller has set it yet.
        ''' </summary>
        Public Property SampleSubSampleHandler As SampleSubSampleHandler
            Get
                Return mSampleSubSampleHandler
            End Get
            Set(value As SampleSubSampleHandler)
                mSampleSubSampleHandler = value
            End Set
        End Property

        ''' <summary>
        ''' Code generator for sample child elements, cached after first use like the request-based
        ''' generator above.
        ''' </summary>
        Private ReadOnly Property SampleChildElementCodeGenerator As Request.SampleChildElementCodeGenerator
            Get
                If mSampleChildElementCodeGenerator Is Nothing Then
                    mSampleChildElementCodeGenerator = New Request.SampleChildElementCodeGenerator(Session)
                End If
                Return mSampleChildElementCodeGenerator
            End Get
        End Property

        ''' <summary>
        ''' Info-card handler, built with Session on first read and reused afterwards.
        ''' </summary>
        Private ReadOnly Property InfoCards As SampleInfoCards
            Get
                If mSampleInfoCards Is Nothing Then
                    mSampleInfoCards = New SampleInfoCards(Session)
                End If
                Return mSampleInfoCards
            End Get
        End Property
#End Region


    End Class
End Namespace
