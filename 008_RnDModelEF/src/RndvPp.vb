' Represents one parameter profile as an Entity Framework entity, mapping its table columns and
' navigation collections and exposing them through many shared interfaces. Flag-like columns are
' stored as strings in Obsolete-marked *_STR properties, and typed wrappers read them through the
' Enums.EdmFunctions converters and write back each enum's GetDescription text. Short and long
' descriptions follow one of two paths. When UpdateLanguageInstanceDelegate is set, they go
' through the language delegate and the *_COMPUTED values. Otherwise they go straight to the
' *_MAIN columns. Interface members such as AccessRights and LanguageView return list copies of
' the underlying navigation collections.
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History

<ObjectType(Common.Enums.ObjectType.ParameterProfile, 37)>
<HistoryTable(GetType(RndvPpHs))>
<HistoryDetails(GetType(RndvPpHsDetails))>
Partial Public Class RndvPp
    Inherits BaseEntity
    Implements IEntityWithAccessRights
    Implements IHasLanguageEntity
    Implements IHasDescriptions
    Implements IEntityWithLifecycle 'Used to check LC of the entity and derived entities
    Implements IAuditable
    Implements IHasAuditableEntity 'Additional view on Auditable
    Implements IEntityWithAttributes
    Implements IConfigurationalEntityWithContext
    Implements IConfigurationalEntityWithVersioning
    Implements IDeactivatableEntity
    Implements ITransferableEntityWithVersioning
    Implements IHasSequence
    Implements IEntityWithEffectiveDates
    Implements IConfEntityWithNumericId
    
    Implements IStatusChangingEntity
    Implements IStatusChangingConfigurationEntity
    Implements IAssignableToWorkspace
    Implements IEntityWithLastComment


    ''' <summary>
    ''' Gives each of the eleven collection navigation properties an empty HashSet, so that adding
    ''' to a collection (for example through AttachLanguageEntity) works before anything is loaded.
    ''' The single-reference navigations RndvSs, RndvLc and RndvContext stay Nothing.
    ''' </summary>
    Public Sub New()
        Me.RndvStPpAu = New HashSet(Of RndvStPpAu)
        Me.RndvPpAc = New HashSet(Of RndvPpAc)
        Me.RndvPpSpa = New HashSet(Of RndvPpSpa)
        Me.RndvPpSpb = New HashSet(Of RndvPpSpb)
        Me.RndvPpSpc = New HashSet(Of RndvPpSpc)
        Me.RndvScPg = New HashSet(Of RndvScPg)
        Me.RndvPtCellPp = New HashSet(Of RndvPtCellPp)
        Me.RndvStPp = New HashSet(Of RndvStPp)
        Me.RndvPpAu = New HashSet(Of RndvPpAu)
        Me.RndvPpPr = New HashSet(Of RndvPpPr)
        Me.RndvPpLang = New HashSet(Of RndvPpLang)

    End Sub

    ''' <summary>
    ''' This private explicit implementation lets the interface reach AR. Reads and writes therefore
    ''' pass through the AR_STR string conversion.
    ''' </summary>
    Private Property AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set(ByVal value As AccessRight)
            AR = value
        End Set
    End Property


    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            ' Builds a new list on every call, so adding to or removing from the result leaves
            ' RndvPpAc unchanged. Cast throws if any element does not implement
            ' IAccessRightEntity.
            Return Me.RndvPpAc.Cast(Of IAccessRightEntity).ToList
        End Get
    End Property

    'Localization
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            'If there is language, always go through Computed
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' A set delegate means a language context is active, and the computed value holds
                ' the text for that context.
                Return SHORT_DESC_COMPUTED
                'Otherwise use _Main, even for non-Main language context
            Else
                Return SHORT_DESC_MAIN
            End If
        End Get
        Set(ByVal value As String)
            ' Blank or whitespace-only input is stored as Nothing, so "   " and "" both end up as
            ' a null description.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            'If there is language, always go through Computed
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Looks up the SHORT_DESC metadata entry for RndvPp by name and passes it with the
                ' value and this entity to the delegate. Single throws if that entry is missing or
                ' appears twice.
                UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvPp").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
                'Otherwise update _Main, even for non-Main language context
            Else
                SHORT_DESC_MAIN = value

            End If
            ' Runs in both branches, so a getter that reads the computed value returns the new
            ' text immediately. Without the delegate the getter reads SHORT_DESC_MAIN instead.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same routing as SHORT_DESC: whitespace becomes Nothing, the value goes through the
    ''' delegate or into DESCRIPTION_MAIN, and DESCRIPTION_COMPUTED is always updated.
    ''' </summary>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(ByVal value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvPp").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Private _AddLanguageInstanceDelegate As AddLanguageInstance
    ''' <summary>
    ''' Whether this delegate is Nothing decides, for both description properties, between the
    ''' language path and the main-column path. It is marked to be skipped during serialization.
    ''' </summary>
    <IgnoreSerialization()> Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(ByVal value As AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a copy as a new list, so adding to it does not attach anything. Use
            ' AttachLanguageEntity to add a language row.
            Return Me.RndvPpLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' A Nothing argument is silently ignored. Any other argument is added to RndvPpLang, so at run
    ''' time it must be an RndvPpLang.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            Me.RndvPpLang.Add(aLangEntity)
        End If
    End Sub

    Public Property PP As Decimal
    ''' <summary>
    ''' ID has no field of its own and reads and writes the backing field of PP. Setting ID to 5
    ''' therefore also makes PP equal 5, and the key value is the PP value.
    ''' </summary>
    <EntityKey(1)> Public Property ID As Decimal Implements IConfEntityWithNumericId.ID
        Get
            Return _PP
        End Get
        Set(value As Decimal)
            _PP = value
        End Set
    End Property

    Public Property VERSION As Decimal Implements IConfigurationalEntityWithVersioning.VERSION
    ''' <summary>
    ''' CONTEXT and the five CONTEXT_KEY strings are plain auto-properties with no validation here.
    ''' </summary>
    Public Property CONTEXT As Decimal Implements IConfigurationalEntityWithContext.CONTEXT
    Public Property CONTEXT_KEY1 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY1
    Public Property CONTEXT_KEY2 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY2
    Public Property CONTEXT_KEY3 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY3
    Public Property CONTEXT_KEY4 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY4
    Public Property CONTEXT_KEY5 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY5

    ''' <summary>
    ''' Both dates are nullable, so an open start or end is represented as Nothing.
    ''' </summary>
    Public Property EFFECTIVE_FROM As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_FROM
    Public Property EFFECTIVE_TILL As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_TILL

    Private _DESCRIPTION_COMPUTED As String
    ''' <summary>
    ''' The setter is protected, so outside code changes this value only by assigning DESCRIPTION.
    ''' </summary>
    <Obsolete()> Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property
    Private _DESCRIPTION_MAIN As String
    ''' <summary>
    ''' Holds the main-column text. Through DESCRIPTION it is written only when no language delegate
    ''' is set.
    ''' </summary>
    <Obsolete()> Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(ByVal value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property
    Property UNIT As String
    Property FORMAT As String
    Property DELAY As Decimal
    Private _IS_TEMPLATE_STR As String
    <Obsolete()> Property IS_TEMPLATE_STR As String
        Get
            Return _IS_TEMPLATE_STR
        End Get
        Protected Set(ByVal value As String)
            _IS_TEMPLATE_STR = value
        End Set
    End Property
    ''' <summary>
    ''' BULK
    ''' </summary>
    Property IS_TEMPLATE As NullableBool
        Get
            ' Parses the stored string on every read. The setter stores Value.GetDescription, so a
            ' value set and then read makes the round trip through its description text. The other
            ' *_STR-backed properties below follow the same pattern.
            Return Enums.EdmFunctions.ConvertNullableBool(IS_TEMPLATE_STR)
        End Get
        Set(ByVal Value As NullableBool)
            IS_TEMPLATE_STR = Value.GetDescription
        End Set
    End Property
    ''' <summary>
    ''' SC_LC and SC_LC_VERSION are nullable, so a profile may have no value for either.
    ''' </summary>
    Property SC_LC As Decimal?
    Property SC_LC_VERSION As Decimal?
    Private _INHERIT_AU_STR As String
    <Obsolete()> Property INHERIT_AU_STR As String
        Get
            Return _INHERIT_AU_STR
        End Get
        Protected Set(ByVal value As String)
            _INHERIT_AU_STR = value
        End Set
    End Property
    ''' <summary>
    ''' BULK
    ''' </summary>
    Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
        Get
            ' Unlike the NullableBool flags, this converts to a ThreeState and is exposed through
            ' IEntityWithAttributes.
            Return Enums.EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
        End Get
        Set(ByVal Value As ThreeState)
            INHERIT_AU_STR = Value.GetDescription
        End Set
    End Property
    ''' <summary>
    ''' Plain auto-property with no normalization, unlike the description setters.
    ''' </summary>
    Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT
    Property PP_CLASS As String
    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION
    Public Property SS As Decimal? Implements IStatusChangingEntity.SS
    Private _SHORT_DESC_COMPUTED As String
    <Obsolete()> Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property
    Private _SHORT_DESC_MAIN As String
    ''' <summary>
    ''' Holds the main-column short text, which the SHORT_DESC getter returns when no language
    ''' delegate is set.
    ''' </summary>
    <Obsolete()> Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(ByVal value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property
    Private _CONFIRM_ASSIGN_STR As String
    <Obsolete()> Property CONFIRM_ASSIGN_STR As String
        Get
            Return _CONFIRM_ASSIGN_STR
        End Get
        Protected Set(ByVal value As String)
            _CONFIRM_ASSIGN_STR = value
        End Set
    End Property
    ''' <summary>
    ''' BULK
    ''' </summary>
    Property CONFIRM_ASSIGN As NullableBool
        Get
            ' Reads CONFIRM_ASSIGN_STR through ConvertNullableBool on every access and writes the
            ' enum's description text back.
            Return Enums.EdmFunctions.ConvertNullableBool(CONFIRM_ASSIGN_STR)
        End Get
        Set(ByVal Value As NullableBool)
            CONFIRM_ASSIGN_STR = Value.GetDescription
        End Set
    End Property
    Private _ALLOW_ANY_PR_STR As String
    <Obsolete()> Property ALLOW_ANY_PR_STR As String
        Get
            Return _ALLOW_ANY_PR_STR
        End Get
        Protected Set(ByVal value As String)
            _ALLOW_ANY_PR_STR = value
        End Set
    End Property
    ''' <summary>
    ''' BULK
    ''' </summary>
    Property ALLOW_ANY_PR As NullableBool
        Get
            ' Same NullableBool round trip as CONFIRM_ASSIGN, backed by ALLOW_ANY_PR_STR.
            Return Enums.EdmFunctions.ConvertNullableBool(ALLOW_ANY_PR_STR)
        End Get
        Set(ByVal Value As NullableBool)
            ALLOW_ANY_PR_STR = Value.GetDescription
        End Set
    End Property
    Private _NEVER_CREATE_METHODS_STR As String
    <Obsolete()> Property NEVER_CREATE_METHODS_STR As String
        Get
            Return _NEVER_CREATE_METHODS_STR
        End Get
        Protected Set(ByVal value As String)
            _NEVER_CREATE_METHODS_STR = value
        End Set
    End Property
    ''' <summary>
    ''' BULK
    ''' </summary>
    Property NEVER_CREATE_METHODS As NullableBool
        Get
            ' Same NullableBool round trip, backed by NEVER_CREATE_METHODS_STR.
            Return Enums.EdmFunctions.ConvertNullableBool(NEVER_CREATE_METHODS_STR)
        End Get
        Set(ByVal Value As NullableBool)
            NEVER_CREATE_METHODS_STR = Value.GetDescription
        End Set
    End Property
    Private _DELAY_UNIT_STR As String
    <Obsolete()> Property DELAY_UNIT_STR As String
        Get
            Return _DELAY_UNIT_STR
        End Get
        Protected Set(ByVal value As String)
            _DELAY_UNIT_STR = value
        End Set
    End Property
    ''' <summary>
    ''' BULK
    ''' </summary>
    Property DELAY_UNIT As DelayUnit
        Get
            ' Converts through ConvertDelayUnit rather than the NullableBool converter. The stored
            ' text must therefore match a DelayUnit description.
            Return Enums.EdmFunctions.ConvertDelayUnit(DELAY_UNIT_STR)
        End Get
        Set(ByVal Value As DelayUnit)
            DELAY_UNIT_STR = Value.GetDescription
        End Set
    End Property
    Private _LOG_HS_STR As String
    <Obsolete()> Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(ByVal value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    ''' <summary>
    ''' BULK
    ''' </summary>
    Property LOG_HS As NullableBool
        Get
            ' Same NullableBool round trip, backed by LOG_HS_STR.
            Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(ByVal Value As NullableBool)
            LOG_HS_STR = Value.GetDescription
        End Set
    End Property
    Private _ALLOW_MODIFY_STR As String
    <Obsolete()> Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(ByVal value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property
    ''' <summary>
    ''' BULK
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            ' Exposed through IEntityWithLifecycle together with LC and LC_VERSION, and converted
            ' through ConvertAllowModify.
            Return Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(ByVal Value As AllowModify)
            ALLOW_MODIFY_STR = Value.GetDescription
        End Set
    End Property
    Private _ACTIVE_STR As String
    <Obsolete()> Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(ByVal value As String)
            _ACTIVE_STR = value
        End Set
    End Property
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            ' Backs IDeactivatableEntity, so deactivating the entity means writing a NullableBool
            ' that GetDescription turns into ACTIVE_STR.
            Return Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(ByVal Value As NullableBool)
            ACTIVE_STR = Value.GetDescription
        End Set
    End Property
    Private _AR_STR As String
    <Obsolete()> Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(ByVal value As String)
            _AR_STR = value
        End Set
    End Property
    Public Property AR As AccessRight
        Get
            ' The private AccessRight interface property reads and writes through this, so both
            ' views share AR_STR.
            Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(ByVal Value As AccessRight)
            AR_STR = Value.GetDescription
        End Set
    End Property
    Private _TRANSFERRED_STR As String
    <Obsolete()> Property TRANSFERRED_STR As String
        Get
            Return _TRANSFERRED_STR
        End Get
        Protected Set(ByVal value As String)
            _TRANSFERRED_STR = value
        End Set
    End Property
    Public Property TRANSFERRED As NullableBool Implements ITransferableEntity.TRANSFERRED
        Get
            ' Implements ITransferableEntity.TRANSFERRED, using the same NullableBool round trip
            ' over TRANSFERRED_STR.
            Return Enums.EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set(ByVal Value As NullableBool)
            TRANSFERRED_STR = Value.GetDescription
        End Set
    End Property

    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

    'IEntityWithLifecycle
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing
    ''' <summary>
    ''' Created on first read and then reused, so the property never returns Nothing. Callers share
    ''' and change the same list across calls.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath() As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once WHAT holds the Call_SC_Object description, every later assignment is ignored.
            ' For example, setting that value and then "X" leaves WHAT at the Call_SC_Object text.
            If mWHAT = Common.Enums.What.Call_SC_Object.GetDescription Then Exit Property
            mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' History is on by default, and each new instance starts with True.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity is its own auditable view, so audit fields read through this property are
            ' the ones declared above.
            Return Me
        End Get
    End Property

    Public Overridable Property RndvStPpAu() As ICollection(Of RndvStPpAu)
    ''' <summary>
    ''' Carries the AccessRightObject attribute. AccessRights reads these rows as
    ''' IAccessRightEntity.
    ''' </summary>
    <AccessRightObject()> Public Overridable Property RndvPpAc() As ICollection(Of RndvPpAc)
    Public Overridable Property RndvSs() As RndvSs
    Public Overridable Property RndvLc() As RndvLc
    Public Overridable Property RndvPpSpa() As ICollection(Of RndvPpSpa)
    Public Overridable Property RndvPpSpb() As ICollection(Of RndvPpSpb)
    Public Overridable Property RndvPpSpc() As ICollection(Of RndvPpSpc)
    Public Overridable Property RndvScPg() As ICollection(Of RndvScPg)
    Public Overridable Property RndvContext() As RndvContext
    Public Overridable Property RndvPtCellPp() As ICollection(Of RndvPtCellPp)
    Public Overridable Property RndvStPp() As ICollection(Of RndvStPp)
    Public Overridable Property RndvPpAu() As ICollection(Of RndvPpAu)

    ''' <summary>
    ''' The only navigation with the ChildAssociationsObject attribute.
    ''' </summary>
    <ChildAssociationsObject()> Public Overridable Property RndvPpPr() As ICollection(Of RndvPpPr)
    ''' <summary>
    ''' The constructor pre-fills this with an empty set, and both LanguageView and
    ''' AttachLanguageEntity work on it.
    ''' </summary>
    Public Overridable Property RndvPpLang() As ICollection(Of RndvPpLang)


    Public Overrides Function ToString() As String
        ' The text comes entirely from RnDConnection.GetStringFunction, which is called with this
        ' entity.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
