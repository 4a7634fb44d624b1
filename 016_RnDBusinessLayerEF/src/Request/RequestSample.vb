' RequestSample creates a sample on behalf of a request and ties it into that request. Create
' first builds the sample through the shorter Create overload. When the request template supplies
' parameter groups, it then derives sample parameter-group attributes from each group's parameter
' profile and the template's profile links, adds them to the session context, and appends them and
' the group details to the returned DTO. Finally it adds a request-to-sample link row and checks
' that the sample can be found. All database work goes through Session.Context, and the request id
' and template given to the constructor are the shared state the helpers read.
Imports AutoMapper
Imports Ninject
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Request
    ''' <summary>
    ''' Sample subclass bound to one request and one request template, both fixed at construction
    ''' and used by every Create call on this instance.
    ''' </summary>
    Public Class RequestSample
        Inherits Sample.Sample

#Region " Logger "

        ''' <summary>
        ''' Shared by all instances; Create uses it to note that template parameter groups are being
        ''' applied.
        ''' </summary>
        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(RequestSample))

#End Region

        ''' <summary>
        ''' Request that each created sample is linked to; written as RQ on the link row and never
        ''' 0, as the constructor enforces.
        ''' </summary>
        Private mRequestId As Decimal
        ''' <summary>
        ''' Passed to GetRndvRtPps in both inheritance helpers to pick the template-profile links;
        ''' it is not checked for Nothing here.
        ''' </summary>
        Private mRequestTemplate As BusinessLayer.Interfaces.IRequestTemplateInformation

