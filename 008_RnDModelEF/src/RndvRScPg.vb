' Defines an entity for a record keyed by SC, PG, PGNODE and REANALYSIS. Its localizable
' DESCRIPTION and VALUE_S texts have per-language rows in the RndvRScPgLang collection and are
' linked to the parent RndvScPg's language class. When UpdateLanguageInstanceDelegate is set,
' writes to those texts go through the delegate and reads come from the computed copies; otherwise
' they read and write the main columns directly. Flag and enum-like columns are stored as strings
' and exposed as typed properties that convert through EdmFunctions on read and GetDescription on
' write. The class also fills the shared lifecycle, execution-date, context, deactivation and
' last-comment interfaces, and keeps a lifecycle evaluation path list that is created on first
' use.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports System.Reflection

Public Class RndvRScPg
    Inherits BaseEntity
    Implements IEventRules, IHasLanguageEntity, IHasParentLanguageEntity, IEntityWithLifecycle, IEntityWithExecDates,
        IOperationalEntityWithContext, IDeactivatableEntity, IEntityWithLastComment

    ''' <summary>
    ''' Starts with an empty language collection, so AttachLanguageEntity and LanguageView work on a
    ''' new instance before any rows are loaded.
    ''' </summary>
    Public Sub New()
        RndvRScPgLang = New HashSet(Of RndvRScPgLang)()
    End Sub

    ''' <summary>
    ''' Pairs each localizable property of RndvRScPgLang with the property of the same name on
    ''' RndvScPgLang, which is the language class of the RndvScPg parent returned by ParentView.
    ''' </summary>
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' The cache is keyed by runtime type name, so the first call stores this dictionary
            ' and later calls return the stored one; a new dictionary argument is still built on
            ' every call.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name,
                                                                              New Dictionary(Of PropertyInfo, PropertyInfo) From _
                                                                                  {{GetType(RndvRScPgLang).GetProperty(NameOf(DESCRIPTION)), GetType(RndvScPgLang).GetProperty(NameOf(DESCRIPTION))},
                                                                                   {GetType(RndvRScPgLang).GetProperty(NameOf(VALUE_S)), GetType(RndvScPgLang).GetProperty(NameOf(VALUE_S))}})
        End Get
    End Property

    ''' <summary>
    ''' Exposes the RndvScPg navigation property as the parent language entity, so it is Nothing
    ''' until that navigation is set or loaded.
    ''' </summary>
    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return RndvScPg
        End Get
    End Property

    ''' <summary>
    ''' Reads DESCRIPTION_MAIN when no language delegate is set; otherwise it returns
    ''' DESCRIPTION_COMPUTED, which the setter refreshes on every write.
    ''' </summary>
    <IgnoreTrack>
    Public Property DESCRIPTION As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' In VB, assigning to the property name inside its own Get sets the value the
                ' getter returns, so this returns DESCRIPTION_COMPUTED and does not call the
                ' setter.
                DESCRIPTION = DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input is stored as Nothing, so setting "   " leaves both the main or delegated
            ' value and DESCRIPTION_COMPUTED as Nothing.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless the metadata cache entry for RndvRScPg holds exactly one
                ' localizable property named DESCRIPTION. The delegate receives that PropertyInfo,
                ' the new value and this entity.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvRScPg)).Single(Function(x) x.Name = NameOf(DESCRIPTION)), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            ' Updated on both branches, so a read after a delegated write returns the value just
            ' written.
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Its initializer runs during construction, before any VALUE_S_COMPUTED value has been set.
    ''' After that, the VALUE_S setter and the VALUE_S_COMPUTED setter keep it current.
    ''' </summary>
    Private Property VALUE_S_COMPUTED_TEMP As String = VALUE_S_COMPUTED

    ''' <summary>
    ''' Follows the same read and write routing as DESCRIPTION, but the delegated read path returns
    ''' VALUE_S_COMPUTED_TEMP instead of VALUE_S_COMPUTED.
    ''' </summary>
    <IgnoreTrack>
    Public Property VALUE_S As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Assigning to the property name sets the getter's return value, as in
                ' DESCRIPTION.
                VALUE_S = VALUE_S_COMPUTED_TEMP
            Else
                Return VALUE_S_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvRScPg)).Single(Function(x) x.Name = NameOf(VALUE_S)), value, Me)
            Else
                VALUE_S_MAIN = value
            End If
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property

    ''' <summary>
    ''' Acts as the switch for DESCRIPTION and VALUE_S. When it is Nothing, those properties use the
    ''' _MAIN columns. When it is set, writes are passed to the delegate.
    ''' </summary>
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' ToList returns a new list on each call, so adding to or removing from the result leaves
    ''' RndvRScPgLang unchanged. Use AttachLanguageEntity to add rows.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvRScPgLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' A Nothing argument is ignored. Any entity that is not an RndvRScPgLang makes DirectCast
    ''' throw InvalidCastException.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvRScPgLang.Add(DirectCast(aLangEntity, RndvRScPgLang))
        End If
    End Sub


