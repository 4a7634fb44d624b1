' Copies a task definition (RndvTk) and its dependent rows from a source unit of work into a
' target unit of work, building on a generic versioned transfer base class.
' GetAssociatedTransferObjects must run first: it reads task detail columns and task preferences,
' and creates transfer objects for the attributes, info fields, layouts and other task definitions
' they reference. TransferAssociations throws unless that has happened. TransferRelatedData then
' shallow-copies each detail, its optional SQL row and each preference, and rekeys them to the new
' target task's TK and VERSION. Source IDs inside COL_ID, DEF_VAL or PREF_VALUE are rewritten to
' target IDs through those associated objects, and user references are matched by username across
' the two databases.
Imports RnD.Common.Enums
Imports RnD.Model.Repo.Interfaces
Imports RnD.Model.EF
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Namespace TransferObjects
Public Class TkTransferObject
    Inherits GenericTransferObjectWithversioning(Of RndvTk, RndvTkHs)
    ''' <summary>
    ''' Union of the four typed lists below, filled by GetAssociatedTransferObjects in the order
    ''' attributes, info fields, layouts, task definitions, and returned to the caller.
    ''' </summary>
    Protected Overridable Property Associations As New List(Of ITransferObject)
    ''' <summary>
    ''' Each typed list pairs a source object with its target counterpart.
    ''' SetReferencedIdsForTaskDetails and SetReferencedIdsForPreference look entries up by
    ''' ObjectFromSourceDB ID and read ObjectFromTargetLocal to get the translated ID.
    ''' </summary>
    Protected Overridable Property AssociatedAttributes As New List(Of AuTransferObject)
    Protected Overridable Property AssociatedInfoFields As New List(Of IeTransferObject)
    Protected Overridable Property AssociatedLayouts As New List(Of LyTransferObject)
    Protected Overridable Property AssociatedTaskDefinitions As New List(Of TkTransferObject)
    ''' <summary>
    ''' Set to True only at the end of GetAssociatedTransferObjects. TransferAssociations throws
    ''' while it is still False.
    ''' </summary>
    Protected Overrides Property GetAssociationsInvoked As Boolean = False
    ''' <summary>
    ''' Detail COL_ID values whose DEF_VAL, when numeric, is a user ID that must be translated by
    ''' username into the target database's user ID.
    ''' </summary>
    Private _UserNameProperties As New List(Of String)({"PLANNED_EXECUTOR", "WHO", "EXECUTOR", "ASSIGNED_BY", "CREATED_BY"})

    ''' <summary>
    ''' Builds the transfer from a DTO that identifies the source object to synchronize; all setup
    ''' is done by the base class.
    ''' </summary>
    Public Sub New(aSourceSyncObjectDTO As SyncObjectDTO,
                   aSourceUoW As IUnitOfWork,
                   aTargetUoW As IUnitOfWork,
                   aSyncCommon As ISyncCommon,
                   aStatusModifierApi As IStatusModifierApi,
                   aLanguageEntityTransferer As ILanguageEntityTransferer)

        MyBase.New(aSourceSyncObjectDTO,
                   aSourceUoW,
                   aTargetUoW,
                   aSyncCommon,
                   aStatusModifierApi,
                   aLanguageEntityTransferer)
    End Sub

    Public Sub New(aEntity As RndvTk,
                   aSourceUoW As IUnitOfWork,
                   aTargetUoW As IUnitOfWork,
                   aSyncCommon As ISyncCommon,
                   aStatusModifierApi As IStatusModifierApi,
                   aLanguageEntityTransferer As ILanguageEntityTransferer)

        ' The DTO is derived from the entity's short description and task type and marked as
        ' ObjectType.Task; no Version is set on it.
        MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.Task, .TaskType = aEntity.TK_TP},
                   aSourceUoW,
                   aTargetUoW,
                   aSyncCommon,
                   aStatusModifierApi,
                   aLanguageEntityTransferer)
    End Sub

    ''' <summary>
    ''' Parameterless constructor with no initialization of its own beyond the implicit base call.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' History repository the base class writes version history rows into for transferred tasks.
    ''' </summary>
    Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvTkHs)
        Get
            Return TargetUnitOfWork.TaskHistoryRepository
        End Get
    End Property

    ''' <summary>
    ''' Repository the base class uses to read and create task rows in the target database.
    ''' </summary>
    Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvTk)
        Get
            Return TargetUnitOfWork.TaskRepository
        End Get
    End Property

    ''' <summary>
    ''' Has no effect for tasks; the base hook is satisfied without copying any access rights.
    ''' </summary>
    Protected Overrides Sub GetAccessRights(aSourceEntity As RndvTk)
    End Sub

    Protected Overrides Sub OperationalLifecycleExists()
    End Sub

    Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvTk)
    End Sub

    ''' <summary>
    ''' Takes over the new target entity already produced by another task transfer object.
    ''' DirectCast throws InvalidCastException if the argument is not a TkTransferObject.
    ''' </summary>
    Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
        NewTargetObjectToTransfer = DirectCast(aTransferObject, TkTransferObject).NewTargetObjectToTransfer
    End Sub

    ''' <summary>
    ''' Used when the target receives a given ID: that ID becomes TK, and the owning user is
    ''' remapped by username.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvTk,
                                                        aID As Decimal)

        aTargetEntity.TK = aID
        SetUserProperty(aTargetEntity)
    End Sub

    ''' <summary>
    ''' Used when the target keeps the source task's TK; the owning user is still remapped by
    ''' username.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvTk,
                                                        aSourceEntity As RndvTk)

        aTargetEntity.TK = aSourceEntity.TK
        SetUserProperty(aTargetEntity)
    End Sub

    ''' <summary>
    ''' The history row mirrors the target task's TK and VERSION and records the description of
    ''' What.TaskDefinitionTransferred as the reason.
    ''' </summary>
    Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvTk,
                                                               aTargetHistoryEntity As RndvTkHs)

        aTargetHistoryEntity.TK = aTargetEntity.TK
        aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
        aTargetHistoryEntity.WHAT = What.TaskDefinitionTransferred.GetDescription()
    End Sub

    ''' <summary>
    ''' Copies only scalar columns. TK and US are left out because SetSpecificEntityProperties
    ''' assigns them, and navigation collections such as RndvTkDetails are not copied.
    ''' </summary>
    Protected Overrides Function GetSourceObjectShallowCopy() As RndvTk
        Return New RndvTk With {
            .ACTIVE = ObjectFromSourceDB.ACTIVE,
            .TK_TP = ObjectFromSourceDB.TK_TP,
            .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
            .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
            .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
            .LC = ObjectFromSourceDB.LC,
            .LC_VERSION = ObjectFromSourceDB.LC_VERSION,
            .LOG_HS = ObjectFromSourceDB.LOG_HS,
            .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
            .SS = ObjectFromSourceDB.SS,
            .VERSION = ObjectFromSourceDB.VERSION,
            .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION,
            .LAST_COMMENT = ObjectFromSourceDB.LAST_COMMENT,
            .SQLTEXT = ObjectFromSourceDB.SQLTEXT
        }
    End Function

    ''' <summary>
    ''' Both steps key their rows on NewTargetObjectToTransfer, so that entity must already be set.
    ''' Their ID rewriting reads the Associated lists, so GetAssociatedTransferObjects must have run
    ''' first.
    ''' </summary>
    Protected Overrides Sub TransferRelatedData()
        TransferTkDetails()
        TransferTkPref()
    End Sub

    Private Sub TransferTkDetails()
        ' A task without a detail collection transfers no details and no detail SQL rows.
        If ObjectFromSourceDB.RndvTkDetails IsNot Nothing Then
            For Each tkDetail As RndvTkDetails In ObjectFromSourceDB.RndvTkDetails
                Dim newTargetobject As RndvTkDetails = GetShallowCopyRndvTkDetails(tkDetail)
                ' Rekeys the copy from the source task's TK and VERSION to the new target task's.
                newTargetobject.TK = NewTargetObjectToTransfer.TK
                newTargetobject.VERSION = NewTargetObjectToTransfer.VERSION

                ' Remapping runs before Create so the stored row already carries target IDs in
                ' COL_ID and DEF_VAL.
                SetReferencedIdsForTaskDetails(newTargetobject)

                TargetUnitOfWork.TaskDetailsRepository.Create(newTargetobject)

                TransferLanguageEntities(tkDetail, newTargetobject)

                ' Passes the remapped COL_ID, not the source one, so the SQL row links to the same
                ' column key as the detail just created.
                TransferTkDetailsSql(tkDetail, newTargetobject.COL_ID)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each detail has at most one SQL row. Its copy gets the target TK and VERSION and the
    ''' detail's translated COL_ID.
    ''' </summary>
    Private Sub TransferTkDetailsSql(aTkDetail As RndvTkDetails, aColIdTarget As String)
        If aTkDetail.RndvTkDetailsSql IsNot Nothing Then
            Dim newTargetObject As RndvTkDetailsSql = GetShallowCopyRndvTkDetailsSql(aTkDetail.RndvTkDetailsSql)
            newTargetObject.TK = NewTargetObjectToTransfer.TK
            newTargetObject.VERSION = NewTargetObjectToTransfer.VERSION
            newTargetObject.COL_ID = aColIdTarget
            TargetUnitOfWork.TaskDetailsSqlRepository.Create(newTargetObject)
        End If
    End Sub

    Private Sub TransferTkPref()

        ' Preferences are queried from the source repository by the source task's TK and VERSION
        ' rather than through a navigation property.
        Dim data = SourceUnitOfWork.TaskPreferences.Read().Where(Function(x) x.TK = ObjectFromSourceDB.TK AndAlso x.VERSION = ObjectFromSourceDB.VERSION)
        For Each rndvTkPref As RndvTkPref In data
            Dim newTargetObject As RndvTkPref = GetShallowCopyRndvTkPref(rndvTkPref)

            ' Only PREF_VALUE is changed by the remap, so running it before the TK and VERSION
            ' assignments does not affect them.
            SetReferencedIdsForPreference(newTargetObject)

            newTargetObject.TK = NewTargetObjectToTransfer.TK
            newTargetObject.VERSION = NewTargetObjectToTransfer.VERSION
            TargetUnitOfWork.TaskPreferences.Create(newTargetObject)
        Next

    End Sub

    ''' <summary>
    ''' The copy still carries the source TK and VERSION; TransferTkDetails overwrites both before
    ''' saving.
    ''' </summary>
    Private Function GetShallowCopyRndvTkDetails(aRndvTkDetails As RndvTkDetails) As RndvTkDetails
        Return New RndvTkDetails With {
            .TK = aRndvTkDetails.TK,
            .VERSION = aRndvTkDetails.VERSION,
            .SEQ = aRndvTkDetails.SEQ,
            .ORDER_NR = aRndvTkDetails.ORDER_NR,
            .COL_ID = aRndvTkDetails.COL_ID,
            .COL_TP = aRndvTkDetails.COL_TP,
            .OPERAT = aRndvTkDetails.OPERAT,
            .DSP_TITLE = aRndvTkDetails.DSP_TITLE,
            .DEF_VAL = aRndvTkDetails.DEF_VAL,
            .HIDDEN = aRndvTkDetails.HIDDEN,
            .IS_PROTECTED = aRndvTkDetails.IS_PROTECTED,
            .MANDATORY = aRndvTkDetails.MANDATORY,
            .DSP_LEN = aRndvTkDetails.DSP_LEN,
            .VALUE_LIST_TP = aRndvTkDetails.VALUE_LIST_TP,
            .OPERAT_PROTECT = aRndvTkDetails.OPERAT_PROTECT,
            .DSP_TP = aRndvTkDetails.DSP_TP,
            .MIN_NR_CHAR = aRndvTkDetails.MIN_NR_CHAR,
            .COL_ASC = aRndvTkDetails.COL_ASC,
            .USE_MULTI_LANG = aRndvTkDetails.USE_MULTI_LANG
        }
    End Function

    ''' <summary>
    ''' TK is not copied; TransferTkDetailsSql sets TK, VERSION and COL_ID afterwards.
    ''' </summary>
    Private Function GetShallowCopyRndvTkDetailsSql(aRndvTkDetailsSql As RndvTkDetailsSql) As RndvTkDetailsSql
        Return New RndvTkDetailsSql With {
            .VERSION = aRndvTkDetailsSql.VERSION,
            .COL_ID = aRndvTkDetailsSql.COL_ID,
            .SEQ = aRndvTkDetailsSql.SEQ,
            .SQLTEXT = aRndvTkDetailsSql.SQLTEXT,
            .LY = aRndvTkDetailsSql.LY,
            .LY_VERSION = aRndvTkDetailsSql.LY_VERSION
        }
    End Function

    ''' <summary>
    ''' TK is not copied; TransferTkPref assigns TK and VERSION from the new target task.
    ''' </summary>
    Private Function GetShallowCopyRndvTkPref(aRndvTkPref As RndvTkPref) As RndvTkPref
        Return New RndvTkPref With {
            .VERSION = aRndvTkPref.VERSION,
            .PREF_VALUE = aRndvTkPref.PREF_VALUE,
            .SEQ = aRndvTkPref.SEQ,
            .PREF_NAME = aRndvTkPref.PREF_NAME
        }
    End Function

    ''' <summary>
    ''' Acts only as a guard: it logs and throws a SynchronizationException if associations were not
    ''' gathered, and does nothing else.
    ''' </summary>
    Protected Overrides Sub TransferAssociations()
        If Not GetAssociationsInvoked Then
            Logger.Instance.Error("Association transfer can not execute without getting associations.")
            Throw New SynchronizationException("Association transfer can not execute without getting associations.")
        End If
    End Sub

    ''' <summary>
    ''' Translates a detail's references to other objects. For a COL_TP ending in "Au" with COL_ID
    ''' "42.MAIN", the suffix is stripped to "42". The attribute transfer whose source AU is 42 is
    ''' found, and its target AU, say 97, gives "97". The suffix is then restored as "97.MAIN". A
    ''' non-numeric COL_ID is left as it is, apart from restoring the suffix. Columns ending in "Ii"
    ''' follow the same steps with info fields.
    ''' </summary>
    Private Sub SetReferencedIdsForTaskDetails(aRndvTkDetailTarget As RndvTkDetails)
        Dim hasMainSuffix As Boolean = False

        If aRndvTkDetailTarget.COL_TP.EndsWith("Au") Then
            If aRndvTkDetailTarget.COL_ID.Contains(".MAIN") Then
                hasMainSuffix = True
                ' Replace removes every ".MAIN" occurrence, not just a trailing one, and the
                ' suffix is appended once at the end.
                aRndvTkDetailTarget.COL_ID = aRndvTkDetailTarget.COL_ID.Replace(".MAIN", "")
            End If

            Dim auId As Decimal
            If Decimal.TryParse(aRndvTkDetailTarget.COL_ID, auId) Then
                ' SingleOrDefault throws if more than one attribute transfer has the same source
                ' AU.
                Dim association As AuTransferObject = (From e As AuTransferObject In AssociatedAttributes
                                                       Where e.ObjectFromSourceDB.AU = auId).SingleOrDefault()

                aRndvTkDetailTarget.COL_ID = association.ObjectFromTargetLocal.AU.ToString()
            End If

            If hasMainSuffix Then
                aRndvTkDetailTarget.COL_ID = aRndvTkDetailTarget.COL_ID & ".MAIN"
            End If
        ElseIf aRndvTkDetailTarget.COL_TP.EndsWith("Ii") Then
            If aRndvTkDetailTarget.COL_ID.Contains(".MAIN") Then
                hasMainSuffix = True
                aRndvTkDetailTarget.COL_ID = aRndvTkDetailTarget.COL_ID.Replace(".MAIN", "")
            End If

            Dim ieId As Decimal
            If Decimal.TryParse(aRndvTkDetailTarget.COL_ID, ieId) Then
                Dim association As IeTransferObject = (From e As IeTransferObject In AssociatedInfoFields
                                                       Where e.ObjectFromSourceDB.IE = ieId).SingleOrDefault()
                aRndvTkDetailTarget.COL_ID = association.ObjectFromTargetLocal.IE.ToString()
            End If

            If hasMainSuffix Then
                aRndvTkDetailTarget.COL_ID = aRndvTkDetailTarget.COL_ID & ".MAIN"
            End If
        ElseIf _UserNameProperties.Contains(aRndvTkDetailTarget.COL_ID) AndAlso Not String.IsNullOrEmpty(aRndvTkDetailTarget.DEF_VAL) Then
            Dim userId As Decimal
            If Decimal.TryParse(aRndvTkDetailTarget.DEF_VAL, userId) Then
                aRndvTkDetailTarget.DEF_VAL = GetUserIdFromTargetDatabase(aRndvTkDetailTarget.DEF_VAL).ToString()
            End If
        Else

        End If
    End Sub

    ''' <summary>
    ''' Maps a source user ID to the target user with the same USERNAME. For example, "15" finds
    ''' source user 15, reads its username, and returns the ID of the target user with that name. If
    ''' the target has no such user, it logs and throws. If source user 15 does not exist, 15 is
    ''' returned unchanged. Unparseable input returns -1.
    ''' </summary>
    Private Function GetUserIdFromTargetDatabase(aUserId As String) As Decimal
        Dim sourceUserId As Decimal = Decimal.MinusOne
        If Decimal.TryParse(aUserId, sourceUserId) Then
            Dim sourceUser = SourceUnitOfWork.UserRepository.Read().FirstOrDefault(Function(x) x.US = sourceUserId)
            If sourceUser IsNot Nothing Then
                Dim targetUser = TargetUnitOfWork.UserRepository.Read().FirstOrDefault(Function(x) x.USERNAME = sourceUser.USERNAME)
                If targetUser IsNot Nothing Then
                    Return targetUser.US
                Else
                    Logger.Instance.InfoFormat("Referenced user with username ""{0}"" was not found in target database", sourceUser.USERNAME)
                    Throw New SynchronizationException("Referenced user with username ""{0}"" was not found in target database", sourceUser.USERNAME)
                End If
            End If
        End If

        Return sourceUserId
    End Function

    ''' <summary>
    ''' Preferences whose name ends in "Ly" hold a layout ID, and those ending in "Tk" hold a task
    ''' ID. A numeric value is replaced by the matching target ID from AssociatedLayouts or
    ''' AssociatedTaskDefinitions. Other preferences, and non-numeric values, pass through
    ''' unchanged.
    ''' </summary>
    Private Sub SetReferencedIdsForPreference(aRndvTkPrefTarget As RndvTkPref)

        If aRndvTkPrefTarget.PREF_NAME.EndsWith("Ly") Then
            Dim pref_id As Decimal
            If Decimal.TryParse(aRndvTkPrefTarget.PREF_VALUE, pref_id) Then
                Dim association As LyTransferObject = (From e As LyTransferObject In AssociatedLayouts
                                                       Where e.ObjectFromSourceDB.LY = pref_id).SingleOrDefault()


                aRndvTkPrefTarget.PREF_VALUE = association.ObjectFromTargetLocal.LY.ToString()
            End If
        ElseIf aRndvTkPrefTarget.PREF_NAME.EndsWith("Tk") Then
            Dim pref_id As Decimal
            If Decimal.TryParse(aRndvTkPrefTarget.PREF_VALUE, pref_id) Then
                ' Referenced tasks are looked up by source TK only; version is not part of the
                ' match.
                Dim association As TkTransferObject = (From e As TkTransferObject In AssociatedTaskDefinitions
                                                       Where e.ObjectFromSourceDB.TK = pref_id).SingleOrDefault()


                aRndvTkPrefTarget.PREF_VALUE = association.ObjectFromTargetLocal.TK.ToString()
            End If
        Else

        End If
    End Sub

    ''' <summary>
    ''' Each gatherer adds to its typed list, and the lists are appended to Associations. The flag
    ''' set at the end unlocks TransferAssociations.
    ''' </summary>
    Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)

        GetAssociatedAttributes()
        GetAssociatedInfoField()
        GetAssociatedLayouts()
        GetAssociatedTaskDefinitions()

        Associations.AddRange(AssociatedAttributes)
        Associations.AddRange(AssociatedInfoFields)
        Associations.AddRange(AssociatedLayouts)
        Associations.AddRange(AssociatedTaskDefinitions)

        GetAssociationsInvoked = True

        Return Associations
    End Function

    Private Sub GetAssociatedAttributes()
        ' Collects the distinct numeric attribute IDs from detail columns whose COL_TP ends in
        ' "Au", ignoring any ".MAIN" suffix.
        Dim attributes As IEnumerable(Of Decimal) = GetDecimalIds(From tkDetail As RndvTkDetails
                                                                  In ObjectFromSourceDB.RndvTkDetails
                                                                  Where tkDetail.COL_TP.EndsWith("Au")
                                                                  Select tkDetail.COL_ID.Replace(".MAIN", ""))

        For Each auId As Decimal In attributes
            ' The reference must have an active source row. Its short description and version
            ' identify the attribute for its own transfer object; otherwise the whole gathering
            ' fails with a SynchronizationException.
            Dim rndvAu As RndvAu = SourceUnitOfWork.AttributeDefinitionRepository.Read().FirstOrDefault(Function(x) auId = x.AU AndAlso x.ACTIVE = NullableBool.True)

            If rndvAu IsNot Nothing Then
                AssociatedAttributes.Add(New AuTransferObject(New SyncObjectDTO() With {.ShortDescription = rndvAu.SHORT_DESC, .Version = rndvAu.VERSION, .Type = ObjectType.Attribute},
                                                              SourceUnitOfWork,
                                                              TargetUnitOfWork,
                                                              SyncCommon,
                                                              StatusModifierApi,
                                                              Me.LanguageEntityTransferer))
            Else
                Throw New SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""", ObjectType.Attribute.ToString(), auId.ToString())
            End If
        Next

    End Sub

    Private Sub GetAssociatedInfoField()
        ' Same pattern as attributes, for detail columns whose COL_TP ends in "Ii".
        Dim infoFields As IEnumerable(Of Decimal) = GetDecimalIds(From tkDetail As RndvTkDetails
                                                                  In ObjectFromSourceDB.RndvTkDetails
                                                                  Where tkDetail.COL_TP.EndsWith("Ii")
                                                                  Select tkDetail.COL_ID.Replace(".MAIN", ""))
        For Each ieId As Decimal In infoFields
            Dim rndvIe As RndvIe = SourceUnitOfWork.InfoFieldDefinitionRepository.Read().FirstOrDefault(Function(x) ieId = x.IE AndAlso x.ACTIVE = NullableBool.True)
            If rndvIe IsNot Nothing Then
                AssociatedInfoFields.Add(New IeTransferObject(New SyncObjectDTO() With {.ShortDescription = rndvIe.SHORT_DESC, .Version = rndvIe.VERSION, .Type = ObjectType.InfoFieldDefinition},
                                                              SourceUnitOfWork,
                                                              TargetUnitOfWork,
                                                              SyncCommon,
                                                              StatusModifierApi,
                                                              Me.LanguageEntityTransferer))
            Else
                Throw New SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""", ObjectType.InfoFieldDefinition.ToString(), ieId.ToString())
            End If
        Next
    End Sub

    Private Sub GetAssociatedLayouts()
        ' Layout IDs come from this task version's preferences whose name ends in "Ly". ToList
        ' materializes the values before they are parsed in memory.
        Dim layouts As IEnumerable(Of Decimal) = GetDecimalIds(
                (From lRndvTkPref As RndvTkPref In SourceUnitOfWork.TaskPreferences.Read()
                 Where lRndvTkPref.TK = Me.ObjectFromSourceDB.TK AndAlso
                      lRndvTkPref.VERSION = Me.ObjectFromSourceDB.VERSION AndAlso
                      lRndvTkPref.PREF_NAME.EndsWith("Ly")
                 Select lRndvTkPref.PREF_VALUE).ToList())
        For Each lyId As Decimal In layouts
            Dim rndvLy As RndvLy = SourceUnitOfWork.LayoutRepository.Read().FirstOrDefault(Function(x) x.LY = lyId AndAlso x.ACTIVE = NullableBool.True)
            If rndvLy IsNot Nothing Then
                ' The layout type is passed along with the short description and version so the
                ' layout transfer can find its object.
                AssociatedLayouts.Add(New LyTransferObject(New SyncObjectDTO() With {.ShortDescription = rndvLy.SHORT_DESC, .Version = rndvLy.VERSION, .Type = ObjectType.Layout, .LayoutType = rndvLy.LY_TP},
                                                              SourceUnitOfWork,
                                                              TargetUnitOfWork,
                                                              SyncCommon,
                                                              StatusModifierApi,
                                                              Me.LanguageEntityTransferer))
            Else
                Throw New SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""", ObjectType.Layout.ToString(), lyId.ToString())
            End If
        Next
    End Sub

    Private Sub GetAssociatedTaskDefinitions()
        ' Task IDs come from this task version's preferences whose name ends in "Tk"; each becomes
        ' a nested TkTransferObject.
        Dim taskDefinitions As IEnumerable(Of Decimal) = GetDecimalIds(
                (From lRndvTkPref As RndvTkPref In SourceUnitOfWork.TaskPreferences.Read()
                 Where lRndvTkPref.TK = Me.ObjectFromSourceDB.TK AndAlso
                      lRndvTkPref.VERSION = Me.ObjectFromSourceDB.VERSION AndAlso
                      lRndvTkPref.PREF_NAME.EndsWith("Tk")
                 Select lRndvTkPref.PREF_VALUE).ToList())
        For Each tkId As Decimal In taskDefinitions
            ' Requires an active source row for the referenced task, otherwise throws a
            ' SynchronizationException naming the type and ID.
            Dim rndvTk As RndvTk = SourceUnitOfWork.TaskRepository.Read().FirstOrDefault(Function(x) x.TK = tkId AndAlso x.ACTIVE = NullableBool.True)
            If rndvTk IsNot Nothing Then
                AssociatedTaskDefinitions.Add(New TkTransferObject(New SyncObjectDTO() With {.ShortDescription = rndvTk.SHORT_DESC, .Version = rndvTk.VERSION, .Type = ObjectType.Task, .TaskType = rndvTk.TK_TP},
                                                                   SourceUnitOfWork,
                                                                   TargetUnitOfWork,
                                                                   SyncCommon,
                                                                   StatusModifierApi,
                                                                   Me.LanguageEntityTransferer))
            Else
                Throw New SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""", ObjectType.Task.ToString(), tkId.ToString())
            End If
        Next
    End Sub

    ''' <summary>
    ''' Parses each string as a Decimal, drops those that fail and removes duplicates. For example,
    ''' {"5", "abc", "7", "5"} yields {5, 7}, so each referenced object gets one transfer object.
    ''' </summary>
    Private Function GetDecimalIds(aStringIds As IEnumerable(Of String)) As IEnumerable(Of Decimal)
        Return From x As Decimal? In aStringIds.Select(Function(y As String)
                                                            Dim parsedId As Decimal
                                                            Return If(Decimal.TryParse(y, parsedId), New Decimal?(parsedId), New Decimal?())
                                                        End Function)
               Where x.HasValue
               Select x.Value
               Distinct
    End Function

    ''' <summary>
    ''' Translates the task's owning user by username. If the source task has no US, or no target
    ''' user has that username, the target entity's US is left unchanged.
    ''' </summary>
    Private Sub SetUserProperty(aTargetEntity As RndvTk)
        If ObjectFromSourceDB.US.HasValue Then
            Dim sourceUserName As String = SyncCommon.GetUserName(SourceUnitOfWork, ObjectFromSourceDB.US.Value)
            Dim rndvUs As RndvUs = SyncCommon.GetUserByUsername(TargetUnitOfWork, sourceUserName)
            If rndvUs IsNot Nothing Then
                aTargetEntity.US = New Decimal?(rndvUs.US)
            End If
        End If
    End Sub
End Class
End Namespace