#Region " Constructor(s) "

        Friend Sub New(ByVal aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection), ByVal aRequestId As Decimal, ByVal aRequestTemplate As BusinessLayer.Interfaces.IRequestTemplateInformation)
            MyBase.New(aSession)
            ' For a Decimal, Nothing means 0, so a request id of 0 throws ArgumentNullException;
            ' any other value, negatives included, is accepted.
            If aRequestId = Nothing Then Throw New ArgumentNullException()
            mRequestId = aRequestId
            mRequestTemplate = aRequestTemplate
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' The request link is added only after the template step, so an exception while building
        ''' attributes leaves no link row. If aRequestTemplateParameterGroups is Nothing, the
        ''' template step is skipped entirely; an empty collection runs it but yields no attributes.
        ''' </summary>
        Friend Overloads Function Create(ByVal aSampleCode As Decimal,
                                         ByVal aSampleType As SampleTypeInformation,
                                         ByVal aReferenceDate As DateTimeOffset,
                                         ByVal aInfoCards As ICollection(Of InfoCardStub),
                                         ByVal aParameterGroups As ICollection(Of ParameterGroupStub),
                                         ByVal aRequestTemplateParameterGroups As ICollection(Of ParameterGroupStub),
                                         ByVal aSequenceNumber As Decimal,
                                         ByVal aShortDescription As String,
                                         ByVal aParentRequestTemplate As RequestTemplateRecord,
                                         Optional ByVal aContext As List(Of ContextKeyDTO) = Nothing) As SampleFullDTO
            ' Used only for CreateDetails in the template branch below.
            Dim lSampleParameterGroups As New Sample.SampleParameterGroups(Me.Session)

            'Create a Sample from Sample Type.
            Dim lSample = Create(aSampleCode, aSampleType, aReferenceDate, aInfoCards, aParameterGroups,
                                 aShortDescription, aParentRequestTemplate, aContext)

            'For the Sample, if there are ParameterGroups for the Request template, It will be assigned to the created Sample.
            If aRequestTemplateParameterGroups IsNot Nothing Then
                Log.Info("There are parameterGroups for the Request template, it will be assigned to the created sample.")

                'Create Sample ParameterGroup
                Dim lSampleParameterGroupAttributes = AddSampleParameterGroupAttributes(aSampleCode,
                                                                                        aRequestTemplateParameterGroups)

                'Create Sample ParameterGroup Details
                Dim lSampleParameterGroupDetails = lSampleParameterGroups.CreateDetails(aRequestTemplateParameterGroups)
                ' New lists replace the DTO's collections: the sample's own attributes come first,
                ' then the new parameter-group attributes mapped to AttributeDTO by AutoMapper,
                ' e.g. 4 existing and 2 new give 6 with the new ones last.
                Dim lAttributes = New List(Of AttributeDTO)
                lAttributes.AddRange(lSample.Attributes)
                lAttributes.AddRange(
                    lSampleParameterGroupAttributes.Select(Function(lAttribute) Mapper.Map(Of AttributeDTO)(lAttribute)))

                'Assign Sample ParameterGroup to the Sample
                Dim lParameterGroups = New List(Of ParameterGroupFullDTO)
                ' Same ordering for parameter groups: the sample's original groups first, then the
                ' details built from the template groups.
                lParameterGroups.AddRange(lSample.ParameterGroups)
                lParameterGroups.AddRange(lSampleParameterGroupDetails)
                lSample.Attributes = lAttributes
                lSample.ParameterGroups = lParameterGroups
            End If

            'Assign Sample to Request.
            AddSampleToRequest(aSampleCode, aSequenceNumber, aReferenceDate)

            ' No SaveChanges call is made here; the link and attribute rows stay pending in
            ' Session.Context.
            Return lSample
        End Function

        ''' <summary>
        ''' Adds an RndvRqSc row linking the sample code to mRequestId with the given sequence
        ''' number, then confirms the sample exists.
        ''' </summary>
        Private Sub AddSampleToRequest(ByVal aSampleCode As Decimal, ByVal aSequenceNumber As Decimal, ByVal aReferenceDate As DateTimeOffset)
            'Assigning Sample to Request
            Dim lSampleToRequest = New RndvRqSc

            lSampleToRequest.RQ = mRequestId
            lSampleToRequest.SC = aSampleCode
            lSampleToRequest.SEQ = aSequenceNumber
            ' WHAT stores the text description of What.Created, not the enum value itself.
            lSampleToRequest.WHAT = What.Created.GetDescription()

            Session.Context.RndvRqSc.Add(lSampleToRequest)

            'Assign Sample to the correct Request in the sample hierarchy
            SetParentRequestOfSample(aSampleCode)
        End Sub

        ''' <summary>
        ''' Only verifies that FindFast returns a sample for the code; nothing on it is changed. A
        ''' missing sample raises BusinessException with NoParentObject after the link row has
        ''' already been added to the context.
        ''' </summary>
        Private Sub SetParentRequestOfSample(ByVal aSampleCode As Decimal)
            'Get Sample information
            Dim lSample = Session.Context.RndvSc.FindFast(Session.Context, aSampleCode)

            If lSample Is Nothing Then
                Throw New BusinessException(BusinessError.NoParentObject)
            End If

        End Sub


        ''' <summary>
        ''' For each template parameter group, loads the parameter profile by group, profile
        ''' version, context and five context keys, and collects both the inheritable profile
        ''' attributes and the template attributes. It merges them and adds each result through
        ''' AddFast. The returned list is exactly what was added, and Create maps it to DTOs.
        ''' </summary>
        Private Function AddSampleParameterGroupAttributes(ByVal aSampleCode As Decimal,
                                                           ByVal aParameterGroups As IEnumerable(Of ParameterGroupStub)) As List(Of RndvScPgAu)
            'Get data from request settings in form of SamplePGAttributes like model data
            'Get request template settings information
            'Using Pp of RT get the Data of PG with all inherits
            Dim lScPgAus = New List(Of RndvScPgAu)
            ' These are built from template attributes and take precedence over profile attributes
            ' with the same AU, group and node.
            Dim lRtPpAus = New List(Of RndvScPgAu)

            For Each lParameterGroup In aParameterGroups
                Dim lParameterProfile = Session.Context.RndvPp.FindFast(Session.Context, lParameterGroup.ParameterGroup,
                                                                        lParameterGroup.ParameterProfileVersion,
                                                                        lParameterGroup.Context, lParameterGroup.ContextKey1,
                                                                        lParameterGroup.ContextKey2,
                                                                        lParameterGroup.ContextKey3,
                                                                        lParameterGroup.ContextKey4,
                                                                        lParameterGroup.ContextKey5)
                ' Both helpers run for every group, so the two lists span all groups before the
                ' merge removes duplicates.
                lScPgAus.AddRange(InheritPpAus(aSampleCode, lParameterGroup, lParameterProfile))
                lRtPpAus.AddRange(InheritRtPpAus(aSampleCode, lParameterGroup, lParameterProfile))
            Next

            Dim lNewScPgAus = New List(Of RndvScPgAu)
            ' Except compares by AU, parameter group and node and also returns distinct items. A
            ' profile attribute is dropped when the request template supplies the same AU for the
            ' same parameter group and node.
            lNewScPgAus.AddRange(lScPgAus.Except(lRtPpAus, New RndvScPgAuEqualityComparer()))
            ' The request-template attributes are deduplicated the same way, so an AU reached
            ' through several template links is kept once.
            lRtPpAus = lRtPpAus.Distinct(New RndvScPgAuEqualityComparer()).ToList()
            ' Each template attribute's AUSEQ is raised by 500, e.g. 3 becomes 503, so ordering by
            ' AUSEQ places it after any profile attribute numbered below 500. These are new
            ' objects, so the template rows themselves are untouched.
            For Each lRtPpAu In lRtPpAus
                lRtPpAu.AUSEQ += 500
            Next
            lNewScPgAus.AddRange(lRtPpAus)
            ' Profile-derived attributes are added first, then the template-derived ones, each
            ' individually.
            For Each lScPgAu In lNewScPgAus
                Session.Context.RndvScPgAu.AddFast(Session.Context, lScPgAu)
            Next

            Return lNewScPgAus
        End Function

        ''' <summary>
        ''' Decides which attributes of the parameter profile the sample inherits. An attribute
        ''' whose own definition has INHERIT_AU Yes is always taken. Otherwise each template link
        ''' decides: Yes includes it, NotSpecified falls back to the profile's INHERIT_AU, and any
        ''' other value excludes it. Example: attribute No, link NotSpecified, profile Yes gives
        ''' inclusion; with no template links, such an attribute is never included.
        ''' </summary>
        Private Function InheritPpAus(ByVal aSampleCode As Decimal, ByVal aParameterGroup As ParameterGroupStub,
                                      ByVal aParameterProfile As Global.RnD.Model.EF.RndvPp) As IEnumerable(Of RndvScPgAu)
            Dim lAttributeList As New List(Of RndvScPgAu)
            Dim lNavigableRndvPp As New NavigableRndvPp(Session, aParameterProfile, False)
            For Each lRndvPpAu In lNavigableRndvPp.RndvPpAu
                Dim lNavigableRndvPpAu As New NavigableRndvPpAu(Session, lRndvPpAu, False)
                ' A missing attribute definition is treated like a non-Yes setting and falls
                ' through to the link checks.
                If lNavigableRndvPpAu.RndvAu IsNot Nothing AndAlso lNavigableRndvPpAu.RndvAu.INHERIT_AU = ThreeState.Yes Then
                    lAttributeList.Add(CreateSampleParameterGroupAttribute(aSampleCode, aParameterGroup.ParameterGroup,
                                                                           aParameterGroup.ParameterGroupNode,
                                                                           lRndvPpAu))
                Else
                    ' With several template links, one attribute can be added once per link. The
                    ' Except in the caller collapses these by AU, parameter group and node.
                    For Each lNavRndvRtPp In lNavigableRndvPp.GetRndvRtPps(mRequestTemplate)
                        If lNavRndvRtPp.INHERIT_AU = ThreeState.Yes Then
                            lAttributeList.Add(CreateSampleParameterGroupAttribute(aSampleCode, aParameterGroup.ParameterGroup,
                                                                                   aParameterGroup.ParameterGroupNode,
                                                                                   lRndvPpAu))
                        ElseIf lNavRndvRtPp.INHERIT_AU = ThreeState.NotSpecified Then
                            If aParameterProfile.INHERIT_AU = ThreeState.Yes Then
                                lAttributeList.Add(CreateSampleParameterGroupAttribute(aSampleCode,
                                                                                       aParameterGroup.ParameterGroup,
                                                                                       aParameterGroup.ParameterGroupNode,
                                                                                       lRndvPpAu))
                            End If
                        End If
                    Next
                End If
            Next
            Return lAttributeList
        End Function

        ''' <summary>
        ''' Applies the same precedence to attributes defined on the template's profile links:
        ''' definition Yes, then link Yes, then a NotSpecified link defers to the profile. Each
        ''' attribute is judged only by the link it belongs to, unlike InheritPpAus, where every
        ''' link is consulted.
        ''' </summary>
        Private Function InheritRtPpAus(ByVal aSampleCode As Decimal, ByVal aParameterGroup As ParameterGroupStub,
                                        ByVal aParameterProfile As Global.RnD.Model.EF.RndvPp) As IEnumerable(Of RndvScPgAu)
            Dim lAttributeList As New List(Of RndvScPgAu)
            Dim lNavigableRndvPp As New NavigableRndvPp(Session, aParameterProfile, False)
            For Each lNavRndvRtPp In lNavigableRndvPp.GetRndvRtPps(mRequestTemplate)
                Dim lNavigableRndvRtPp As New NavigableRndvRtPp(Session, lNavRndvRtPp)
                For Each lRndvRtPpAu In lNavigableRndvRtPp.RndvRtPpAus
                    Dim lNavigableRndvRtPpAu As New NavigableRndvRtPpAu(Session, lRndvRtPpAu, False)
                    If lNavigableRndvRtPpAu.RndvAu IsNot Nothing AndAlso lNavigableRndvRtPpAu.RndvAu.INHERIT_AU = ThreeState.Yes Then
                        lAttributeList.Add(CreateSampleParameterGroupAttribute(aSampleCode, aParameterGroup.ParameterGroup,
                                                                               aParameterGroup.ParameterGroupNode,
                                                                               lRndvRtPpAu))
                    ElseIf lNavRndvRtPp.INHERIT_AU = ThreeState.Yes Then
                        lAttributeList.Add(CreateSampleParameterGroupAttribute(aSampleCode, aParameterGroup.ParameterGroup,
                                                                               aParameterGroup.ParameterGroupNode,
                                                                               lRndvRtPpAu))
                    ElseIf lNavRndvRtPp.INHERIT_AU = ThreeState.NotSpecified Then
                        If aParameterProfile.INHERIT_AU = ThreeState.Yes Then
                            lAttributeList.Add(CreateSampleParameterGroupAttribute(aSampleCode, aParameterGroup.ParameterGroup,
                                                                                   aParameterGroup.ParameterGroupNode,
                                                                                   lRndvRtPpAu))
                        End If
                    End If
                Next
            Next
            Return lAttributeList
        End Function

        ''' <summary>
        ''' Copies the keys, version, sequence and value of a profile attribute into a new sample
        ''' parameter-group attribute row. Each Nullable .Value throws InvalidOperationException
        ''' when its argument has no value, so a group stub without a node fails here.
        ''' </summary>
        Private Shared Function CreateSampleParameterGroupAttribute(
            ByVal aSampleCode As Decimal?, ByVal aParameterGroup As Decimal?, ByVal aParameterGroupNode As Decimal?,
            ByVal aParameterProfileAttribute As RndvPpAu) As RndvScPgAu
            Dim lNewSampleParameterGroupAttribute = New RndvScPgAu
            lNewSampleParameterGroupAttribute.SC = aSampleCode.Value
            lNewSampleParameterGroupAttribute.PG = aParameterGroup.Value
            lNewSampleParameterGroupAttribute.PGNODE = aParameterGroupNode.Value
            lNewSampleParameterGroupAttribute.AU = aParameterProfileAttribute.AU
            lNewSampleParameterGroupAttribute.AU_VERSION = aParameterProfileAttribute.AU_VERSION
            lNewSampleParameterGroupAttribute.AUSEQ = aParameterProfileAttribute.AUSEQ
            lNewSampleParameterGroupAttribute.VALUE = aParameterProfileAttribute.VALUE

            Return lNewSampleParameterGroupAttribute
        End Function

        ''' <summary>
        ''' Same copy for a template-profile attribute; the overload is chosen by the type of the
        ''' attribute argument. AUSEQ is copied unchanged, and AddSampleParameterGroupAttributes
        ''' shifts it afterwards.
        ''' </summary>
        Private Shared Function CreateSampleParameterGroupAttribute(
            ByVal aSampleCode As Decimal?, ByVal aParameterGroup As Decimal?, ByVal aParameterGroupNode As Decimal?,
            ByVal aParameterProfileAttribute As RndvRtPpAu) As RndvScPgAu
            Dim lNewSampleParameterGroupAttribute = New RndvScPgAu
            lNewSampleParameterGroupAttribute.SC = aSampleCode.Value
            lNewSampleParameterGroupAttribute.PG = aParameterGroup.Value
            lNewSampleParameterGroupAttribute.PGNODE = aParameterGroupNode.Value
            lNewSampleParameterGroupAttribute.AU = aParameterProfileAttribute.AU
            lNewSampleParameterGroupAttribute.AU_VERSION = aParameterProfileAttribute.AU_VERSION
            lNewSampleParameterGroupAttribute.AUSEQ = aParameterProfileAttribute.AUSEQ
            lNewSampleParameterGroupAttribute.VALUE = aParameterProfileAttribute.VALUE

            Return lNewSampleParameterGroupAttribute
        End Function

#End Region

#Region " Properties overridden by Base Class "

        ''' <summary>
        ''' Creates the SampleAttributes for this session on first read and returns the same cached
        ''' instance on every later read.
        ''' </summary>
        Friend Overrides ReadOnly Property Attributes As Sample.SampleAttributes
            Get
                If mSampleAttributes Is Nothing Then
                    mSampleAttributes = New Sample.SampleAttributes(Me.Session)
                End If
                Return mSampleAttributes
            End Get
        End Property

#End Region

#Region " Comparers "

        ''' <summary>
        ''' Used by Except and Distinct in AddSampleParameterGroupAttributes to merge profile and
        ''' template attributes.
        ''' </summary>
        Private Class RndvScPgAuEqualityComparer
            Implements IEqualityComparer(Of RndvScPgAu)

            ''' <summary>
            ''' Equality rests on AU, parameter group and node, so version and value are ignored. A
            ''' Nothing on either side is never equal, not even to another Nothing.
            ''' </summary>
            Public Overloads Function Equals(ByVal aX As RndvScPgAu, ByVal aY As RndvScPgAu) As Boolean Implements IEqualityComparer(Of RndvScPgAu).Equals
                If aX Is Nothing OrElse aY Is Nothing Then
                    Return False
                Else
                    Return aX.AU = aY.AU AndAlso aX.PG = aY.PG AndAlso aX.PGNODE = aY.PGNODE
                End If
            End Function

            Public Overloads Function GetHashCode(ByVal aObject As RndvScPgAu) As Integer Implements IEqualityComparer(Of RndvScPgAu).GetHashCode
                If aObject Is Nothing Then Throw New ArgumentNullException()
                ' The hash uses the same three fields as Equals, so equal items hash alike. XOR
                ' makes values swapped between fields collide, e.g. AU 1 with PG 2 and AU 2 with
                ' PG 1, but Equals still separates them. A Nothing entry in either list makes
                ' Except or Distinct throw here.
                Return aObject.AU.GetHashCode() Xor aObject.PG.GetHashCode() Xor aObject.PGNODE.GetHashCode()
            End Function

        End Class

        ''' <summary>
        ''' Matches sample attributes on AU alone, ignoring every other field. Nothing never equals
        ''' anything, and GetHashCode rejects it.
        ''' </summary>
        Private Class RndvScAuEqualityComparer
            Implements IEqualityComparer(Of RndvScAu)

            Public Overloads Function Equals(ByVal aX As RndvScAu, ByVal aY As RndvScAu) As Boolean Implements IEqualityComparer(Of RndvScAu).Equals
                If aX Is Nothing OrElse aY Is Nothing Then
                    Return False
                Else
                    Return aX.AU = aY.AU
                End If
            End Function

            Public Overloads Function GetHashCode(ByVal aObject As RndvScAu) As Integer Implements IEqualityComparer(Of RndvScAu).GetHashCode
                If aObject Is Nothing Then Throw New ArgumentNullException()
                Return aObject.AU.GetHashCode()
            End Function

        End Class

#End Region

    End Class
End Namespace
