' Defines three entity classes: RndvPltIp as the main row, RndvPltIpAu as its attribute detail
' rows, and RndvBomExplosionAu as a plain attribute row under RndvBomExplosion. The first two
' share one localization scheme: while IHasLanguageEntity.UpdateLanguageInstanceDelegate is unset,
' the localizable property reads and writes its _MAIN column; once it is set, writes go through
' the delegate and reads come from the computed copy. Flag and frequency values are kept as string
' columns behind typed enum properties. Both classes also carry the same IAuditable state (WHAT,
' TR_SEQ, EV_SEQ, EnableHistory), and their attributes name the history types they map to.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.Enums
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnD.Common.AssignmentFrequency

#Region "Main table"
<HistoryTable(GetType(RndvPltHs))>
<HistoryDetails(GetType(RndvPltIpHsDetails))>
Public Class RndvPltIp
    Inherits BaseEntity
    Implements IHasAuditableEntity
    Implements IHasLanguageEntity, IConfigurationalAssociationEntityWithVersioning, IEntityWithAttributes, IAuditable, IHasAssignmentFrequency

    ''' <summary>
    ''' History is on by default, and both language and attribute collections start as empty
    ''' HashSets, so callers can add to them without a null check.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
        Me.RndvPltIpAu = New HashSet(Of RndvPltIpAu)
        Me.RndvPltIpLang = New HashSet(Of RndvPltIpLang)
    End Sub

    ''' <summary>
    ''' Localized display title. Which backing value is read depends on whether the language
    ''' delegate is set at the time of the call, so a read before the delegate is set gives the main
    ''' column.
    ''' </summary>
    <IgnoreTrack()>
    Public Property DSP_TITLE() As String
        Get
            If CType(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DSP_TITLE_COMPUTED
            Else
                Return DSP_TITLE_MAIN
            End If
        End Get
        Set(ByVal Value As String)

            ' Blank input is stored as Nothing, so "   " and "" both clear the title.
            If String.IsNullOrWhiteSpace(Value) Then Value = Nothing

            If CType(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single requires exactly one localizable property named DSP_TITLE to be
                ' registered for RndvPltIp in LanguageMetadataCache, and throws if there are none
                ' or several.
                CType(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvPltIp").Single(Function(x) x.Name = "DSP_TITLE"), Value, Me)
            Else
                DSP_TITLE_MAIN = Value
            End If
            ' The computed copy is updated in both branches, so in language mode the getter
            ' returns the value just set without waiting for the delegate's result.
            DSP_TITLE_COMPUTED = Value
        End Set
    End Property

    <IgnoreSerialization()>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' ToList builds a new list on each call, so adding to the returned collection does not change
    ''' RndvPltIpLang; use AttachLanguageEntity for that.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvPltIpLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' A Nothing argument is ignored. Any other value is converted to RndvPltIpLang when added, so
    ''' an ILanguageEntity of another type fails at that point.
    ''' </summary>
    Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity Is Nothing Then Return
        Me.RndvPltIpLang.Add(aLangEntity)
    End Sub
    ''' <summary>
    ''' Keys here are numbered 1, 2, 3 and 5. IP_VERSION carries no EntityKey, and as in
    ''' RndvPltIpAu VERSION takes position 2.
    ''' </summary>
    <EntityKey(1)>
    Public Property PT() As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal Implements IConfigurationalAssociationEntityWithVersioning.VERSION
    <EntityKey(3)>
    Public Property IP() As Decimal
    Public Property IP_VERSION() As Decimal
    <EntityKey(5)>
    Public Property SEQ() As Decimal

    ''' <summary>
    ''' Each flag is stored as a string column with a protected setter, and a typed property
    ''' converts it. Reads go through ConvertThreeState and writes go through GetDescription, so
    ''' assigning IS_PROTECTED replaces the string with the enum's description.
    ''' </summary>
    Private _IS_PROTECTED_STR As String
    <Obsolete()>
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
            Return IS_PROTECTED_STR.ConvertThreeState
        End Get
        Set(value As ThreeState)
            IS_PROTECTED_STR = value.GetDescription
        End Set
    End Property
    Private _HIDDEN_STR As String
    <Obsolete()>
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
            Return HIDDEN_STR.ConvertThreeState
        End Get
        Set(value As ThreeState)
            HIDDEN_STR = value.GetDescription
        End Set
    End Property
    ''' <summary>
    ''' Frequency type uses the same string-backed pattern, converted with ConvertFrequencyType.
    ''' Together with FREQ_VAL, FREQ_UNIT, INVERT_FREQ and the LAST_ fields it forms the
    ''' IHasAssignmentFrequency state.
    ''' </summary>
    Private _FREQ_TP_STR As String
    <Obsolete()>
    Public Property FREQ_TP_STR As String
        Get
            Return _FREQ_TP_STR
        End Get
        Protected Set(value As String)
            _FREQ_TP_STR = value
        End Set
    End Property
    Public Property FREQ_TP As FrequencyType Implements IHasAssignmentFrequency.FREQ_TP
        Get
            Return FREQ_TP_STR.ConvertFrequencyType
        End Get
        Set(value As FrequencyType)
            FREQ_TP_STR = value.GetDescription
        End Set
    End Property

    Public Property FREQ_VAL As Decimal Implements IHasAssignmentFrequency.FREQ_VAL
    Public Property FREQ_UNIT As String Implements IHasAssignmentFrequency.FREQ_UNIT
    Private _INVERT_FREQ_STR As String
    <Obsolete()>
    Public Property INVERT_FREQ_STR As String
        Get
            Return _INVERT_FREQ_STR
        End Get
        Protected Set(value As String)
            _INVERT_FREQ_STR = value
        End Set
    End Property
    Public Property INVERT_FREQ As NullableBool Implements IHasAssignmentFrequency.INVERT_FREQ
        Get
            Return INVERT_FREQ_STR.ConvertNullableBool
        End Get
        Set(value As NullableBool)
            INVERT_FREQ_STR = value.GetDescription
        End Set
    End Property
    Public Property LAST_SCHED As DateTimeOffset? Implements IHasAssignmentFrequency.LAST_SCHED
    Public Property LAST_CNT As Decimal Implements IHasAssignmentFrequency.LAST_CNT
    Public Property LAST_VAL As String Implements IHasAssignmentFrequency.LAST_VAL

    ''' <summary>
    '''  Link to the image associated with this IP.
    ''' </summary>    
    Public Property IMG_LINK() As String

    ''' <summary>
    ''' Holds the title in language mode. The DSP_TITLE setter writes it in every case, and its
    ''' getter reads it only while the delegate is set.
    ''' </summary>
    Private _DSP_TITLE_COMPUTED As String
    <Obsolete()>
    Public Property DSP_TITLE_COMPUTED() As String
        Get
            Return _DSP_TITLE_COMPUTED
        End Get
        Protected Set(value As String)
            _DSP_TITLE_COMPUTED = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the title when no language delegate is set. The DSP_TITLE setter leaves it untouched
    ''' in language mode.
    ''' </summary>
    Private _DSP_TITLE_MAIN As String
    <Obsolete()>
    Public Property DSP_TITLE_MAIN() As String
        Get
            Return _DSP_TITLE_MAIN
        End Get
        Protected Set(value As String)
            _DSP_TITLE_MAIN = value
        End Set
    End Property
    Private _INHERIT_AU_STR As String
    <Obsolete()>
    Public Property INHERIT_AU_STR As String
        Get
            Return _INHERIT_AU_STR
        End Get
        Protected Set(value As String)
            _INHERIT_AU_STR = value
        End Set
    End Property
    Public Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
        Get
            Return INHERIT_AU_STR.ConvertThreeState
        End Get
        Set(value As ThreeState)
            INHERIT_AU_STR = value.GetDescription
        End Set
    End Property
    Public Property POSITION As Decimal

    ''' <summary>
    ''' Backing store for WHAT, kept private so that the guarded setter below is the only way to
    ''' change it.
    ''' </summary>
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the DSP_TITLE description, later assignments are ignored. For
            ' example, setting WHAT to that description and then to another value leaves the
            ' DSP_TITLE description in place.
            If (mWHAT <> Global.RnD.Common.Enums.What.DSP_TITLE.GetDescription) Then mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The entity serves as its own audit record.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Overridable navigation properties allow Entity Framework to substitute proxies. RndvPlt is
    ''' the parent row, and the two collections hold attribute rows and language rows.
    ''' </summary>
    Public Overridable Property RndvPlt As RndvPlt
    Public Overridable Property RndvPltIpAu As ICollection(Of RndvPltIpAu)
    Public Overridable Property RndvPltIpLang As ICollection(Of RndvPltIpLang)

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
#End Region

#Region "Detail Table"
''' <summary>
''' Attribute rows of an RndvPltIp, each holding one VALUE for the RndvAu given by AU, AU_VERSION
''' and AUSEQ. Their history is recorded in the same RndvPltHs table as the parent.
''' </summary>
<HistoryTable(GetType(RndvPltHs))>
<HistoryDetails(GetType(RndvPltIpAuHsDetails))>
Public Class RndvPltIpAu
    Inherits BaseEntity
    Implements IHasAttributeEntity(Of RndvAu)
    Implements IHasAuditableEntity
    Implements IAttributeEntity, IHasLocalizableValue, IAuditable

    Public Sub New()
        ' VALUE_COMPUTED is still Nothing at this point. The copy is refreshed later when
        ' VALUE_COMPUTED's setter runs during loading, or when VALUE's setter runs.
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
        Me.RndvPltIpAuLang = New HashSet(Of RndvPltIpAuLang)
    End Sub

    ''' <summary>
    ''' Working copy of the computed value that the VALUE getter reads in language mode. It is kept
    ''' apart from VALUE_COMPUTED so that VALUE's setter can change it without writing the mapped
    ''' column.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String

    ''' <summary>
    ''' Localized attribute value. It follows the same routing as RndvPltIp.DSP_TITLE, but in
    ''' language mode it reads the private working copy instead of VALUE_COMPUTED.
    ''' </summary>
    Public Property VALUE As String Implements IAttributeEntity.VALUE, IHasLocalizableValue.VALUE
        Get
            If CType(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            Else
                Return VALUE_MAIN
            End If
        End Get
        Set(ByVal Value As String)

            If String.IsNullOrWhiteSpace(Value) Then Value = Nothing

            If CType(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Requires exactly one localizable property named VALUE to be registered for
                ' RndvPltIpAu.
                CType(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvPltIpAu").Single(Function(x) x.Name = "VALUE"), Value, Me)
            Else
                VALUE_MAIN = Value
            End If
            VALUE_COMPUTED_TEMP = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the linked attribute definition's FORMAT, or an empty string when RndvAu has not
    ''' been loaded or assigned.
    ''' </summary>
    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            If RndvAu IsNot Nothing Then
                Return RndvAu.FORMAT
            End If

            Return String.Empty
        End Get
    End Property

    <IgnoreSerialization()>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvPltIpAuLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity Is Nothing Then Return
        Me.RndvPltIpAuLang.Add(aLangEntity)
    End Sub

    ''' <summary>
    ''' PT and ROOT_PARENT_ID both read and write this one field, so after PT = 10 both properties
    ''' return 10.
    ''' </summary>
    Private _PT As Decimal
    ' The PT key column; ROOT_PARENT_ID is the same value under the attribute interface name.
    Public Property PT As Decimal
        Get
            Return ROOT_PARENT_ID
        End Get
        Set(value As Decimal)
            ROOT_PARENT_ID = value
        End Set
    End Property
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID() As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _PT
        End Get
        Set(ByVal Value As Decimal)
            _PT = Value
        End Set
    End Property
    ''' <summary>
    ''' As in RndvPltIp, keys are numbered 1, 2, 3 and 5, and IP_VERSION carries no EntityKey.
    ''' </summary>
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property IP() As Decimal
    Public Property IP_VERSION() As Decimal
    <EntityKey(5)>
    Public Property SEQ() As Decimal

    ''' <summary>
    ''' These three values identify the attribute definition this row gives a value for.
    ''' </summary>
    Public Property AU As Decimal Implements IAttributeEntity.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntity.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntity.AUSEQ

    Private _VALUE_COMPUTED As String
    <Obsolete()>
    Public Property VALUE_COMPUTED() As String
        Protected Set(ByVal Value As String)
            _VALUE_COMPUTED = Value
            VALUE_COMPUTED_TEMP = Value
        End Set
        Get
            Return _VALUE_COMPUTED
        End Get
    End Property

    Private _VALUE_MAIN As String
    <Obsolete()>
    Public Property VALUE_MAIN() As String
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(ByVal Value As String)
            _VALUE_MAIN = Value
        End Set
    End Property

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' The same guard as in RndvPltIp: once WHAT holds the DSP_TITLE description, it keeps
            ' that value.
            If (mWHAT <> Global.RnD.Common.Enums.What.DSP_TITLE.GetDescription) Then mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' RndvPltIp is the parent row, RndvPltIpAuLang holds the language rows, and RndvAu is the
    ''' attribute definition that Format reads.
    ''' </summary>
    Public Overridable Property RndvPltIp As RndvPltIp
    Public Overridable Property RndvPltIpAuLang As ICollection(Of RndvPltIpAuLang)
    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
#End Region

''' <summary>
''' Attribute rows of a BOM explosion, with a plain VALUE. This class has no localization, no
''' history attributes and no audit state.
''' </summary>
Public Class RndvBomExplosionAu
    Inherits BaseEntity
    Implements IAttributeEntity

    ''' <summary>
    ''' ROOT_PARENT_ID stores the BOM explosion number in this field, so it serves as key 1 under
    ''' the attribute interface name.
    ''' </summary>
    Private _BOM_EXP_NO As Decimal
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID() As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Set(ByVal Value As Decimal)
            _BOM_EXP_NO = Value
        End Set
        Get
            Return _BOM_EXP_NO
        End Get
    End Property

    ''' <summary>
    ''' Keys here run 1, 2, 3 with no gap, identifying the explosion, then MOP_SEQ_NO, then SEQ.
    ''' </summary>
    <EntityKey(2)>
    Public Property MOP_SEQ_NO() As Decimal
    <EntityKey(3)>
    Public Property SEQ() As Decimal
    Public Property AU As Decimal Implements IAttributeEntity.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntity.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntity.AUSEQ
    Public Property VALUE() As String Implements IAttributeEntity.VALUE

    ''' <summary>
    ''' Overridable navigation properties to the owning explosion and to the attribute definition.
    ''' </summary>
    Public Overridable Property RndvBomExplosion As RndvBomExplosion
    Public Overridable Property RndvAu As RndvAu
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
