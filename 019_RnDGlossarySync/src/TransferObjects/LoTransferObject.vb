' Copies a location record and its allergen links from a source unit of work into a target one, on
' top of a generic transfer base without versioning. GetReferencedData turns the location's type
' into a dependent location-type transfer object. GetAssociatedTransferObjects builds one allergen
' transfer object per distinct allergen linked to the source location. TransferAssociations must
' come after that call, since it needs both the flag that call sets and the list it fills; it then
' writes the link rows into the target. Updates copy description, time zone, last-modified and a
' type key matched by description, and both create and update also carry the language entities
' across.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects
''' <summary>
''' Represents the data transfer object Location.
'''<para></para>
'''<remarks>For more information see <see cref="GenericTransferObjectWithoutVersioning(Of T, THistory)">GenericTransferObjectWithoutVersioning</see></remarks>
''' </summary>
Partial Public Class LoTransferObject
    Inherits GenericTransferObjectWithoutVersioning(Of RndvLo, RndvLoHs)

#Region "Members"
    ''' <summary>
    ''' Set by GetReferencedLocationType and stays Nothing when no source object is loaded; in that
    ''' case both SetSpecificEntityProperties overloads leave the target's LO_TYPE as it is.
    ''' </summary>
    Protected Overridable Property ReferencedLocationType As ITransferObject

    ''' <summary>
    ''' List handed back to the base by GetReferencedData; it holds the location-type transfer
    ''' object once one has been resolved.
    ''' </summary>
    Protected Overridable Property ReferencedData As List(Of ITransferObject)

    ''' <summary>
    ''' Filled by GetAssociatedAllergens with AlTransferObject instances only, which is why
    ''' TransferAssociations can cast each entry to that type.
    ''' </summary>
    Protected Overridable Property AssociatedAllergens As List(Of ITransferObject)

    ''' <summary>
    ''' Guard flag: only GetAssociatedTransferObjects sets it to True, and TransferAssociations
    ''' throws while it is still False.
    ''' </summary>
    Protected Overrides Property GetAssociationsInvoked As Boolean
#End Region


#Region "Constructors"
    Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aLanguageEntityTransferer As ILanguageEntityTransferer)
        MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
        ReferencedData = New List(Of ITransferObject)
        AssociatedAllergens = New List(Of ITransferObject)
        GetAssociationsInvoked = False
    End Sub

    ''' <summary>
    ''' This constructor is used when transferring an object from the source to the target which might not exist in the target
    ''' since it has to be transferred implicitly. This means the object is needed, because of a reference property which value
    ''' is not null, but it has not to be transferred explicitly.
    '''<para></para>
    ''' <example>For example the transferring of a table TableName which is marked to be transferring with the name TableName
    ''' requires the transferring of ColumnToCheck differently. That means ColumnToCheck doesn't have an synchronizing entry.
    ''' But in the table TableName there might be references to other objects from the table ColumnToCheck. Therefore we need this constructor
    ''' because it's allowed to create such an entry even if we're not explicity transferring data from ColumnToCheck.
    ''' The table TableName can be a history relevant or history irrelevant table. Both of them are possible. Therefore the constructors exists twice.</example>
    ''' </summary>
    ''' <param name="aEntity">A reference database entry.</param>
    ''' <param name="aSourceUoW">For more information see <see cref="IUnitOfWork">IUnitOfWork</see></param>
    ''' <param name="aTargetUoW">For more information see <see cref="IUnitOfWork">IUnitOfWork</see></param>
    ''' <param name="aSyncCommon">For more information see <see cref="ISyncCommon">ISyncCommon</see></param>
    Sub New(aEntity As RndvLo, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aLanguageEntityTransferer As ILanguageEntityTransferer)
        ' Builds a sync entry from the entity's short description with type Location, so the base
        ' can look up this implicitly needed record the same way it looks up one requested
        ' explicitly.
        MyBase.New(New SyncObjectDTO With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.Location}, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
        ReferencedData = New List(Of ITransferObject)
        AssociatedAllergens = New List(Of ITransferObject)
        GetAssociationsInvoked = False
    End Sub

    ''' <summary>
    ''' Business Delegate for mocking in tests
    ''' </summary>
    Sub New()
        ' Unlike the other constructors, this one passes no units of work, sync helper or language
        ' transferer to the base; only the lists and the guard flag are set up.
        ReferencedData = New List(Of ITransferObject)
        AssociatedAllergens = New List(Of ITransferObject)
        GetAssociationsInvoked = False
    End Sub
#End Region


#Region "GenericTransferObject Overrides"
    Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvLo)
        Get
            Return TargetUnitOfWork.LocationRepository
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvLoHs)
        Get
            Return TargetUnitOfWork.LocationHistoryRepository
        End Get
    End Property

    Protected Overrides Sub UpdateTargetObject()

        ' The target row is changed only when the base reports that the source differs from it.
        Dim lIsObjUpdated As Boolean = MyBase.CheckIfModified()

        If lIsObjUpdated = True Then
            ' With no prepared object, the loaded target row itself is edited, so the changes land
            ' on the entity the target unit of work already holds.
            If (NewTargetObjectToTransfer Is Nothing) Then
                NewTargetObjectToTransfer = ObjectFromTargetDB
            End If

            NewTargetObjectToTransfer.DESCRIPTION = ObjectFromSourceDB.DESCRIPTION
            NewTargetObjectToTransfer.TIMEZONE = ObjectFromSourceDB.TIMEZONE
            NewTargetObjectToTransfer.LAST_MODIFIED = ObjectFromSourceDB.LAST_MODIFIED

            ' The source type key is not copied. Instead, the target type is found by matching its
            ' description, so the target row points at a key that exists in the target.
            Dim lLoType As RndvLoType = TargetUnitOfWork.LocationTypeRepository.Read.FirstOrDefault(Function(x) x.DESCRIPTION = ObjectFromSourceDB.RndvLoType.DESCRIPTION)

            If lLoType IsNot Nothing Then
                NewTargetObjectToTransfer.LO_TYPE = lLoType.LO_TYPE
            Else

                ' If Read finds no match, ReadLocal is searched with the same description test; if
                ' neither finds one, LO_TYPE keeps the value it already had.
                lLoType = TargetUnitOfWork.LocationTypeRepository.ReadLocal.FirstOrDefault(Function(x) x.DESCRIPTION = ObjectFromSourceDB.RndvLoType.DESCRIPTION)
                If lLoType IsNot Nothing Then
                    NewTargetObjectToTransfer.LO_TYPE = lLoType.LO_TYPE
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvLo, aSourceEntity As RndvLo)
        ' The target keeps the source key, so the same location has the same LO in both databases.
        aTargetEntity.LO = aSourceEntity.LO

        If ReferencedLocationType IsNot Nothing Then
            ' The key comes from the referenced type's NewTargetObjectToTransfer, so that type
            ' must have been transferred before this runs.
            aTargetEntity.LO_TYPE = CType(ReferencedLocationType, LoTypeTransferObject).NewTargetObjectToTransfer.LO_TYPE
        End If
    End Sub

    ''' <summary>
    ''' Same as the overload above, except that the key is supplied by the caller instead of being
    ''' taken from the source entity.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvLo, aID As Decimal)
        aTargetEntity.LO = aID

        If ReferencedLocationType IsNot Nothing Then
            aTargetEntity.LO_TYPE = CType(ReferencedLocationType, LoTypeTransferObject).NewTargetObjectToTransfer.LO_TYPE
        End If
    End Sub

    Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvLo, aTargetHistoryEntity As RndvLoHs)
        aTargetHistoryEntity.LO = aTargetEntity.LO
        ' The history row records the Created description on every call, whatever operation led to
        ' it.
        aTargetHistoryEntity.WHAT = What.Created.GetDescription()
    End Sub

    Protected Overrides Function GetSourceObjectShallowCopy() As RndvLo
        ' Only scalar columns are copied; navigation data such as RndvLoAl and RndvLoType is left
        ' out, so the copy carries no allergen links.
        Return New RndvLo With {.LO = Me.ObjectFromSourceDB.LO,
                                                 .LO_TYPE = Me.ObjectFromSourceDB.LO_TYPE,
                                                 .SHORT_DESC = Me.ObjectFromSourceDB.SHORT_DESC,
                                                 .DESCRIPTION = Me.ObjectFromSourceDB.DESCRIPTION,
                                                 .TIMEZONE = Me.ObjectFromSourceDB.TIMEZONE,
                                                 .EFFECTIVE_FROM = Me.ObjectFromSourceDB.EFFECTIVE_FROM,
                                                 .EFFECTIVE_TILL = Me.ObjectFromSourceDB.EFFECTIVE_TILL,
                                                 .LOG_HS = Me.ObjectFromSourceDB.LOG_HS,
                                                 .ALLOW_MODIFY = Me.ObjectFromSourceDB.ALLOW_MODIFY,
                                                 .ACTIVE = Me.ObjectFromSourceDB.ACTIVE,
                                                 .LC = Me.ObjectFromSourceDB.LC,
                                                 .LC_VERSION = Me.ObjectFromSourceDB.LC_VERSION,
                                                 .SS = Me.ObjectFromSourceDB.SS,
                                                 .TRANSFERRED = Me.ObjectFromSourceDB.TRANSFERRED,
                                                 .LAST_MODIFIED = Me.ObjectFromSourceDB.LAST_MODIFIED
                                                }
    End Function

    Protected Overrides Function GetReferencedData() As List(Of ITransferObject)
        ' Resolves ReferencedLocationType first; this throws if the source type is missing, so the
        ' list below is never returned without it in that case.
        GetReferencedLocationType()

        If ReferencedLocationType IsNot Nothing Then
            ReferencedData.Add(ReferencedLocationType)
        End If

        Return ReferencedData
    End Function

    Protected Overrides Sub TransferRelatedData()
        'No related data for table RNDV_LO
    End Sub

    Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
        ' Appends the allergen objects to the base's AssociatedTransferObjects and only then sets
        ' the flag that allows TransferAssociations to run.
        GetAssociatedAllergens()
        AssociatedTransferObjects.AddRange(AssociatedAllergens)
        GetAssociationsInvoked = True
        Return AssociatedTransferObjects
    End Function

    Protected Overrides Sub TransferAssociations()

        If GetAssociationsInvoked = False Then
            Logger.Instance().Error("Association transfer can not execute without getting associations.")
            Throw New SynchronizationException("Association transfer can not execute without getting associations.")
        End If

        ' Each allergen is handled separately, and its matching source link rows are looked up
        ' again inside TransferCompAlAssociation.
        For Each lAl As AlTransferObject In AssociatedAllergens
            TransferCompAlAssociation(lAl)
        Next
    End Sub

