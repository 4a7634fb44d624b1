' Builds audit (history) rows for entities tracked by an Entity Framework context. ManageHistory
' is the entry point. It checks the entity's auditable part and reads a LOG_HS flag from the
' entity or its parent. When logging is on, SetStandardAuditTrail fills a history-table instance
' with keys, event sequence, reason, user, language and a WHAT description, and extended audit
' entities may be added. The description comes from a resource template whose %name% placeholders
' are resolved by reflection against the entity, its original values, an old entity or extra
' values. Parents are looked up first in a per-manager cache and the added entries, then loaded
' from the store by key.
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.Data.Entity.Core
Imports System.Data.Entity.Core.Objects
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports RnD.Model.EF.History
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports LorriVio.Logger
Imports RnD.Model.EF.NCDS
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF
Imports RnD.Common.History
Imports RnD.Common.Enums
Imports RnD.Common.Attributes
Imports RnD.Model.EF.Attributes
Imports System.Data.Entity.Core.Metadata.Edm
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.Model.EF.MetaData

Namespace History

    Friend Class HistoryManager

#Region "Fields"
        ''' <summary>
        ''' Suffixes matched against modified property names in LogHistoryForEntity to tell whether
        ''' a localizable property changed.
        ''' </summary>
        Private Const COMPUTED As String = "_COMPUTED"
        Private Const MAIN As String = "_MAIN"

#Region "FromHook"

        ''' <summary>
        ''' Shared logger; used when a nested value or a parent row cannot be found by key.
        ''' </summary>
        Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(HistoryManager))

#End Region
        Private ReadOnly mSession As ISession(Of RnDConnection)

        ''' <summary>
        ''' Entity type to history table type, filled once per type by ManageHistoryEntity after the
        ''' HistoryTableAttribute check passes.
        ''' </summary>
        Private ReadOnly mCachedHistoryTables As Dictionary(Of Type, Type)
        ''' <summary>
        ''' Parents matched among added entries, keyed by EntityKey; it lives as long as the
        ''' manager, so a later lookup with an equal key returns the first match without rescanning.
        ''' </summary>
        Private ReadOnly mCachedParents As Dictionary(Of EntityKey, Object)
        ''' <summary>
        ''' When set, GetAddedEntitiesFromContext returns this snapshot instead of scanning the
        ''' change tracker on every call.
        ''' </summary>
        Private mTrackerAddedEntries As List(Of DbEntry)

        ''' <summary>
        ''' Per-call state: written by GetLogHistoryFromParent and read by GetParentEntityKey, so
        ''' the two must run in that order.
        ''' </summary>
        Private mDontHaveInfofieldValue As Boolean

        ''' <summary>
        ''' When a nested SS key value equals this, as text, the fixed description below is returned
        ''' instead of loading the status row.
        ''' </summary>
        Private Const mSystemStatus As Integer = 1000000
        Private Const mSystemStatusDescription As String = "System"

        ''' <summary>
        ''' Read by GetValueByPropertyName and EntityEntryHelper.GetValue to redirect a ParentKey
        ''' name to the matching ChildKey.
        ''' </summary>
        Private Shared ReadOnly mHistoryKeyMappingAttribute As Dictionary(Of Type, HistoryKeyMappingAttribute) = HistoryKeyMappingAttribute.GetMapping()

        ''' <summary>
        ''' Used by GetHistoryInstance; indexing it with an unmapped type throws
        ''' KeyNotFoundException.
        ''' </summary>
        Private Shared ReadOnly mHistoryTableAttributeMappings As Dictionary(Of Type, Type) = HistoryTableAttribute.GetMapping()
        Private Shared ReadOnly mParentEntityTypeAttributeMappings As Dictionary(Of Type, Type) = ParentEntityTypeAttribute.GetMapping()
        ''' <summary>
        ''' Property names resolved from lambdas, so a rename of LOG_HS or II keeps these lookups in
        ''' step.
        ''' </summary>
        Private Shared ReadOnly LogHsPropName As String = Utils.GetPropertyName(Of SampleSequenceRecord, NullableBool)(Function(x) x.LOG_HS)
        Private Shared ReadOnly InfoField As String = Utils.GetPropertyName(Of RndvRqIi, Decimal)(Function(x) x.II)
        ''' <summary>
        ''' Created on first use by the ExtendedAuditTrail property.
        ''' </summary>
        Private mExtendedAuditTrail As ExtendedAuditTrail = Nothing
#End Region

