' Holds one workflow record: key, type and version, lifecycle and status codes, audit and
' execution data, and its child collections. Several enum properties are stored as strings and
' converted through EdmFunctions on every read and description text on every write. The two
' localizable texts behave in one of two ways. When UpdateLanguageInstanceDelegate is attached,
' writes go to the delegate. Otherwise they go to the *_MAIN fields. Language, access-right and
' audit interfaces are implemented privately or friend-scoped over the same fields and
' collections. The constructor must run first so that every child collection exists before items
' are added.
Imports System.ComponentModel
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<ObjectType(Global.RnD.Common.Enums.ObjectType.Workflow, 74)>
<HistoryTable(GetType(RndvWfHs))>
<HistoryDetails(GetType(RndvWfHsDetails))>
Public Class RndvWf
    Inherits BaseEntity
    Implements IEventRules, IEntityWithAccessRights, IHasLanguageEntity, IHasDescriptions, IHasParentLanguageEntity, IEntityWithLifecycle, IAuditable, IHasAuditableEntity, IEntityWithExecDates, IDeactivatableEntity, IHasSequence, IStatusChangingEntity, IEntityWithLastComment

    ''' <summary>
    ''' One backing field serves both WF_VALUE and SHORT_DESC, so setting either property changes
    ''' what the other returns.
    ''' </summary>
    Private _WF_VALUE As String
    Public Property WF_VALUE As String
        Get
            Return _WF_VALUE
        End Get
        Set(value As String)
            _WF_VALUE = value
        End Set
    End Property
    ''' <summary>
    ''' The COMPUTED/MAIN pairs back the localizable properties. MAIN holds the value written when
    ''' no language delegate is attached. COMPUTED holds the last value passed to the public setter
    ''' in either mode.
    ''' </summary>
    Private _WF_TP_SHORT_DESC_COMPUTED As String
    Private _WF_TP_SHORT_DESC_MAIN As String
    Private _DESCRIPTION_COMPUTED As String
    Private _DESCRIPTION_MAIN As String
    ''' <summary>
    ''' Each *_STR field is the stored string behind an enum-typed property. The enum value is
    ''' recomputed from it on every get.
    ''' </summary>
    Private _ALLOW_MODIFY_STR As String
    Private _ACTIVE_STR As String
    Private _AR_STR As String
    Private _LOG_HS_STR As String

#Region "Properties"

#Region "IEntityWithAccessRights, IHasLanguageEntity"

    ''' <summary>
    ''' Delegates to AR, so the access right passes through AR_STR and its string conversion like
    ''' any other write.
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
            ' Builds a new list on each call, so adding to or removing from the result leaves
            ' RndvWfAc unchanged.
            Return RndvWfAc.Cast(Of IAccessRightEntity).ToList
        End Get
    End Property

    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return Me.RndvWfTp
        End Get
    End Property
#End Region

#Region "IHasLanguageEntity"

    ''' <summary>
    ''' Pairs each RndvWfLang property with the RndvWfTpLang property of the parent view:
    ''' WF_TP_SHORT_DESC maps to SHORT_DESC, and DESCRIPTION maps to DESCRIPTION. The result is
    ''' cached under the type name, so every later call returns the dictionary stored first.
    ''' </summary>
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From {{GetType(RndvWfLang).GetProperty("WF_TP_SHORT_DESC"), GetType(RndvWfTpLang).GetProperty("SHORT_DESC")}, {GetType(RndvWfLang).GetProperty("DESCRIPTION"), GetType(RndvWfTpLang).GetProperty("DESCRIPTION")}})
        End Get
    End Property

    <IgnoreTrack>
    Public Property WF_TP_SHORT_DESC As String
        Get
            ' With a language delegate attached, the getter returns the value last set through
            ' this property rather than MAIN. Without one, it returns MAIN.
            If (Me.UpdateLanguageInstanceDelegate IsNot Nothing) Then
                Return Me.WF_TP_SHORT_DESC_COMPUTED
            End If

            Return Me.WF_TP_SHORT_DESC_MAIN
        End Get
        Set(ByVal value As String)
            ' Blank input is normalised, so "" and "   " are both stored as Nothing.
            If (String.IsNullOrWhiteSpace(value)) Then
                value = Nothing
            End If

            If (Me.UpdateLanguageInstanceDelegate IsNot Nothing) Then
                ' Looks up the property metadata cached under "RndvWf" by name. Single throws if
                ' the name has no entry or more than one. In this branch MAIN is not touched.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWf").Single(Function(x) x.Name = NameOf(WF_TP_SHORT_DESC)), value, Me)
            Else
                Me.WF_TP_SHORT_DESC_MAIN = value
            End If

            ' COMPUTED is set in both branches, so a later read in delegate mode returns exactly
            ' what was just written.
            Me.WF_TP_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Same read and write rules as WF_TP_SHORT_DESC, using the DESCRIPTION_COMPUTED and
    ''' DESCRIPTION_MAIN fields.
    ''' </summary>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            If (Me.UpdateLanguageInstanceDelegate IsNot Nothing) Then
                Return Me.DESCRIPTION_COMPUTED
            End If

            Return Me.DESCRIPTION_MAIN
        End Get
        Set(ByVal value As String)
            If (String.IsNullOrWhiteSpace(value)) Then
                value = Nothing
            End If

            If (Me.UpdateLanguageInstanceDelegate IsNot Nothing) Then
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWf").Single(Function(x) x.Name = NameOf(DESCRIPTION)), value, Me)
            Else
                Me.DESCRIPTION_MAIN = value
            End If

            Me.DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' When this is Nothing, WF_TP_SHORT_DESC and DESCRIPTION read and write their MAIN fields
    ''' directly. When it is set, their writes are forwarded to it with the property metadata, the
    ''' value and this entity.
    ''' </summary>
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a fresh list copy. Use AttachLanguageEntity to add to the underlying
            ' collection.
            Return RndvWfLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored silently. Any non-Nothing argument that is not a
        ' RndvWfLang makes CType throw.
        If (aLangEntity Is Nothing) Then
            Exit Sub
        End If

        Me.RndvWfLang.Add(CType(aLangEntity, RndvWfLang))
    End Sub
