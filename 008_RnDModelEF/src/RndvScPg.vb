Imports System.Reflection
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

#Region "IEntity - SC - EV Impl"
<ObjectType(RnD.Common.Enums.ObjectType.ParameterGroup, 60)>
<HistoryTable(GetType(RndvScPgHs))>
<HistoryDetails(GetType(RndvScPgHsDetails))>
Partial Public Class RndvScPg
    Inherits BaseEntity
    Implements IEventRules, IUiSynchronizable, IEntityWithAccessRights, IHasLocalizableValue, IHasDescriptions,
               IHasParentLanguageEntity, IHasNodeNumber, IEntityWithLifecycle, IAuditable, IHasAuditableEntity,
               IEntityWithExecDates, IOperationalEntityWithContext, IDeactivatableEntity, IStatusChangingEntity,
               IEntityWithLastComment

#Region "Pre-defined Attributes"
#Region "Constants"
#End Region
#End Region

#Region "Time Attributes"
#End Region

End Class
#End Region

#Region "IAccessRightEntity"
Partial Public Class RndvScPg
#Region "IAccessRightEntity Attributes"
    ''' <summary>
    '''     Access Right for this entity
    ''' </summary>
    Private Property IAccessRightEntity_AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            ' Private explicit implementation, reachable only through IEntityWithAccessRights.
            ' It reads and writes the same value as AR, which is stored as text in AR_STR.
            Return AR
        End Get
        Set(value As AccessRight)
            AR = value
        End Set
    End Property

    Private ReadOnly Property IAccessRightEntity_AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            ' Returns a snapshot list, so changes to it do not reach RndvScPgAc.
            Return RndvScPgAc.Cast(Of IAccessRightEntity)().ToList()
        End Get
    End Property


#End Region

End Class
#End Region

#Region "ILanguageEntity"
Partial Public Class RndvScPg
#Region "ILanguageView Attributes"

    Private ReadOnly Property IHasParentLanguageEntity_ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            ' The parent language entity is the RndvPp navigation, which matches the
            ' RndvPpLang targets in the mapping below.
            Return RndvPp
        End Get
    End Property

    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' The cache is keyed by the runtime type name. The dictionary argument and its
            ' reflection lookups are built on each call, but GetOrAdd returns whichever
            ' instance was stored first for that name. Each pair maps a property of
            ' RndvScPgLang to the RndvPpLang property it corresponds to, e.g. PG_SHORT_DESC to
            ' SHORT_DESC.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name,
                New Dictionary(Of PropertyInfo, PropertyInfo) From {
                    {GetType(RndvScPgLang).GetProperty("PG_SHORT_DESC"), GetType(RndvPpLang).GetProperty("SHORT_DESC")},
                    {GetType(RndvScPgLang).GetProperty("DESCRIPTION"), GetType(RndvPpLang).GetProperty("DESCRIPTION")}
                })
        End Get
    End Property

    ' The PG_SHORT_DESC column under its own name; SHORT_DESC reads and writes it.
    Public Property PG_SHORT_DESC As String
        Get
            Return SHORT_DESC
        End Get
        Set(value As String)
            SHORT_DESC = value
        End Set
    End Property
    <IgnoreTrack>
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            ' Two storage modes. With a delegate set, reads come from the COMPUTED copy and
            ' writes go to the language entity. Without one, reads and writes use the MAIN
            ' column.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return PG_SHORT_DESC_COMPUTED
            Else
                Return PG_SHORT_DESC_MAIN
            End If
        End Get
        Set(ByVal value As String)
            ' Blank and whitespace-only input is stored as Nothing, so "" and "   " both read
            ' back as Nothing.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            ' In language mode the value goes only to the language entity through the
            ' delegate. PG_SHORT_DESC_MAIN is left untouched.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(
                    LanguageMetadataCache.LocalizableProperties("RndvScPg").Single(Function(x) x.Name = "PG_SHORT_DESC"), value, Me)
            Else
                PG_SHORT_DESC_MAIN = value
            End If
            ' Always updated in both modes. Without this, the getter in language mode would
            ' keep returning the value from before the write.
            PG_SHORT_DESC_COMPUTED = value
        End Set
    End Property


    ''' <summary>
    '''     Language dependent, editable from the view model
    ''' </summary>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            ' Same two-mode scheme as SHORT_DESC. Language-mode reads use
            ' DESCRIPTION_COMPUTED, otherwise DESCRIPTION_MAIN.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(ByVal value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvScPg").Single(Function(x) x.Name = "DESCRIPTION"),
                                                      value,
                                                      Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            ' Keeps the language-mode getter in step with the value just written.
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ' The VALUE_S column under its own name; VALUE reads and writes it.
    Public Property VALUE_S As String
        Get
            Return VALUE
        End Get
        Set(value As String)
            VALUE = value
        End Set
    End Property
    ''' <summary>
    '''     Language dependent, editable from the view model
    ''' </summary>
    <IgnoreTrack>
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE
        Get
            ' Language-mode reads use VALUE_S_COMPUTED_TEMP, not VALUE_S_COMPUTED. Writes
            ' through VALUE update the temp copy and leave VALUE_S_COMPUTED unchanged.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_S_COMPUTED_TEMP
            Else
                Return VALUE_S_MAIN
            End If
        End Get
        Set(ByVal value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(
                    LanguageMetadataCache.LocalizableProperties("RndvScPg").Single(Function(x) x.Name = "VALUE_S"), value, Me)
            Else
                VALUE_S_MAIN = value
            End If
            ' Language-mode reads of VALUE return this copy, so it must be refreshed on every
            ' write.
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property

#End Region
End Class
#End Region

#Region "IEntityWithFormat"
Partial Public Class RndvScPg
#Region "ILanguageView Attributes"

    Private ReadOnly Property IEntityWithFormat_Format As String Implements IEntityWithFormat.Format
        Get
            Return FORMAT
        End Get
    End Property

#End Region
End Class
#End Region

#Region "IHasLanguageView"
Partial Public Class RndvScPg

#Region "IHasLanguageView Attributes"

    ''' <summary>
    '''     Pillar to wire this IHasLanguageView-derived entity with its ILanguageEntity-derived instance storing
    '''     language-related information. This delegate is to be set when this entity is instantiated and property
    '''     when a change to language dependent information has to be made.
    ''' </summary>
    <IgnoreSerialization>
    Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    '''     Enumeration of language dependent instances for this entity; note that it has to be fed into tracking machinery,
    '''     in contrast to the delegate
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a new list each time, so adding to or removing from it does not change
            ' RndvScPgLang. Use AttachLanguageEntity to add.
            Return RndvScPgLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A null language entity is ignored without error.
        If aLangEntity Is Nothing Then
            Return
        End If
        ' CType throws InvalidCastException if the entity is not a RndvScPgLang.
        RndvScPgLang.Add(CType(aLangEntity, RndvScPgLang))
    End Sub

