' Maps a location record (RndvLo) and its attribute rows (RndvLoAu) as entity classes for EF.
' Localizable text properties work in two modes. With no language delegate attached, reads and
' writes go to the *_MAIN backing properties. With a delegate attached, writes are passed to the
' delegate with the property's metadata and the entity, and reads return a computed copy.
' Flag-like values are kept as strings in *_STR backing properties and converted to and from their
' enum types on each get and set. RndvLoAu hangs off a location through ROOT_PARENT_ID, which LO
' aliases, and takes its display format from its related RndvAu.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Enums
''' <summary>
''' The class attributes tie RndvLo to RndvLoHs and RndvLoHsDetails as its history table and history
''' detail types.
''' </summary>
<ObjectType(ObjectType.Location, 26)>
<HistoryTable(GetType(RndvLoHs))>
<HistoryDetails(GetType(RndvLoHsDetails))>
Public Class RndvLo
    Inherits BaseEntity
    Implements IAuditable
    Implements IHasLanguageEntity, IEntityWithLifecycle, IStatusChangingEntity, ITransferableEntityWithoutVersioning, IHasDescriptions, IHasSequence, IHasAuditableEntity, IDeactivatableEntity, IEntityWithEffectiveDates, IAssignableToWorkspace

    ''' <summary>
    ''' Every collection navigation property starts as an empty HashSet, so callers can Add before
    ''' anything is loaded; the single-reference navigations RndvSs, RndvLoType and RndvLc stay
    ''' Nothing until set.
    ''' </summary>
    Public Sub New()
        Me.RndvLoAu = New HashSet(Of RndvLoAu)
        Me.RndvEq = New HashSet(Of RndvEq)
        Me.RndvLoLang = New HashSet(Of RndvLoLang)
        Me.RndvMaterialLo = New HashSet(Of RndvMaterialLo)
        Me.RndvBomHeader = New HashSet(Of RndvBomHeader)
        Me.RndvContact = New HashSet(Of RndvContact)
        Me.RndvStLo = New HashSet(Of RndvStLo)
        Me.RndvRtLo = New HashSet(Of RndvRtLo)
        Me.RndvScLo = New HashSet(Of RndvScLo)
        Me.RndvRqLo = New HashSet(Of RndvRqLo)
        Me.RndvFmMatPrice = New HashSet(Of RndvFmMatPrice)
        Me.RndvLoAl = New HashSet(Of RndvLoAl)
    End Sub

#Region "IHasLanguageEntity"
    ''' <summary>
    ''' Which backing value the getter returns depends only on whether
    ''' UpdateLanguageInstanceDelegate is set, so the same entity can give different text before and
    ''' after a delegate is attached.
    ''' </summary>
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            Else
                Return SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input is stored as Nothing, so "" and "   " both end up null rather than as
            ' empty text.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The delegate receives the SHORT_DESC metadata entry from LanguageMetadataCache,
                ' the new value and this entity; Single throws if the cache has no entry, or more
                ' than one, with that name for "RndvLo".
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvLo").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If
            ' The computed copy is updated in both branches, so in delegate mode the getter
            ' immediately returns the value that was just set.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same two-mode rules as SHORT_DESC, using the "DESCRIPTION" metadata entry.
    ''' </summary>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvLo").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' The backing properties have protected setters, so outside code can change descriptions only
    ''' through SHORT_DESC and DESCRIPTION, which apply the blank-to-Nothing rule.
    ''' </summary>
    <Obsolete>
    Public Property SHORT_DESC_COMPUTED() As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property
    Private _SHORT_DESC_COMPUTED As String

    <Obsolete>
    Public Property SHORT_DESC_MAIN() As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property
    Private _SHORT_DESC_MAIN As String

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

    ''' <summary>
    ''' This property is reachable only through IHasLanguageEntity and is marked
    ''' IgnoreSerialization; whether it is set decides the mode of every localizable property here.
    ''' </summary>
    <IgnoreSerialization()>
    Private Property UpdateLanguageInstanceDelegate() As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Returns a new list on each call, so adding to or removing from the result does not change
    ''' RndvLoLang.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvLoLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' A Nothing argument is ignored; any argument that is not a RndvLoLang makes CType throw
    ''' InvalidCastException.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity)
        If aLangEntity IsNot Nothing Then
            Me.RndvLoLang.Add(CType(aLangEntity, RndvLoLang))
        End If
    End Sub

    ''' <summary>
    ''' The interface member only forwards to the Friend method, so both entry points behave the
    ''' same.
    ''' </summary>
    Private Sub IHasLanguageEntity_AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        Me.AttachLanguageEntity(aLangEntity)
    End Sub

#End Region
    <EntityKey(1)>
    Public Property LO() As Decimal

    <Filterable>
    Public Property LO_TYPE() As Decimal

    <Filterable>
    Public Property TIMEZONE() As String

    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC

    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION

    Public Property SS As Decimal? Implements IEntityWithLifecycle.SS

    Public Property EFFECTIVE_FROM As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_FROM

    ''' <summary>
    ''' Close date
    ''' </summary>
    Public Property EFFECTIVE_TILL As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_TILL


    Public Property LAST_MODIFIED As DateTimeOffset? Implements ITransferableEntityWithoutVersioning.LAST_MODIFIED

    ''' <remarks>Do not use - for EF use only</remarks>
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

    ''' <exclude ></exclude>
    Public Overloads Property ALLOW_MODIFY() As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            ' The enum is saved as its description text in ALLOW_MODIFY_STR and parsed back by
            ' ConvertAllowModify, so a value only round-trips if GetDescription and
            ' ConvertAllowModify agree on its text.
            Return Model.EF.Enums.EdmFunctions.ConvertAllowModify(Me.ALLOW_MODIFY_STR)
        End Get
        Set(ByVal value As AllowModify)
            Me.ALLOW_MODIFY_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <remarks>Do not use - for EF use only</remarks>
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

    ''' <exclude ></exclude>
    Public Overloads Property ACTIVE() As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            ' Uses the same string-backed pattern as ALLOW_MODIFY, with ConvertNullableBool
            ' reading ACTIVE_STR.
            Return Model.EF.Enums.EdmFunctions.ConvertNullableBool(Me.ACTIVE_STR)
        End Get
        Set(ByVal value As NullableBool)
            Me.ACTIVE_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <remarks>Do not use - for EF use only</remarks>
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

    Public Overloads Property LOG_HS() As NullableBool
        Get
            ' Uses the same string-backed NullableBool pattern, but LOG_HS is not bound to any of
            ' the implemented interfaces.
            Return Model.EF.Enums.EdmFunctions.ConvertNullableBool(Me.LOG_HS_STR)
        End Get
        Set(ByVal value As NullableBool)
            Me.LOG_HS_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <remarks>Do not use - for EF use only</remarks>
    <Obsolete>
    Public Property TRANSFERRED_STR() As String
        Get
            Return _TRANSFERRED_STR
        End Get
        Protected Set(value As String)
            _TRANSFERRED_STR = value
        End Set
    End Property
    Private _TRANSFERRED_STR As String

    ''' <exclude ></exclude>
    Public Overloads Property TRANSFERRED() As NullableBool Implements ITransferableEntityWithoutVersioning.TRANSFERRED
        Get
            ' Uses the same string-backed NullableBool pattern, stored in TRANSFERRED_STR.
            Return Model.EF.Enums.EdmFunctions.ConvertNullableBool(Me.TRANSFERRED_STR)
        End Get
        Set(ByVal value As NullableBool)
            Me.TRANSFERRED_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    Public Property UNIQUE_ID() As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

    ''' <summary>
    ''' Migrated from RnD vba rndvLcLoAccess to maintain consistency.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IStatusChangingEntity.LifeCycleEvaluationPath
        Get
            ' The list is created lazily and then the same instance is returned each time, so
            ' changes made by callers persist on the entity.
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    Dim mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

    ''' <exclude></exclude>
    Private Property mWHAT As String
    ''' <exclude></exclude>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' The check is on the stored value, not the incoming one. Assigning the RNDVFMMATPRICE
            ' description once succeeds; after that, every later assignment, including Nothing, is
            ' silently dropped.
            If mWHAT = Global.RnD.Common.Enums.What.RNDVFMMATPRICE.GetDescription Then
                ' denied access
            Else
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    ''' <remarks>Defined as NUMBER (14) in RnD</remarks>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    ''' <remarks>Defined as NUMBER (14) in RnD</remarks>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#Region "Navigation properties"

    Public Overridable Property RndvSs() As RndvSs
    Public Overridable Property RndvLoAu() As ICollection(Of RndvLoAu)
    Public Overridable Property RndvEq() As ICollection(Of RndvEq)
    Public Overridable Property RndvLoLang() As ICollection(Of RndvLoLang)
    Public Overridable Property RndvMaterialLo() As ICollection(Of RndvMaterialLo)
    Public Overridable Property RndvLoType() As RndvLoType

    Public Overridable Property RndvBomHeader() As ICollection(Of RndvBomHeader)
    Public Overridable Property RndvContact() As ICollection(Of RndvContact)
    Public Overridable Property RndvLc() As RndvLc
    Public Overridable Property RndvStLo() As ICollection(Of RndvStLo)
    Public Overridable Property RndvRtLo() As ICollection(Of RndvRtLo)
    Public Overridable Property RndvScLo() As ICollection(Of RndvScLo)
    Public Overridable Property RndvRqLo() As ICollection(Of RndvRqLo)
    Public Overridable Property RndvFmMatPrice() As ICollection(Of RndvFmMatPrice)
    Public Overridable Property RndvLoAl() As ICollection(Of RndvLoAl)
