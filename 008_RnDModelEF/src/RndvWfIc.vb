' Maps one record, keyed by WF, IC and ICNODE, to an entity. It exposes the same data both through
' public properties and through private explicit interface members that forward to them. Flag and
' enum fields are stored as raw strings in the *_STR properties and exposed through typed wrappers
' that convert in both directions via EdmFunctions and GetDescription. The three localizable texts
' (SHORT_DESC, DESCRIPTION, DSP_TITLE) switch on AddLanguageInstanceDelegate: when it is attached,
' writes go to language rows and reads come from the *_COMPUTED copy; otherwise both use the
' *_MAIN field. Navigation collections start as empty HashSets, and lifecycle, audit and
' access-right members feed the implemented interfaces.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History
Imports RnD.Common.MetaData


<ObjectType(100, 75)> _
<HistoryTable(GetType(RndvWfIcHs))>
<HistoryDetails(Gettype(RndvWfIcHsDetails))>
Public Class RndvWfIc
    Inherits BaseEntity
    Implements IEventRules
    Implements IInfoCardEntity
    Implements IEntityWithAccessRights
    Implements IHasLanguageEntity, IHasDescriptions, IHasOverridableLanguageEntity
    Implements IHasParentLanguageEntity
    Implements IEntityWithLifecycle
    Implements IAuditable, IHasAuditableEntity
    Implements IEntityWithExecDates
    Implements IDeactivatableEntity
    Implements IStatusChangingEntity
    Implements IEntityWithLastComment