#End Region
End Class
#End Region

#Region "IEntityWithNode"
Partial Public Class RndvScPg

#Region "IEntityWithNode Attributes"

    ''' <summary>
    '''     Keeps track of the Node Number within the Parameter Group
    ''' </summary>
    Property NodeNumber As Decimal Implements IHasNodeNumber.NodeNumber
        Get
            ' NodeNumber is an alias for PGNODE, which is the third part of the primary key.
            ' Setting it changes the row's identity, not just an attribute.
            Return PGNODE
        End Get
        Set
            PGNODE = Value
        End Set
    End Property

#End Region

End Class
#End Region

#Region "Entity - Specific"
Partial Public Class RndvScPg

#Region "Foreign Keys"

#End Region

#Region "Primary Key"

    ''' <summary>
    ''' Composite key in order SC, PG, PGNODE. Several nodes of the same PG under one SC are
    ''' told apart by PGNODE.
    ''' </summary>
    <EntityKey(1)>
    Public Property SC() As Decimal

    <EntityKey(2)>
    Public Property PG() As Decimal

    <EntityKey(3)>
    Public Property PGNODE() As Decimal


#End Region

#Region "Attributes"

    Public Property PP_VERSION As Nullable(Of Decimal)

    ''' <summary>
    '''     Reference to the Context Id
    ''' </summary>
    Public Property CONTEXT() As Decimal? Implements IOperationalEntityWithContext.CONTEXT

    ''' <summary>
    '''     Refines the context in case Key1 is used; is not allowed to be set side-by-side with <see cref="CONTEXT_KEY2" />,
    '''     <see cref="CONTEXT_KEY3" />  and <see cref="CONTEXT_KEY4" />  and <see cref="CONTEXT_KEY5" />
    ''' </summary>
    Public Property CONTEXT_KEY1() As String Implements IOperationalEntityWithContext.CONTEXT_KEY1

    ''' <summary>
    '''     Refines the context in case Key2 is used; is not allowed to be set side-by-side with <see cref="CONTEXT_KEY1" />,
    '''     <see cref="CONTEXT_KEY3" />  and <see cref="CONTEXT_KEY4" />  and <see cref="CONTEXT_KEY5" />
    ''' </summary>
    Public Property CONTEXT_KEY2() As String Implements IOperationalEntityWithContext.CONTEXT_KEY2

    ''' <summary>
    '''     Refines the context in case Key3 is used; is not allowed to be set side-by-side with <see cref="CONTEXT_KEY1" />,
    '''     <see cref="CONTEXT_KEY2" />, <see cref="CONTEXT_KEY4" />  and <see cref="CONTEXT_KEY5" />
    ''' </summary>
    Public Property CONTEXT_KEY3() As String Implements IOperationalEntityWithContext.CONTEXT_KEY3

    ''' <summary>
    '''     Refines the context in case Key4 is used; is not allowed to be set side-by-side with <see cref="CONTEXT_KEY1" />,
    '''     <see cref="CONTEXT_KEY2" />, <see cref="CONTEXT_KEY3" />  and <see cref="CONTEXT_KEY5" />
    ''' </summary>
    Public Property CONTEXT_KEY4() As String Implements IOperationalEntityWithContext.CONTEXT_KEY4

    ''' <summary>
    '''     Refines the context in case Key5 is used; is not allowed to be set side-by-side with <see cref="CONTEXT_KEY1" />,
    '''     <see cref="CONTEXT_KEY2" />, <see cref="CONTEXT_KEY3" />  and <see cref="CONTEXT_KEY4" />
    ''' </summary>
    Public Property CONTEXT_KEY5() As String Implements IOperationalEntityWithContext.CONTEXT_KEY5

    ''' <summary>
    ''' Mapped storage behind DESCRIPTION. The setter is Protected, so outside code writes
    ''' through DESCRIPTION, which applies the blank-to-Nothing rule and language routing.
    ''' </summary>
    <Obsolete>
    Public Property DESCRIPTION_COMPUTED() As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Private _DESCRIPTION_COMPUTED As String

    ''' <summary>
    ''' Used by DESCRIPTION only when no language delegate is set.
    ''' </summary>
    <Obsolete>
    Public Property DESCRIPTION_MAIN() As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    Private _DESCRIPTION_MAIN As String

    Public Property VALUE_F As Double?

    ''' <summary>
    '''     Editing is allowed from View PG_Pr_LongEditList, PG_Pr_ShortEditList, (VALUES) and PG_Pr_VariantTable(Values) via
    '''     language dependent VALUE property
    ''' </summary>
    <Obsolete>
    Public Property VALUE_S_COMPUTED() As String
        Get
            Return _VALUE_S_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_S_COMPUTED = value
            ' Assigning VALUE_S_COMPUTED also refreshes the temp copy, so VALUE in language
            ' mode shows the assigned value until VALUE itself is set.
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property

    Private _VALUE_S_COMPUTED As String

    ''' <summary>
    ''' The initializer runs when the instance is built. Later values reach this copy only
    ''' through the VALUE_S_COMPUTED setter or the VALUE setter.
    ''' </summary>
    Private Property VALUE_S_COMPUTED_TEMP As String = VALUE_S_COMPUTED

    ''' <summary>
    '''     Editing is allowed from View PG_Pr_LongEditList, PG_Pr_ShortEditList, (VALUES) and PG_Pr_VariantTable(Values) via
    '''     language dependent VALUE property
    ''' </summary>
    <Obsolete>
    Public Property VALUE_S_MAIN() As String
        Get
            Return _VALUE_S_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_S_MAIN = value
        End Set
    End Property

    Private _VALUE_S_MAIN As String

    Public Property UNIT As String

    ''' <summary>
    '''     Execution start date
    ''' </summary>
    Public Property EXEC_START_DATE() As DateTimeOffset? Implements IEntityWithExecDates.EXEC_START_DATE

    ''' <summary>
    '''     Execution end date
    ''' </summary>
    Public Property EXEC_END_DATE() As DateTimeOffset? Implements IEntityWithExecDates.EXEC_END_DATE

    Public Property EXECUTOR As Nullable(Of Decimal)

    Public Property PLANNED_EXECUTOR As Nullable(Of Decimal)

    Public Property ASSIGN_DATE As Nullable(Of DateTimeOffset)

    Public Property ASSIGNED_BY As Nullable(Of Decimal)

    Public Property FORMAT As String

    ''' <summary>
    ''' Non-nullable, so a missing delay is 0, not Nothing. Its unit is in DELAY_UNIT.
    ''' </summary>
    Public Property DELAY As Decimal

    Public Property REANALYSIS As Decimal?
    ''' <summary>
    '''     Stores last comment posted to property
    ''' </summary>
    Public Property LAST_COMMENT() As String Implements IEntityWithLastComment.LAST_COMMENT
    Public Property PG_CLASS As String

    ''' <summary>
    '''     Defines the Life Cycle Number in case Life Cycle is to be applied for this Article Class
    ''' </summary>
    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC

    ''' <summary>
    '''     Defines the Life Cycle Version to be applied, NULL indicates latest
    ''' </summary>
    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION

    ''' <summary>
    ''' Also serves IStatusChangingEntity, which pairs this value with ALLOW_MODIFY.
    ''' </summary>
    Public Property SS() As Decimal? Implements IStatusChangingEntity.SS

    <IgnoreTrack>
    Public Property HASH_PA As String

    ''' <summary>
    '''     Short description
    ''' </summary>
    <Obsolete>
    Public Property PG_SHORT_DESC_COMPUTED() As String
        Get
            Return _PG_SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _PG_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _PG_SHORT_DESC_COMPUTED As String

    ''' <summary>
    '''     Short description
    ''' </summary>
    <Obsolete>
    Public Property PG_SHORT_DESC_MAIN() As String
        Get
            Return _PG_SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _PG_SHORT_DESC_MAIN = value
        End Set
    End Property

    Private _PG_SHORT_DESC_MAIN As String

    ''' <summary>
    '''     MANUALLY_ENTERED flag
    ''' </summary>
    <Obsolete>
    Public Property MANUALLY_ENTERED_STR() As String
        Get
            Return _MANUALLY_ENTERED_STR
        End Get
        Protected Set(value As String)
            _MANUALLY_ENTERED_STR = value
        End Set
    End Property

    Private _MANUALLY_ENTERED_STR As String

    ''' <summary>
    '''     MANUALLY_ENTERED flag
    ''' </summary>
    Public Property MANUALLY_ENTERED() As NullableBool
        Get
            ' The flag is stored as text in MANUALLY_ENTERED_STR. Each read converts it with
            ' EdmFunctions, and each write stores the enum's description, so the two
            ' properties always describe the same value.
            Return EdmFunctions.ConvertNullableBool(MANUALLY_ENTERED_STR)
        End Get
        Set
            ' Writes the enum's description text, which must be a form
            ' EdmFunctions.ConvertNullableBool reads back to the same value.
            MANUALLY_ENTERED_STR = Value.GetDescription()
        End Set
    End Property

    ''' <summary>
    '''     MANUALLY_ADDED flag
    ''' </summary>
    <Obsolete>
    Public Property MANUALLY_ADDED_STR() As String
        Get
            Return _MANUALLY_ADDED_STR
        End Get
        Protected Set(value As String)
            _MANUALLY_ADDED_STR = value
        End Set
    End Property

    Private _MANUALLY_ADDED_STR As String

    ''' <summary>
    '''     MANUALLY_ADDED flag
    ''' </summary>
    Public Property MANUALLY_ADDED() As NullableBool
        Get
            ' Same text-backed scheme as MANUALLY_ENTERED. The typed value is recomputed from
            ' MANUALLY_ADDED_STR on each read.
            Return EdmFunctions.ConvertNullableBool(MANUALLY_ADDED_STR)
        End Get
        Set
            MANUALLY_ADDED_STR = Value.GetDescription()
        End Set
    End Property

    ''' <summary>
    '''     Confirmation flag used when assigning values to properties
    ''' </summary>
    <Obsolete>
    Public Property CONFIRM_ASSIGN_STR() As String
        Get
            Return _CONFIRM_ASSIGN_STR
        End Get
        Protected Set(value As String)
            _CONFIRM_ASSIGN_STR = value
        End Set
    End Property

    Private _CONFIRM_ASSIGN_STR As String

    ''' <summary>
    '''     Confirmation flag used when assigning values to properties
    ''' </summary>
    Public Property CONFIRM_ASSIGN() As NullableBool
        Get
            ' Text-backed like the other NullableBool flags. Only CONFIRM_ASSIGN_STR is
            ' stored.
            Return EdmFunctions.ConvertNullableBool(CONFIRM_ASSIGN_STR)
        End Get
        Set
            CONFIRM_ASSIGN_STR = Value.GetDescription()
        End Set
    End Property

    ''' <summary>
    '''     Allow arbitrary Parameter Researches of any property
    ''' </summary>
    <Obsolete>
    Public Property ALLOW_ANY_PR_STR() As String
        Get
            Return _ALLOW_ANY_PR_STR
        End Get
        Protected Set(value As String)
            _ALLOW_ANY_PR_STR = value
        End Set
    End Property

    Private _ALLOW_ANY_PR_STR As String

    ''' <summary>
    '''     Allow arbitrary Parameter Researches of any property
    ''' </summary>
    Public Property ALLOW_ANY_PR() As NullableBool
        Get
            ' Text-backed. Only ALLOW_ANY_PR_STR holds the value.
            Return EdmFunctions.ConvertNullableBool(ALLOW_ANY_PR_STR)
        End Get
        Set
            ALLOW_ANY_PR_STR = Value.GetDescription()
        End Set
    End Property

    ''' <summary>
    '''     Suppress creation of variants for methods for this Routine Property
    ''' </summary>
    <Obsolete>
    Public Property NEVER_CREATE_METHODS_STR() As String
        Get
            Return _NEVER_CREATE_METHODS_STR
        End Get
        Protected Set(value As String)
            _NEVER_CREATE_METHODS_STR = value
        End Set
    End Property

    Private _NEVER_CREATE_METHODS_STR As String

    ''' <summary>
    '''     Suppress creation of variants for methods for this Routine Property
    ''' </summary>
    Public Property NEVER_CREATE_METHODS() As NullableBool
        Get
            ' Text-backed. Only NEVER_CREATE_METHODS_STR holds the value.
            Return EdmFunctions.ConvertNullableBool(NEVER_CREATE_METHODS_STR)
        End Get
        Set
            NEVER_CREATE_METHODS_STR = Value.GetDescription()
        End Set
    End Property

    ''' <summary>
    '''     Delay Unit
    ''' </summary>
    <Obsolete>
    Public Property DELAY_UNIT_STR() As String
        Get
            Return _DELAY_UNIT_STR
        End Get
        Protected Set(value As String)
            _DELAY_UNIT_STR = value
        End Set
    End Property

    Private _DELAY_UNIT_STR As String

    ''' <summary>
    '''     Delay Unit
    ''' </summary>
    Public Property DELAY_UNIT() As DelayUnit
        Get
            ' DELAY_UNIT is kept apart from the numeric DELAY and stored as text in
            ' DELAY_UNIT_STR.
            Return EdmFunctions.ConvertDelayUnit(DELAY_UNIT_STR)
        End Get
        Set
            DELAY_UNIT_STR = Value.GetDescription()
        End Set
    End Property

    ''' <summary>
    '''     LOG_HS
    ''' </summary>
    <Obsolete>
    Public Property LOG_HS_STR() As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    Private _LOG_HS_STR As String

    ''' <summary>
    '''     LOG_HS
    ''' </summary>
    Public Property LOG_HS() As NullableBool
        Get
            ' Text-backed. Only LOG_HS_STR holds the value.
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set
            LOG_HS_STR = Value.GetDescription()
        End Set
    End Property

    ''' <summary>
    '''     ALLOW_MODIFY
    ''' </summary>
    <Obsolete>
    Public Property ALLOW_MODIFY_STR() As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String

    ''' <summary>
    '''     ALLOW_MODIFY
    ''' </summary>
    Public Property ALLOW_MODIFY() As AllowModify Implements IStatusChangingEntity.ALLOW_MODIFY
        Get
            ' Also serves IStatusChangingEntity, so status logic reads the same converted
            ' value.
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set
            ALLOW_MODIFY_STR = Value.GetDescription()
        End Set
    End Property

    ''' <summary>
    '''     ACTIVE flag
    ''' </summary>
    <Obsolete>
    Public Property ACTIVE_STR() As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property

    Private _ACTIVE_STR As String

    ''' <summary>
    '''     ACTIVE flag
    ''' </summary>
    Public Property ACTIVE() As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            ' Also serves IDeactivatableEntity. Deactivation changes only the text in
            ' ACTIVE_STR.
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set
            ACTIVE_STR = Value.GetDescription()
        End Set
    End Property

    ''' <summary>
    '''     Access Right
    ''' </summary>
    <Obsolete>
    Public Property AR_STR() As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    Private _AR_STR As String

    ''' <summary>
    '''     Access Right
    ''' </summary>
    Public Property AR() As AccessRight
        Get
            ' Read by the IEntityWithAccessRights bridge as well, so both paths share AR_STR.
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set
            AR_STR = Value.GetDescription()
        End Set
    End Property

