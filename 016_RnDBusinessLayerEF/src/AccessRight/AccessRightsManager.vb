' Manages the per-object access-right rows of entities that carry an access-right collection,
' reaching those rows through Entity Framework metadata and reflection instead of typed
' properties. InitializeAccessRights first writes baseline Read rows (UP -4, plus UP -5 for
' versioned configurational entities) through a separate inner session. Initialize then rebuilds
' each entity's collection in the caller's session by dropping negative-UP rows and copying rows
' from a template or parent. SetAccessRights merges DTOs into a collection by their (UP, US) key,
' and RemoveAccessRights deletes matching keys; both put audit text on the affected rows through
' InsertAudit. Bill-of-material headers take their own path, copying rights from their info field
' and combining rows already in the database with rows still pending in the context.
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Config
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.History.ExtensionMethods
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.CustomFunctionTypes
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.Enums.EdmFunctions
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.EF.MetaData
Imports RnD.BusinessLayer.EF.ExtensionMethods.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities

Namespace AccessRight
    ''' <summary>
    ''' Every operation except the inner save in InitializeAccessRights runs against the Session
    ''' supplied through SessionObject, so entities passed in must be tracked by that same session.
    ''' </summary>
    Public Class AccessRightsManager
        Inherits SessionObject
        Public Sub New(aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' The attribute keeps the PostSharp logging aspect off this shared logger field.
        ''' </summary>
        <Log(AttributeExclude:=True)>
        Private Shared ReadOnly Log As LorriVio.Logger.ILog =
                LorriVio.Logger.LogManager.GetLogger(GetType(AccessRightsManager))

        ' The user profile, user and access right columns every access-right entity has, read and
        ' written by name through the entity's metadata.
        Private Const mUPPropertyName As String = "UP"
        Private Const mUSPropertyName As String = "US"
        Private Const mARPropertyName As String = "AR"

#Region "Initilialization according to parent object"

        ''' <summary>
        ''' Initialize the object access rights (UP=-4L, US=0L) (and their relationships) according to the parent object received 
        ''' Then the ownership / assignment should be handled:
        ''' - owner: UP=-5L, US=0L
        ''' -(assignee: UP=-x, US=y)
        ''' This function will insert the INSERT clauses of the access rights in the received inner session
        ''' </summary>
        ''' <param name="aEntities"></param>
        <Log(AttributeExclude:=True)>
        Public Sub InitializeAccessRights(ByVal aEntities As List(Of IEntityWithAccessRights))
            'Step 1: insert the access right entities into the database with the help of an inner session. The work is done in a different session, not to confuse/mix/pollute the objects stored in the external session
            Dim lSpatialIndexSession As Interfaces.ISession(Of RnDConnection) =
                    Factory.SessionFactoryLocator.Factory.Create(Me.Session.ConnectionName, DatabaseAccessMode.ReadWrite,
                                                                 Me.Session.TimeZoneId, Transactions.TransactionScopeOption.Suppress,
                                                                 False, Nothing, Guid.Empty,
                                                                 Me.Session, False)
            ' The Finally block cleans up the inner session whether or not SaveChanges throws. An
            ' exception still propagates, so step 2 is skipped when the baseline rows could not be
            ' saved.
            Try
                For Each lEntity In aEntities
                    ' Each entity's baseline rows are added to the inner session's DbSet; nothing
                    ' is written until every entity in the list has been processed.
                    AddViewAccess(lEntity, lSpatialIndexSession)
                Next

                ' All rows added by the loop are written in a single save on the inner session,
                ' not on Me.Session.
                lSpatialIndexSession.SaveChanges("Object access rights initialization", True, False)
            Finally
                lSpatialIndexSession.CleanUp(False)
            End Try

            'Step 2: initialize the object access rights with the help of the business function with the help of the objects stored int the mext session
            For Each lEntity In aEntities
                ' Runs only after the inner save succeeded. It works on the entities as tracked by
                ' the caller's session, removing negative-UP rows and copying template or parent
                ' rows.
                Initialize(lEntity)
            Next
        End Sub

        ''' <summary>
        ''' The row type is not known at compile time. It is the generic element type of the
        ''' entity's access-right navigation, read from EntityMetaData after
        ''' ObjectContext.GetObjectType unwraps any EF proxy type. Rows go into the DbSet of the
        ''' session passed in, not into Me.Session.
        ''' </summary>
        Friend Sub AddViewAccess(ByVal aEntityWithAccessRights As IEntityWithAccessRights,
                                 ByVal aInnerSession As Interfaces.ISession(Of RnDConnection))
            Dim lArType As Type =
                    EntityMetaData.GetMetadata(System.Data.Entity.Core.Objects.ObjectContext.GetObjectType(aEntityWithAccessRights.GetType())).
                        AccessRightProperty.
                        GenericType
            ' Set(Type) returns the non-generic DbSet, so rows are added as Object and inserted
            ' when the inner session saves.
            Dim lAcDbSet As DbSet = aInnerSession.Context.Set(lArType)

            ' Versioned configurational entities get an extra UP -5 row before the UP -4 row that
            ' every entity receives, so they end up with two Read rows and other entities with
            ' one.
            If TypeOf aEntityWithAccessRights Is IConfigurationalEntityWithVersioning Then
                ' check out
                AddACInstance(aEntityWithAccessRights, lArType, lAcDbSet, -5L)
            End If

            AddACInstance(aEntityWithAccessRights, lArType, lAcDbSet, -4L)
        End Sub

        <Log(AttributeExclude:=True)>
        Private Sub AddACInstance(ByVal lEntityWithAccessRights As IEntityWithAccessRights, ByVal lArType As Type, ByVal lAcDbSet As DbSet, ByVal aUp As Decimal)
            ' The row is created by reflection from the resolved type, so that type needs a public
            ' parameterless constructor.
            Dim lAR As IAccessRightEntity = Activator.CreateInstance(lArType)

            ' Copies the owning entity's key values into same-named properties of the row. This
            ' ties the row to its entity without setting a navigation property.
            EntityMetaData.MapPrimaryKeys(lEntityWithAccessRights, lAR)

            ' With US zero the row is a profile-level entry, and AR is always Read for these
            ' baseline rows.
            lAR.UP = aUp
            lAR.US = 0
            lAR.AccessRight = Global.RnD.Common.Enums.AccessRight.Read
            lAcDbSet.Add(lAR)
        End Sub

        <Log(AttributeExclude:=True)>
        Friend Sub Initialize(ByVal aDomainObjectWithLifecycle As IEntityWithAccessRights)
            ' An entity whose access right is still 0 is raised to Read before its rows are
            ' touched.
            If aDomainObjectWithLifecycle.AccessRight = 0 Or aDomainObjectWithLifecycle.AccessRight = 0 Then
                aDomainObjectWithLifecycle.AccessRight = Global.RnD.Common.Enums.AccessRight.Read
            End If

            Dim lEntityWAccessRights As IEntityWithAccessRights = aDomainObjectWithLifecycle

            Dim lType As Type
            Dim lMetaData As EntityMetaData
            Dim lAcEntities As List(Of Object)

            ' The Else branch resolves the unproxied type, its metadata and the current
            ' access-right rows that the rest of the method relies on.
            If lEntityWAccessRights Is Nothing Then
                Return
            Else
                lType = ObjectContext.GetObjectType(lEntityWAccessRights.GetType())
                Log.InfoFormat("Starting object access right initialization (domain object type: '{0}')...", lType.Name)

                lMetaData = EntityMetaData.GetMetadata(lType)

                ' The removal loop further down iterates this List, not the navigation collection
                ' it removes from.
                lAcEntities = ReflectionHelper.GetAcEntities(lEntityWAccessRights)

                'the RIGHT object bom_header is a very big, so initialization via SQL can be very performant
                If lType Is GetType(RndvBomHeader) Then
                    ' Bill-of-material headers return here, before the negative-UP cleanup and the
                    ' template logic. Their rows are derived from the referenced info field and
                    ' merged through SetAccessRights.
                    AssignBomHeaderAccessRights(TryCast(aDomainObjectWithLifecycle, RndvBomHeader))

                    Return
                End If
            End If

            ' The navigation collection is held as Object because its element type varies by
            ' entity; adds and removes go through the reflected methods stored in the metadata.
            Dim lAcCollection As Object = lMetaData.AccessRightProperty.GetValue(lEntityWAccessRights)

            For Each lAc As Object In lAcEntities
                ' Every row whose UP is negative is taken out of the collection, which covers the
                ' UP -4 and UP -5 baseline rows. There is no DeleteObject call here. Example: rows
                ' with UP -4, -5 and 12 leave only the UP 12 row.
                If Convert.ToDecimal(ReflectionHelper.GetEntityMetaData(lAc).PropertyDictionary(mUPPropertyName).GetValue(lAc), System.Globalization.CultureInfo.InvariantCulture) < 0 Then
                    lMetaData.AccessRightRemoveMethod.Invoke(lAcCollection, New Object() {lAc})
                End If
            Next

            ' Only types with configurational metadata go on to copy rows; for all other types the
            ' method ends after the negative rows are removed.
            If lMetaData.ConfigurationalTypeMD IsNot Nothing Then
                Dim lTemplateAcEntities As List(Of Object) = ReflectionHelper.GetAcEntitiesFromTemplate(lEntityWAccessRights)

                ' Template rows take precedence. The parent copy for the -6 cases below is tried
                ' only when the template yields no rows.
                If lTemplateAcEntities.Count > 0 Then
                    For Each lAcFromTemplate As Object In lTemplateAcEntities
                        ' Each template row is attached to the caller's context, using its CLR
                        ' type name as the entity set name, and then added to the navigation, so
                        ' it is inserted on the next save.
                        Session.Context.AsObjectContext.AddObject(lAcFromTemplate.GetType().Name, lAcFromTemplate)

                        lMetaData.AccessRightAddMethod.Invoke(lAcCollection, New Object() {lAcFromTemplate})
                    Next
                Else
                    Dim lScPg As RndvScPg = TryCast(aDomainObjectWithLifecycle, RndvScPg)
                    Dim accessInitializationFromParentIsDone As Boolean = False

                    ' A RndvScPg with PG -6 gets a new RndvScPgAc for every row of its RndvSc
                    ' parent, copying AR, UP and US. No keys are mapped explicitly; adding the row
                    ' to lScPg.RndvScPgAc is what links it.
                    If lScPg IsNot Nothing AndAlso lScPg.PG = -6 Then
                        For Each lScAc In lScPg.RndvSc.RndvScAc.Select(Function(s) New RndvScPgAc() With {.AR = s.AR, .UP = s.UP, .US = s.US})
                            lScPg.RndvScPgAc.Add(lScAc)
                        Next

                        accessInitializationFromParentIsDone = True
                    Else
                        Dim lScPa As RndvScPa = TryCast(aDomainObjectWithLifecycle, RndvScPa)
                        ' Same copy for a RndvScPa with PA -6, but the rows are read from the
                        ' RndvSc reached through its RndvScPg.
                        If lScPa IsNot Nothing AndAlso lScPa.PA = -6 Then
                            For Each lScAc In lScPa.RndvScPg.RndvSc.RndvScAc.Select(Function(s) New RndvScPaAc() With {.AR = s.AR, .UP = s.UP, .US = s.US})
                                lScPa.RndvScPaAc.Add(lScAc)
                            Next

                            accessInitializationFromParentIsDone = True
                        End If
                    End If

                    ' The method does not fail when no row source was found; it only logs the
                    ' fact.
                    If Not accessInitializationFromParentIsDone Then
                        Log.Info("The domain object received as parameter doesn't have access right data. Nothing has to be initialized. Skipping.")
                    End If
                End If
            End If

            Log.Info("Object access right initialization is done.")
        End Sub

#End Region

        ''' <summary>
        ''' Function returnbing Access rights and cwhich should be on object. If object is configurational and Configurational acces rights exists, for given Object and his Type, then returns these access rights
        ''' </summary>
        ''' <param name="aObjectType"></param>
        ''' <returns></returns>
        <Log(AttributeExclude:=True)>
        Public Function GetInitialAccessRights(ByVal aObjectType As ObjectType) As List(Of AccessRightDTO)
            Dim lResult As New List(Of AccessRightDTO)()
            ' The custom function is resolved by its script name. When none is configured, the
            ' method returns an empty list instead of failing.
            Dim lExtension As IAccessRightFunctions = Session.CustomFunctionResolver.GetCustomFunction(Of IAccessRightFunctions)("GetConfigurationalAccessRights.vb")

            If lExtension IsNot Nothing Then
                Try
                    Dim lAccessRightList As List(Of IAccessRight)
                    ' The stopwatch scope wraps only the custom call, so the timing covers the
                    ' extension code and not the DTO conversion.
                    Using New CustomCodeStopwatchScope(Session, lExtension)
                        lAccessRightList = lExtension.GetConfigurationalInitialAccessRights(aObjectType)
                    End Using

                    ' Each IAccessRight is converted to AccessRightDTO through the customization
                    ' factory. Errors raised during this conversion are handled by the same Catch
                    ' as errors from the extension.
                    lResult.AddRange(lAccessRightList.Select(Function(s) Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of AccessRightDTO)(s)))
                Catch ex As Exception
                    ' Any failure is logged together with its exception and then replaced by a
                    ' translated BusinessException, which does not carry the original exception.
                    Log.[Error]("Custom function 'GetConfigurationalAccessRights.vb' failed!", ex)

                    Throw New BusinessException(GetTranslatedException("GetConfigurationalAccessRights"))
                End Try
            End If

            Return lResult
        End Function

        <Log(AttributeExclude:=True)>
        Public Sub RemoveInitialAccessRights(ByVal aEntityWithAr As IEntityWithAccessRights)
            Dim lType As Type = ObjectContext.GetObjectType(aEntityWithAr.GetType())
            Dim lMetaData As EntityMetaData = EntityMetaData.GetMetadata(lType)

            ' The collection is reloaded from the database first, so rows saved by the inner
            ' session of InitializeAccessRights are in the navigation before the filter runs.
            ReloadAccessRightEntitiesFromDb(aEntityWithAr, lMetaData)

            Log.InfoFormat("Starting object access right initialization (domain object type: '{0}')...", lType.Name)

            Dim lACEntities As List(Of Object) = ReflectionHelper.GetAcEntities(aEntityWithAr)
            Dim lAcCollection As Object = lMetaData.AccessRightProperty.GetValue(aEntityWithAr)

            For Each lEntity As Object In lACEntities
                ' Unlike Initialize, this removes only rows with UP exactly -4; UP -5 and other
                ' negative rows stay. Rows are only taken out of the collection, with no
                ' DeleteObject call.
                If Convert.ToDecimal(ReflectionHelper.GetEntityMetaData(lEntity).PropertyDictionary(mUPPropertyName).GetValue(lEntity), System.Globalization.CultureInfo.InvariantCulture) = -4 Then
                    lMetaData.AccessRightRemoveMethod.Invoke(lAcCollection, New Object() {lEntity})
                End If
            Next
        End Sub

        Private Sub ReloadAccessRightEntitiesFromDb(ByVal aEntityWithAccessRights As IEntityWithAccessRights, ByVal aEntityMetaData As EntityMetaData)
            ' Explicit loading through DbContext.Entry, using the navigation's property name; EF
            ' merges the loaded rows into the tracked collection.
            Session.Context.Entry(aEntityWithAccessRights).Collection(aEntityMetaData.AccessRightProperty.PropertyName).Load()
        End Sub

        ''' <summary>
        ''' Chooses which audit wording InsertAudit applies to a row.
        ''' </summary>
        Public Enum AccessRightModification
            Added
            Modified
            Removed
        End Enum

        ''' <summary>
        ''' Merges DTOs into the entity's collection: each DTO either overwrites AR on the existing
        ''' row with the same (UP, US) key or becomes a new row. Existing rows that match no DTO are
        ''' kept, so this method never removes rights.
        ''' </summary>
        Public Sub SetAccessRights(ByVal aEntityWithAccessRight As IEntityWithAccessRights, ByVal aAccessRights As List(Of AccessRightDTO))
            Dim lAccessRightKeyComparer As New AccessRightKeyComparer()
            Dim lErrorMsg As String = String.Empty

            Dim lDomainObject As IEntityWithAccessRights = aEntityWithAccessRight

            Dim lSourceType As Type = lDomainObject.GetType()

            Dim lSourceAcEntityMetadata As EntityMetaData = ReflectionHelper.GetEntityMetaData(lDomainObject)

            If lSourceAcEntityMetadata IsNot Nothing Then
                Dim lSourceAcCollection As Object = lSourceAcEntityMetadata.AccessRightProperty.GetValue(lDomainObject)

                ' The row type comes from the source metadata's AccessRightPropertyType. That
                ' type's own metadata supplies the UP, US and AR accessors used below.
                Dim lTargetType As Type = lSourceAcEntityMetadata.AccessRightPropertyType
                Dim lTargetMetadata As EntityMetaData = EntityMetaData.GetMetadata(lTargetType)

                If lTargetMetadata IsNot Nothing Then
                    Dim lAllAcEntities As List(Of Object) = ReflectionHelper.GetAcEntities(lDomainObject)

                    ' Distinct with AccessRightComparer skips DTOs that the comparer treats as
                    ' equal to an earlier one and keeps the first of each.
                    For Each lUpdateAccessRightItem As AccessRightDTO In aAccessRights.Distinct(New AccessRightComparer())
                        ' A candidate row is built for every DTO, but it is attached only when no
                        ' existing row matches its key; otherwise it is discarded.
                        Dim lNewAcObject As Object = MapAccessRight(lUpdateAccessRightItem, lTargetType)

                        MapPrimaryKeys(lDomainObject, lNewAcObject)

                        Dim lIsUpdatedOrAdded As Boolean = False

                        ' Linear search over the existing rows by (UP, US). The first match
                        ' updates that row and ends the search.
                        For Each lCurrentAcItem In lAllAcEntities
                            Dim lCurrentKey As New AccessRightKeyDTO() With {
                            .UserProfileId = Convert.ToDecimal(lTargetMetadata.PropertyDictionary(mUPPropertyName).GetValue(lCurrentAcItem), System.Globalization.CultureInfo.InvariantCulture),
                            .UserId = Convert.ToDecimal(lTargetMetadata.PropertyDictionary(mUSPropertyName).GetValue(lCurrentAcItem), System.Globalization.CultureInfo.InvariantCulture)
                        }

                            ' AccessRightKeyComparer compares the row's key with the DTO itself,
                            ' which is passed as the second argument.
                            If lAccessRightKeyComparer.Equals(lCurrentKey, lUpdateAccessRightItem) Then
                                ' The stored AR is read through CInt, so it must convert to an
                                ' integer enum value.
                                Dim lOldValue As Global.RnD.Common.Enums.AccessRight = CInt(lTargetMetadata.PropertyDictionary(mARPropertyName).GetValue(lCurrentAcItem))
                                Dim lNewValue As Global.RnD.Common.Enums.AccessRight = ConvertAccessRight(lUpdateAccessRightItem.AccessType)

                                lTargetMetadata.PropertyDictionary(mARPropertyName).SetValue(lCurrentAcItem, lNewValue)

                                lIsUpdatedOrAdded = True

                                ' An audit entry is written only when the value actually changes.
                                ' Setting the same right again still counts as a match but
                                ' produces no audit.
                                If lOldValue <> lNewValue Then
                                    InsertAudit(lCurrentAcItem, AccessRightModification.Modified, lCurrentKey.UserProfileId, lCurrentKey.UserId, lOldValue)
                                End If

                                Exit For
                            End If
                        Next

                        If Not lIsUpdatedOrAdded Then
                            ' The audit text is set on the new row before it is attached to the
                            ' context and the collection, so it becomes part of the inserted
                            ' values.
                            InsertAudit(lNewAcObject, AccessRightModification.Added, lUpdateAccessRightItem.UserProfileId, lUpdateAccessRightItem.UserId)
                            Session.Context.AsObjectContext.AddObject(lNewAcObject.GetType().Name, lNewAcObject)

                            lSourceAcEntityMetadata.AccessRightAddMethod.Invoke(lSourceAcCollection, New Object() {lNewAcObject})
                        End If
                    Next
                Else
                    lErrorMsg &= String.Format("Entity Metadata for Type {0} does not exists", lTargetType)
                End If
            Else
                lErrorMsg &= String.Format("Entity Metadata for Type {0} does not exists", lSourceType)
            End If
        End Sub

        Public Sub CreateAccessRights(ByVal aEntityWithAccessRight As IEntityWithAccessRights, ByVal aAccessRights As List(Of AccessRightDTO))
            ' Same merge as UpdateAccessRights. Creating rights for a key that already exists
            ' updates that row instead of failing.
            SetAccessRights(aEntityWithAccessRight, aAccessRights)
        End Sub

        Public Function ReadAccessRights(ByVal aEntityWithAccessRight As IEntityWithAccessRights) As List(Of AccessRightDTO)
            Dim lAllAcs As List(Of Object) = ReflectionHelper.GetAcEntities(aEntityWithAccessRight)
            Dim lResult As New List(Of AccessRightDTO)()
            ' One AuthenticationInfo built from the context is shared by all mapped rows.
            Dim lAuth As New AuthenticationInfo(Session.Context)

            For Each lACEntityObj In lAllAcs
                Dim lAC As AccessRightDTO = CustomMapper.MapEntityToDto(lACEntityObj, lAuth)

                ' Rows for which the mapper returns Nothing are left out of the result.
                If lAC IsNot Nothing Then
                    lResult.Add(lAC)
                End If
            Next

            Return lResult
        End Function

        Public Sub UpdateAccessRights(ByVal aEntityWithAccessRight As IEntityWithAccessRights, ByVal aAccessRights As List(Of AccessRightDTO))
            SetAccessRights(aEntityWithAccessRight, aAccessRights)
        End Sub

        ''' <summary>
        ''' Rows whose (UP, US) key appears in aRemovedItemKeys are audited, marked deleted and
        ''' taken out of the navigation collection; keys with no matching row are ignored. Changes
        ''' are saved here only when aSaveChanges is True; otherwise a later save by the caller
        ''' commits them.
        ''' </summary>
        Public Sub RemoveAccessRights(ByVal aEntityWithAccessRight As IEntityWithAccessRights, ByVal aRemovedItemKeys As List(Of AccessRightKeyDTO),
                                      Optional ByVal aSaveChanges As Boolean = False)
            Dim lAccessRightKeyComparer As New AccessRightKeyComparer()
            Dim lDomainObject As IEntityWithAccessRights = aEntityWithAccessRight

            If lDomainObject IsNot Nothing Then
                Dim lMetadata As EntityMetaData = EntityMetaData.GetMetadata(ObjectContext.GetObjectType(lDomainObject.GetType()))

                If lMetadata IsNot Nothing Then
                    ' An entity type without an access-right navigation raises a business error
                    ' instead of being silently skipped.
                    If lMetadata.AccessRightProperty Is Nothing Then
                        Throw New BusinessException(GetTranslatedException("NoAccesRightNavigation"))
                    End If

                    Dim lAcCollection As Object = lMetadata.AccessRightProperty.GetValue(lDomainObject)

                    ' The rows are read once into this list. The loop removes rows from the
                    ' navigation collection, never from this list.
                    Dim lAllAcEntities As List(Of Object) = ReflectionHelper.GetAcEntities(lDomainObject)

                    Dim lTargetMetadata As EntityMetaData = EntityMetaData.GetMetadata(lMetadata.AccessRightPropertyType)

                    For Each lCurrentAcItem As Object In lAllAcEntities
                        Dim lCurrentKey As New AccessRightKeyDTO() With {
                            .UserId = Convert.ToDecimal(lTargetMetadata.PropertyDictionary(mUSPropertyName).GetValue(lCurrentAcItem), System.Globalization.CultureInfo.InvariantCulture),
                            .UserProfileId = Convert.ToDecimal(lTargetMetadata.PropertyDictionary(mUPPropertyName).GetValue(lCurrentAcItem), System.Globalization.CultureInfo.InvariantCulture)
                        }

                        If aRemovedItemKeys.Contains(lCurrentKey, lAccessRightKeyComparer) Then
                            ' The audit runs first, while the row is still a live tracked entity,
                            ' and only then is the row deleted.
                            InsertAudit(lCurrentAcItem, AccessRightModification.Removed, lCurrentKey.UserProfileId, lCurrentKey.UserId)
                            ' DeleteObject marks the row itself as deleted in the context;
                            ' removing it from the collection keeps the in-memory navigation
                            ' consistent with that.
                            Session.Context.AsObjectContext.DeleteObject(lCurrentAcItem)
                            lMetadata.AccessRightRemoveMethod.Invoke(lAcCollection, New Object() {lCurrentAcItem})
                        End If
                    Next

                    If aSaveChanges Then
                        Session.Context.SaveChanges()
                    End If
                End If
            End If
        End Sub

        <Log(AttributeExclude:=True)>
        Private Sub InsertAudit(ByRef item As Object, ByVal aAccessRightModification As AccessRightModification, ByVal aUpId As Decimal, ByVal aUsId As Decimal, Optional ByVal aOldValue As Global.RnD.Common.Enums.AccessRight = Nothing)
            Dim lWhat As What
            Dim lItemAsAuditable As Global.RnD.Common.History.IAuditable = TryCast(item, Global.RnD.Common.History.IAuditable)

            If lItemAsAuditable IsNot Nothing Then
                Dim lAdditionalValues As New Dictionary(Of String, Object)

                ' A US of zero or below makes this a profile entry, regardless of UP.
                If aUsId > 0 Then
                    ' The user for this US must exist, because its USERNAME is read directly.
                    Dim lUserName As RndvUs = Session.Context.RndvUs.FindFast(Session.Context, aUsId)
                    lAdditionalValues.Add("USER_NAME", lUserName.USERNAME)

                    Select Case aAccessRightModification
                        Case AccessRightModification.Added
                            lWhat = What.UserAssignmentAdded
                        Case AccessRightModification.Modified
                            ' AR_OLD is added only for Modified, the one case where callers pass a
                            ' previous value.
                            lAdditionalValues.Add("AR_OLD", aOldValue)
                            lWhat = What.UserAssignmentChanged
                        Case AccessRightModification.Removed
                            lWhat = What.UserAssignmentRemoved
                    End Select
                Else
                    ' The profile is looked up by UP with a second key argument of 1, and it must
                    ' exist because its DESCRIPTION is read directly.
                    Dim lUserProfile As RndvUp = Session.Context.RndvUp.FindFast(Session.Context, aUpId, 1)
                    lAdditionalValues.Add("UP_SHORT_DESC", lUserProfile.DESCRIPTION)

                    Select Case aAccessRightModification
                        Case AccessRightModification.Added
                            lWhat = What.UserProfileAssignmentAdded
                        Case AccessRightModification.Modified
                            lAdditionalValues.Add("AR_OLD", aOldValue)
                            lWhat = What.UserProfileAssignmentChanged
                        Case AccessRightModification.Removed
                            lWhat = What.UserProfileAssignmentRemoved
                    End Select
                End If

                ' WHAT is first set to the enum's description. SetAuditWhatDescription then
                ' receives that text together with the extra values to build the final wording.
                lItemAsAuditable.WHAT = lWhat.GetDescription()
                lItemAsAuditable.SetAuditWhatDescription(lItemAsAuditable.WHAT, Session, Nothing, lAdditionalValues)
            End If
        End Sub

        Private Sub AssignBomHeaderAccessRights(ByVal aBomHeader As RndvBomHeader)
            ' SP, SP_VERSION, ICNODE and IINODE of the header select the info field whose rights
            ' are copied. SetAccessRights then merges them, so header rows with other keys remain.
            Dim lInfoFieldAc As List(Of AccessRightDTO) = GetAccessRightsOfInfoField(aBomHeader.SP, aBomHeader.SP_VERSION, aBomHeader.ICNODE, aBomHeader.IINODE)

            SetAccessRights(aBomHeader, lInfoFieldAc)
        End Sub

        <Log(AttributeExclude:=True)>
        Private Function GetAccessRightsOfInfoField(aSp As Decimal, aSpVersion As Decimal, aICNODE As Decimal, aIINODE As Decimal) As List(Of AccessRightDTO)
            '1. select all access rights on the current infofield (spIi) from the database
            Dim lExistingAccessRights As List(Of RndvSpIiAc) =
                    Session.Context.RndvSpIiAc.Where(Function(x) x.SP = aSp AndAlso x.SP_VERSION = aSpVersion AndAlso x.ICNODE = aICNODE AndAlso x.IINODE = aIINODE).ToList()

            '2. select all access rights on the current infofield (spIi) from the current db context memory (because we have 2 contexts: spatial selection and object update)
            Dim lExistingAccessRightsEnumerable As List(Of RndvSpIiAc) =
                Session.Context.RndvSpIiAc.Local.Where(Function(x) x.SP = aSp AndAlso x.SP_VERSION = aSpVersion AndAlso x.ICNODE = aICNODE AndAlso x.IINODE = aIINODE).ToList()

            Dim lResult As New List(Of AccessRightDTO)

            For Each lEntity As RndvSpIiAc In lExistingAccessRights
                'add all the access right which are not inherited and SHOULD NOT BE removed (convert -4L to null UP / US)
                If lEntity.UP > 0 OrElse lEntity.US > 0 Then
                    ' The AR description becomes AccessType; MapAccessRight later turns it back
                    ' into the enum through ConvertAccessRight.
                    lResult.Add(New AccessRightDTO() With {.UserProfileId = lEntity.UP, .UserId = lEntity.US, .AccessType = lEntity.AR.GetDescription()})
                End If

                'no endless cycling
                Dim lDb As RndvSpIiAc = lExistingAccessRightsEnumerable.FirstOrDefault(Function(x) x.UP = lEntity.UP AndAlso x.US = lEntity.US)

                ' Taking out the local copy of each database row leaves only rows that exist in
                ' memory alone, so no key is added twice. Example: database rows (UP 3, US 0) and
                ' (UP -4, US 0) plus an in-memory-only row (UP 0, US 7) give DTOs for UP 3 and for
                ' US 7. The -4 row is dropped because neither of its values is positive.
                If lDb IsNot Nothing Then
                    lExistingAccessRightsEnumerable.Remove(lDb)
                End If
            Next

            For Each lEntity As RndvSpIiAc In lExistingAccessRightsEnumerable
                'add all the access right which are NOT ON THE DB but in the Current DB CONTEXT (= marked for insert) and are not removed
                If lEntity.UP > 0 OrElse lEntity.US > 0 Then
                    lResult.Add(New AccessRightDTO() With {.UserProfileId = lEntity.UP, .UserId = lEntity.US, .AccessType = lEntity.AR.GetDescription()})
                End If
            Next

            Return lResult
        End Function

        ''' <summary>
        ''' Enumerating the query runs it against the database. Each profile becomes a DTO with
        ''' NoAccess and no UserId set.
        ''' </summary>
        Private Function BuildDocumentAccessRightList(ByVal aUserProfileList As Linq.IQueryable(Of RndvUp)) As List(Of AccessRightDTO)
            Dim lResult As New List(Of AccessRightDTO)

            For Each lResultRow In aUserProfileList
                Dim lAccessRightDto As New AccessRightDTO() With {.UserProfileId = lResultRow.UP, .AccessType = Global.RnD.Common.Enums.AccessRight.NoAccess.GetDescription()}
                lResult.Add(lAccessRightDto)
            Next

            Return lResult
        End Function

        ''' <summary>
        ''' Returns a deferred query that reads nothing until enumerated, and includes only profiles
        ''' whose ACTIVE equals NullableBool.True.
        ''' </summary>
        Private Function GetAllActiveUserProfiles() As IQueryable(Of RndvUp)
            Dim lResult = From lUp In Session.Context.RndvUp
                          Where lUp.ACTIVE = NullableBool.True
                          Select lUp

            Return lResult
        End Function

        ''' <summary>
        ''' Copies each key value of the source entity into the target property of the same name.
        ''' Keys the target lacks are skipped, and nothing is copied when either side has no
        ''' metadata. Example: a source keyed by SP and SP_VERSION fills those two properties on a
        ''' row that has them.
        ''' </summary>
        Protected Function MapPrimaryKeys(ByVal aSource As Object, ByRef aTarget As Object) As Object
            Dim lSourceMetaData As EntityMetaData = ReflectionHelper.GetEntityMetaData(aSource)
            Dim lTargetAuditMetaData As EntityMetaData = ReflectionHelper.GetEntityMetaData(aTarget)

            If lSourceMetaData IsNot Nothing AndAlso lTargetAuditMetaData IsNot Nothing Then
                For Each lPrimaryKey As PropertyMetaData In lSourceMetaData.Keys
                    If lTargetAuditMetaData.PropertyDictionary.Keys.Contains(lPrimaryKey.PropertyName) Then
                        lTargetAuditMetaData.PropertyDictionary(lPrimaryKey.PropertyName).SetValue(aTarget, lPrimaryKey.GetValue(aSource))
                    End If
                Next
            End If

            Return True
        End Function

        Protected Function MapAccessRight(ByVal aSource As AccessRightDTO, ByVal aTargetType As Type) As Object
            ' The row is returned even when its type has no metadata, in which case none of its
            ' properties are set.
            Dim lTarget As Object = Activator.CreateInstance(aTargetType)
            Dim lTargetMetaData As EntityMetaData = EntityMetaData.GetMetadata(aTargetType)

            If lTargetMetaData IsNot Nothing Then
                ' US and UP are copied from the DTO unconditionally.
                lTargetMetaData.PropertyDictionary(mUSPropertyName).SetValue(lTarget, aSource.UserId)
                lTargetMetaData.PropertyDictionary(mUPPropertyName).SetValue(lTarget, aSource.UserProfileId)

                ' AR is set only when AccessType is non-empty; otherwise the row keeps its type's
                ' default AR.
                If Not String.IsNullOrEmpty(aSource.AccessType) Then
                    Dim lAR As Global.RnD.Common.Enums.AccessRight = ConvertAccessRight(aSource.AccessType)
                    lTargetMetaData.PropertyDictionary(mARPropertyName).SetValue(lTarget, lAR)
                End If
            End If

            Return lTarget
        End Function

    End Class
End Namespace