#Region "Constructors"

        ''' <summary>
        ''' The session supplies the context, user, transaction id, event tree and licenses for
        ''' every history row built here.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))

            mSession = aSession
            mCachedHistoryTables = New Dictionary(Of Type, Type)
            mCachedParents = New Dictionary(Of EntityKey, Object)
        End Sub

#End Region

        ''' <summary>
        ''' Wraps each entry as a DbEntry snapshot; passing Nothing leaves the field Nothing, so
        ''' later calls scan the change tracker again.
        ''' </summary>
        Friend Sub SetAddedEntriesForHistory(aEntries As List(Of DbEntityEntry))

            mTrackerAddedEntries = aEntries?.Select(Function(x) New DbEntry(x)).ToList()
        End Sub

        ''' <summary>
        ''' Returns Nothing when the entity is not IHasAuditableEntity, is Unchanged, has no
        ''' AuditableEntity or has history disabled; otherwise it returns what ManageHistoryEntity
        ''' gives, which may also be Nothing.
        ''' </summary>
        Friend Function ManageHistory(ByVal aEntity As DbEntityEntry, aWhyReason As String) As HistoryObject

            Dim lHistoryEntityObject As HistoryObject = Nothing

            If TypeOf aEntity.Entity Is RnD.Common.Interfaces.IHasAuditableEntity AndAlso aEntity.State <> EntityState.Unchanged AndAlso aEntity IsNot Nothing Then
                Dim lAuditableEntity As IAuditable = CType(aEntity.Entity, IHasAuditableEntity).AuditableEntity
                If lAuditableEntity IsNot Nothing Then
                    If lAuditableEntity.EnableHistory Then
                        lHistoryEntityObject = ManageHistoryEntity(aEntity, lAuditableEntity, aWhyReason)
                    End If
                End If
            End If

            Return lHistoryEntityObject
        End Function

        ''' <summary>
        ''' The template key is aWhat when given, else the entity's WHAT; no key or no resource
        ''' gives an empty string. Each %name% is resolved once, and a name holding ";" lists
        ''' fallbacks where the first non-null value wins. For example, with "%A;B%", if A yields
        ''' Nothing and B yields 5D, the text shows "5".
        ''' </summary>
        Public Function GetWhatDescription(ByVal aEntity As IAuditable, Optional ByVal aWhat As String = Nothing, Optional ByVal aOldEntity As IAuditable = Nothing, Optional aAdditionalProperties As Dictionary(Of String, Object) = Nothing) As String

            If String.IsNullOrEmpty(aEntity.WHAT) AndAlso aWhat Is Nothing Then
                Return String.Empty
            End If

            Dim lWhat = If(aWhat, aEntity.WHAT)

            Dim lWhatDescription As String = My.Resources.HistoryStrings.ResourceManager.GetString(lWhat)
            If lWhatDescription Is Nothing Then
                Return String.Empty
            End If
            Dim lAddedEntities As List(Of DbEntry) = GetAddedEntitiesFromContext()
            Dim lPropertyValues As New Dictionary(Of String, Object)
            ' The non-greedy pattern makes "%A% and %B%" give two matches, A and B, rather than
            ' one spanning both.
            Dim lPropertiesFound As MatchCollection = Regex.Matches(lWhatDescription, "\%(.*?)\%", RegexOptions.Multiline)

            ' Entry() would otherwise run change detection over the whole context; the saved
            ' setting is restored straight after.
            Dim lOldState = DisableDetectChanges()

            ' The typed entry supplies State and OriginalValues for the "original:" placeholders.
            Dim entry = mSession.Context.Entry(aEntity)

            mSession.Context.Configuration.AutoDetectChangesEnabled = lOldState


            For lCurrentProperty = 0 To lPropertiesFound.Count - 1
                Dim lPropertyValue As Object = Nothing
                ' The stripped name is both the lookup key and, with "%" around it, the text
                ' replaced in the template.
                Dim lPropertyName As String = lPropertiesFound(lCurrentProperty).Value.Replace("%", "")
                Dim lResult = New ValueGetterResult
                If lPropertyName.Contains(";") Then

                    For Each lValue In lPropertyName.Split(";"c)
                        lResult = TryGetPropertyValue(Trim(lValue), entry, aEntity, lAddedEntities, aOldEntity, aAdditionalProperties)
                        If lResult.PropertyValue IsNot Nothing Then Exit For
                    Next
                Else
                    lResult = TryGetPropertyValue(lPropertyName, entry, aEntity, lAddedEntities, aOldEntity, aAdditionalProperties)
                End If
                Dim lEvaluationResult As EvaluationResult = lResult.EvaluationResult
                lPropertyValue = lResult.PropertyValue
                ' A placeholder repeated in the template is evaluated again but only its first
                ' value is kept; Replace later covers every occurrence.
                If Not lPropertyValues.ContainsKey(lPropertyName) Then
                    lPropertyValues.Add(lPropertyName, RoundDecimalProperties(lPropertyValue))
                End If
            Next
            ' Each %key% becomes the value's text, or one space when Nothing. After each
            ' replacement, every `," "` sequence is removed, so `a,"%X%"` with X Nothing ends as
            ' `a`.
            Return lPropertyValues.Aggregate(lWhatDescription, Function(aCurrent, aProperty) aCurrent.Replace("%" & aProperty.Key & "%", If(aProperty.Value IsNot Nothing, aProperty.Value.ToString(), " ")).Replace(","" """, ""))
        End Function

        ''' <summary>
        ''' The extra-values dictionary is checked first, and a Nothing stored there falls through.
        ''' "original:" reads original values only for Modified entries; in other states the prefix
        ''' is stripped and the current value is read. "from." reads from aOldEntity. Only the
        ''' GetValueByPropertyName paths set EvaluationResult.
        ''' </summary>
        Friend Function TryGetPropertyValue(aPropertyName As String, aEntry As System.Data.Entity.Infrastructure.DbEntityEntry(Of IAuditable), aEntity As IAuditable, aAddedEntries As List(Of DbEntry), Optional aOldEntity As IAuditable = Nothing, Optional aAdditionalProperties As Dictionary(Of String, Object) = Nothing) As ValueGetterResult

            Dim lEvaluationResult As EvaluationResult = EvaluationResult.Success
            Dim lPropertyValue As Object = Nothing
            If aAdditionalProperties IsNot Nothing AndAlso aAdditionalProperties.ContainsKey(aPropertyName) Then
                lPropertyValue = aAdditionalProperties(aPropertyName)
            End If
            If lPropertyValue Is Nothing Then
                If aEntry.State = EntityState.Modified AndAlso aPropertyName.StartsWith("original:") Then
                    ' Substring(9) drops the nine characters of "original:".
                    lPropertyValue = GetNestedValueByPropertyNameFromOriginalValues(aEntry, aPropertyName.Substring(9), aAddedEntries)
                ElseIf aPropertyName.StartsWith("from.") Then
                    ' Only the last segment is used, so "from.A.B" reads B directly on aOldEntity.
                    lPropertyValue = GetValueByPropertyName(aOldEntity, aPropertyName.Split(New String() {"."}, StringSplitOptions.RemoveEmptyEntries).Last().Trim(), lEvaluationResult)
                Else
                    lPropertyValue = GetValueByPropertyName(aEntity, aPropertyName.Replace("original:", String.Empty), lEvaluationResult)
                End If
            End If
            Return New ValueGetterResult With {.EvaluationResult = lEvaluationResult, .PropertyValue = lPropertyValue}
        End Function


        Friend Shared Function GetHistoryInstance(ByVal aEntity As IEntity) As IStandardAuditEntity
            ' GetObjectType strips any proxy type so the lookup in the mapping keyed by entity
            ' classes matches; the history row is made with its parameterless constructor.
            Dim lEntityType As Type = ObjectContext.GetObjectType(aEntity.GetType())
            Return CType(Activator.CreateInstance(mHistoryTableAttributeMappings(lEntityType)), IStandardAuditEntity)
        End Function

        Friend Sub SetStandardAuditTrail(aHistoryInstance As IStandardAuditEntity, aWhyReason As String, aEntity As IAuditable, lSerializedEntityKey As String, Optional setLanguage As Boolean = False)
            ' A complex auditable entity with a WHAT takes its key values from ParentEntity; any
            ' other entity copies its own keys.
            If TypeOf aEntity Is IComplexAuditableEntity AndAlso aEntity.WHAT IsNot Nothing Then
                EntityMetaData.MapPrimaryKeys(CType(CType(aEntity, IComplexAuditableEntity).ParentEntity, IEntity), CType(aHistoryInstance, IEntity))
            Else
                EntityMetaData.MapPrimaryKeys(CType(aEntity, IEntity), CType(aHistoryInstance, IEntity))
            End If
            Dim lHasEventNumber As Boolean = False
            If Not String.IsNullOrEmpty(lSerializedEntityKey) Then
                ' Reuses the sequence of an event already in the local RndvEv set with the same
                ' serialized key and EV_TP equal to WHAT; only tracked events are searched.
                Dim lEventEntry = mSession.Context.RndvEv.Local.FirstOrDefault(Function(x) x.OBJECT_IDS = lSerializedEntityKey AndAlso x.EV_TP = aEntity.WHAT)
                If lEventEntry IsNot Nothing Then
                    aHistoryInstance.EV_SEQ = lEventEntry.EV_SEQ
                    lHasEventNumber = True
                End If
            End If


            If Not lHasEventNumber Then
                ' Without such an event, a fresh sequence is taken from the session's event tree.
                aHistoryInstance.EV_SEQ = mSession.EventTree.GetEventSequence
            End If

            If TypeOf aEntity Is IEntityWithComment Then
                Dim lCommentEntity As IEntityWithComment = CType(aEntity, IEntityWithComment)
                ' A non-blank WHY on the entity wins over the caller's reason.
                If Not String.IsNullOrWhiteSpace(lCommentEntity.WHY) Then
                    aHistoryInstance.WHY = lCommentEntity.WHY
                Else
                    aHistoryInstance.WHY = aWhyReason
                End If
            Else
                aHistoryInstance.WHY = aWhyReason
            End If

            ' Every history row built in one session shares its TR_SEQ and LOGDATE.
            aHistoryInstance.TR_SEQ = mSession.TransactionId
            aHistoryInstance.LOGDATE = mSession.InstantiationDate


            ' For ES or EC with a pending signature user, WHO comes from that user, and the jump
            ' skips the normal WHO assignment.
            If IsElectronicSignature(aEntity) Then
                Dim lElectronicSignatureUserId = mSession.User.ElectronicSignatureUserID

                If lElectronicSignatureUserId IsNot Nothing Then
                    HandleElectronicSignatureSignedByDifferentUserAudit(aHistoryInstance)
                    GoTo Done
                End If
            End If

            aHistoryInstance.WHO = mSession.User.UserId
            aHistoryInstance.WHO_DESCRIPTION = mSession.UserContact.FullName