#Region "interface properties"

    ''' <summary>
    ''' The private interface members forward to the public properties, so both views share one
    ''' storage. Writing DESCRIPTION through the interface still gets blank normalisation and
    ''' language routing.
    ''' </summary>
    Private Property InfoCard_DESCRIPTION As String Implements IInfoCardEntity.DESCRIPTION
        Get
            Return DESCRIPTION
        End Get
        Set(value As String)
            DESCRIPTION = value
        End Set
    End Property

    Private Property InfoCard_DSP_TITLE As String Implements IInfoCardEntity.DSP_TITLE
        Get
            Return DSP_TITLE
        End Get
        Set(value As String)
            DSP_TITLE = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike its neighbours this member is public; it forwards to SHORT_DESC, so the language
    ''' delegate logic applies to it as well.
    ''' </summary>
    Public Property IC_SHORT_DESC As String Implements IInfoCardEntity.IC_SHORT_DESC
        Get
            return SHORT_DESC
        End Get
        Set(value As String)
            SHORT_DESC = value
        End Set
    End Property

    Private Property InfoCard_LOG_HS As NullableBool Implements IInfoCardEntity.LOG_HS
        Get
            Return LOG_HS
        End Get
        Set(value As NullableBool)
            LOG_HS = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing is stored here: the empty getter returns the default NullableBool value and the
    ''' setter discards what it is given.
    ''' </summary>
    Private Property MANUALLY_ADDED As NullableBool Implements IInfoCardEntity.MANUALLY_ADDED
        Get
        End Get
        Set(value As NullableBool)
        End Set
    End Property

    ''' <summary>
    ''' HIDDEN is kept in HIDDEN_STR as text, so this forwarder goes through a string conversion on
    ''' every access.
    ''' </summary>
    Private Property InfoCard_HIDDEN As ThreeState Implements IInfoCardEntity.HIDDEN
        Get
            Return HIDDEN
        End Get
        Set(value As ThreeState)
            HIDDEN = value
        End Set
    End Property

    Private Property InfoCard_IS_PROTECTED As ThreeState Implements IInfoCardEntity.IS_PROTECTED
        Get
            Return IS_PROTECTED
        End Get
        Set(value As ThreeState)
            IS_PROTECTED = value
        End Set
    End Property

    Private Property InfoCard_WINSIZE_Y As Decimal Implements IInfoCardEntity.WINSIZE_Y
        Get
            Return WINSIZE_Y
        End Get
        Set(value As Decimal)
            WINSIZE_Y = value
        End Set
    End Property

    Private Property InfoCard_WINSIZE_X As Decimal Implements IInfoCardEntity.WINSIZE_X
        Get
            Return WINSIZE_X
        End Get
        Set(value As Decimal)
            WINSIZE_X = value
        End Set
    End Property

    ''' <summary>
    ''' The class is reported as the constant "WF", and assignments through the interface are
    ''' ignored.
    ''' </summary>
    Private Property IC_CLASS As String Implements IInfoCardEntity.IC_CLASS
        Get
            Return "WF"
        End Get
        Set(value As String)
        End Set
    End Property


    Private Property InfoCard_EXEC_START_DATE As DateTimeOffset? Implements IInfoCardEntity.EXEC_START_DATE
        Get
            Return EXEC_START_DATE
        End Get
        Set(value As DateTimeOffset?)
            EXEC_START_DATE = value
        End Set
    End Property

    Private Property InfoCard_EXEC_END_DATE As DateTimeOffset? Implements IInfoCardEntity.EXEC_END_DATE
        Get
            Return EXEC_END_DATE
        End Get
        Set(value As DateTimeOffset?)
            EXEC_END_DATE = value
        End Set
    End Property

    ''' <summary>
    ''' The access right to this object, determined by the access management right engine
    ''' </summary>
    Private Property AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            ' AR is persisted as the string AR_STR, so each get or set here converts between text
            ' and AccessRight.
            Return AR
        End Get
        Set(value As AccessRight)
            AR = value
        End Set
    End Property

    ''' <summary>
    ''' Access Rights stored for this object
    ''' </summary>
    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) _
        Implements IEntityWithAccessRights.AccessRights
        Get
            ' Builds a new list on every call; adding to or removing from the result does not
            ' change RndvWfIcAc.
            Return RndvWfIcAc.Cast(Of IAccessRightEntity).ToList
        End Get
    End Property

    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            ' Returns the RndvIp navigation, so it is Nothing unless that reference has been
            ' loaded or assigned.
            Return Me.RndvIp
        End Get
    End Property

    ''' <summary>
    ''' The cache is keyed by the runtime type name. The dictionary argument is built on every call,
    ''' even when an entry already exists, and only the first one is stored. Each GetProperty name
    ''' must exist: a Nothing key makes the initializer throw. For example, IC_SHORT_DESC on
    ''' RndvWfIcLang maps to SHORT_DESC on RndvIpLang.
    ''' </summary>
    Friend ReadOnly Property LocalizablePropertyNameMapping As _
       Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) _
           Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            'for each Properties which needs to be tracked the Mapping Language Property
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From
                    {
                        {GetType(RndvWfIcLang).GetProperty("IC_SHORT_DESC"), GetType(RndvIpLang).GetProperty("SHORT_DESC")},
                        {GetType(RndvWfIcLang).GetProperty("DESCRIPTION"), GetType(RndvIpLang).GetProperty("DESCRIPTION")},
                        {GetType(RndvWfIcLang).GetProperty("DSP_TITLE"), GetType(RndvIpLang).GetProperty("DSP_TITLE")}
                    })
        End Get
    End Property

    <IgnoreTrack>
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            ' The delegate decides which copy is read. With it attached, the value last written
            ' (COMPUTED) is returned; without it, the persisted MAIN column is returned.
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return Me.IC_SHORT_DESC_COMPUTED
            Else
                Return Me.IC_SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Whitespace-only input such as "   " is stored as Nothing, so blank and missing
            ' descriptions look the same.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If AddLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless the metadata for the literal key "RndvWfIc" holds exactly
                ' one property named IC_SHORT_DESC. The delegate receives that PropertyInfo, the
                ' normalised value and this entity.
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWfIc").Single(Function(x) x.Name = "IC_SHORT_DESC"), value, Me)
            Else
                Me.IC_SHORT_DESC_MAIN = value
            End If
            ' COMPUTED is updated in both branches, so a later get in delegate mode returns what
            ' was just set. In delegate mode MAIN is left untouched: setting "  " passes Nothing
            ' to the delegate and clears COMPUTED, while MAIN keeps its old text.
            Me.IC_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Works like SHORT_DESC, but the property carries no IgnoreTrack attribute.
    ''' </summary>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return Me.DESCRIPTION_COMPUTED
            Else
                Return Me.DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If AddLanguageInstanceDelegate IsNot Nothing Then
                ' The lookup must find exactly one entry named DESCRIPTION, or Single throws.
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWfIc").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                Me.DESCRIPTION_MAIN = value
            End If
            Me.DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Only declared here; the language interface reads it, but nothing in this class assigns it.
    ''' </summary>
    Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

    <CanBeOverriden("DSP_TITLE")>
    <IgnoreTrack>
    Public Property DSP_TITLE As String
        Get
            ' DSP_TITLE follows the same COMPUTED/MAIN switch as the descriptions. It reaches
            ' IInfoCardEntity only through InfoCard_DSP_TITLE.
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return Me.DSP_TITLE_COMPUTED
            Else
                Return Me.DSP_TITLE_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If AddLanguageInstanceDelegate IsNot Nothing Then
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWfIc").Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
            Else
                Me.DSP_TITLE_MAIN = value
            End If
            Me.DSP_TITLE_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Whether this delegate is Nothing switches all three localizable properties between
    ''' language-row mode and direct-column mode at once.
    ''' </summary>
    <IgnoreSerialization>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Like AccessRights, it returns a fresh list, so callers must add language rows
            ' through AttachLanguageEntity rather than through this result.
            Return Me.RndvWfIcLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored. Any other argument is converted to RndvWfIcLang on Add,
        ' so a different ILanguageEntity type fails at that conversion.
        If aLangEntity IsNot Nothing Then Me.RndvWfIcLang.Add(aLangEntity)
    End Sub

#End Region

    ''' <summary>
    ''' WF, IC and ICNODE carry EntityKey ordinals 1, 2 and 5 and together form the composite key.
    ''' </summary>
    <EntityKey(1)> _
    Public Property WF As Decimal

    <EntityKey(2)> _
    Public Property IC As Decimal

    ''' <summary>
    ''' The raw column values have a protected setter and are marked Obsolete, so outside code gets
    ''' a warning and should use the wrapping property instead.
    ''' </summary>
    Private _IC_SHORT_DESC_COMPUTED As String
    <Obsolete> _
    Public Property IC_SHORT_DESC_COMPUTED As String
        Get
            Return _IC_SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _IC_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _IC_SHORT_DESC_MAIN As String
    <Obsolete> _
    Public Property IC_SHORT_DESC_MAIN As String
        Get
            Return _IC_SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _IC_SHORT_DESC_MAIN = value
        End Set
    End Property

    <EntityKey(5)> _
    Public Property ICNODE As Decimal

    ''' <summary>
    ''' Nullable, unlike the key columns, so a record can exist without it.
    ''' </summary>
    Public Property IP_VERSION As Decimal?

    Private _DESCRIPTION_COMPUTED As String
    <Obsolete> _
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Private _DESCRIPTION_MAIN As String
    <Obsolete> _
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    Public Property WINSIZE_X As Decimal

    Public Property WINSIZE_Y As Decimal

    ''' <summary>
    ''' Holds the stored text for IS_PROTECTED; the typed property below is the one to read and
    ''' write.
    ''' </summary>
    Private _IS_PROTECTED_STR As String
    <Obsolete> _
    Public Property IS_PROTECTED_STR As String
        Get
            Return _IS_PROTECTED_STR
        End Get
        Protected Set(value As String)
            _IS_PROTECTED_STR = value
        End Set
    End Property

    Public Property IS_PROTECTED As ThreeState
        Get
            ' Reading relies on ConvertThreeState recognising the text that GetDescription writes,
            ' so renaming an enum description breaks the round trip for stored rows.
            Return EdmFunctions.ConvertThreeState(Me.IS_PROTECTED_STR)
        End Get
        Set(value As ThreeState)
            Me.IS_PROTECTED_STR = value.GetDescription()
        End Set
    End Property

    Private _HIDDEN_STR As String
    <Obsolete> _
    Public Property HIDDEN_STR As String
        Get
            Return _HIDDEN_STR
        End Get
        Protected Set(value As String)
            _HIDDEN_STR = value
        End Set
    End Property

    Public Property HIDDEN As ThreeState
        Get
            ' HIDDEN uses the same text round trip through ConvertThreeState.
            Return EdmFunctions.ConvertThreeState(Me.HIDDEN_STR)
        End Get
        Set(value As ThreeState)
            Me.HIDDEN_STR = value.GetDescription()
        End Set
    End Property

    Private _LOG_HS_STR As String
    <Obsolete> _
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    Public Property LOG_HS As NullableBool
        Get
            ' LOG_HS is stored as text and read back through ConvertNullableBool.
            Return EdmFunctions.ConvertNullableBool(Me.LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            Me.LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String
    <Obsolete> _
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property

    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            ' ALLOW_MODIFY also serves the lifecycle interface; it is converted from text on each
            ' read.
            Return EdmFunctions.ConvertAllowModify(Me.ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            Me.ALLOW_MODIFY_STR = value.GetDescription()
        End Set
    End Property

    Private _ACTIVE_STR As String
    <Obsolete> _
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property

    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            ' ACTIVE backs IDeactivatableEntity, using the same NullableBool text conversion as
            ' LOG_HS.
            Return EdmFunctions.ConvertNullableBool(Me.ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            Me.ACTIVE_STR = value.GetDescription()
        End Set
    End Property


    ''' <summary>
    ''' LC, LC_VERSION and SS are nullable references used by the lifecycle interface; RndvLc and
    ''' RndvSs are the matching navigations.
    ''' </summary>
    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC

    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION

    Public Property SS As Decimal? Implements IEntityWithLifecycle.SS

    Private _AR_STR As String
    <Obsolete> _
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    Public Property AR As AccessRight
        Get
            ' Converts the stored text on each read, so AccessRight and AR always agree.
            Return EdmFunctions.ConvertAccessRight(Me.AR_STR)
        End Get
        Set(value As AccessRight)
            Me.AR_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' Not part of the EntityKey set, although it is non-nullable.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal

    ''' <summary>
    ''' EXEC_START_DATE and EXEC_END_DATE serve both IEntityWithExecDates and the info card
    ''' forwarders.
    ''' </summary>
    Public Property EXEC_START_DATE As DateTimeOffset? Implements IEntityWithExecDates.EXEC_START_DATE

    Public Property EXEC_END_DATE As DateTimeOffset? Implements IEntityWithExecDates.EXEC_END_DATE

    Public Property STEP_SS As Decimal?

    Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT

    Public Property IMG_LINK As String

    Private _DSP_TITLE_COMPUTED As String
    <Obsolete> _
    Public Property DSP_TITLE_COMPUTED As String
        Get
            Return _DSP_TITLE_COMPUTED
        End Get
        Protected Set(value As String)
            _DSP_TITLE_COMPUTED = value
        End Set
    End Property

    Private _DSP_TITLE_MAIN As String
    <Obsolete> _
    Public Property DSP_TITLE_MAIN As String
        Get
            Return _DSP_TITLE_MAIN
        End Get
        Protected Set(value As String)
            _DSP_TITLE_MAIN = value
        End Set
    End Property

    Private _FREQ_TP_STR As String
    <Obsolete> _
    Public Property FREQ_TP_STR As String
        Get
            Return _FREQ_TP_STR
        End Get
        Protected Set(value As String)
            _FREQ_TP_STR = value
        End Set
    End Property


    Public Property FREQ_TP As FrequencyType
        Get
            ' FREQ_TP uses the same description round trip through ConvertFrequencyType.
            Return EdmFunctions.ConvertFrequencyType(Me.FREQ_TP_STR)
        End Get
        Set(value As FrequencyType)
            Me.FREQ_TP_STR = value.GetDescription()
        End Set
    End Property

#Region "Lifecycle related properties"

    ''' <summary>
    ''' Created lazily on first read and never reset here, so the entries accumulate for the life of
    ''' the instance.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing
    Friend Readonly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)
            End If
            return mLifeCycleEvaluationPath
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Used while adding the Entity to the cash, to avoid duplicated ones
    ''' </summary>
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the NEW_OBJECT description, it is frozen: setting NEW_OBJECT and
            ' then any other value leaves NEW_OBJECT in place. Values set before that point can
            ' still be replaced.
            If mWHAT = RnD.Common.Enums.What.NEW_OBJECT.GetDescription Then Return
            mWHAT = value
        End Set
        'NOTE: Should not be updated!
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' History is on by default for every new instance until a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity is its own auditable record, so audit data lives on the properties above.
            Return Me
        End Get
    End Property

#Region "Referring Properties"

    ''' <summary>
    ''' Collections start empty, so Add works on a new entity before anything is loaded. Overridable
    ''' navigations allow Entity Framework to create proxies for lazy loading.
    ''' </summary>
    Public Overridable Property RndvWfIis As ICollection(Of RndvWfIi) = New HashSet(Of RndvWfIi)
    Public Overridable Property RndvWf As RndvWf

    ''' <summary>
    ''' Marked as the access-right source; AccessRights reads this collection.
    ''' </summary>
    <AccessRightObject()>
    Public Overridable Property RndvWfIcAc As ICollection(Of RndvWfIcAc) = New HashSet(Of RndvWfIcAc)
    Public Overridable Property RndvWfIcAus As ICollection(Of RndvWfIcAu) = New HashSet(Of RndvWfIcAu)
    ''' <summary>
    ''' RndvIp is also the ParentView used for language fallback.
    ''' </summary>
    <ConfigurationalObject()>
    Public Overridable Property RndvIp As RndvIp


    ''' <summary>
    ''' Language rows added by AttachLanguageEntity land here and are read back through
    ''' LanguageView.
    ''' </summary>
    Public Overridable Property RndvWfIcLang As ICollection(Of RndvWfIcLang) = New HashSet(Of RndvWfIcLang)
    Public Overridable Property RndvSs As RndvSs
    Public Overridable Property RndvLc As RndvLc

#End Region


    Public Overrides Function ToString() As String
        ' Text formatting is delegated entirely to RnDConnection.GetStringFunction.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
