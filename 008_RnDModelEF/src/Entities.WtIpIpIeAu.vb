' Two entity classes each combine a composite key, a localizable text property, string-stored enum
' wrappers and audit fields. Each localizable setter turns blank text into Nothing, then either
' writes the main column or hands the value to UpdateLanguageInstanceDelegate together with the
' property's metadata from LanguageMetadataCache. The setter then caches the value in a computed
' field, and the getter returns that field whenever a delegate is attached. So whether a delegate
' is assigned decides which storage every later read and write uses. WHAT keeps the UPDATED
' description once it holds it. RndvIpIeAu exposes one stored value under two key names.
Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Enums

''' <summary>
''' Rows are keyed by WT, VERSION, IP and SEQ, with EntityKey orders 1, 2, 3 and 5. The attributes
''' name the history table and history detail types for this entity.
''' </summary>
<Attributes.HistoryTable(GetType(RndvWtHs)), Attributes.HistoryDetails(GetType(RndvWtIpHsDetails))>
Public Class RndvWtIp
    Inherits BaseEntity
    Implements Common.Interfaces.IHasLanguageEntity, IEntity, IAuditable, Common.Interfaces.IHasAuditableEntity, Common.AssignmentFrequency.IHasAssignmentFrequency, Common.Interfaces.IEntityWithAttributes, Common.Interfaces.IConfigurationalAssociationEntityWithVersioning
    ''' <summary>
    ''' Has no field of its own: reads and writes go through DSP_TITLE_MAIN and DSP_TITLE_COMPUTED.
    ''' </summary>
    <Attributes.IgnoreTrack>
    Public Property DSP_TITLE As String
        Get
            ' With no delegate this returns the stored main title; with a delegate it returns the
            ' value the setter last cached in DSP_TITLE_COMPUTED.
            Return If(Me.UpdateLanguageInstanceDelegate Is Nothing, DSP_TITLE_MAIN, DSP_TITLE_COMPUTED)
        End Get
        Set
            ' Empty or whitespace-only input such as "  " is stored as Nothing, not as blank text.
            If String.IsNullOrWhiteSpace(Value) Then Value = Nothing
            If Me.UpdateLanguageInstanceDelegate Is Nothing Then
                DSP_TITLE_MAIN = Value
            Else
                ' Single throws if the metadata cache holds no entry, or more than one, named
                ' DSP_TITLE for "RndvWtIp". The entity itself is passed along with the normalized
                ' value.
                Me.UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvWtIp").Single(Function(x) x.Name = "DSP_TITLE"), Value, Me)
            End If
            ' Runs in both branches, so the getter's delegate path always returns the last value
            ' set.
            DSP_TITLE_COMPUTED = Value
        End Set
    End Property

    ''' <summary>
    ''' Marked so the delegate is left out of serialization.
    ''' </summary>
    <Attributes.IgnoreSerialization> Property UpdateLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance Implements Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate
    Friend ReadOnly Property LanguageView As ICollection(Of Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.LanguageView
        Get
            ' ToList builds a new list on each call, so adding to the result does not change
            ' RndvWtIpLang; Cast throws if an element is not an ILanguageEntity.
            Return Me.RndvWtIpLang.Cast(Of Common.Interfaces.ILanguageEntity).ToList
        End Get
    End Property
    ''' <summary>
    ''' A Nothing argument is ignored. Any other ILanguageEntity that is not an RndvWtIpLang makes
    ''' CType throw.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            Me.RndvWtIpLang.Add(CType(aLangEntity, RndvWtIpLang))
        End If
    End Sub
#Region " IConfigurationalAssociationEntityWithVersioning "
    <Attributes.EntityKey(1)>
    Public Property WT As Decimal
    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal Implements Common.Interfaces.IConfigurationalAssociationEntityWithVersioning.VERSION
    <Attributes.EntityKey(3)>
    Public Property IP As Decimal
    ''' <summary>
    ''' Stored with the row but not marked as a key.
    ''' </summary>
    Public Property IP_VERSION As Decimal
    <Attributes.EntityKey(5)>
    Public Property SEQ As Decimal

#End Region


#Region " ASSIGNMENT FREQUENCY "
    ''' <summary>
    ''' Holds the raw column text; the protected setter pushes callers toward the typed IS_PROTECTED
    ''' wrapper.
    ''' </summary>
    <Obsolete>
    Public Property IS_PROTECTED_STR As String
        Get
            Return _IS_PROTECTED_STR
        End Get
        Protected Set(value As String)
            _IS_PROTECTED_STR = value
        End Set
    End Property
    Private _IS_PROTECTED_STR As String
    ''' <summary>
    ''' Reading converts the stored text with ConvertThreeState, and writing stores the enum's
    ''' description, so a round trip works only if the converter accepts that description.
    ''' </summary>
    Public Property IS_PROTECTED As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(Me.IS_PROTECTED_STR)
        End Get
        Set
            Me.IS_PROTECTED_STR = Value.GetDescription
        End Set
    End Property

    ''' <remarks>TRI-STATE: set in next program to inherit state</remarks>
    <Obsolete>
    Public Property HIDDEN_STR As String
        Get
            Return _HIDDEN_STR
        End Get
        Protected Set(value As String)
            _HIDDEN_STR = value
        End Set
    End Property
    Private _HIDDEN_STR As String
    ''' <summary>
    ''' Same string-to-ThreeState pattern as IS_PROTECTED, over HIDDEN_STR.
    ''' </summary>
    Public Property HIDDEN As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(Me.HIDDEN_STR)
        End Get
        Set(value As ThreeState)
            Me.HIDDEN_STR = value.GetDescription
        End Set
    End Property

    <Obsolete>
    Public Property FREQ_TP_STR As String
        Get
            Return _FREQ_TP_STR
        End Get
        Protected Set(value As String)
            _FREQ_TP_STR = value
        End Set
    End Property
    Private _FREQ_TP_STR As String
    ''' <summary>
    ''' Exposes the stored text as a FrequencyType for the assignment-frequency interface,
    ''' converting in both directions.
    ''' </summary>
    Public Property FREQ_TP As Common.Enums.FrequencyType Implements Common.AssignmentFrequency.IHasAssignmentFrequency.FREQ_TP
        Get
            Return EdmFunctions.ConvertFrequencyType(Me.FREQ_TP_STR)
        End Get
        Set(Value As Common.Enums.FrequencyType)
            Me.FREQ_TP_STR = Value.GetDescription
        End Set
    End Property

    Property FREQ_VAL As Decimal Implements Common.AssignmentFrequency.IHasAssignmentFrequency.FREQ_VAL
    Property FREQ_UNIT As String Implements Common.AssignmentFrequency.IHasAssignmentFrequency.FREQ_UNIT

    <Obsolete>
    Public Property INVERT_FREQ_STR As String
        Get
            Return _INVERT_FREQ_STR
        End Get
        Protected Set(value As String)
            _INVERT_FREQ_STR = value
        End Set
    End Property
    Private _INVERT_FREQ_STR As String
    ''' <summary>
    ''' Converts INVERT_FREQ_STR to and from NullableBool, in the same way as the other wrappers.
    ''' </summary>
    Public Property INVERT_FREQ As Common.Enums.NullableBool Implements Common.AssignmentFrequency.IHasAssignmentFrequency.INVERT_FREQ
        Get
            Return EdmFunctions.ConvertNullableBool(Me.INVERT_FREQ_STR)
        End Get
        Set(Value As Common.Enums.NullableBool)
            Me.INVERT_FREQ_STR = Value.GetDescription
        End Set
    End Property

    ''' <summary>
    ''' Together with LAST_CNT and LAST_VAL, these hold the last recorded scheduling state required
    ''' by IHasAssignmentFrequency.
    ''' </summary>
    Public Property LAST_SCHED As DateTimeOffset? Implements Common.AssignmentFrequency.IHasAssignmentFrequency.LAST_SCHED
    Public Property LAST_CNT As Decimal Implements Common.AssignmentFrequency.IHasAssignmentFrequency.LAST_CNT
    Public Property LAST_VAL As String Implements Common.AssignmentFrequency.IHasAssignmentFrequency.LAST_VAL
#End Region

    Public Property IMG_LINK As String

#Region " COLLAPSE "
    <Obsolete>
    Public Property DSP_TITLE_COMPUTED As String
        Get
            Return _DSP_TITLE_COMPUTED
        End Get
        Protected Set(value As String)
            _DSP_TITLE_COMPUTED = value
        End Set
    End Property
    Private _DSP_TITLE_COMPUTED As String

    <Obsolete>
    Public Property DSP_TITLE_MAIN As String
        Get
            Return _DSP_TITLE_MAIN
        End Get
        Protected Set(value As String)
            _DSP_TITLE_MAIN = value
        End Set
    End Property
    Private _DSP_TITLE_MAIN As String

#End Region


    <Obsolete>
    Public Property INHERIT_AU_STR As String
        Get
            Return _INHERIT_AU_STR
        End Get
        Protected Set(value As String)
            _INHERIT_AU_STR = value
        End Set
    End Property
    Private _INHERIT_AU_STR As String
    ''' <summary>
    ''' Exposes INHERIT_AU_STR as a ThreeState for IEntityWithAttributes.
    ''' </summary>
    Public Property INHERIT_AU As ThreeState Implements Common.Interfaces.IEntityWithAttributes.INHERIT_AU
        Get
            Return EdmFunctions.ConvertThreeState(Me.INHERIT_AU_STR)
        End Get
        Set(value As ThreeState)
            Me.INHERIT_AU_STR = value.GetDescription
        End Set
    End Property

    Public Property POSITION As Decimal

    ''' <summary>
    ''' Private backing for WHAT, so only the guarded setter can change it.
    ''' </summary>
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT holds the UPDATED description, later sets are ignored. For example,
            ' setting UPDATED and then another value leaves UPDATED. Nothing compares as unequal
            ' to the description, so the first set always goes through.
            If Me.mWHAT <> Common.Enums.What.UPDATED.GetDescription Then
                Me.mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' Defaults to True, so each new instance records history unless turned off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    ''' <summary>
    ''' Returns the entity itself, since it carries its own audit fields.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvWt As RndvWt
    ''' <summary>
    ''' Initialised to empty HashSets, so navigation collections on a new instance are never
    ''' Nothing.
    ''' </summary>
    Public Overridable Property RndvWtIpAu As ICollection(Of RndvWtIpAu) = New HashSet(Of RndvWtIpAu)
    Public Overridable Property RndvWtIpLang As ICollection(Of RndvWtIpLang) = New HashSet(Of RndvWtIpLang)

    Public Overrides Function ToString() As String
        ' Delegates the text form to the shared RnDConnection function.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Rows are keyed by ROOT_PARENT_ID, which is stored as IP, together with VERSION, IE and SEQ.
''' History types are named by the class attributes.
''' </summary>
<Attributes.HistoryTable(GetType(RndvIpHs)), Attributes.HistoryDetails(GetType(RndvIpIeAuHsDetails))>
Public Class RndvIpIeAu
    Inherits BaseEntity
    Implements Common.Interfaces.IHasInternalAttributeEntity(Of model.EF.RndvAu)
    Implements Common.Interfaces.IHasLocalizableValue, Common.Interfaces.IHasParentLanguageEntity, IEntity, IAuditable, Common.Interfaces.IHasAuditableEntity

    ''' <summary>
    ''' At this point _VALUE_COMPUTED is still unset, so the temp copy starts as Nothing. Later
    ''' writes through the VALUE_COMPUTED setter keep it in sync. History is enabled here because
    ''' EnableHistory has no initializer.
    ''' </summary>
    Public Sub New()

        Me.VALUE_COMPUTED_TEMP = Me.VALUE_COMPUTED
        Me.EnableHistory = True
        Me.RndvIpIeAuLang = New HashSet(Of model.EF.RndvIpIeAuLang)
    End Sub

    Friend Property RndvAuInternal As model.EF.RndvAu Implements Common.Interfaces.IHasInternalAttributeEntity(Of model.EF.RndvAu).InternalRndvAu

    Public ReadOnly Property ParentView As Common.Interfaces.IHasLanguageEntity Implements Common.Interfaces.IHasParentLanguageEntity.ParentView
        Get
            ' The internal RndvAu serves as the parent language entity.
            Return Me.RndvAuInternal
        End Get
    End Property

    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements Common.Interfaces.IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' The cache is keyed by the runtime type name. The mapping pairs VALUE on
            ' RndvIpIeAuLang with DEFAULT_VALUE on RndvAuLang. The new dictionary argument is
            ' built on every call, even when an entry already exists.
            Return Common.MetaData.LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name, New Dictionary(Of PropertyInfo, PropertyInfo) From {{GetType(model.EF.RndvIpIeAuLang).GetProperty("VALUE"), GetType(model.EF.RndvAuLang).GetProperty("DEFAULT_VALUE")}})
        End Get
    End Property

    ''' <summary>
    ''' Holds the value VALUE returns when a delegate is attached. It is fed by the constructor, the
    ''' VALUE setter and the VALUE_COMPUTED setter.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String

    Public Property VALUE As String Implements Common.Interfaces.IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' Without a delegate this returns VALUE_MAIN; with one it returns the cached temp
            ' value.
            Return If(Me.UpdateLanguageInstanceDelegate Is Nothing, VALUE_MAIN, Me.VALUE_COMPUTED_TEMP)
        End Get
        Set
            ' Blank input becomes Nothing before it is stored or passed on.
            If String.IsNullOrWhiteSpace(Value) Then Value = Nothing
            If Me.UpdateLanguageInstanceDelegate Is Nothing Then
                VALUE_MAIN = Value
            Else
                ' Single throws unless the cache has exactly one "VALUE" entry for "RndvIpIeAu".
                Me.UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvIpIeAu").Single(Function(x) x.Name = "VALUE"), Value, Me)
            End If

            Me.VALUE_COMPUTED_TEMP = Value
        End Set
    End Property

    Public ReadOnly Property Format As String Implements Common.Interfaces.IEntityWithFormat.Format
        Get
            ' Returns an empty string when the RndvAu navigation is Nothing, so callers never get
            ' Nothing here.
            Return If(Me.RndvAu IsNot Nothing, Me.RndvAu.FORMAT, String.Empty)

        End Get
    End Property

    <Attributes.IgnoreSerialization> Property UpdateLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance Implements Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate
    Friend ReadOnly Property LanguageView As ICollection(Of Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvIpIeAuLang.Cast(Of Common.Interfaces.ILanguageEntity).ToList
        End Get
    End Property
    Friend Sub AttachLanguageEntity(aLangEntity As Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            Me.RndvIpIeAuLang.Add(CType(aLangEntity, RndvIpIeAuLang))
        End If
    End Sub

    ''' <summary>
    ''' Shared by IP and ROOT_PARENT_ID: after ROOT_PARENT_ID = 7 is set, IP also reads 7.
    ''' </summary>
    Private _IP As Decimal
    Public Property IP As Decimal
        Get
            Return _IP
        End Get
        Set(value As Decimal)
            _IP = value
        End Set
    End Property

    ''' <summary>
    ''' The first key part is the same stored value as IP, exposed under the IAttributeEntity name.
    ''' </summary>
    <Attributes.EntityKey(1)> Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _IP
        End Get
        Set(value As Decimal)
            _IP = value
        End Set
    End Property

    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal

    <Attributes.EntityKey(3)>
    Public Property IE As Decimal
    Public Property IE_VERSION As Decimal

    <Attributes.EntityKey(5)>
    Public Property SEQ As Decimal

    ''' <summary>
    ''' AU, AU_VERSION and AUSEQ are not marked as keys.
    ''' </summary>
    Public Property AU As Decimal Implements IAttributeEntityBase.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

    <Obsolete>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_COMPUTED = value
            ' Mirrors the stored computed value into the temp field, so the delegate path of VALUE
            ' reads what was loaded.
            Me.VALUE_COMPUTED_TEMP = value
        End Set
    End Property
    Private _VALUE_COMPUTED As String

    <Obsolete>
    Public Property VALUE_MAIN As String
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_MAIN = value
        End Set
    End Property
    Private _VALUE_MAIN As String

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(value As String)
            ' Same rule as in RndvWtIp: once the value is UPDATED, it cannot be replaced.
            If Me.mWHAT <> Common.Enums.What.UPDATED.GetDescription Then
                Me.mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' No initializer; the constructor sets it to True.
    ''' </summary>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    Public Overridable Property RndvIpIe As model.EF.RndvIpIe
    Public Overridable Property RndvAu As model.EF.RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
    ''' <summary>
    ''' Assigned in the constructor, not by an initializer.
    ''' </summary>
    Public Overridable Property RndvIpIeAuLang As ICollection(Of model.EF.RndvIpIeAuLang)

    Public Overrides Function ToString() As String
        ' Uses the same shared text function as RndvWtIp.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