#End Region

    Public Overrides Function ToString() As String
        ' The text form is built by RnDConnection.GetStringFunction rather than by this class.
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' History is enabled by default for each new instance and must be switched off explicitly.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <exclude></exclude>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The location is its own auditable entity, so the IAuditable members above (WHAT,
            ' TR_SEQ, EV_SEQ and so on) are the ones used.
            Return Me
        End Get
    End Property
End Class

''' <summary>
''' RndvLoAu is an attribute row of a location, with a VALUE that can be localized through
''' RndvLoAuLang in the same two modes as RndvLo's descriptions.
''' </summary>
Public Class RndvLoAu
    Inherits BaseEntity
    Implements IHasLocalizableValue, IAttributeEntity, IEntity

    ''' <summary>
    ''' Only the language collection is pre-created; RndvLo and RndvAu stay Nothing until they are
    ''' assigned or loaded.
    ''' </summary>
    Public Sub New()
        Me.RndvLoAuLang = New HashSet(Of RndvLoAuLang)
    End Sub

#Region "IHasLanguageEntity"


#Region "IHasLocalizableValue Implementation"

    ''' <summary>
    ''' The initializer runs before the constructor body, while _VALUE_COMPUTED is still Nothing, so
    ''' this starts as Nothing. After that it is kept in step by the VALUE_COMPUTED setter and by
    ''' writes to VALUE.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String = VALUE_COMPUTED

    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' In delegate mode the getter returns VALUE_COMPUTED_TEMP, so a value just written
                ' through VALUE is visible at once without changing VALUE_COMPUTED.
                Return VALUE_COMPUTED_TEMP
            Else
                Return VALUE_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The metadata entry is looked up under "RndvLoAu" and "VALUE"; Single throws if
                ' there is no such entry or more than one.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvLoAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            ' Only the temporary copy changes here. VALUE_COMPUTED keeps the value it last
            ' received through its own setter, while VALUE shows the pending edit.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            ' Falls back to String.Empty when the related RndvAu has not been loaded or assigned,
            ' so callers never get Nothing.
            Return If(Me.RndvAu IsNot Nothing, Me.RndvAu.FORMAT, String.Empty)
        End Get
    End Property

    <IgnoreSerialization()>
    Private Property UpdateLanguageInstanceDelegate() As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvLoAuLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' Unlike RndvLo, this implements the interface member directly. A Nothing argument is ignored,
    ''' and a non-RndvLoAuLang argument makes CType throw.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            Me.RndvLoAuLang.Add(CType(aLangEntity, RndvLoAuLang))
        End If
    End Sub

#End Region

#End Region


    ' The LO key column; ROOT_PARENT_ID is the same value under the attribute interface name.
    Public Property LO As Decimal
        Get
            Return ROOT_PARENT_ID
        End Get
        Set(value As Decimal)
            ROOT_PARENT_ID = value
        End Set
    End Property
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID() As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
    Public Property AU() As Decimal Implements IAttributeEntityBase.AU
    Public Property AU_VERSION() As Decimal Implements IAttributeEntityBase.AU_VERSION
    Public Property AUSEQ() As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ
    ''' <summary>
    ''' The original property, exposed for filters and internal use.
    ''' The real property accessor implements localization logic, using this backing store
    ''' </summary>
    <Obsolete>
    Public Property VALUE_COMPUTED() As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_COMPUTED = value
            ' Mirroring into VALUE_COMPUTED_TEMP keeps the delegate-mode getter in step with the
            ' value set through VALUE_COMPUTED, for example when it is filled from storage.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property
    Private _VALUE_COMPUTED As String

    <Obsolete>
    Public Property VALUE_MAIN() As String
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_MAIN = value
        End Set
    End Property
    Private _VALUE_MAIN As String

#Region "Navigation properties"

    Public Overridable Property RndvLo() As RndvLo
    Public Overridable Property RndvAu() As RndvAu
    Public Overridable Property RndvLoAuLang() As ICollection(Of RndvLoAuLang)
#End Region

    Public Overrides Function ToString() As String
        ' Uses the same shared string builder as RndvLo.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
