Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.AssignmentFrequency
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects
    ''' <summary>
    ''' Transfers one sample type version together with its attribute, info profile, parameter
    ''' profile, child sample type and location associations, as RtTransferObject does for a request
    ''' type.
    ''' </summary>
    Public Class StTransferObject
        Inherits GenericTransferObjectWithversioning(Of RndvSt, RndvStHs)

        ''' <summary>
        ''' Set only at the end of GetAssociatedTransferObjects. TransferAssociations checks it and
        ''' throws when it is False, because every association list below is filled only by that
        ''' method.
        ''' </summary>
        Protected Overrides Property GetAssociationsInvoked As Boolean
        Protected Overridable Property AssociatedAttributes As New List(Of ITransferObject)
        Protected Overridable Property AssociatedInfoProfiles As New List(Of ITransferObject)
        ''' <summary>
        ''' Each tuple holds the info profile's transfer object, the shared attribute transfer
        ''' object and the source sample type info profile attribute row. TransferAssociations
        ''' writes one target row per tuple, using the target ids of both transfer objects and the
        ''' row's SEQ, AUSEQ and VALUE.
        ''' </summary>
        Protected Overridable Property AssociatedInfoProfileAttributes As New List(Of Tuple(Of IpTransferObject, AuTransferObject, RndvStIpAu))
        Protected Overridable Property AssociatedParameterProfiles As New List(Of ITransferObject)
        ''' <summary>
        ''' Each tuple holds the parameter profile's transfer object, the shared attribute transfer
        ''' object and the source row. The same attribute transfer object can appear in several
        ''' tuples and in AssociatedAttributes.
        ''' </summary>
        Protected Overridable Property AssociatedParameterProfileAttributes As New List(Of Tuple(Of PpTransferObject, AuTransferObject, RndvStPpAu))
        Protected Overridable Property AssociatedSampleTypes As New List(Of ITransferObject)
        Protected Overridable Property AssociatedLocations As New List(Of ITransferObject)
        ''' <summary>
        ''' Filled from association rows whose LO has no value. These rows link the sample type to a
        ''' location type only, and are written back without an LO.
        ''' </summary>
        Protected Overridable Property AssociatedLocationTypesWithoutLocation As New List(Of ITransferObject)

        ''' <summary>
        ''' History rows for this sample type go through the target unit of work's sample type
        ''' history repository.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvStHs)
            Get
                Return TargetUnitOfWork.SampleTypeHistoryRepository
            End Get
        End Property

        ''' <summary>
        ''' Sample type rows are read from and written to the target unit of work's sample type
        ''' repository.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvSt)
            Get
                Return TargetUnitOfWork.SampleTypeRepository
            End Get
        End Property

#Region "Constructors"

        ''' <summary>
        ''' Used when the object to sync is named directly by a sync descriptor.
        ''' </summary>
        Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        End Sub

        ''' <summary>
        ''' A sample type reached through an association (request type, worksheet type, equipment
        ''' intervention) is identified by its SHORT_DESC and VERSION.
        ''' </summary>
        Sub New(aEntity As RndvSt, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            ' The descriptor's Type is fixed to ObjectType.SampleType. That lets a child sample
            ' type reached from GetAssociatedSampleTypes be handled like a top-level one.
            MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.SampleType, .Version = aEntity.VERSION},
                       aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        End Sub

        ''' <summary>
        ''' Leaves every dependency unset, so only members that need no unit of work can run on an
        ''' instance built this way.
        ''' </summary>
        Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "Get associated objects and set associations"

        ''' <summary>
        ''' Attributes are gathered first; the info and parameter profile steps reuse an attribute
        ''' already gathered with the same SHORT_DESC and VERSION, so each attribute gets one
        ''' transfer object.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            ' The comparer collapses association rows that resolve to the same attribute
            ' definition, so each distinct attribute gets one AuTransferObject here.
            For Each lRndvAu As RndvAu In GetSetOfAssociatedRndvAu()
                AssociatedAttributes.Add(New AuTransferObject(lRndvAu, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
            Next
            ' The profile steps must run after the attribute loop. GetSharedAttribute searches
            ' AssociatedAttributes, so an attribute gathered above is reused, and an attribute
            ' found only on a profile row is appended to the same list.
            GetAssociatedInfoProfiles()
            GetAssociatedParameterProfiles()
            GetAssociatedSampleTypes()
            GetAssociatedLocations()

            ' AssociatedAttributes is added after the profile steps, so attributes appended by
            ' GetSharedAttribute are included. The tuple lists are not added because their
            ' transfer objects are already in these lists.
            AssociatedTransferObjects.AddRange(AssociatedAttributes)
            AssociatedTransferObjects.AddRange(AssociatedInfoProfiles)
            AssociatedTransferObjects.AddRange(AssociatedParameterProfiles)
            AssociatedTransferObjects.AddRange(AssociatedSampleTypes)
            AssociatedTransferObjects.AddRange(AssociatedLocations)
            AssociatedTransferObjects.AddRange(AssociatedLocationTypesWithoutLocation)
            ' Set only after every list is filled, so a failure in any step above leaves
            ' TransferAssociations blocked.
            GetAssociationsInvoked = True
            Return AssociatedTransferObjects
        End Function

        Protected Overrides Sub TransferAssociations()
            ' Guards against running with empty lists, which would silently write no association
            ' rows.
            If Not GetAssociationsInvoked Then
                Logger.Instance.Error("Association transfer can not execute without getting associations.")
                Throw New SynchronizationException("Association transfer can not execute without getting associations.")
            End If

            ' The order of the loops matters. Each one reads NewTargetObjectToTransfer of the
            ' associated transfer objects, so the attributes and profiles must have their target
            ' entities before their tuple rows are written below.
            For Each lAuTransferObject As AuTransferObject In AssociatedAttributes
                TransferStAuAssociation(lAuTransferObject)
            Next
            For Each lIpTransferObject As IpTransferObject In AssociatedInfoProfiles
                TransferStIpAssociation(lIpTransferObject)
            Next
            ' IP_VERSION and AU_VERSION keep -1 when the source row holds -1, and otherwise take
            ' the target object's version. For example, a source IP_VERSION of 2 with the target
            ' profile at version 1 gives 1. If evaluates only the chosen branch.
            For Each lTuple In AssociatedInfoProfileAttributes
                Dim lNewStIpAu As New RndvStIpAu() With {
                    .ST = NewTargetObjectToTransfer.ST,
                    .VERSION = NewTargetObjectToTransfer.VERSION,
                    .IP = lTuple.Item1.NewTargetObjectToTransfer.IP,
                    .IP_VERSION = If(lTuple.Item3.IP_VERSION = -1, -1, lTuple.Item1.NewTargetObjectToTransfer.VERSION),
                    .SEQ = lTuple.Item3.SEQ,
                    .AU = lTuple.Item2.NewTargetObjectToTransfer.AU,
                    .AU_VERSION = If(lTuple.Item3.AU_VERSION = -1, -1, lTuple.Item2.NewTargetObjectToTransfer.VERSION),
                    .AUSEQ = lTuple.Item3.AUSEQ,
                    .VALUE = lTuple.Item3.VALUE
                }
                TargetUnitOfWork.SampleTypeInfoProfileAttributes.Create(lNewStIpAu)
                ' Runs after Create so the language entries are attached to the newly created
                ' target row.
                TransferLanguageEntities(lTuple.Item3, lNewStIpAu)
            Next
            For Each lPpTransferObject As PpTransferObject In AssociatedParameterProfiles
                TransferStPpAssociation(lPpTransferObject)
            Next
            For Each lTuple In AssociatedParameterProfileAttributes
                ' The target profile supplies PP, CONTEXT and all five context keys. The source
                ' row supplies only SEQ, AU_VERSION's -1 marker, AUSEQ and VALUE.
                Dim lTargetPp As RndvPp = lTuple.Item1.NewTargetObjectToTransfer
                Dim lNewStPpAu As New RndvStPpAu() With {
                    .ST = NewTargetObjectToTransfer.ST,
                    .VERSION = NewTargetObjectToTransfer.VERSION,
                    .PP = lTargetPp.PP,
                    .PP_VERSION = If(lTuple.Item3.PP_VERSION = -1, -1, lTargetPp.VERSION),
                    .CONTEXT = lTargetPp.CONTEXT,
                    .CONTEXT_KEY1 = lTargetPp.CONTEXT_KEY1,
                    .CONTEXT_KEY2 = lTargetPp.CONTEXT_KEY2,
                    .CONTEXT_KEY3 = lTargetPp.CONTEXT_KEY3,
                    .CONTEXT_KEY4 = lTargetPp.CONTEXT_KEY4,
                    .CONTEXT_KEY5 = lTargetPp.CONTEXT_KEY5,
                    .SEQ = lTuple.Item3.SEQ,
                    .AU = lTuple.Item2.NewTargetObjectToTransfer.AU,
                    .AU_VERSION = If(lTuple.Item3.AU_VERSION = -1, -1, lTuple.Item2.NewTargetObjectToTransfer.VERSION),
                    .AUSEQ = lTuple.Item3.AUSEQ,
                    .VALUE = lTuple.Item3.VALUE
                }
                ' One target row is written per gathered source row, with its language entities
                ' copied right after.
                TargetUnitOfWork.SampleTypeParameterProfileAttributes.Create(lNewStPpAu)
                TransferLanguageEntities(lTuple.Item3, lNewStPpAu)
            Next
            ' The typed loop variable casts each element. This holds because
            ' GetAssociatedSampleTypes adds only StTransferObject instances.
            For Each lStTransferObject As StTransferObject In AssociatedSampleTypes
                TransferStStAssociation(lStTransferObject)
            Next
            For Each lLoTransferObject As LoTransferObject In AssociatedLocations
                ' Only rows whose LO equals this location's source id are written. LO_TYPE and LO
                ' come from the target location, and SEQUENCE comes from the source row.
                For Each lStLo As RndvStLo In ObjectFromSourceDB.RndvStLo.Where(Function(x) x.LO.HasValue AndAlso x.LO.Value = lLoTransferObject.ObjectFromSourceDB.LO)
                    TargetUnitOfWork.SampleTypeLocations.Create(New RndvStLo() With {.ST = NewTargetObjectToTransfer.ST, .VERSION = NewTargetObjectToTransfer.VERSION,
                                                                                     .LO_TYPE = lLoTransferObject.NewTargetObjectToTransfer.LO_TYPE, .SEQUENCE = lStLo.SEQUENCE,
                                                                                     .LO = lLoTransferObject.NewTargetObjectToTransfer.LO})
                Next
            Next
            ' Rows without an LO are matched by LO_TYPE. The new row gets the target location type
            ' and SEQUENCE, and its LO is left unset.
            For Each lLoTypeTransferObject As LoTypeTransferObject In AssociatedLocationTypesWithoutLocation
                For Each lStLo As RndvStLo In ObjectFromSourceDB.RndvStLo.Where(Function(x) Not x.LO.HasValue AndAlso x.LO_TYPE = lLoTypeTransferObject.ObjectFromSourceDB.LO_TYPE)
                    TargetUnitOfWork.SampleTypeLocations.Create(New RndvStLo() With {.ST = NewTargetObjectToTransfer.ST, .VERSION = NewTargetObjectToTransfer.VERSION,
                                                                                     .LO_TYPE = lLoTypeTransferObject.NewTargetObjectToTransfer.LO_TYPE, .SEQUENCE = lStLo.SEQUENCE})
                Next
            Next
        End Sub

#End Region

#Region "Access rights and life cycles"

        Protected Overrides Sub GetAccessRights(aSourceEntity As RndvSt)
            ' The query is filtered on ST and VERSION, so only the access rights of this exact
            ' version are read.
            Dim lSourceStAc As IQueryable(Of RndvStAc) = SourceUnitOfWork.SampleTypeAccessRights.Read().Where(Function(x) x.ST = aSourceEntity.ST AndAlso x.VERSION = aSourceEntity.VERSION)
            ' Any() runs the query. When it finds nothing, EventDetails is still assigned, as an
            ' empty array.
            EventDetails = If(lSourceStAc.Any(), GetAccessRightsFromList(lSourceStAc), New List(Of CustomKeyValuePair(Of String, Object))).ToArray()
        End Sub

        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            ' CType throws unless the argument is a StTransferObject. Only its target entity is
            ' taken over.
            NewTargetObjectToTransfer = CType(aTransferObject, StTransferObject).NewTargetObjectToTransfer
        End Sub

        ''' <summary>
        ''' The life cycle of the samples made from this sample type (SC_LC) must exist on the target.
        ''' </summary>
        Protected Overrides Sub OperationalLifecycleExists()
            ' A sample type without SC_LC has no sample life cycle to check, so nothing is
            ' required on the target.
            If ObjectFromSourceDB.SC_LC.HasValue AndAlso
               Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.SC_LC, ObjectFromSourceDB.SC_LC_VERSION) Then
                ' The source life cycle is read only to name it in the message. ?. leaves the name
                ' empty when the life cycle is missing on the source too.
                Dim lRequiredSourceLifeCycle As RndvLc = SourceUnitOfWork.LifeCycleRepository.Read().FirstOrDefault(Function(x) x.LC = ObjectFromSourceDB.SC_LC.Value AndAlso x.VERSION = ObjectFromSourceDB.SC_LC_VERSION.Value)
                Dim lMessage As String = $"{SourceSyncObjectDTO.GetIdentityInformation} is not transferable: Required Life-cycle with short description = {lRequiredSourceLifeCycle?.NAME} and version = {ObjectFromSourceDB.SC_LC_VERSION} does not exist on the target database."
                Logger.Instance.Error(lMessage)
                Throw New SynchronizationException(lMessage)
            End If
        End Sub

        Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvSt)
            ' A missing SC_LC stays missing. An SC_LC that cannot be resolved on the target is
            ' stored as 0 for both id and version.
            If Not aObjectFromSourceDB.SC_LC.HasValue Then Return
            Dim lTargetScLc As RndvLc = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, aObjectFromSourceDB.SC_LC, aObjectFromSourceDB.SC_LC_VERSION)
            aObjectFromSourceDB.SC_LC = If(lTargetScLc IsNot Nothing, lTargetScLc.LC, 0)
            aObjectFromSourceDB.SC_LC_VERSION = If(lTargetScLc IsNot Nothing, lTargetScLc.VERSION, 0)
        End Sub

        ''' <summary>
        ''' The context is resolved before the target look-up, so a context missing on the target
        ''' stops the transfer even when the sample type is already there.
        ''' </summary>
        Public Overrides Function CheckIfMustBeTransfered() As Boolean
            ' When no source object is loaded, the context is not resolved and the base method
            ' alone decides.
            If ObjectFromSourceDB IsNot Nothing Then ResolveTargetContext(ObjectFromSourceDB.CONTEXT)
            Return MyBase.CheckIfMustBeTransfered()
        End Function

#End Region

#Region "Get objects to be transferred"

        Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
            ' The definition comparer keeps one RndvAu per attribute definition, even when several
            ' association rows (different AUSEQ or versions) point to it.
            Dim lAttributesSet As New HashSet(Of RndvAu)(New AttributeDefinitionComparer())
            For Each lRndvStAu As RndvStAu In ObjectFromSourceDB.RndvStAu
                lAttributesSet.Add(SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lRndvStAu.AU, lRndvStAu.AU_VERSION))
            Next
            Return lAttributesSet
        End Function

        ''' <summary>
        ''' The attribute's transfer object already gathered under the same SHORT_DESC and VERSION,
        ''' else a new one added to AssociatedAttributes.
        ''' </summary>
        Private Function GetSharedAttribute(aAu As Decimal, aAuVersion As Decimal) As AuTransferObject
            Dim lRndvAu As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, aAu, aAuVersion)
            ' The match compares the transfer object's descriptor with the resolved attribute. For
            ' example, rows naming AU 10 at versions that both resolve to the same SHORT_DESC and
            ' VERSION 2 share one transfer object.
            Dim lShared = AssociatedAttributes.FirstOrDefault(Function(x) x.SourceSyncObjectDTO.ShortDescription = lRndvAu.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lRndvAu.VERSION)
            If lShared Is Nothing Then
                lShared = New AuTransferObject(lRndvAu, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                AssociatedAttributes.Add(lShared)
            End If
            ' The cast holds because every element added to AssociatedAttributes in this class is
            ' an AuTransferObject.
            Return DirectCast(lShared, AuTransferObject)
        End Function

        Private Sub GetAssociatedInfoProfiles()
            ' Keeps the profiles already seen. Only the first association row that resolves to a
            ' profile creates its transfer object and gathers its attribute rows; later rows for
            ' the same profile add nothing here.
            Dim lInfoProfiles As New List(Of RndvIp)
            For Each lRndvStIp As RndvStIp In ObjectFromSourceDB.RndvStIps
                Dim lRndvIp As RndvIp = SyncCommon.GetInfoProfileByAssocIdAndVersion(SourceUnitOfWork, lRndvStIp.IP, lRndvStIp.IP_VERSION)
                If Not lInfoProfiles.Contains(lRndvIp, New InfoProfileComparer) Then
                    Dim lIpTransferObject As New IpTransferObject(lRndvIp, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                    AssociatedInfoProfiles.Add(lIpTransferObject)
                    lInfoProfiles.Add(lRndvIp)

                    ' The row is copied to a local so the query lambda refers to this association
                    ' row.
                    Dim lStIp As RndvStIp = lRndvStIp
                    ' Attribute rows are read from the repository, not from the navigation
                    ' collection, and are filtered on the association row's ST, VERSION, IP and
                    ' IP_VERSION. ToList runs the query once.
                    For Each lRndvStIpAu As RndvStIpAu In SourceUnitOfWork.SampleTypeInfoProfileAttributes.Read().Where(Function(x) x.ST = lStIp.ST AndAlso x.VERSION = lStIp.VERSION AndAlso
                                                                                                                                  x.IP = lStIp.IP AndAlso x.IP_VERSION = lStIp.IP_VERSION.Value).ToList()
                        ' Each attribute row is paired with its profile and with the shared
                        ' attribute transfer object, which may be newly added to
                        ' AssociatedAttributes.
                        AssociatedInfoProfileAttributes.Add(Tuple.Create(lIpTransferObject, GetSharedAttribute(lRndvStIpAu.AU, lRndvStIpAu.AU_VERSION), lRndvStIpAu))
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' A parameter profile is found by its id, version, context and context keys as the
        ''' association row names them.
        ''' </summary>
        Private Sub GetAssociatedParameterProfiles()
            Dim lParameterProfiles As New List(Of RndvPp)
            ' The parameter profile links are read from the repository and filtered on this sample
            ' type's ST and VERSION. ToList runs the query before the loop.
            For Each lRndvStPp As RndvStPp In SourceUnitOfWork.SampleTypeParameterProfiles.Read().Where(Function(x) x.ST = ObjectFromSourceDB.ST AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToList()
                Dim lRndvPp As RndvPp = SyncCommon.GetParameterProfileByAssocIdAndVersionAndContextAndContextKeys(SourceUnitOfWork, lRndvStPp.PP, lRndvStPp.PP_VERSION, lRndvStPp.CONTEXT,
                                                                                                                    lRndvStPp.CONTEXT_KEY1, lRndvStPp.CONTEXT_KEY2, lRndvStPp.CONTEXT_KEY3,
                                                                                                                    lRndvStPp.CONTEXT_KEY4, lRndvStPp.CONTEXT_KEY5)
                ' ParameterProfileComparer drops a profile already gathered, so each profile gets
                ' one transfer object and its attribute rows are gathered once.
                If Not lParameterProfiles.Contains(lRndvPp, New ParameterProfileComparer) Then
                    Dim lPpTransferObject As New PpTransferObject(lRndvPp, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                    AssociatedParameterProfiles.Add(lPpTransferObject)
                    lParameterProfiles.Add(lRndvPp)

                    Dim lStPp As RndvStPp = lRndvStPp
                    ' A missing PP_VERSION is compared as -1. Rows stored with -1 then match an
                    ' association row whose version is empty.
                    Dim lPpVersion As Decimal = If(lStPp.PP_VERSION, -1D)
                    ' The attribute rows must match the association row on profile, version,
                    ' context and all five context keys.
                    For Each lRndvStPpAu As RndvStPpAu In SourceUnitOfWork.SampleTypeParameterProfileAttributes.Read().Where(Function(x) x.ST = lStPp.ST AndAlso x.VERSION = lStPp.VERSION AndAlso
                                                                                                                                      x.PP = lStPp.PP AndAlso x.PP_VERSION = lPpVersion AndAlso
                                                                                                                                      x.CONTEXT = lStPp.CONTEXT AndAlso x.CONTEXT_KEY1 = lStPp.CONTEXT_KEY1 AndAlso
                                                                                                                                      x.CONTEXT_KEY2 = lStPp.CONTEXT_KEY2 AndAlso x.CONTEXT_KEY3 = lStPp.CONTEXT_KEY3 AndAlso
                                                                                                                                      x.CONTEXT_KEY4 = lStPp.CONTEXT_KEY4 AndAlso x.CONTEXT_KEY5 = lStPp.CONTEXT_KEY5).ToList()
                        AssociatedParameterProfileAttributes.Add(Tuple.Create(lPpTransferObject, GetSharedAttribute(lRndvStPpAu.AU, lRndvStPpAu.AU_VERSION), lRndvStPpAu))
                    Next
                End If
            Next
        End Sub

        Private Sub GetAssociatedSampleTypes()
            Dim lSampleTypes As New List(Of RndvSt)
            ' Child links are read from the repository for this ST and VERSION. SampleTypeComparer
            ' then keeps one transfer object per child sample type.
            For Each lRndvStSt As RndvStSt In SourceUnitOfWork.SampleTypeSampleTypes.Read().Where(Function(x) x.ST = ObjectFromSourceDB.ST AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToList()
                Dim lChild As RndvSt = SyncCommon.GetSampleTypeByAssocIdAndVersion(SourceUnitOfWork, lRndvStSt.ST_CHILD, lRndvStSt.ST_CHILD_VERSION)
                If Not lSampleTypes.Contains(lChild, New SampleTypeComparer) Then
                    AssociatedSampleTypes.Add(New StTransferObject(lChild, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
                    lSampleTypes.Add(lChild)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Rows with LO give locations, rows without LO location types, as for request types.
        ''' </summary>
        Private Sub GetAssociatedLocations()
            ' Both sets collapse association rows that resolve to the same location or location
            ' type definition, so each gets one transfer object.
            Dim lLocations As New HashSet(Of RndvLo)(New LocationDefinitionComparer)
            Dim lLocationTypes As New HashSet(Of RndvLoType)(New LocationTypeDefinitionComparer)
            For Each lRndvStLo As RndvStLo In ObjectFromSourceDB.RndvStLo
                If lRndvStLo.LO.HasValue Then
                    lLocations.Add(SyncCommon.GetLocationByAssocId(SourceUnitOfWork, lRndvStLo.LO.Value))
                Else
                    lLocationTypes.Add(SyncCommon.GetLocationTypeByAssocId(SourceUnitOfWork, lRndvStLo.LO_TYPE))
                End If
            Next
            For Each lRndvLo As RndvLo In lLocations
                ' Location and location type transfer objects are built without the status
                ' modifier API.
                AssociatedLocations.Add(New LoTransferObject(lRndvLo, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
            Next
            For Each lRndvLoType As RndvLoType In lLocationTypes
                AssociatedLocationTypesWithoutLocation.Add(New LoTypeTransferObject(lRndvLoType, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
            Next
        End Sub

#End Region

#Region "Transfer associations"

        ''' <summary>
        ''' An association version of -1 (the active version) stays -1; any other becomes the version
        ''' of the associated object as written to the target.
        ''' </summary>
        Private Sub TransferStAuAssociation(aAuTransferObject As AuTransferObject)
            ' A row is taken when its AU matches and its attribute, re-resolved from AU and
            ' AU_VERSION, has this transfer object's source version. Each row is therefore written
            ' only under the attribute version it resolves to.
            For Each lStAu As RndvStAu In ObjectFromSourceDB.RndvStAu.Where(Function(x) x.AU = aAuTransferObject.ObjectFromSourceDB.AU AndAlso
                    SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, x.AU, x.AU_VERSION).VERSION = aAuTransferObject.ObjectFromSourceDB.VERSION).ToList()
                Dim lNewStAu As New RndvStAu() With {
                    .ST = NewTargetObjectToTransfer.ST,
                    .VERSION = NewTargetObjectToTransfer.VERSION,
                    .AU = aAuTransferObject.NewTargetObjectToTransfer.AU,
                    .AU_VERSION = If(lStAu.AU_VERSION = -1, -1, aAuTransferObject.NewTargetObjectToTransfer.VERSION),
                    .AUSEQ = lStAu.AUSEQ,
                    .VALUE = lStAu.VALUE
                }
                ' Every matching row is written with its own AUSEQ and VALUE, so multi-valued
                ' attributes keep all values, and language entities follow the created row.
                TargetUnitOfWork.SampleTypeAttributes.Create(lNewStAu)
                TransferLanguageEntities(lStAu, lNewStAu)
            Next
        End Sub

        Private Sub TransferStIpAssociation(aIpTransferObject As IpTransferObject)
            ' Rows are matched on IP only, so every source row for this profile id is written,
            ' whatever its IP_VERSION.
            For Each lStIp As RndvStIp In ObjectFromSourceDB.RndvStIps.Where(Function(x) x.IP = aIpTransferObject.ObjectFromSourceDB.IP).ToList()
                Dim lNewStIp As New RndvStIp() With {
                    .ST = NewTargetObjectToTransfer.ST,
                    .VERSION = NewTargetObjectToTransfer.VERSION,
                    .IP = aIpTransferObject.NewTargetObjectToTransfer.IP,
                    .IP_VERSION = AssociatedVersion(lStIp.IP_VERSION, aIpTransferObject.NewTargetObjectToTransfer.VERSION),
                    .SEQ = lStIp.SEQ, .DSP_TITLE = lStIp.DSP_TITLE, .IS_PROTECTED = lStIp.IS_PROTECTED, .HIDDEN = lStIp.HIDDEN,
                    .FREQ_TP = lStIp.FREQ_TP, .FREQ_VAL = lStIp.FREQ_VAL, .FREQ_UNIT = lStIp.FREQ_UNIT, .INVERT_FREQ = lStIp.INVERT_FREQ,
                    .INHERIT_AU = lStIp.INHERIT_AU, .IMG_LINK = lStIp.IMG_LINK, .POSITION = lStIp.POSITION
                }
                ' The profile as it already exists on the target. The counters are looked up on
                ' the existing target sample type's row with the same IP and SEQ whose IP_VERSION
                ' is the target profile's version or -1.
                Dim lTargetIp As RndvIp = aIpTransferObject.ObjectFromTargetDB
                SetAssignmentCounters(lNewStIp, If(ObjectFromTargetDB Is Nothing OrElse lTargetIp Is Nothing, Nothing,
                                                   ObjectFromTargetDB.RndvStIps.FirstOrDefault(Function(x) x.IP = lTargetIp.IP AndAlso x.SEQ = lNewStIp.SEQ AndAlso
                                                                                                          (x.IP_VERSION = lTargetIp.VERSION OrElse x.IP_VERSION = -1))))
                ' Counters are set before Create, so the stored row carries either the target's
                ' counters or fresh ones.
                TargetUnitOfWork.SampleTypeInfoProfiles.Create(lNewStIp)
                TransferLanguageEntities(lStIp, lNewStIp)
            Next
        End Sub

        Private Sub TransferStPpAssociation(aPpTransferObject As PpTransferObject)
            ' The source profile selects the source rows, while the target profile supplies PP,
            ' CONTEXT and version for the new rows.
            Dim lSourcePp As RndvPp = aPpTransferObject.ObjectFromSourceDB
            Dim lTargetPp As RndvPp = aPpTransferObject.NewTargetObjectToTransfer
            ' Source rows are matched on ST, VERSION, PP and CONTEXT. Rows differing only in
            ' context keys or PP_VERSION are all written under this profile.
            For Each lStPp As RndvStPp In SourceUnitOfWork.SampleTypeParameterProfiles.Read().Where(Function(x) x.ST = ObjectFromSourceDB.ST AndAlso x.VERSION = ObjectFromSourceDB.VERSION AndAlso
                                                                                                           x.PP = lSourcePp.PP AndAlso x.CONTEXT = lSourcePp.CONTEXT).ToList()
                Dim lNewStPp As New RndvStPp() With {
                    .ST = NewTargetObjectToTransfer.ST,
                    .VERSION = NewTargetObjectToTransfer.VERSION,
                    .PP = lTargetPp.PP,
                    .PP_VERSION = AssociatedVersion(lStPp.PP_VERSION, lTargetPp.VERSION),
                    .CONTEXT = lTargetPp.CONTEXT,
                    .CONTEXT_KEY1 = lStPp.CONTEXT_KEY1, .CONTEXT_KEY2 = lStPp.CONTEXT_KEY2, .CONTEXT_KEY3 = lStPp.CONTEXT_KEY3,
                    .CONTEXT_KEY4 = lStPp.CONTEXT_KEY4, .CONTEXT_KEY5 = lStPp.CONTEXT_KEY5,
                    .SEQ = lStPp.SEQ, .FREQ_TP = lStPp.FREQ_TP, .FREQ_VAL = lStPp.FREQ_VAL, .FREQ_UNIT = lStPp.FREQ_UNIT,
                    .INVERT_FREQ = lStPp.INVERT_FREQ, .INHERIT_AU = lStPp.INHERIT_AU, .POSITION = lStPp.POSITION
                }
                ' The matching target row is the existing target sample type's row with the same
                ' PP, CONTEXT and SEQ. Without an existing target sample type, counters start
                ' anew.
                SetAssignmentCounters(lNewStPp, If(ObjectFromTargetDB Is Nothing, Nothing,
                                                   TargetUnitOfWork.SampleTypeParameterProfiles.Read().FirstOrDefault(Function(x) x.ST = ObjectFromTargetDB.ST AndAlso x.VERSION = ObjectFromTargetDB.VERSION AndAlso
                                                                                                                             x.PP = lNewStPp.PP AndAlso x.CONTEXT = lNewStPp.CONTEXT AndAlso x.SEQ = lNewStPp.SEQ)))
                TargetUnitOfWork.SampleTypeParameterProfiles.Create(lNewStPp)
            Next
        End Sub

        Private Sub TransferStStAssociation(aStTransferObject As StTransferObject)
            ' Every source link to this child's id is written, with the child's target id and
            ' version.
            For Each lStSt As RndvStSt In SourceUnitOfWork.SampleTypeSampleTypes.Read().Where(Function(x) x.ST = ObjectFromSourceDB.ST AndAlso x.VERSION = ObjectFromSourceDB.VERSION AndAlso
                                                                                                     x.ST_CHILD = aStTransferObject.ObjectFromSourceDB.ST).ToList()
                Dim lNewStSt As New RndvStSt() With {
                    .ST = NewTargetObjectToTransfer.ST,
                    .VERSION = NewTargetObjectToTransfer.VERSION,
                    .ST_CHILD = aStTransferObject.NewTargetObjectToTransfer.ST,
                    .ST_CHILD_VERSION = AssociatedVersion(lStSt.ST_CHILD_VERSION, aStTransferObject.NewTargetObjectToTransfer.VERSION),
                    .SEQ = lStSt.SEQ, .NR_PLANNED_ST = lStSt.NR_PLANNED_ST, .DELAY = lStSt.DELAY, .DELAY_UNIT = lStSt.DELAY_UNIT,
                    .FREQ_TP = lStSt.FREQ_TP, .FREQ_VAL = lStSt.FREQ_VAL, .FREQ_UNIT = lStSt.FREQ_UNIT, .INVERT_FREQ = lStSt.INVERT_FREQ,
                    .INHERIT_AU = lStSt.INHERIT_AU, .ST_UC = lStSt.ST_UC, .POSITION = lStSt.POSITION
                }
                ' Counters are taken from the existing target link with the same child and SEQ,
                ' when the target sample type already exists.
                SetAssignmentCounters(lNewStSt, If(ObjectFromTargetDB Is Nothing, Nothing,
                                                   TargetUnitOfWork.SampleTypeSampleTypes.Read().FirstOrDefault(Function(x) x.ST = ObjectFromTargetDB.ST AndAlso x.VERSION = ObjectFromTargetDB.VERSION AndAlso
                                                                                                                       x.ST_CHILD = lNewStSt.ST_CHILD AndAlso x.SEQ = lNewStSt.SEQ)))
                TargetUnitOfWork.SampleTypeSampleTypes.Create(lNewStSt)
            Next
        End Sub

        ''' <summary>
        ''' The source's LAST_SCHED, LAST_CNT and LAST_VAL are never carried over: the row keeps the
        ''' counters of the target's matching row when its frequency is unchanged, else starts anew.
        ''' </summary>
        Private Shared Sub SetAssignmentCounters(aNewRow As IHasAssignmentFrequency, aTargetRow As IHasAssignmentFrequency)
            ' The reset comes first, so any mismatch or missing target row leaves LAST_SCHED and
            ' LAST_VAL empty and LAST_CNT at 0.
            aNewRow.LAST_SCHED = Nothing
            aNewRow.LAST_CNT = 0
            aNewRow.LAST_VAL = Nothing
            ' All four frequency fields must be equal. For example, a target row with FREQ_VAL 5
            ' against a new FREQ_VAL 6 keeps the reset counters, even if type, unit and inversion
            ' match.
            If aTargetRow IsNot Nothing AndAlso aNewRow.FREQ_TP = aTargetRow.FREQ_TP AndAlso aNewRow.FREQ_UNIT = aTargetRow.FREQ_UNIT AndAlso
               aNewRow.INVERT_FREQ = aTargetRow.INVERT_FREQ AndAlso aNewRow.FREQ_VAL = aTargetRow.FREQ_VAL Then
                aNewRow.LAST_SCHED = aTargetRow.LAST_SCHED
                aNewRow.LAST_CNT = aTargetRow.LAST_CNT
                aNewRow.LAST_VAL = aTargetRow.LAST_VAL
            End If
        End Sub

#End Region

#Region "Entity copies"

        ''' <summary>
        ''' Only scalar columns are copied, so none of the association collections are carried into
        ''' the target entity. The copied LAST_SCHED, LAST_CNT and LAST_VAL are later replaced by
        ''' SetTargetContextAndCounters.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvSt
            Return New RndvSt With {
                .ST = ObjectFromSourceDB.ST, .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC, .VERSION = ObjectFromSourceDB.VERSION,
                .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION, .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM, .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
                .IS_TEMPLATE = ObjectFromSourceDB.IS_TEMPLATE, .CONFIRM_USERID = ObjectFromSourceDB.CONFIRM_USERID,
                .SHELF_LIFE_VAL = ObjectFromSourceDB.SHELF_LIFE_VAL, .SHELF_LIFE_UNIT = ObjectFromSourceDB.SHELF_LIFE_UNIT, .NR_PLANNED_SC = ObjectFromSourceDB.NR_PLANNED_SC,
                .FREQ_TP = ObjectFromSourceDB.FREQ_TP, .FREQ_VAL = ObjectFromSourceDB.FREQ_VAL, .FREQ_UNIT = ObjectFromSourceDB.FREQ_UNIT,
                .INVERT_FREQ = ObjectFromSourceDB.INVERT_FREQ, .LAST_SCHED = ObjectFromSourceDB.LAST_SCHED, .LAST_CNT = ObjectFromSourceDB.LAST_CNT,
                .LAST_VAL = ObjectFromSourceDB.LAST_VAL, .PRIORITY = ObjectFromSourceDB.PRIORITY, .LABEL_FORMAT = ObjectFromSourceDB.LABEL_FORMAT,
                .DESCR_DOC = ObjectFromSourceDB.DESCR_DOC, .DESCR_DOC_VERSION = ObjectFromSourceDB.DESCR_DOC_VERSION,
                .SC_UC = ObjectFromSourceDB.SC_UC, .SC_SC_UC = ObjectFromSourceDB.SC_SC_UC, .SC_LC = ObjectFromSourceDB.SC_LC, .SC_LC_VERSION = ObjectFromSourceDB.SC_LC_VERSION,
                .INHERIT_AU = ObjectFromSourceDB.INHERIT_AU, .INHERIT_GK = ObjectFromSourceDB.INHERIT_GK, .LAST_COMMENT = ObjectFromSourceDB.LAST_COMMENT,
                .ST_CLASS = ObjectFromSourceDB.ST_CLASS, .LC = ObjectFromSourceDB.LC, .LC_VERSION = ObjectFromSourceDB.LC_VERSION, .CONTEXT = ObjectFromSourceDB.CONTEXT,
                .SS = ObjectFromSourceDB.SS, .ALLOW_ANY_PP = ObjectFromSourceDB.ALLOW_ANY_PP, .ALLOW_ANY_IP = ObjectFromSourceDB.ALLOW_ANY_IP,
                .LOG_HS = ObjectFromSourceDB.LOG_HS, .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY, .ACTIVE = ObjectFromSourceDB.ACTIVE,
                .AR = ObjectFromSourceDB.AR, .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED
            }
        End Function

        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvSt, aID As Decimal)
            ' Stores the id passed in by the caller instead of the source ST.
            aTargetEntity.ST = aID
            SetTargetContextAndCounters(aTargetEntity)
        End Sub

        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvSt, aSourceEntity As RndvSt)
            ' Keeps the source ST as the target id.
            aTargetEntity.ST = aSourceEntity.ST
            SetTargetContextAndCounters(aTargetEntity)
        End Sub

        ''' <summary>
        ''' The target row takes the context resolved by CheckIfMustBeTransfered and keeps its own
        ''' scheduling counters while the frequency is unchanged.
        ''' </summary>
        Private Sub SetTargetContextAndCounters(aTargetEntity As RndvSt)
            ' The context is replaced only for a source CONTEXT above 0. Otherwise the value
            ' copied from the source stays.
            If ObjectFromSourceDB.CONTEXT.HasValue AndAlso ObjectFromSourceDB.CONTEXT.Value > 0 Then aTargetEntity.CONTEXT = TargetContextId
            aTargetEntity.LAST_SCHED = Nothing
            aTargetEntity.LAST_CNT = 0
            aTargetEntity.LAST_VAL = Nothing
            ' ObjectFromTargetDB is the sample type as it already exists on the target. When it is
            ' Nothing, the counters stay reset.
            If ObjectFromTargetDB IsNot Nothing AndAlso aTargetEntity.FREQ_TP = ObjectFromTargetDB.FREQ_TP AndAlso aTargetEntity.FREQ_UNIT = ObjectFromTargetDB.FREQ_UNIT AndAlso
               aTargetEntity.INVERT_FREQ = ObjectFromTargetDB.INVERT_FREQ AndAlso aTargetEntity.FREQ_VAL = ObjectFromTargetDB.FREQ_VAL Then
                aTargetEntity.LAST_SCHED = ObjectFromTargetDB.LAST_SCHED
                aTargetEntity.LAST_CNT = ObjectFromTargetDB.LAST_CNT
                aTargetEntity.LAST_VAL = ObjectFromTargetDB.LAST_VAL
            End If
        End Sub

        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvSt, aTargetHistoryEntity As RndvStHs)
            ' The history row carries the target id and version, so it refers to the row just
            ' written.
            aTargetHistoryEntity.ST = aTargetEntity.ST
            aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
            ' Every history row written here records a sample type transfer.
            aTargetHistoryEntity.WHAT = What.SampleTypeTransferred.GetDescription()
        End Sub

#End Region
    End Class
End Namespace