#End Region

    <EntityKey(1)>
    Public Overloads Property WF As Decimal

    ''' <summary>
    ''' Reads and writes the same field as WF_VALUE.
    ''' </summary>
    <Filterable>
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            Return Me._WF_VALUE
        End Get
        Set(ByVal value As String)
            Me._WF_VALUE = value
        End Set
    End Property

    ''' <summary>
    ''' The setter is protected, so outside code changes this value only through WF_TP_SHORT_DESC.
    ''' </summary>
    <Obsolete>
    Public Property WF_TP_SHORT_DESC_COMPUTED As String
        Get
            Return _WF_TP_SHORT_DESC_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _WF_TP_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    <Obsolete>
    Public Property WF_TP_SHORT_DESC_MAIN As String
        Get
            Return _WF_TP_SHORT_DESC_MAIN
        End Get
        Protected Set(ByVal value As String)
            _WF_TP_SHORT_DESC_MAIN = value
        End Set
    End Property

    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(ByVal value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    <Filterable>
    Public Property CREATED_BY As Decimal?

    <Filterable>
    Public Property CREATION_DATE As DateTimeOffset?

    Public Property WF_TP As Decimal

    Public Property WF_TP_VERSION As Decimal

    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC

    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION

    Public Property SS As Decimal? Implements IEntityWithLifecycle.SS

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
    ''' Round-trips through ALLOW_MODIFY_STR. A write stores the enum's description text, and a read
    ''' parses it back with ConvertAllowModify. A stored string that the converter does not
    ''' recognise is read back by that converter's own rules.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(ByVal value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription
        End Set
    End Property

    <Obsolete>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(ByVal value As String)
            _ACTIVE_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same string round-trip as ALLOW_MODIFY, through ACTIVE_STR and ConvertNullableBool.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(ByVal value As NullableBool)
            ACTIVE_STR = value.GetDescription
        End Set
    End Property

    Public Property UNIQUE_ID As Decimal

    <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(ByVal value As String)
            _AR_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same string round-trip, through AR_STR and ConvertAccessRight. The private AccessRight
    ''' property also uses this path.
    ''' </summary>
    Public Property AR As AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(ByVal value As AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property

    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(ByVal value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same string round-trip as ACTIVE, through LOG_HS_STR.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(ByVal value As NullableBool)
            LOG_HS_STR = value.GetDescription
        End Set
    End Property

    Public Property EXEC_START_DATE As DateTimeOffset? Implements IEntityWithExecDates.EXEC_START_DATE

    Public Property EXEC_END_DATE As DateTimeOffset? Implements IEntityWithExecDates.EXEC_END_DATE

    ''' control property for update last_comment field
    Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT

    ''' <summary>
    ''' Created on first read, so LifeCycleEvaluationPath never returns Nothing. Every call returns
    ''' the same list, so entries added by callers accumulate on this instance.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If (mLifeCycleEvaluationPath Is Nothing) Then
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
            ' Once WHAT holds the DataVersion description, it is frozen and every later
            ' assignment, including Nothing, is ignored. Before that, any value is accepted.
            If Me.mWHAT = Global.RnD.Common.Enums.What.DataVersion.GetDescription Then
                Exit Property
            End If

            Me.mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' Used in audit to identify if to enable trace and audit of the entity <br/>
    ''' True if history is enabled for the entity, False otherwise
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    <IgnoreSerialization>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity is its own auditable object, so audit fields such as WHAT and TR_SEQ are
            ' read and written directly on this instance.
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Creates empty sets for all six child collections, so they are non-null on a new instance and
    ''' AttachLanguageEntity can add at once. The single-valued references RndvLc, RndvSs and
    ''' RndvWfTp stay Nothing until assigned.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.RndvWfAc = New HashSet(Of RndvWfAc)
        Me.RndvWfAu = New HashSet(Of RndvWfAu)
        Me.RndvWfLang = New HashSet(Of RndvWfLang)
        Me.RndvWfIcs = New HashSet(Of RndvWfIc)
        Me.RndvWfIi = New HashSet(Of RndvWfIi)
        Me.RndvWfSc = New HashSet(Of RndvWfSc)
    End Sub

#End Region

#Region "Navigation properties"

    ''' <summary>
    ''' This is the collection that the AccessRights interface property snapshots.
    ''' </summary>
    <AccessRightObject>
    Public Overridable Property RndvWfAc As ICollection(Of RndvWfAc)

    Public Overridable Property RndvWfAu As ICollection(Of RndvWfAu)

    Public Overridable Property RndvWfLang As ICollection(Of RndvWfLang)

    Public Overridable Property RndvWfIcs As ICollection(Of RndvWfIc)

    Public Overridable Property RndvLc As RndvLc

    Public Overridable Property RndvSs As RndvSs

    ''' <summary>
    ''' This reference is what ParentView returns. The language property mapping pairs this entity's
    ''' texts with RndvWfTpLang properties.
    ''' </summary>
    <ConfigurationalObject>
    Public Overridable Property RndvWfTp As RndvWfTp

    Public Overridable Property RndvWfIi As ICollection(Of RndvWfIi)

    Public Overridable Property RndvWfSc As ICollection(Of RndvWfSc)
#End Region

    Public Overrides Function ToString() As String
        ' The display text is produced by RnDConnection.GetStringFunction rather than by this
        ' class.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
