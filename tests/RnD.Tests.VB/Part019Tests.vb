Imports System.ServiceModel
Imports Moq
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.Interfaces.GlossarySync
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.TimeZone
Imports RnD.Glossary.Sync
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces
Imports Xunit

''' <summary>
''' Tests glossary synchronisation. One fact runs the configured synchroniser against the refusing
''' licence service. The others build a Synchronizer over mocked units of work and check status
''' reports, progress feedback, version and configuration checks, the comparers that decide identity
''' and order, and two of the library's transfer objects. TransferObjectFactory returns
''' TransferObject fakes looked up by a profile's first context key, so each test sets an object's
''' outcome through the key it passes to ParameterProfile. Sharing the LicenseServer collection with
''' Part018Tests keeps the two service hosts from running at once.
''' </summary>
<Collection("LicenseServer")>
Public Class Part019Tests

    ''' <summary>
    ''' The business layer's ObjectFactory resolves the synchroniser through the Ninject bindings; the check and
    ''' the online run between App.config's two glossarySync connections open the target database, whose session the
    ''' licence server (the refusing stand-in, at App.config's address) refuses.
    ''' </summary>
    <Fact>
    Public Sub GlossarySynchronisation_BetweenTheConfiguredConnections_IsRefusedItsLicence()
        Dim lObjects As New List(Of SyncObjectDTO) From {ParameterProfile("LAB1")}
        Dim lTimeZone As New TimeZoneId("Etc/UTC", TimeZoneDatabase.Iana)
        ' The host stays open for both calls and closes when the Using block ends.
        Using lHost As New ServiceHost(GetType(LicenseServerStandIn.RefusingLicenseServer), New Uri("http://localhost:18733/LicenseServer"))
            lHost.AddServiceEndpoint(GetType(RnD.BusinessLayer.EF.LicenseServer.IServerLicenseManager), New BasicHttpBinding(), String.Empty)
            lHost.Open()
            ' The synchroniser comes from the business layer's ObjectFactory, not from the
            ' Synchronizer helper, so no mocks are involved here.
            Dim lSynchronizer = New ObjectFactory().GlossarySynchronizer
            ' The status check and the online run must each fail with the same BusinessException
            ' text.
            Assert.Equal("No server license is available!", Assert.Throws(Of BusinessException)(Function() lSynchronizer.CheckSynchronisationStatus(lObjects, "Lab", "Plant", "admin", lTimeZone)).Message)
            Assert.Equal("No server license is available!", Assert.Throws(Of BusinessException)(Sub() lSynchronizer.SynchronizeOnline(lObjects, "Lab", "Plant", "admin", lTimeZone)).Message)
        End Using
    End Sub

    ''' <summary>
    ''' Fake transfer object whose outcome is fixed at construction: whether it must be transferred,
    ''' an optional refusal message and at most one referenced object. The transfer steps themselves
    ''' do nothing.
    ''' </summary>
    Private Class TransferObject
        Implements ITransferObject

        ''' <summary>
        ''' A refusal of Nothing means transferable; any text becomes the SynchronizationException
        ''' message.
        ''' </summary>
        Private ReadOnly mMustBeTransferred As Boolean, mRefusal As String, mReferenced As List(Of ITransferObject)

        Public Sub New(aSourceSyncObjectDTO As SyncObjectDTO, Optional aMustBeTransferred As Boolean = True, Optional aRefusal As String = Nothing, Optional aReferenced As ITransferObject = Nothing)
            SourceSyncObjectDTO = aSourceSyncObjectDTO
            mMustBeTransferred = aMustBeTransferred
            mRefusal = aRefusal
            mReferenced = New List(Of ITransferObject)
            ' The referenced list stays empty unless an object is given, and every
            ' GetReferencedData call returns this same list.
            If aReferenced IsNot Nothing Then mReferenced.Add(aReferenced)
        End Sub

        Public ReadOnly Property SourceSyncObjectDTO As SyncObjectDTO Implements ITransferObject.SourceSyncObjectDTO
        Public Function CheckIfMustBeTransfered() As Boolean Implements ITransferObject.CheckIfMustBeTransfered
            Return mMustBeTransferred
        End Function
        Public Sub CheckTransferability() Implements ITransferObject.CheckTransferability
            If mRefusal IsNot Nothing Then Throw New SynchronizationException(mRefusal)
        End Sub
        Public Sub OperationalLifecycleExists() Implements ITransferObject.OperationalLifecycleExists
        End Sub
        Public Sub Transfer(aSyncExecutor As RndvUs, aSourceDBName As String, aTargetDBName As String) Implements ITransferObject.Transfer
        End Sub
        Public Sub DeactivateOldObjectInTargetDatabase() Implements ITransferObject.DeactivateOldObjectInTargetDatabase
        End Sub
        Public Function GetReferencedData() As List(Of ITransferObject) Implements ITransferObject.GetReferencedData
            Return mReferenced
        End Function
        Public Function GetAssociatedTransferObjects() As List(Of ITransferObject) Implements ITransferObject.GetAssociatedTransferObjects
            ' Returns a new empty list on each call, so no associated objects are ever reported.
            Return New List(Of ITransferObject)
        End Function
        Public Sub SetNewTargetObjectToTransfer(aTransferObject As Object) Implements ITransferObject.SetNewTargetObjectToTransfer
        End Sub
        Public Sub TransferAssociations() Implements ITransferObject.TransferAssociations
        End Sub
        Public Sub TransferRelatedData() Implements ITransferObject.TransferRelatedData
        End Sub
    End Class

    Private Shared Function ParameterProfile(aContextKey1 As String) As SyncObjectDTO
        ' Type, short description, version 2 and context 1 are fixed. Only the first context key
        ' varies, and that key is what TransferObjectFactory looks up.
        Return New SyncObjectDTO With {.Type = ObjectType.ParameterProfile, .ShortDescription = "pH profile", .Version = 2D, .Context = 1D, .ContextKey1 = aContextKey1}
    End Function

    ''' <summary>The transfer objects of the source database, by their profiles' first context key.</summary>
    Private Class TransferObjectFactory
        Implements ITransferObjectFactory

        ''' <summary>
        ''' Each test fills this before the synchroniser asks for objects. Keys are ContextKey1
        ''' values.
        ''' </summary>
        Public ReadOnly Objects As New Dictionary(Of String, ITransferObject)

        Public Function GetObject(aSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer) As ITransferObject Implements ITransferObjectFactory.GetObject
            ' Ignores the units of work and helpers. A key not in the dictionary gives Nothing,
            ' which the check reports as not transferable.
            Return If(Objects.ContainsKey(aSyncObjectDTO.ContextKey1), Objects(aSyncObjectDTO.ContextKey1), Nothing)
        End Function
    End Class

    ''' <summary>
    ''' A synchroniser between App.config's "Lab" and "Plant" (019's own SyncCommon), over databases of the given
    ''' versions that hold the active user "admin"; a transaction saved in the target is number 42.
    ''' </summary>
    Private Shared Function Synchronizer(aObjects As TransferObjectFactory, aSourceVersion As String, aTargetVersion As String, Optional aEvents As IEventManagerClient = Nothing) As Synchronizer
        ' Moq's recursive mocking lets chained setups such as UserRepository.Read() create the
        ' intermediate repository mocks.
        Dim lUnitsOfWork As New Mock(Of IUnitOfWorkFactory)
        ' When aEvents is Nothing the synchroniser gets no event manager client. The online tests
        ' pass a mock so that ProcessEvents can be verified.
        lUnitsOfWork.Setup(Function(x) x.GetEventManagerClient(It.IsAny(Of EventManagerType)())).Returns(aEvents)
        ' Two passes: LabDb gets aSourceVersion and PlantDb gets aTargetVersion, each with its own
        ' unit-of-work mock.
        For Each lDatabase In {New With {.Name = "LabDb", .Version = aSourceVersion}, New With {.Name = "PlantDb", .Version = aTargetVersion}}
            Dim lUnitOfWork As New Mock(Of IUnitOfWork)
            lUnitOfWork.Setup(Function(x) x.UserRepository.Read()).Returns({New RndvUs With {.USERNAME = "Admin", .ACTIVE = NullableBool.True}}.AsQueryable())
            ' DATABASE_VERSION is the only system setting; values that differ between the two
            ' databases drive DatabasesOfAnotherVersionAreNotCheckedAtAll.
            lUnitOfWork.Setup(Function(x) x.SystemRepository.Read()).Returns({New RndvSystem With {.SETTING_NAME = "DATABASE_VERSION", .SETTING_VALUE = lDatabase.Version}}.AsQueryable())
            ' Transaction 42 is the number ProcessEvents is verified with.
            lUnitOfWork.Setup(Function(x) x.TransactionId).Returns(42L)
            lUnitOfWork.Setup(Function(x) x.Session.UnderlyingTransactionIds).Returns(New List(Of Long))
            ' The database name decides which mock is returned. Time zone, user and flag match any
            ' value.
            lUnitsOfWork.Setup(Function(x) x.GetUnitOfWork(lDatabase.Name, It.IsAny(Of TimeZoneId)(), It.IsAny(Of String)(), It.IsAny(Of Boolean)())).Returns(lUnitOfWork.Object)
        Next
        ' The connections are named Lab and Plant, while the mocks answer for LabDb and PlantDb,
        ' the database names the feedback and event verifications then expect.
        Return New Synchronizer("Lab", "Plant", "admin", New TimeZoneId("Etc/UTC", TimeZoneDatabase.Iana), aObjects, lUnitsOfWork.Object)
    End Function

    <Fact>
    Public Sub TheCheckTellsForEachObjectWhetherItCanBeTransferred()
        Dim lObjects As New TransferObjectFactory
        lObjects.Objects("NEW") = New TransferObject(ParameterProfile("NEW"))
        lObjects.Objects("NO_LC") = New TransferObject(ParameterProfile("NO_LC"), aRefusal:="No operational lifecycle in the target.")
        ' SAME returns False from CheckIfMustBeTransfered and references another profile, yet is
        ' still expected as Transferable.
        lObjects.Objects("SAME") = New TransferObject(ParameterProfile("SAME"), False, aReferenced:=New TransferObject(ParameterProfile("REFERENCED")))

        ' MISSING has no entry in the factory. ToDictionary needs one response per key, so each
        ' request must yield exactly one response.
        Dim lResponses = Synchronizer(lObjects, "7.2", "7.2").CheckIfSynchronisationIsNeeded(
            {"NEW", "NO_LC", "SAME", "MISSING"}.Select(Function(x) ParameterProfile(x)).ToList()).ToDictionary(Function(x) x.ContextKey1)

        Assert.Equal(SynchronisationStatus.Transferable, lResponses("NEW").Status)
        ' The refusal text thrown by CheckTransferability must become the response's Message.
        Assert.Equal(SynchronisationStatus.No_Transferability, lResponses("NO_LC").Status)
        Assert.Equal("No operational lifecycle in the target.", lResponses("NO_LC").Message)
        Assert.Equal(SynchronisationStatus.Transferable, lResponses("SAME").Status)
        Assert.Equal(SynchronisationStatus.No_Transferability, lResponses("MISSING").Status)
    End Sub

    <Fact>
    Public Sub TheOnlineRunReportsARefusedObjectAndGoesOnWithTheNext()
        Dim lObjects As New TransferObjectFactory
        lObjects.Objects("NO_LC") = New TransferObject(ParameterProfile("NO_LC"), aRefusal:="No operational lifecycle in the target.")
        lObjects.Objects("NEW") = New TransferObject(ParameterProfile("NEW"))
        Dim lEvents As New Mock(Of IEventManagerClient)
        Dim lFeedback As New Mock(Of ISynchronizationFeedbackProvider)

        ' NO_LC comes first, so the run must get past its SynchronizationException and still
        ' handle NEW.
        Synchronizer(lObjects, "7.2", "7.2", lEvents.Object).Execute({"NO_LC", "NEW"}.Select(Function(x) ParameterProfile(x)).ToList(), lFeedback.Object)

        ' Feedback names the source database LabDb, not the connection Lab. The refused object
        ' gets Fail with its message; the other gets Success with no message.
        lFeedback.Verify(Sub(x) x.SendProgress(It.IsAny(Of Double)(), It.Is(Of SyncObjectDTO)(Function(d) d.ContextKey1 = "NO_LC"), SynchronizationProgressStatus.Fail, "No operational lifecycle in the target.", "LabDb", Nothing, Guid.Empty))
        lFeedback.Verify(Sub(x) x.SendProgress(It.IsAny(Of Double)(), It.Is(Of SyncObjectDTO)(Function(d) d.ContextKey1 = "NEW"), SynchronizationProgressStatus.Success, Nothing, "LabDb", Nothing, Guid.Empty))
        ' One ProcessEvents call covers the whole run, with the target's transaction 42 on
        ' PlantDb, even though two objects were handled.
        lEvents.Verify(Sub(x) x.ProcessEvents(42L, "PlantDb", It.IsAny(Of TimeZoneId)(), Nothing, Guid.Empty), Times.Once())
    End Sub

    <Fact>
    Public Sub ASecondRunOnTheSameSynchronizerReportsOnlyItsOwnProgress()
        Dim lObjects As New TransferObjectFactory
        lObjects.Objects("NEW") = New TransferObject(ParameterProfile("NEW"))
        Dim lFeedback As New Mock(Of ISynchronizationFeedbackProvider)
        ' The same instance runs twice, so any count or progress kept from the first run would
        ' show in the second.
        Dim lSynchronizer = Synchronizer(lObjects, "7.2", "7.2", New Mock(Of IEventManagerClient)().Object)

        lSynchronizer.Execute(New List(Of SyncObjectDTO) From {ParameterProfile("NEW")}, lFeedback.Object)
        lSynchronizer.Execute(New List(Of SyncObjectDTO) From {ParameterProfile("NEW")}, lFeedback.Object)

        ' Exactly two successes at 100.0 are expected, one per run: with one object per run, the
        ' second run's percentage must again be 100.0 and not be affected by the first run's
        ' object.
        lFeedback.Verify(Sub(x) x.SendProgress(100.0R, It.IsAny(Of SyncObjectDTO)(), SynchronizationProgressStatus.Success, Nothing, "LabDb", Nothing, Guid.Empty), Times.Exactly(2))
    End Sub

    <Fact>
    Public Sub AShortDescriptionWithACurlyBraceIsReportedAsItIs()
        Dim lProfile = ParameterProfile("LAB1")
        lProfile.ShortDescription = "pH {1}"

        ' The identity text quotes the short description, version, context and first key, with
        ' version 2D written as 2.
        Dim lIdentity = lProfile.GetIdentityInformation()

        Assert.Contains(" with short description ""pH {1}"" and version ""2"", PpContext ""1"", PpKey1 ""LAB1""", lIdentity)
        ' The message must come back verbatim, so the braces are not treated as format
        ' placeholders.
        Assert.Equal(lIdentity & " is not transferable.", New SynchronizationException(lIdentity & " is not transferable.").Message)
    End Sub

    <Fact>
    Public Sub DatabasesOfAnotherVersionAreNotCheckedAtAll()
        Dim lObjects As New TransferObjectFactory
        lObjects.Objects("NEW") = New TransferObject(ParameterProfile("NEW"))

        ' Source 7.2 against target 7.1 makes the whole check throw a SynchronizationException
        ' instead of returning per-object statuses.
        Assert.Throws(Of SynchronizationException)(Function() Synchronizer(lObjects, "7.2", "7.1").CheckIfSynchronisationIsNeeded(New List(Of SyncObjectDTO) From {ParameterProfile("NEW")}))
    End Sub

    <Fact>
    Public Sub APairOfConnectionsTheConfigurationDoesNotHoldIsRefusedBeforeAnySession()
        Dim lSynchronizer = New ObjectFactory().GlossarySynchronizer
        Dim lTimeZone As New TimeZoneId("Etc/UTC", TimeZoneDatabase.Iana)

        ' Plant is not a source connection, and LabDb is not a target of Lab. Each call is refused
        ' with a message naming the connection the configuration cannot pair; the object lists are
        ' empty.
        Assert.Equal("The given source connection ""Plant"" is not defined in the configuration.", Assert.Throws(Of SynchronizationException)(
            Function() lSynchronizer.CheckSynchronisationStatus(New List(Of SyncObjectDTO), "Plant", "Lab", "admin", lTimeZone)).Message)
        Assert.Equal("There is no target connection ""LabDb"" defined for source connection Lab in the configuration.", Assert.Throws(Of SynchronizationException)(
            Function() lSynchronizer.CheckSynchronisationStatus(New List(Of SyncObjectDTO), "Lab", "LabDb", "admin", lTimeZone)).Message)
    End Sub

    <Fact>
    Public Sub AnObjectAlreadyTransferredIsFoundAgainByItsSourceDescription()
        Dim lAlreadyTransferred As New List(Of ITransferObject) From {New TransferObject(ParameterProfile("LAB1"))}

        ' Separate instances built from equal profiles must match. LAB2 differs only in its first
        ' context key and must not.
        Assert.Contains(New TransferObject(ParameterProfile("LAB1")), lAlreadyTransferred, New GenericTransferObjectEqualityComparer)
        Assert.DoesNotContain(New TransferObject(ParameterProfile("LAB2")), lAlreadyTransferred, New GenericTransferObjectEqualityComparer)
    End Sub

    <Fact>
    Public Sub AnObjectAlreadyCheckedIsMatchedOnItsWholeIdentity()
        Dim lOtherVersion = ParameterProfile("LAB1")
        lOtherVersion.Version = 3D
        Dim lOtherLayoutType = ParameterProfile("LAB1")
        lOtherLayoutType.LayoutType = LayoutType.BomItemList

        ' Profiles are equal only when every identity field matches: a different key, a version of
        ' 3 instead of 2, or a different layout type each makes them unequal.
        Assert.True(SyncObjectDTOEqualityComparer.CheckIfEqual(ParameterProfile("LAB1"), ParameterProfile("LAB1")))
        Assert.False(SyncObjectDTOEqualityComparer.CheckIfEqual(ParameterProfile("LAB1"), ParameterProfile("LAB2")))
        Assert.False(SyncObjectDTOEqualityComparer.CheckIfEqual(ParameterProfile("LAB1"), lOtherVersion))
        Assert.False(SyncObjectDTOEqualityComparer.CheckIfEqual(ParameterProfile("LAB1"), lOtherLayoutType))
    End Sub

    <Fact>
    Public Sub ObjectsAreTransferredInTheRankOfTheirTypes()
        Dim lObjects As New List(Of SyncObjectDTO) From {
            New SyncObjectDTO With {.Type = ObjectType.Task}, New SyncObjectDTO With {.Type = ObjectType.ParameterProfile},
            New SyncObjectDTO With {.Type = ObjectType.Regulation}}

        ' The comparer orders by type rank, not by list position: Regulation, then
        ' ParameterProfile, then Task.
        lObjects.Sort(New SyncObjectDTOComparer)

        Assert.Equal(New ObjectType() {ObjectType.Regulation, ObjectType.ParameterProfile, ObjectType.Task}, lObjects.Select(Function(x) x.Type).ToArray())
    End Sub

    <Fact>
    Public Sub AnAssociatedAttributeIsTransferredOncePerVersion()
        ' AU and VERSION form the key. The two AU 7 version 1 rows collapse into one and version 2
        ' stays, giving 2.
        Dim lAttributes As New HashSet(Of RndvAu)(New AttributeDefinitionComparer) From {
            New RndvAu With {.AU = 7D, .VERSION = 1D},
            New RndvAu With {.AU = 7D, .VERSION = 1D},
            New RndvAu With {.AU = 7D, .VERSION = 2D}}

        Assert.Equal(2, lAttributes.Count)
    End Sub

    <Fact>
    Public Sub AStatusIsTransferredOnceWhateverItsOtherColumns()
        ' Only SS is compared. The row with NAME set still equals SS 3, and SS 4 is new, giving 2.
        Dim lStatuses As New HashSet(Of RndvSs)(New StatusComparer) From {
            New RndvSs With {.SS = 3D},
            New RndvSs With {.SS = 3D, .NAME = "Approved"},
            New RndvSs With {.SS = 4D}}

        Assert.Equal(2, lStatuses.Count)
    End Sub

    <Fact>
    Public Sub AParameterProfileInAnotherContextIsAnotherProfile()
        Dim lComparer As New ParameterProfileComparer
        Dim lProfile As New RndvPp With {.PP = 5D, .VERSION = 1D, .CONTEXT = 1D, .CONTEXT_KEY1 = "LAB1"}

        ' The same PP and VERSION are not enough: CONTEXT and CONTEXT_KEY1 must also match.
        Assert.True(lComparer.Equals(lProfile, New RndvPp With {.PP = 5D, .VERSION = 1D, .CONTEXT = 1D, .CONTEXT_KEY1 = "LAB1"}))
        Assert.False(lComparer.Equals(lProfile, New RndvPp With {.PP = 5D, .VERSION = 1D, .CONTEXT = 1D, .CONTEXT_KEY1 = "LAB2"}))
        Assert.False(lComparer.Equals(lProfile, New RndvPp With {.PP = 5D, .VERSION = 1D, .CONTEXT = 2D, .CONTEXT_KEY1 = "LAB1"}))
    End Sub

    <Fact>
    Public Sub AnInfoFieldIsMatchedOnItsKeyAndVersion()
        Dim lComparer As New InfoFieldDefinitionComparer

        ' IE with VERSION is the key, so version 2 of the same IE is a different field.
        Assert.True(lComparer.Equals(New RndvIe With {.IE = 9D, .VERSION = 1D}, New RndvIe With {.IE = 9D, .VERSION = 1D}))
        Assert.False(lComparer.Equals(New RndvIe With {.IE = 9D, .VERSION = 1D}, New RndvIe With {.IE = 9D, .VERSION = 2D}))
    End Sub

    <Fact>
    Public Sub ARequestTypeReachedFromACompetenceEntityDeactivatesItsOldTargetVersion()
        Dim lSource As New Mock(Of IUnitOfWork), lTarget As New Mock(Of IUnitOfWork), lSyncCommon As New Mock(Of ISyncCommon), lStatuses As New Mock(Of IStatusModifierApi)
        ' Chain: competence CM 1 links through a training row to request type 5 version 2.
        ' ISyncCommon resolves that to Audit version 2 in the source, and the target holds an
        ' active Audit version 2.
        Dim lCompetence As New RndvCm With {.CM = 1D, .SHORT_DESC = "Welding"}
        Dim lOldRequestType As New RndvRt With {.SHORT_DESC = "Audit", .VERSION = 2D, .ACTIVE = NullableBool.True}
        lSource.Setup(Function(x) x.GetRepository(Of RndvCm)().Read()).Returns({lCompetence}.AsQueryable())
        lSource.Setup(Function(x) x.CompetenceTrainingsRepository.Read()).Returns({New RndvCmRt With {.CM = 1D, .RT = 5D, .RT_VERSION = 2D}}.AsQueryable())
        lSyncCommon.Setup(Function(x) x.GetRequestTypeByAssocIdAndVersion(lSource.Object, 5D, 2D)).Returns(New RndvRt With {.SHORT_DESC = "Audit", .VERSION = 2D})
        lTarget.Setup(Function(x) x.GetRepository(Of RndvRt)().Read()).Returns({lOldRequestType}.AsQueryable())
        ' The last constructor argument is Nothing; the target repository returns the target's own
        ' request type instance.
        Dim lCompetenceObject As ITransferObject = New TransferObjects.CmTransferObject(lCompetence, lSource.Object, lTarget.Object, lSyncCommon.Object, lStatuses.Object, Nothing)

        ' The competence must yield exactly one associated object, the request type. Its
        ' deactivation must hand the target's existing row to the status modifier.
        lCompetenceObject.GetAssociatedTransferObjects().Single().DeactivateOldObjectInTargetDatabase()

        lStatuses.Verify(Sub(x) x.DeactivateOldObject(lOldRequestType), Times.Once())
    End Sub

    ''' <summary>A component "Copper" of the given source database.</summary>
    Private Class ComponentTransfer
        Inherits TransferObjects.CpTransferObject

        ''' <summary>
        ''' The target unit of work, common helpers and status API are all Nothing, so only the
        ''' source is available to the update.
        ''' </summary>
        Public Sub New(aSource As IUnitOfWork)
            MyBase.New(New SyncObjectDTO With {.ShortDescription = "Copper", .Type = ObjectType.Component}, aSource, Nothing, Nothing, Nothing)
        End Sub

        Public Sub Update(aTarget As RndvCp)
            ' Calls the protected member so the test can drive it on a target row of its own.
            UpdateTargetObject(aTarget)
        End Sub
    End Class

    <Fact>
    Public Sub AnUpdatedComponentKeepsItsTargetKey()
        Dim lSource As New Mock(Of IUnitOfWork)
        ' The source holds Copper with key 3. The target row has key 8 and a lower-case
        ' description.
        lSource.Setup(Function(x) x.GetRepository(Of RndvCp)().Read()).Returns({New RndvCp With {.CP = 3D, .SHORT_DESC = "Copper"}}.AsQueryable())
        Dim lTarget As New RndvCp With {.CP = 8D, .SHORT_DESC = "copper"}

        ' The description must be copied from the source while key 8 is kept, so the update must
        ' not carry over the source's CP 3.
        Call New ComponentTransfer(lSource.Object).Update(lTarget)

        Assert.Equal(8D, lTarget.CP)
        Assert.Equal("Copper", lTarget.SHORT_DESC)
    End Sub

End Class