Done:
            ' LANG_ID comes from the entity for ILanguageEntity and from the session when
            ' setLanguage is set; otherwise it is left unset.
            If TypeOf aEntity Is ILanguageEntity Then
                Dim lLangEntity As ILanguageEntity = CType(aEntity, ILanguageEntity)
                aHistoryInstance.LANG_ID = lLangEntity.LanguageId
            ElseIf setLanguage Then
                aHistoryInstance.LANG_ID = mSession.LanguageId
            End If

            aHistoryInstance.WHAT = aEntity.WHAT
            ' WHAT_DESCRIPTION is set last, after WHAT, because SetWhatDescription reads the
            ' entity, not the history row.
            SetWhatDescription(aEntity, aHistoryInstance)
        End Sub

        ''' <remarks>Deleted entries contain the original values so we cannot take the current values, so we have to take care of
        ''' obtaining the value for the specified property name (assuming it's an evaluation node) from the original record values.</remarks>
        ''' <param name="aAddedEntries">List of Added entries to the context that might contain the current value of a property.
        ''' </param>
        Private Function GetNestedValueByPropertyNameFromOriginalValues(dbEntityEntry As DbEntityEntry, lPropertyName As String, aAddedEntries As List(Of DbEntry)) As Object

            ' The first segment names a navigation property; when it is missing, the entity's SS
            ' value, or 0, is returned. The nested row's key is built from this entity's original
            ' values under the nested type's key names, with a missing value becoming the string
            ' "Nothing". Its last segment is then read, so "Parent.Name" reads Name on the Parent
            ' found with those original keys.
            Dim lNestedProperties As String() = lPropertyName.Split(New String() {"."}, StringSplitOptions.RemoveEmptyEntries)

            Dim lNestedEntityProperty = dbEntityEntry.Entity.GetType().GetProperty(lNestedProperties(0))

            If lNestedEntityProperty Is Nothing Then
                Return GetStatusId(dbEntityEntry.Entity)
            End If
            Dim lNestedEntityType As Type = lNestedEntityProperty.PropertyType
            Dim lNestedPks = EntityMetaData.GetPrimaryKeysNames(lNestedEntityType).Select(Function(lKey) New EntityKeyMember(lKey, If(dbEntityEntry.OriginalValues(lKey), "Nothing"))).ToList()
            Dim lEntityKey As EntityKey = New EntityKey(String.Format(CustomConstants.Culture, "RnDConnection.{0}", lNestedEntityType.Name), lNestedPks)

            ' A status key equal to mSystemStatus short-circuits to the fixed description without
            ' any lookup.
            If Object.ReferenceEquals(lNestedEntityType, GetType(RndvSs)) Then
                For Each lKey In lNestedPks
                    If lKey.Key.Equals("SS") Then
                        Dim lKeyValue As String = lKey.Value.ToString()
                        If lKeyValue.Equals(HistoryManager.mSystemStatus.ToString()) Then
                            Return HistoryManager.mSystemStatusDescription
                        End If
                    End If
                Next
            End If

            ' The cache and added entries are searched first, so a row added in the same save and
            ' not yet stored is found.
            Dim lEntity = TryGetLogHistoryFromLocal(lNestedEntityType, lEntityKey, aAddedEntries)

            If lEntity Is Nothing Then
                Try
                    ' GetObjectByKey returns a tracked object or queries the store; a missing row
                    ' is logged and gives Nothing.
                    lEntity = mSession.Context.AsObjectContext.GetObjectByKey(lEntityKey)
                Catch ex As ObjectNotFoundException
                    sLogger.Info("History Manager GetNestedValueByPropertyNameFromOriginalValues: Nested property value not found!")
                    Return Nothing
                End Try
            End If
            ' The value is read through the cached reflection helper, which also applies the
            ' history key mapping.
            Return EntityEntryHelper.GetEntry(lNestedEntityType).GetValue(lNestedProperties.Last(), lEntity)
        End Function

        ''' <summary>
        ''' Returns SS.Value for lifecycle entities and 0 for any other object.
        ''' </summary>
        Private Shared Function GetStatusId(aEntity As Object) As Decimal
            Dim entityWithLifeCycle As IEntityWithLifecycle = TryCast(aEntity, IEntityWithLifecycle)
            If entityWithLifeCycle IsNot Nothing Then
                Return entityWithLifeCycle.SS.Value
            End If
            Return 0
        End Function

        Private Sub SetWhatDescription(aEntity As IAuditable, ByRef aHistoryInstance As IStandardAuditEntity)
            ' A WHAT_DESCRIPTION already on the entity is copied as is; otherwise it is built from
            ' the resource template.
            If Not String.IsNullOrEmpty(aEntity.WHAT_DESCRIPTION) Then
                aHistoryInstance.WHAT_DESCRIPTION = aEntity.WHAT_DESCRIPTION
            Else
                aHistoryInstance.WHAT_DESCRIPTION = GetWhatDescription(aEntity)
            End If
        End Sub

        Private Function ManageHistoryEntity(ByVal aDbEntityEntry As DbEntityEntry, ByVal aAuditableEntity As IAuditable, aWhyReason As String) As HistoryObject

            Dim lEntityType As Type = ObjectContext.GetObjectType(aAuditableEntity.GetType())

            ' The attribute is checked once per type, and a type without it throws
            ' ArgumentException. The actual history type is later taken from the shared mapping in
            ' GetHistoryInstance.
            If Not mCachedHistoryTables.ContainsKey(lEntityType) OrElse mCachedHistoryTables(lEntityType) Is Nothing Then

                Dim lHistoryAttribute As HistoryTableAttribute = lEntityType.GetCustomAttributes().OfType(Of HistoryTableAttribute).FirstOrDefault()

                If lHistoryAttribute Is Nothing Then
                    Throw New ArgumentException(String.Format(CustomConstants.Culture, "The entity {0} has no associated history table.", lEntityType))
                End If

                mCachedHistoryTables.Add(lEntityType, lHistoryAttribute.TableType)

            End If

            Dim lLogHistory As NullableBool = GetLogHistory(aAuditableEntity)

            ' Only an explicit True writes history; any other value returns Nothing.
            If lLogHistory = NullableBool.True Then
                Return LogHistoryForEntity(aDbEntityEntry, aAuditableEntity, aWhyReason)
            End If

            Return Nothing

        End Function

        Private Function LogHistoryForEntity(aDbEntityEntry As DbEntityEntry, aAuditableEntity As IAuditable, aWhyReason As String) As HistoryObject
            Dim lParentEntity As IEntity = aAuditableEntity
            ' Skips when the extended audit trail reports that no standard audit is needed for
            ' this entry.
            If Not ExtendedAuditTrail.StandardAuditIsNeeded(aDbEntityEntry) Then
                Return Nothing
            End If

            Dim lHistoryInstance As IStandardAuditEntity = GetHistoryInstance(lParentEntity)

            If lHistoryInstance Is Nothing Then
                Return Nothing
            End If

            ' The serialized key is used both to match existing events and as the returned
            ' EntityKey.
            Dim lSerializedEntityKey As String = ObjectIdsSerializer.Serialize(lParentEntity.GetPrimaryKey())
            Dim setLanguage As Boolean = False
            ' Language entities always set the language. Other entities set it only when a
            ' modified name starts with a localizable property name and ends with _MAIN or
            ' _COMPUTED. For example, localizable DESCRIPTION with DESCRIPTION_MAIN modified sets
            ' it, and DESCRIPTION_X does not.
            If Not TypeOf aDbEntityEntry.Entity Is ILanguageEntity Then
                Dim modiProperties As List(Of String) = mSession.Context.AsObjectContext.ObjectStateManager.GetObjectStateEntry(aAuditableEntity).GetModifiedProperties().ToList()
                If modiProperties.Count <> 0 Then
                    Dim lLocalizedProperties As List(Of Reflection.PropertyInfo) = Nothing
                    ' The localizable-property cache is keyed by the name of the runtime type's
                    ' base type.
                    If (LanguageMetadataCache.LocalizableProperties.TryGetValue(lParentEntity.GetType().BaseType.Name, lLocalizedProperties)) Then

                        For Each lProperty In lLocalizedProperties
                            If modiProperties.Any(Function(x) x.StartsWith(lProperty.Name) AndAlso (x.EndsWith(HistoryManager.MAIN) OrElse x.EndsWith(HistoryManager.COMPUTED))) Then
                                setLanguage = True
                                Exit For
                            End If
                        Next
                    End If
                End If
            Else
                setLanguage = True
            End If
            SetStandardAuditTrail(lHistoryInstance, aWhyReason, aAuditableEntity, lSerializedEntityKey, setLanguage)

            Dim lHistoryObject As New HistoryObject
            ' Extended audit entities are built only under the RnDSuiteGMP license flag, and they
            ' receive the filled standard row.
            If mSession.Licenses.RnDSuiteGMP Then
                lHistoryObject.ExtendedAuditEntities = ExtendedAuditTrail.GetExtendedAuditTrail(aDbEntityEntry, lHistoryInstance)
            End If
            lHistoryObject.StandardAuditEntity = lHistoryInstance
            lHistoryObject.EntityKey = lSerializedEntityKey
            Return lHistoryObject
        End Function

        Private Function GetLogHistory(aAuditableEntity As IAuditable) As NullableBool
            ' An entity whose metadata has LOG_HS reads its own flag; any other entity takes the
            ' flag from its parent.
            Dim lLogHistoryPropertyMetadata As PropertyMetaData = ReflectionHelper.GetEntityMetaData(ObjectContext.GetObjectType(aAuditableEntity.GetType())).Properties.FirstOrDefault(Function(x) x.PropertyName = LogHsPropName)
            Dim lLogHistoryPropertyValue As NullableBool
            If lLogHistoryPropertyMetadata Is Nothing Then
                lLogHistoryPropertyValue = GetLogHistoryFromParent(aAuditableEntity)
            Else
                lLogHistoryPropertyValue = DirectCast(lLogHistoryPropertyMetadata.GetValue(aAuditableEntity), NullableBool)
            End If

            Return lLogHistoryPropertyValue

        End Function

        Private Function GetLogHistoryFromParent(aAuditableEntity As IAuditable) As NullableBool

            ' Throws ArgumentException when the entity type has no parent mapping.
            Dim lParentEntityType As Type = GetParentEntityType(ObjectContext.GetObjectType(aAuditableEntity.GetType()))

            ' This flag must be set before GetParentEntityKey runs, because that method reads it
            ' to decide how the II key member is built.
            mDontHaveInfofieldValue = TypeOf aAuditableEntity Is IHasPpsgInfoFieldParent

            Dim lEntityKey As EntityKey = GetParentEntityKey(aAuditableEntity, lParentEntityType)
            ' Entities with a negative UP return 0 rather than Y, so no history is written for
            ' them. The parent key has already been built at this point.
            If HasSystemUp(aAuditableEntity) Then
                Return 0
            End If
            ' Lookup order is cache and added entries, then the store; a missing parent is logged
            ' and returns 0.
            Dim lParentEntity As Object = TryGetLogHistoryFromLocal(lParentEntityType, lEntityKey, GetAddedEntitiesFromContext())

            If lParentEntity Is Nothing Then
                Try

                    lParentEntity = mSession.Context.AsObjectContext().GetObjectByKey(lEntityKey)

                Catch ex As ObjectNotFoundException
                    sLogger.Info($"Audit not created: {ex.Message}")
                    Return 0
                End Try
            End If
            ' A parent without a LOG_HS property yields 0, so no history is written.
            Dim lLogHistoryPropertyMetadata As PropertyMetaData = ReflectionHelper.GetEntityMetaData(ObjectContext.GetObjectType(lParentEntity.GetType())).Properties.FirstOrDefault(Function(x) x.PropertyName = LogHsPropName)
            If lLogHistoryPropertyMetadata Is Nothing Then
                Return 0
            End If

            Return DirectCast(lLogHistoryPropertyMetadata.GetValue(lParentEntity), NullableBool)

        End Function

        ''' <summary>
        ''' Only IAccessRightEntity objects can have a negative UP; any other object returns False.
        ''' </summary>
        Private Shared Function HasSystemUp(aEntity As Object) As Boolean
            Dim lAccessEntity As IAccessRightEntity = TryCast(aEntity, IAccessRightEntity)
            If lAccessEntity Is Nothing Then Return False
            Return lAccessEntity.UP < 0
        End Function

        ''' <summary>
        ''' Builds the parent key from the parent's key names, reading each value from the child
        ''' under the same name after mapping. When mDontHaveInfofieldValue is set, II is computed
        ''' and placed first and dropped from the names. For parent keys RQ and II, the members are
        ''' II from the lookup and RQ from the child.
        ''' </summary>
        Private Function GetParentEntityKey(aEntity As Object, lParentEntityType As Type) As EntityKey
            Dim lPrimaryKeysNames As List(Of String) = EntityMetaData.GetPrimaryKeysNames(lParentEntityType)
            Dim lPrimaryKeys As New List(Of EntityKeyMember)

            If mDontHaveInfofieldValue Then
                Dim lIiValue = GetRqIiValueForPpsg(aEntity)
                lPrimaryKeys.Add(New EntityKeyMember(InfoField, lIiValue))
                lPrimaryKeysNames = If(lPrimaryKeysNames.FirstOrDefault(Function(x) x.Equals(InfoField)) IsNot Nothing, lPrimaryKeysNames.Where(Function(l) Not l.Equals(InfoField)).ToList(), lPrimaryKeysNames)
            End If

            Dim lOtherPrimaryKeys As List(Of EntityKeyMember) = lPrimaryKeysNames.Select(Function(lKey) New EntityKeyMember(lKey, EntityEntryHelper.GetEntry(ObjectContext.GetObjectType(aEntity.GetType())).GetValue(lKey, aEntity))).ToList()
            lPrimaryKeys.AddRange(lOtherPrimaryKeys)
            Return New EntityKey(String.Format(CustomConstants.Culture, "RnDConnection.{0}", lParentEntityType.Name), lPrimaryKeys)
        End Function

        ''' <summary>
        ''' Reads RQ, IC, ICNODE and IINODE from the entity; a Nothing converts to 0. It then
        ''' queries RndvRqIi for the matching row and returns its II, or 0 when none matches.
        ''' </summary>
        Private Function GetRqIiValueForPpsg(aEntity As Object) As Decimal
            Dim lIiValue As Decimal = 0


            Dim lRq As Decimal = Convert.ToDecimal(GetValueByPropertyName(aEntity, Utils.GetPropertyName(Of RndvRqIi, Decimal)(Function(x) x.RQ), Nothing), Globalization.CultureInfo.InvariantCulture)
            Dim lIC As Decimal = Convert.ToDecimal(GetValueByPropertyName(aEntity, Utils.GetPropertyName(Of RndvRqIi, Decimal)(Function(x) x.IC), Nothing), Globalization.CultureInfo.InvariantCulture)
            Dim lICNode As Decimal = Convert.ToDecimal(GetValueByPropertyName(aEntity, Utils.GetPropertyName(Of RndvRqIi, Decimal)(Function(x) x.ICNODE), Nothing), Globalization.CultureInfo.InvariantCulture)
            Dim lIINode As Decimal = Convert.ToDecimal(GetValueByPropertyName(aEntity, Utils.GetPropertyName(Of RndvRqIi, Decimal)(Function(x) x.IINODE), Nothing), Globalization.CultureInfo.InvariantCulture)

            Dim lRqIiEntity = mSession.Context.RndvRqIi.FirstOrDefault(Function(x) x.RQ = lRq AndAlso x.IC = lIC AndAlso x.ICNODE = lICNode AndAlso x.IINODE = lIINode)
            If lRqIiEntity Is Nothing Then
                Return 0
            End If

            Return lRqIiEntity.II

        End Function

        ''' <summary>
        ''' Added entries are filtered by exact type, so derived types never match. A match needs
        ''' every key member to pass Object.Equals against the entry's value, so a boxed Decimal 5
        ''' does not equal an Integer 5.
        ''' </summary>
        Private Function TryGetLogHistoryFromLocal(aParentEntityType As Type, aEntityKeys As EntityKey, aAddedEntries As List(Of DbEntry)) As Object
            If mCachedParents.ContainsKey(aEntityKeys) Then
                Return mCachedParents(aEntityKeys)
            End If
            Dim lAddedEntries As IEnumerable(Of DbEntry) = aAddedEntries.Where(Function(x) Object.ReferenceEquals(aParentEntityType, x.Type))


            For Each lEntry In lAddedEntries

                Dim lEntryHelper As EntityEntryHelper = EntityEntryHelper.GetEntry(lEntry.Type)
                Dim lParentEntity As Object = lEntry.Entity

                If aEntityKeys.EntityKeyValues.All(Function(x) Object.Equals(x.Value, lEntryHelper.GetValue(x.Key, lParentEntity))) Then
                    mCachedParents.Add(aEntityKeys, lParentEntity)
                    Return lParentEntity
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Whole decimals become Integer, so 12.00D shows as "12" in descriptions, while 12.5D
        ''' stays as it is.
        ''' </summary>
        Private Function RoundDecimalProperties(lPropertyValue As Object) As Object
            If TypeOf lPropertyValue Is Decimal Then
                If CType(lPropertyValue, Decimal) = Math.Truncate(CType(lPropertyValue, Decimal)) Then
                    lPropertyValue = CInt(lPropertyValue)
                End If
            End If

            Return lPropertyValue
        End Function

        ''' <summary>
        ''' Returns the previous setting; the caller must restore it.
        ''' </summary>
        Private Function DisableDetectChanges() As Boolean
            Dim lSaveState As Boolean = mSession.Context.Configuration.AutoDetectChangesEnabled
            mSession.Context.Configuration.AutoDetectChangesEnabled = False
            Return lSaveState
        End Function

        ''' <summary>
        ''' A dotted name walks each segment recursively, and a plain name is read directly.
        ''' ParentKey is swapped for ChildKey only when the whole name equals ParentKey, and the
        ''' split happens before that swap. A Nothing result for "RndvSs" falls back to the object's
        ''' status id.
        ''' </summary>
        Public Shared Function GetValueByPropertyName(aObject As Object, aPropertyName As String, ByRef aEvaluationResult As EvaluationResult) As Object

            Dim lNestedProperties As String() = {}

            If aPropertyName.Contains(".") Then
                lNestedProperties = aPropertyName.Split(New String() {"."}, StringSplitOptions.RemoveEmptyEntries)
            End If

            Dim lHistoryMapping As HistoryKeyMappingAttribute
            If aObject IsNot Nothing AndAlso mHistoryKeyMappingAttribute.TryGetValue(ObjectContext.GetObjectType(aObject.GetType()), lHistoryMapping) Then
                If lHistoryMapping.ParentKey.Equals(aPropertyName) Then
                    aPropertyName = lHistoryMapping.ChildKey
                End If
            End If

            Dim lPropertyValue As Object

            If lNestedProperties.Count = 0 Then
                lPropertyValue = GetPropertyValue(aPropertyName, aObject, aEvaluationResult)
            Else
                lPropertyValue = GetRecursivePropertyValue(aObject, lNestedProperties, aEvaluationResult)
            End If

            If lPropertyValue Is Nothing And aPropertyName.Equals("RndvSs") Then
                lPropertyValue = CType(GetStatusId(aObject), Decimal?)
            End If


            Return lPropertyValue

        End Function

        ''' <summary>
        ''' Each segment goes through GetValueByPropertyName, so the mapping and the RndvSs fallback
        ''' apply at every level, and Nothing at any level ends the walk with Nothing. Only the
        ''' first segment's outcome reaches aResult.
        ''' </summary>
        Private Shared Function GetRecursivePropertyValue(aObject As Object, lNestedProperties As String(), ByRef aResult As EvaluationResult) As Object
            If lNestedProperties.Length = 0 Then
                Return aObject
            End If

            Dim lCurrentProperty As String = lNestedProperties(0)
            Dim lObject = GetValueByPropertyName(aObject, lCurrentProperty, aResult)

            Dim lReturnValue As Object = Nothing

            Dim lSubResult As EvaluationResult = EvaluationResult.Success
            If lObject IsNot Nothing Then
                lReturnValue = GetRecursivePropertyValue(lObject, lNestedProperties.Skip(1).ToArray(), lSubResult)
            End If

            Return lReturnValue
        End Function

        ''' <summary>
        ''' Matching ignores case on public instance properties. If the type has no match, the
        ''' IHasDescriptions interface is searched. aResult changes only on failure: NullObject for
        ''' a null object or name, InvalidProperty when no property is found.
        ''' </summary>
        Private Shared Function GetPropertyValue(aPropertyName As String, aObject As Object, ByRef aResult As EvaluationResult) As Object
            Dim lPropertyInfo As Reflection.PropertyInfo
            Dim lReturnValue As Object = Nothing
            If aObject Is Nothing Then
                aResult = EvaluationResult.NullObject
                Return lReturnValue
            End If

            If aPropertyName Is Nothing Then
                aResult = EvaluationResult.NullObject
                Return lReturnValue
            End If

            lPropertyInfo = aObject.GetType().GetProperty(aPropertyName, Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)

            If lPropertyInfo Is Nothing AndAlso TypeOf aObject Is IHasDescriptions Then
                Dim lLangInterface As Type = aObject.GetType().GetInterface(GetType(IHasDescriptions).Name)
                If lLangInterface IsNot Nothing Then
                    lPropertyInfo = lLangInterface.GetProperty(aPropertyName, Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
                End If
            End If

            If lPropertyInfo Is Nothing Then
                aResult = EvaluationResult.InvalidProperty
            Else
                lReturnValue = lPropertyInfo.GetValue(aObject, Nothing)
            End If

            Return lReturnValue
        End Function

        ''' <summary>
        ''' Throws ArgumentException for a type with no ParentEntityTypeAttribute mapping.
        ''' </summary>
        Private Shared Function GetParentEntityType(aType As Type) As Type
            Dim lParentType As Type
            If Not mParentEntityTypeAttributeMappings.TryGetValue(ObjectContext.GetObjectType(aType), lParentType) Then
                Throw New ArgumentException(String.Format(CustomConstants.Culture, "The entity {0} has no parent specified.", aType.Name))
            End If

            Return lParentType
        End Function

        ''' <summary>
        ''' Copies every property name and value of the DbPropertyValues into a new dictionary.
        ''' </summary>
        Private Shared Function GetValues(aValues As DbPropertyValues) As Dictionary(Of String, Object)
            Dim lDictionary As New Dictionary(Of String, Object)
            For Each lProperty In aValues.PropertyNames
                lDictionary.Add(lProperty, aValues(lProperty))
            Next
            Return lDictionary
        End Function


        ''' <summary>
        ''' Collection is the parent type's name, and Key joins each parent key name with the value
        ''' read from the entity, so keys A and B with values 1 and 2 give "A1B2". Current values
        ''' are skipped for Deleted entries and original values for Added ones.
        ''' </summary>
        Private Function GetDetails(aEntity As DbEntityEntry) As HistoryEntityDetails
            Dim lEntityType = ObjectContext.GetObjectType(aEntity.Entity.GetType())

            Dim lParentEntityType = GetParentEntityType(lEntityType)
            Dim lCollection As String
            Dim lPrimaryKeyCombinedValue As String = String.Empty
            If lParentEntityType Is Nothing Then
                lCollection = lEntityType.Name
                Dim lIDs = DirectCast(aEntity.Entity, IEntity).GetPrimaryIds()
                For Each lID In lIDs
                    lPrimaryKeyCombinedValue = lPrimaryKeyCombinedValue + lID.ToString()
                Next
            Else
                lCollection = lParentEntityType.Name
                Dim ldeafultEntity = DirectCast(Activator.CreateInstance(lParentEntityType), IEntity)
                Dim lKeys As List(Of String) = EntityMetaData.GetPrimaryKeysNames(lParentEntityType)
                If ldeafultEntity IsNot Nothing Then

                    For Each lKey In lKeys
                        lPrimaryKeyCombinedValue = lPrimaryKeyCombinedValue + lKey

                        lPrimaryKeyCombinedValue = lPrimaryKeyCombinedValue + EntityEntryHelper.GetEntry(lParentEntityType).GetValue(lKey, aEntity.Entity).ToString()
                    Next
                End If
            End If

            Dim lHistoryEntityDetails As New HistoryEntityDetails With {.Collection = lCollection, .ObjectType = lEntityType.Name, .Key = lPrimaryKeyCombinedValue, .State = aEntity.State.ToString(), .Who = mSession.User.UserId, .WhoDescription = mSession.UserContact.FullName}


            If Not aEntity.State = EntityState.Deleted Then
                lHistoryEntityDetails.CurrentValues = GetValues(aEntity.CurrentValues)
            End If
            If Not aEntity.State = EntityState.Added Then
                lHistoryEntityDetails.OriginalValues = GetValues(aEntity.OriginalValues)
            End If

            Return lHistoryEntityDetails
        End Function

        Private Function GetAddedEntitiesFromContext() As List(Of DbEntry)
            ' Prefers the snapshot; otherwise each call scans the change tracker for Added
            ' entries.
            Return If(mTrackerAddedEntries, mSession.Context.ChangeTracker.Entries().Where(Function(x) x.State = EntityState.Added).Select(Function(x) New DbEntry(x)).ToList())

        End Function

        ''' <summary>
        ''' WHO and its description come from the signature user, found only in the local RndvUs
        ''' set. The id is then cleared, so only the next audit row uses it.
        ''' </summary>
        Private Sub HandleElectronicSignatureSignedByDifferentUserAudit(aHistoryInstance As IStandardAuditEntity)

            aHistoryInstance.WHO = mSession.User.ElectronicSignatureUserID

            Dim electronicSignatureUser = mSession.Context.RndvUs.Local.FirstOrDefault(Function(x) x.US = mSession.User.ElectronicSignatureUserID)

            Dim userHeader = New RnD.BusinessLayer.Interfaces.Model.ContactHeaderDTO
            CustomMapper.Map(electronicSignatureUser.RndvContact, userHeader)
            aHistoryInstance.WHO_DESCRIPTION = userHeader.FullName

            mSession.User.ElectronicSignatureUserID = Nothing
        End Sub

        Private Function IsElectronicSignature(aEntity As IAuditable) As Boolean
            ' True only when WHAT is ES or EC.
            Return aEntity.WHAT = What.ES.ToString() OrElse aEntity.WHAT = What.EC.ToString()
        End Function

        Private ReadOnly Property ExtendedAuditTrail As ExtendedAuditTrail
            Get
                If mExtendedAuditTrail Is Nothing Then
                    mExtendedAuditTrail = New ExtendedAuditTrail(mSession)
                End If
                Return mExtendedAuditTrail
            End Get
        End Property


        ''' <summary>
        ''' Outcome of a reflection read; Success is also kept when a nested level fails.
        ''' </summary>
        Public Enum EvaluationResult
            Success = 0
            NullObject = 1
            InvalidProperty = 2
        End Enum

        ''' <summary>
        ''' Pairs a resolved value with the outcome of reading it, so TryGetPropertyValue can return
        ''' both at once.
        ''' </summary>
        Public Class ValueGetterResult
            Public EvaluationResult As EvaluationResult = EvaluationResult.Success
            Public PropertyValue As Object
        End Class

        ''' <summary>
        ''' Snapshot of an entry's entity and its non-proxy type; later state changes to the entry
        ''' are not reflected.
        ''' </summary>
        Public Class DbEntry
            Public Sub New(aEntry As DbEntityEntry)
                Entity = aEntry.Entity
                Type = ObjectContext.GetObjectType(Entity.GetType())
            End Sub

            Public Entity As Object
            Public Type As Type
        End Class

        ''' <summary>
        ''' Process-wide per-type reflection cache, with one lock guarding both the type table and
        ''' each type's property table.
        ''' </summary>
        Public Class EntityEntryHelper
            Private ReadOnly mProperties As Dictionary(Of String, Reflection.PropertyInfo) = New Dictionary(Of String, Reflection.PropertyInfo)()
            Private ReadOnly mType As Type
            Private Shared ReadOnly mEntries As Dictionary(Of Type, EntityEntryHelper) = New Dictionary(Of Type, EntityEntryHelper)(211)
            Private Shared ReadOnly mLock As Object = New Object()

            Private Sub New(aType As Type)
                mType = aType
            End Sub


            Public Shared Function GetEntry(aType As Type) As EntityEntryHelper
                Dim lEntry As EntityEntryHelper
                SyncLock mLock
                    If Not mEntries.TryGetValue(aType, lEntry) Then
                        lEntry = New EntityEntryHelper(aType)
                        mEntries.Add(aType, lEntry)
                    End If
                End SyncLock
                Return lEntry
            End Function

            ''' <summary>
            ''' Applies the history key mapping, then reads a cached PropertyInfo. Unknown names are
            ''' cached as Nothing and return Nothing. A Nothing value for "RndvSs" falls back to the
            ''' status id.
            ''' </summary>
            Public Function GetValue(aProp As String, aObject As Object) As Object

                Dim lMapping As HistoryKeyMappingAttribute
                If mHistoryKeyMappingAttribute.TryGetValue(mType, lMapping) Then
                    If lMapping.ParentKey.Equals(aProp) Then
                        aProp = lMapping.ChildKey
                    End If
                End If

                Dim lProperty As Reflection.PropertyInfo
                SyncLock mLock
                    ' Lookup ignores case but the cache key does not, so "Ss" and "SS" get
                    ' separate entries for the same property.
                    If Not mProperties.TryGetValue(aProp, lProperty) Then
                        lProperty = mType.GetProperty(aProp, Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
                        mProperties.Add(aProp, lProperty)
                    End If
                End SyncLock
                If lProperty Is Nothing Then
                    Return Nothing
                End If

                Dim lPropertyValue = lProperty.GetValue(aObject)

                If lPropertyValue Is Nothing And aProp.Equals("RndvSs") Then
                    lPropertyValue = CType(HistoryManager.GetStatusId(aObject), Decimal?)
                End If
                Return lPropertyValue

            End Function

        End Class
    End Class
End Namespace
