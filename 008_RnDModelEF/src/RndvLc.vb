' An entity class for one versioned configuration row that can itself follow a lifecycle.
' NAME/SHORT_DESC and DESCRIPTION use the stored *_MAIN columns until an
' UpdateLanguageInstanceDelegate is attached. Once it is attached, writes go through that delegate
' and reads come back from the *_COMPUTED copies. Flag columns are kept as text in *_STR
' properties with protected setters. Each has a typed property that converts the text through
' EdmFunctions on read and writes the enum's GetDescription text back. LC and LC_LC_VERSION share
' storage with ID and VERSION. The navigation collections start as empty HashSets.
Option Infer Off
Option Explicit On

Imports System.Collections.Generic
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Objects.DataClasses
Imports RnD.Model.EF.Attributes

Imports RndCommon = RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Enums

''' <summary>
''' The attributes pass an object type with a number, and name RndvLcHs and RndvLcHsDetails as the
''' history table and history details types for this class.
''' </summary>
<ObjectTypeAttribute(RnD.Common.Enums.ObjectType.LifeCycle, 24)>
<HistoryTableAttribute(GetType(RndvLcHs))>
<HistoryDetailsAttribute(GetType(RndvLcHsDetails))>
Public Class RndvLc
	Inherits BaseEntity
	Implements Common.Interfaces.IHasLanguageEntity
    Implements RndCommon.Interfaces.IHasDescriptions
    Implements RndCommon.Interfaces.IEntityWithLifecycle
    Implements RndCommon.History.IAuditable
    Implements RndCommon.Interfaces.IHasAuditableEntity
    Implements RndCommon.Interfaces.IEntityWithAttributes
    Implements RndCommon.Interfaces.IConfigurationalEntityWithVersioning
    Implements RndCommon.Interfaces.IDeactivatableEntity
    Implements RndCommon.Interfaces.ITransferableEntityWithVersioning
    Implements RndCommon.Interfaces.IHasSequence
    Implements RndCommon.Interfaces.IEntityWithEffectiveDates
    Implements RndCommon.Interfaces.IConfEntityWithNumericId
    Implements RndCommon.Interfaces.IStatusChangingEntity
    Implements RndCommon.Interfaces.IStatusChangingConfigurationEntity
    Implements RndCommon.Interfaces.IAssignableToWorkspace
    Implements RndCommon.Interfaces.IEntityWithLastComment


    ' The NAME column under its own name; SHORT_DESC reads and writes it.
    Public Property NAME As String
        Get
            ' NAME adds no logic of its own, so writes through it get the same whitespace handling
            ' and language routing as SHORT_DESC.
            Return SHORT_DESC
        End Get
        Set(value As String)
            SHORT_DESC = value
        End Set
    End Property
	<IgnoreTrack>
    Public Property SHORT_DESC As String Implements RndCommon.Interfaces.IHasDescriptions.SHORT_DESC
		Get
            ' With no language delegate the value comes from NAME_MAIN. With a delegate it comes
            ' from NAME_COMPUTED, which the setter refreshes on every write.
            Return If(UpdateLanguageInstanceDelegate Is Nothing, NAME_MAIN, NAME_COMPUTED)
        End Get
        Set(value As String)
            ' A blank or whitespace-only value such as "   " is turned into Nothing, so empty
            ' names are stored as null rather than as spaces.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate Is Nothing Then
                NAME_MAIN = value
            Else
                ' In language mode the PropertyInfo named "NAME" is taken from the localizable
                ' properties cached under "RndvLc". Single throws if that list has no such entry
                ' or more than one.
                Dim langCollection As List(Of System.Reflection.PropertyInfo) = Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvLc")
                ' The delegate gets the property, the normalised value and this entity. NAME_MAIN
                ' is left untouched on this branch.
                UpdateLanguageInstanceDelegate.Invoke(langCollection.Single(Function(x) x.Name = "NAME"), value, Me)
            End If
            ' NAME_COMPUTED is set on both branches, so a read right after a write returns the
            ' value just written whichever mode is active.
            NAME_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' This follows the same scheme as SHORT_DESC, using DESCRIPTION_MAIN, DESCRIPTION_COMPUTED and
    ''' the localizable property named "DESCRIPTION".
    ''' </summary>
    Public Property DESCRIPTION As String Implements RndCommon.Interfaces.IHasDescriptions.DESCRIPTION
        Get
            Return If(UpdateLanguageInstanceDelegate Is Nothing, DESCRIPTION_MAIN, DESCRIPTION_COMPUTED)
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate Is Nothing Then
                DESCRIPTION_MAIN = value
            Else
                Dim langCollection As List(Of System.Reflection.PropertyInfo) = Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvLc")
                UpdateLanguageInstanceDelegate.Invoke(langCollection.Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            End If
            DESCRIPTION_COMPUTED = value
        End Set
    End Property


	''' <summary>
	''' This is private and reached only through IHasLanguageEntity. Whether it is Nothing decides,
	''' for both localized properties, whether the *_MAIN or the *_COMPUTED backing is used.
	''' </summary>
	<IgnoreSerialization>
	Private Property UpdateLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance Implements Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate

	Friend ReadOnly Property LanguageView As ICollection(Of Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.LanguageView
        Get
            ' A new list is built on each read. Adding to or removing from the returned collection
            ' does not change RndvLcLang.
            Return RndvLcLang.Cast(Of Common.Interfaces.ILanguageEntity).ToList
        End Get
    End Property

	Friend Sub AttachLanguageEntity(aLangEntity As Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.AttachLanguageEntity
		' A Nothing argument is ignored. Any other value is converted to RndvLcLang at run time
		' when added, so a different ILanguageEntity type fails with a cast exception.
		If aLangEntity IsNot Nothing Then
			RndvLcLang.Add(aLangEntity)
		End If
	End Sub

	''' <summary>
	''' Single-column key; ID is the first and only key part.
	''' </summary>
    ' The LC column; ID is the same value under the name the interfaces use.
    Public Property LC As Decimal
        Get
            Return ID
        End Get
        Set(value As Decimal)
            ID = value
        End Set
    End Property
	''' <summary>
	''' Writes through LC land here as well, so LC and ID always read the same value.
	''' </summary>
	<EntityKey(1)>
    Public Property ID As Decimal Implements RndCommon.Interfaces.IConfEntityWithNumericId.ID

    ' The LC_LC_VERSION column; VERSION is the same value under the versioning interface name.
    Public Property LC_LC_VERSION As Decimal
        Get
            Return VERSION
        End Get
        Set(value As Decimal)
            VERSION = value
        End Set
    End Property
    ''' <summary>
    ''' This is the storage behind LC_LC_VERSION. It is this row's own version, unlike LC_VERSION
    ''' further down.
    ''' </summary>
    Public Property VERSION As Decimal Implements RndCommon.Interfaces.IConfigurationalEntityWithVersioning.VERSION
    ''' <summary>
    ''' Both effective dates are nullable, and nothing in this class checks their order.
    ''' </summary>
    Public Property EFFECTIVE_FROM As DateTimeOffset? Implements RndCommon.Interfaces.IEntityWithEffectiveDates.EFFECTIVE_FROM
    Public Property EFFECTIVE_TILL As DateTimeOffset? Implements RndCommon.Interfaces.IEntityWithEffectiveDates.EFFECTIVE_TILL


    ''' <summary>
    ''' The *_COMPUTED and *_MAIN properties have protected setters. Outside code changes them only
    ''' through SHORT_DESC and DESCRIPTION, and the Obsolete attribute makes the compiler warn
    ''' wherever they are read directly.
    ''' </summary>
    Private _NAME_COMPUTED As String
    <Obsolete>
    Public Property NAME_COMPUTED As String
        Get
            Return _NAME_COMPUTED
        End Get
        Protected Set(value As String)
            _NAME_COMPUTED = value
        End Set
    End Property
    Private _NAME_MAIN As String
    <Obsolete>
    Public Property NAME_MAIN As String
        Get
            Return _NAME_MAIN
        End Get
        Protected Set(value As String)
            _NAME_MAIN = value
        End Set
    End Property
    Private _DESCRIPTION_COMPUTED As String
    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property
    Private _DESCRIPTION_MAIN As String
    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property
    Public Property INTENDED_USE As String
    ''' <summary>
    ''' This holds the stored text of the template flag; IS_TEMPLATE is the typed view of it.
    ''' </summary>
    Private _IS_TEMPLATE_STR As String
    <Obsolete>
    Public Property IS_TEMPLATE_STR As String
        Get
            Return _IS_TEMPLATE_STR
        End Get
        Protected Set(value As String)
            _IS_TEMPLATE_STR = value
        End Set
    End Property
    Public Property IS_TEMPLATE As Common.Enums.NullableBool
        Get
            ' The stored text is mapped to NullableBool on read, and the setter writes the enum's
            ' description text. A round trip only holds while ConvertNullableBool accepts every
            ' text GetDescription produces.
            Return EdmFunctions.ConvertNullableBool(IS_TEMPLATE_STR)
        End Get
        Set(value As Common.Enums.NullableBool)
            IS_TEMPLATE_STR = value.GetDescription()
        End Set
    End Property
    Private _INHERIT_AU_STR As String
    <Obsolete>
    Public Property INHERIT_AU_STR As String
        Get
            Return _INHERIT_AU_STR
        End Get
        Protected Set(value As String)
            _INHERIT_AU_STR = value
        End Set
    End Property
    Public Property INHERIT_AU As RndCommon.Enums.ThreeState Implements RndCommon.Interfaces.IEntityWithAttributes.INHERIT_AU
        Get
            ' The same text-to-enum scheme is used here with ThreeState. INHERIT_AU is what
            ' IEntityWithAttributes exposes.
            Return EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
        End Get
        Set(value As RndCommon.Enums.ThreeState)
            INHERIT_AU_STR = value.GetDescription()
        End Set
    End Property
    Public Property SS_AFTER_REANALYSIS As Decimal?
    Public Property LAST_COMMENT As String Implements RndCommon.Interfaces.IEntityWithLastComment.LAST_COMMENT
    Public Property LC_CLASS As String
    ''' <summary>
    ''' The lifecycle this lifecycle itself follows; also IEntityWithLifecycle.LC.
    ''' </summary>
    Public Property LC_LC As Decimal? Implements RndCommon.Interfaces.IEntityWithLifecycle.LC
    ''' <summary>
    ''' LC_LC and LC_VERSION are what IEntityWithLifecycle sees as LC and LC_VERSION. They are
    ''' separate from this class's own LC, which aliases ID, and from LC_LC_VERSION, which aliases
    ''' VERSION.
    ''' </summary>
    Public Property LC_VERSION As Decimal? Implements RndCommon.Interfaces.IEntityWithLifecycle.LC_VERSION
    Public Property LC_DESC As String
    Public Property LC_LC_DESC As String
    ''' <summary>
    ''' SS is the nullable value IEntityWithLifecycle exposes. The RndvSs navigation property
    ''' further down is a separate member.
    ''' </summary>
    Public Property SS As Decimal? Implements RndCommon.Interfaces.IEntityWithLifecycle.SS

    Private _LOG_HS_STR As String
    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    Public Property LOG_HS As Common.Enums.NullableBool
        Get
            ' This uses the same NullableBool conversion as IS_TEMPLATE, over LOG_HS_STR.
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As Common.Enums.NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String
    <Obsolete>
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property
    Public Property ALLOW_MODIFY As Common.Enums.AllowModify Implements RndCommon.Interfaces.IEntityWithLifecycle.ALLOW_MODIFY
        Get
            ' ALLOW_MODIFY_STR is converted through ConvertAllowModify, and the setter stores the
            ' AllowModify description text.
            Return EdmFunctions.ConvertAllowModify(Me.ALLOW_MODIFY_STR)
        End Get
        Set(value As Common.Enums.AllowModify)
            Me.ALLOW_MODIFY_STR = value.GetDescription()
        End Set
    End Property

    Private _ACTIVE_STR As String
    <Obsolete>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property
    Public Property ACTIVE As Common.Enums.NullableBool Implements RndCommon.Interfaces.IConfEntityWithNumericId.ACTIVE
        Get
            ' ACTIVE is the IConfEntityWithNumericId flag and is backed by ACTIVE_STR like the
            ' other NullableBool flags.
            Return EdmFunctions.ConvertNullableBool(Me.ACTIVE_STR)
        End Get
        Set(value As Common.Enums.NullableBool)
            Me.ACTIVE_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' This implements IEntityWithUniqueId, which is not in the class's Implements list. That
    ''' compiles only because one of the listed interfaces inherits it.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID
    Private _TRANSFERRED_STR As String
    <Obsolete>
    Public Property TRANSFERRED_STR As String
        Get
            Return _TRANSFERRED_STR
        End Get
        Protected Set(value As String)
            _TRANSFERRED_STR = value
        End Set
    End Property
    ''' <summary>
    ''' The transfer flag for ITransferableEntityWithVersioning uses the same text-backed
    ''' NullableBool conversion.
    ''' </summary>
    Public Property TRANSFERRED As Common.Enums.NullableBool Implements RndCommon.Interfaces.ITransferableEntityWithVersioning.TRANSFERRED
        Get
            Return EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set(value As Common.Enums.NullableBool)
            TRANSFERRED_STR = value.GetDescription()
        End Set
    End Property

    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements RndCommon.Interfaces.IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' The list is created on first read, and the same instance is returned afterwards.
            ' Callers build up the path by appending to it; there is no setter to replace it.
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    Private Property mWHAT As String
    Public Property WHAT As String Implements RndCommon.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT holds the description of What.Lifecycle_plan, later writes are ignored.
            ' For example, setting that description and then "Other" still reads back the
            ' description.
            If mWHAT = Common.Enums.What.Lifecycle_plan.GetDescription Then
                Return
            End If
            mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements RndCommon.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements RndCommon.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements RndCommon.History.IAuditable.EV_SEQ
    ''' <summary>
    ''' History is on by default for each new instance unless a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements RndCommon.History.IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As RndCommon.History.IAuditable Implements RndCommon.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' The entity serves as its own auditable record, so IHasAuditableEntity callers see
            ' these same WHAT and sequence fields.
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' Each collection starts as an empty HashSet, so Add works on a fresh instance. Being
    ''' Overridable lets Entity Framework proxies replace them for lazy loading.
    ''' </summary>
    Public Overridable Property RndvRt As ICollection(Of RndvRt) = New HashSet(Of RndvRt)
    Public Overridable Property RndvWt As ICollection(Of RndvWt) = New HashSet(Of RndvWt)
    Public Overridable Property RndvPlt As ICollection(Of RndvPlt) = New HashSet(Of RndvPlt)
    Public Overridable Property RndvSt As ICollection(Of RndvSt) = New HashSet(Of RndvSt)
    Public Overridable Property RndvRq As ICollection(Of RndvRq) = New HashSet(Of RndvRq)
    Public Overridable Property RndvSc As ICollection(Of RndvSc) = New HashSet(Of RndvSc)
    Public Overridable Property RndvIe As ICollection(Of RndvIe) = New HashSet(Of RndvIe)
    Public Overridable Property RndvIp As ICollection(Of RndvIp) = New HashSet(Of RndvIp)
    Public Overridable Property RndvMt As ICollection(Of RndvMt) = New HashSet(Of RndvMt)
    Public Overridable Property RndvPp As ICollection(Of RndvPp) = New HashSet(Of RndvPp)
    Public Overridable Property RndvPr As ICollection(Of RndvPr) = New HashSet(Of RndvPr)
    Public Overridable Property RndvAu As ICollection(Of RndvAu) = New HashSet(Of RndvAu)
    Public Overridable Property RndvPt As ICollection(Of RndvPt) = New HashSet(Of RndvPt)
    Public Overridable Property RndvSd As ICollection(Of RndvSd) = New HashSet(Of RndvSd)
    Public Overridable Property RndvWs As ICollection(Of RndvWs) = New HashSet(Of RndvWs)
    Public Overridable Property RndvPl As ICollection(Of RndvPl) = New HashSet(Of RndvPl)
    Public Overridable Property RndvScMe As ICollection(Of RndvScMe) = New HashSet(Of RndvScMe)
    Public Overridable Property RndvCy As ICollection(Of RndvCy) = New HashSet(Of RndvCy)
    Public Overridable Property RndvWp As ICollection(Of RndvWp) = New HashSet(Of RndvWp)
    Public Overridable Property RndvEq As ICollection(Of RndvEq) = New HashSet(Of RndvEq)
    Public Overridable Property RndvLcSs As ICollection(Of RndvLcSs) = New HashSet(Of RndvLcSs)
    Public Overridable Property RndvLcTr As ICollection(Of RndvLcTr) = New HashSet(Of RndvLcTr)
    Public Overridable Property RndvCh As ICollection(Of RndvCh) = New HashSet(Of RndvCh)
    ''' <summary>
    ''' This is the collection that LanguageView copies from and AttachLanguageEntity adds to.
    ''' </summary>
    Public Overridable Property RndvLcLang As ICollection(Of RndvLcLang) = New HashSet(Of RndvLcLang)
    Public Overridable Property RndvScPg As ICollection(Of RndvScPg) = New HashSet(Of RndvScPg)
    Public Overridable Property RndvScIc As ICollection(Of RndvScIc) = New HashSet(Of RndvScIc)
    Public Overridable Property RndvWfIc As ICollection(Of RndvWfIc) = New HashSet(Of RndvWfIc)
    Public Overridable Property RndvSpIc As ICollection(Of RndvSpIc) = New HashSet(Of RndvSpIc)
    Public Overridable Property RndvWsIc As ICollection(Of RndvWsIc) = New HashSet(Of RndvWsIc)
    Public Overridable Property RndvPlIc As ICollection(Of RndvPlIc) = New HashSet(Of RndvPlIc)
    Public Overridable Property RndvRqIc As ICollection(Of RndvRqIc) = New HashSet(Of RndvRqIc)
    Public Overridable Property RndvScPa As ICollection(Of RndvScPa) = New HashSet(Of RndvScPa)
    Public Overridable Property RndvWf As ICollection(Of RndvWf) = New HashSet(Of RndvWf)
    Public Overridable Property RndvSp As ICollection(Of RndvSp) = New HashSet(Of RndvSp)
    Public Overridable Property RndvWfTp As ICollection(Of RndvWfTp) = New HashSet(Of RndvWfTp)
    Public Overridable Property RndvFr As ICollection(Of RndvFr) = New HashSet(Of RndvFr)
    Public Overridable Property RndvLy As ICollection(Of RndvLy) = New HashSet(Of RndvLy)
    Public Overridable Property RndvTk As ICollection(Of RndvTk) = New HashSet(Of RndvTk)
    Public Overridable Property RndvAl As ICollection(Of RndvAl) = New HashSet(Of RndvAl)
    Public Overridable Property RndvSyn As ICollection(Of RndvSyn) = New HashSet(Of RndvSyn)
    Public Overridable Property RndvGr As ICollection(Of RndvGr) = New HashSet(Of RndvGr)
    Public Overridable Property RndvFn As ICollection(Of RndvFn) = New HashSet(Of RndvFn)
    Public Overridable Property RndvComp As ICollection(Of RndvComp) = New HashSet(Of RndvComp)
    Public Overridable Property RndvReg As ICollection(Of RndvReg) = New HashSet(Of RndvReg)
    Public Overridable Property RndvLo As ICollection(Of RndvLo) = New HashSet(Of RndvLo)
    Public Overridable Property RndvLoType As ICollection(Of RndvLoType) = New HashSet(Of RndvLoType)
    Public Overridable Property RndvStype As ICollection(Of RndvStype) = New HashSet(Of RndvStype)
    Public Overridable Property RndvLcLcType As ICollection(Of RndvLcLcType) = New HashSet(Of RndvLcLcType)
    Public Overridable Property RndvSs As RndvSs
    ''' <summary>
    ''' RndvLcLc is a single reference of this same type, and RndvLcs a collection of it.
    ''' </summary>
    Public Overridable Property RndvLcLc As RndvLc
    Public Overridable Property RndvLcs As ICollection(Of RndvLc) = New HashSet(Of RndvLc)
    Public Overridable Property RndvCm As ICollection(Of RndvCm) = New HashSet(Of RndvCm)
    Public Overridable Property RndvSch As ICollection(Of RndvSch) = New HashSet(Of RndvSch)
    Public Overridable Property RndvEt As ICollection(Of RndvEt) = New HashSet(Of RndvEt)
    Public Overridable Property RndvScht As ICollection(Of RndvScht) = New HashSet(Of RndvScht)

    Public Overrides Function ToString() As String
        ' The text comes entirely from RnDConnection.GetStringFunction applied to this instance.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