#End Region

#Region "Customization Override Overloading"

    Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
        ' Takes over the target object already prepared by another LoTransferObject; passing any
        ' other type fails at the cast.
        NewTargetObjectToTransfer = (CType(aTransferObject, LoTransferObject)).NewTargetObjectToTransfer
    End Sub

    Protected Overrides Sub OperationalLifecycleExists()
        'implicit custom validation can happen here
    End Sub
#End Region

#Region "Customer Logic"
    Protected Overrides Sub AfterObjectIsCreated(aDestinationObject As RndvLo)
        MyBase.AfterObjectIsCreated(aDestinationObject)

        ' Language entities are transferred after the base's post-create step, so the destination
        ' row already exists when they are attached.
        TransferLanguageEntities(ObjectFromSourceDB, aDestinationObject)
    End Sub

    Protected Overrides Sub AfterObjectIsUpdated(aDestinationObject As RndvLo)
        MyBase.AfterObjectIsUpdated(aDestinationObject)

        ' On update the language entities are reconciled rather than created anew.
        UpdateLanguageEntities(ObjectFromSourceDB, aDestinationObject)
    End Sub
#End Region

#Region "Private Methods"
    Private Sub GetReferencedLocationType()
        If ObjectFromSourceDB IsNot Nothing Then
            ' Looks up the type by the source key, because only the source database is sure to
            ' contain it.
            Dim lLoType As RndvLoType = SourceUnitOfWork.LocationTypeRepository.Read.Where(Function(x) x.LO_TYPE = ObjectFromSourceDB.LO_TYPE).FirstOrDefault()

            If lLoType IsNot Nothing Then
                ReferencedLocationType = New LoTypeTransferObject(lLoType, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, Me.LanguageEntityTransferer)
            Else
                ' A missing source type is fatal: the error is logged with the record's identity
                ' and then thrown as a SynchronizationException.
                Logger.Instance().ErrorFormat("The referenced location type with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.LO_TYPE, SourceSyncObjectDTO.GetIdentityInformation())
                Throw New SynchronizationException("The referenced location type with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.LO_TYPE.ToString(), SourceSyncObjectDTO.GetIdentityInformation())
            End If
        End If
    End Sub

    Private Sub GetAssociatedAllergens()
        Dim lAllergens As HashSet(Of RndvAl) = GetSetOfAssociatedRndvAl()

        For Each lAl As RndvAl In lAllergens
            AssociatedAllergens.Add(New AlTransferObject(lAl, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, Me.LanguageEntityTransferer))
        Next
    End Sub

    Private Function GetSetOfAssociatedRndvAl() As HashSet(Of RndvAl)
        ' The comparer merges allergens it treats as equal. For example, two link rows that
        ' resolve to the same allergen yield one entry and therefore one transfer object.
        Dim lAllergens As New HashSet(Of RndvAl)(New AllergenDefinitionComparer())

        For Each lLoAl As RndvLoAl In ObjectFromSourceDB.RndvLoAl
            ' Each link row's AL value is resolved to its allergen through the shared sync helper,
            ' reading from the source unit of work.
            Dim lAl As RndvAl = SyncCommon.GetAllergenByAssocId(SourceUnitOfWork, lLoAl.AL)
            lAllergens.Add(lAl)
        Next

        Return lAllergens
    End Function

    Private Sub TransferCompAlAssociation(aAssociatedAlTransferObject As AlTransferObject)
        ' Keeps only the source links for this allergen on this location. An empty result creates
        ' nothing.
        Dim lLoAls As List(Of RndvLoAl) = ObjectFromSourceDB.RndvLoAl.Where(Function(x) x.AL = aAssociatedAlTransferObject.ObjectFromSourceDB.AL AndAlso x.LO = ObjectFromSourceDB.LO).ToList()

        If lLoAls IsNot Nothing AndAlso lLoAls.Count > 0 Then
            For Each lLoAl As RndvLoAl In lLoAls
                ' The new link row is built from the target keys of both the location and the
                ' allergen, so both must already have their NewTargetObjectToTransfer set.
                Dim lNewLoAl As New RndvLoAl With {.LO = NewTargetObjectToTransfer.LO,
                                                   .AL = aAssociatedAlTransferObject.NewTargetObjectToTransfer.AL}
                TargetUnitOfWork.LocationAllergensRepository.Create(lNewLoAl)
            Next
        End If
    End Sub
#End Region
End Class
End Namespace