#Region "Scalar properties"

    ''' <summary>
    ''' SC, PG, PGNODE and REANALYSIS form the key, with order numbers 1, 2, 3 and 25.
    ''' </summary>
    <EntityKey(1)>
    Public Property SC As Decimal

    <EntityKey(2)>
    Public Property PG As Decimal

    <EntityKey(3)>
    Public Property PGNODE As Decimal

    Public Property PP_VERSION As Decimal?

    Public Property CONTEXT As Decimal? Implements IOperationalEntityWithContext.CONTEXT

    Public Property CONTEXT_KEY1 As String Implements IOperationalEntityWithContext.CONTEXT_KEY1

    Public Property CONTEXT_KEY2 As String Implements IOperationalEntityWithContext.CONTEXT_KEY2

    Public Property CONTEXT_KEY3 As String Implements IOperationalEntityWithContext.CONTEXT_KEY3

    Public Property CONTEXT_KEY4 As String Implements IOperationalEntityWithContext.CONTEXT_KEY4

    Public Property CONTEXT_KEY5 As String Implements IOperationalEntityWithContext.CONTEXT_KEY5

    Private _DESCRIPTION_COMPUTED As String

    ''' <summary>
    ''' The setter is Protected, so outside code changes this value only through the DESCRIPTION
    ''' setter.
    ''' </summary>
    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Private _DESCRIPTION_MAIN As String

    ''' <summary>
    ''' Holds the stored DESCRIPTION used when no language delegate is set. It is written only by
    ''' the DESCRIPTION setter or by derived types.
    ''' </summary>
    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(ByVal value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    Public Property VALUE_F As Double?

    Private _VALUE_S_COMPUTED As String

    ''' <summary>
    ''' Unlike the other computed columns, its setter also copies the value into
    ''' VALUE_S_COMPUTED_TEMP, which the delegated VALUE_S getter reads.
    ''' </summary>
    <Obsolete>
    Public Property VALUE_S_COMPUTED As String
        Get
            Return _VALUE_S_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _VALUE_S_COMPUTED = value
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property

    Private _VALUE_S_MAIN As String

    ''' <summary>
    ''' Holds the stored VALUE_S used when no language delegate is set.
    ''' </summary>
    <Obsolete>
    Public Property VALUE_S_MAIN As String
        Get
            Return _VALUE_S_MAIN
        End Get
        Protected Set(ByVal value As String)
            _VALUE_S_MAIN = value
        End Set
    End Property

    Public Property UNIT As String

    Public Property EXEC_START_DATE As DateTimeOffset? Implements IEntityWithExecDates.EXEC_START_DATE

    Public Property EXEC_END_DATE As DateTimeOffset? Implements IEntityWithExecDates.EXEC_END_DATE

    Public Property EXECUTOR As Decimal?

    Public Property PLANNED_EXECUTOR As Decimal?

    Public Property ASSIGN_DATE As DateTimeOffset?

    Public Property ASSIGNED_BY As Decimal?

    Public Property FORMAT As String

    Public Property DELAY As Decimal

    <EntityKey(25)>
    Public Property REANALYSIS As Decimal

    Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT

#End Region

    Public Property PG_CLASS As String

    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC

    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION

    Public Property SS As Decimal? Implements IEntityWithLifecycle.SS

    Private _MANUALLY_ENTERED_STR As String

    ''' <summary>
    ''' Raw string column behind MANUALLY_ENTERED. Like the other _STR columns below, it has a
    ''' Protected setter, so callers go through the typed property.
    ''' </summary>
    <Obsolete>
    Public Property MANUALLY_ENTERED_STR As String
        Get
            Return _MANUALLY_ENTERED_STR
        End Get
        Protected Set(ByVal value As String)
            _MANUALLY_ENTERED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Converts the stored string to NullableBool on every read and stores the value's
    ''' GetDescription text on write. MANUALLY_ADDED, CONFIRM_ASSIGN, ALLOW_ANY_PR,
    ''' NEVER_CREATE_METHODS, LOG_HS and ACTIVE use the same pattern.
    ''' </summary>
    Public Property MANUALLY_ENTERED As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(MANUALLY_ENTERED_STR)
        End Get
        Set(value As NullableBool)
            MANUALLY_ENTERED_STR = value.GetDescription()
        End Set
    End Property

    Private _MANUALLY_ADDED_STR As String

    <Obsolete>
    Public Property MANUALLY_ADDED_STR As String
        Get
            Return _MANUALLY_ADDED_STR
        End Get
        Protected Set(ByVal value As String)
            _MANUALLY_ADDED_STR = value
        End Set
    End Property

    Public Property MANUALLY_ADDED As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(MANUALLY_ADDED_STR)
        End Get
        Set(value As NullableBool)
            MANUALLY_ADDED_STR = value.GetDescription()
        End Set
    End Property

    Private _CONFIRM_ASSIGN_STR As String

    <Obsolete>
    Public Property CONFIRM_ASSIGN_STR As String
        Get
            Return _CONFIRM_ASSIGN_STR
        End Get
        Protected Set(ByVal value As String)
            _CONFIRM_ASSIGN_STR = value
        End Set
    End Property

    Public Property CONFIRM_ASSIGN As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(CONFIRM_ASSIGN_STR)
        End Get
        Set(value As NullableBool)
            CONFIRM_ASSIGN_STR = value.GetDescription()
        End Set
    End Property

    Private _ALLOW_ANY_PR_STR As String

    <Obsolete>
    Public Property ALLOW_ANY_PR_STR As String
        Get
            Return _ALLOW_ANY_PR_STR
        End Get
        Protected Set(ByVal value As String)
            _ALLOW_ANY_PR_STR = value
        End Set
    End Property

    Public Property ALLOW_ANY_PR As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(ALLOW_ANY_PR_STR)
        End Get
        Set(value As NullableBool)
            ALLOW_ANY_PR_STR = value.GetDescription()
        End Set
    End Property

    Private _NEVER_CREATE_METHODS_STR As String

    <Obsolete>
    Public Property NEVER_CREATE_METHODS_STR As String
        Get
            Return _NEVER_CREATE_METHODS_STR
        End Get
        Protected Set(ByVal value As String)
            _NEVER_CREATE_METHODS_STR = value
        End Set
    End Property

    Public Property NEVER_CREATE_METHODS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(NEVER_CREATE_METHODS_STR)
        End Get
        Set(value As NullableBool)
            NEVER_CREATE_METHODS_STR = value.GetDescription()
        End Set
    End Property

    Private _DELAY_UNIT_STR As String

    <Obsolete>
    Public Property DELAY_UNIT_STR As String
        Get
            Return _DELAY_UNIT_STR
        End Get
        Protected Set(ByVal value As String)
            _DELAY_UNIT_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same string-backed pattern as the flags, but it converts through ConvertDelayUnit to a
    ''' DelayUnit value.
    ''' </summary>
    Public Property DELAY_UNIT As DelayUnit
        Get
            Return EdmFunctions.ConvertDelayUnit(DELAY_UNIT_STR)
        End Get
        Set(value As DelayUnit)
            DELAY_UNIT_STR = value.GetDescription()
        End Set
    End Property

    Private _LOG_HS_STR As String

    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(ByVal value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String

    <Obsolete>
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(ByVal value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property

    ''' <summary>
    ''' With no access modifier this property is Public. It backs IEntityWithLifecycle.ALLOW_MODIFY
    ''' by converting ALLOW_MODIFY_STR through ConvertAllowModify.
    ''' </summary>
    Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription()
        End Set
    End Property

    Private _ACTIVE_STR As String

    <Obsolete>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(ByVal value As String)
            _ACTIVE_STR = value
        End Set
    End Property

    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription()
        End Set
    End Property

    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

    ''' <summary>
    ''' Creates the list on first access and returns the same instance afterwards, so entries that
    ''' callers add stay on this entity.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)()
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property

#Region "Navigation properties"

    ''' <summary>
    ''' Child language rows. Its contents are what LanguageView returns and what
    ''' AttachLanguageEntity adds to.
    ''' </summary>
    Public Overridable Property RndvRScPgLang As ICollection(Of RndvRScPgLang)

    ''' <summary>
    ''' Parent entity, returned by ParentView as the parent language view.
    ''' </summary>
    Public Overridable Property RndvScPg As RndvScPg

#End Region


    ''' <summary>
    ''' Builds the text through RnDConnection.GetStringFunction with this entity as its argument.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