#End Region

#Region "Business Logic Attributes"

    ''' <summary>
    ''' Created on first access and never returned as Nothing. All callers share and add to the
    ''' same list for the life of this instance.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set
            ' Once WHAT holds the Delete description, every later assignment is ignored, so a
            ' pending delete cannot be replaced by another action.
            If (mWHAT = GetDescription(RnD.Common.Enums.What.Delete)) Then Return
            mWHAT = Value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    ''' <summary>
    '''     Defines the processing sequence for Protocols
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    ''' <summary>
    '''     Defines the processing sequence for Events
    ''' </summary>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    '''     Tells infrastructure whether changes to this instance are tracked
    ''' </summary>
    Public Property EnableHistory() As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    '''     Returns self to make entity auditable
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' Returns this instance, so history is recorded for this entity itself in the
            ' tables named by its HistoryTable and HistoryDetails attributes.
            Return Me
        End Get
    End Property

#End Region

End Class
#End Region

#Region "IEntityWithNavigationOneToMany"
Partial Public Class RndvScPg

#Region "List Properties"

    ''' <summary>
    '''     Parameter Research related object
    ''' </summary>
    Public Overridable Property Parameters() As ICollection(Of RndvScPa) = New HashSet(Of RndvScPa)

    ''' <summary>
    '''     Article Specification
    ''' </summary>
    Public Overridable Property RndvSs() As RndvSs

    ''' <summary>
    '''     System Component
    ''' </summary>
    Public Overridable Property RndvSc() As RndvSc

    ''' <summary>
    '''     Instance List Property
    ''' </summary>
    Public Overridable Property RndvScPa() As ICollection(Of RndvScPa) = New HashSet(Of RndvScPa)

    ''' <summary>
    '''     AccessRight
    ''' </summary>
    <AccessRightObject>
    Public Overridable Property RndvScPgAc() As ICollection(Of RndvScPgAc) = New HashSet(Of RndvScPgAc)

    ''' <summary>
    '''     Parameter Research related object
    ''' </summary>
    <ConfigurationalObject>
    Public Overridable Property RndvPp() As RndvPp

    ''' <summary>
    '''     Configuration related level: Context Info
    ''' </summary>
    Public Overridable Property RndvContext() As RndvContext

    ''' <summary>
    '''     Language Related Text Instance List Property
    ''' </summary>
    Public Overridable Property RndvScPgLang() As ICollection(Of RndvScPgLang) = New HashSet(Of RndvScPgLang)

    ''' <summary>
    '''     Routine Parameter Scenario
    ''' </summary>
    Public Overridable Property RndvRScPg() As ICollection(Of RndvRScPg) = New HashSet(Of RndvRScPg)

    ''' <summary>
    '''     Life Cycle
    ''' </summary>
    Public Overridable Property RndvLc() As RndvLc

#End Region

End Class
#End Region

#Region "ToString() - Implementation"
Partial Public Class RndvScPg
    Public Overrides Function ToString() As String
        ' The text form is produced by RnDConnection.GetStringFunction, not by this class.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
#End Region
