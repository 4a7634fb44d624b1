' Entity models for language-specific translation rows, each bound to one parent entity through an
' Overridable navigation property and identified by a composite key whose parts are ordered by the
' EntityKey attribute. Each class maps LanguageId onto its LANG_ID key part and exposes its parent
' as IAuditable through ParentEntity. Most classes also map ILanguageEntityHasValue.Value onto
' their own text column. Classes with history attributes implement IAuditable themselves and
' return Me as their auditable entity; the others return their parent. In every IAuditable class,
' WHAT becomes fixed once it holds the DELETE description.
Imports RnD.Model.EF.Attributes
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Enums

#Region "Lang"


''' <summary>
''' Модель для записи данных о переводах атрибутов ПП
''' </summary>
''' <remarks>
''' <CD_TABLE_NAME>RNDV_ST_PP_AU_LANG</CD_TABLE_NAME>
''' </remarks>
<HistoryTable(GetType(RndvStHs))>
<HistoryDetails(GetType(RndvStPpAuHsDetails))>
Public Class RndvStPpAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue
    Implements Common.Interfaces.IHasAuditableEntity
    Implements IEntity
    Implements IAuditable


    ''' <summary>
    ''' Parameterless constructor with no setup; every key part and value is filled through the
    ''' public properties afterwards.
    ''' </summary>
    Public Sub New()

    End Sub

    '----  IEntity
    Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            ' LanguageId and LANG_ID use the same storage, so setting either one changes key part
            ' 13.
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property
    '----  ILanguageEntity
    Public ReadOnly Property ParentEntity() As IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            ' Returns the navigation property as it stands, so this is Nothing until RndvStPpAu is
            ' assigned or loaded.
            Return Me.RndvStPpAu
        End Get
    End Property

    ''' <summary>
    ''' Generic code that goes through ILanguageEntityHasValue.Value reads and writes the VALUE
    ''' column through this property.
    ''' </summary>
    Public Property LanguageValue() As String Implements Common.Interfaces.ILanguageEntityHasValue.Value
        Get
            Return Me.VALUE
        End Get
        Set(ByVal value As String)
            Me.VALUE = value
        End Set
    End Property

    ''' <summary>
    ''' Key parts 1 to 10 come before the own-field marker; with AU, AUSEQ and LANG_ID they form a
    ''' 13-part key. Two rows that match in the first twelve parts but have LANG_ID 1 and 2 are two
    ''' translations of one attribute occurrence.
    ''' </summary>
    <EntityKey(1)> Public Property ST() As Decimal
    <EntityKey(2)> Public Property VERSION() As Decimal
    <EntityKey(3)> Public Property PP() As Decimal
    <EntityKey(4)> Public Property CONTEXT() As Decimal
    <EntityKey(5)> Public Property CONTEXT_KEY1() As String
    <EntityKey(6)> Public Property CONTEXT_KEY2() As String
    <EntityKey(7)> Public Property CONTEXT_KEY3() As String
    <EntityKey(8)> Public Property CONTEXT_KEY4() As String
    <EntityKey(9)> Public Property CONTEXT_KEY5() As String
    <EntityKey(10)> Public Property SEQ() As Decimal

    '==== Собственные поля
    <EntityKey(11)> Public Property AU() As Decimal
    ''' <summary>
    ''' AUSEQ sits right after AU in the key, so repeated occurrences of the same AU under one
    ''' parent stay separate rows.
    ''' </summary>
    <EntityKey(12)> Public Property AUSEQ() As Decimal
    <EntityKey(13)> Public Property LANG_ID() As Decimal
    ''' <summary>
    ''' VALUE is not a key part, so editing the translated text never changes the row's identity.
    ''' </summary>
    Public Property VALUE() As String
    '====  Props
    Private Property mWHAT As String
    ''' <summary>
    ''' WHAT holds the text from GetDescription of an Common.Enums.What value, and the comparison below
    ''' relies on that same form.
    ''' </summary>
    Public Property WHAT() As String  Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' The DELETE mark is sticky: after WHAT is set to the DELETE description, a later
            ' assignment such as an update description is ignored. A fresh instance holds Nothing,
            ' so its first assignment always takes effect.
            If mWHAT = Common.Enums.What.DELETE.GetDescription Then Exit Property
            mWHAT = value
        End Set
    End Property
    ''' <summary>
    ''' These three audit fields are plain storage, and no code in this class reads them.
    ''' </summary>
    Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ() As Decimal  Implements IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal  Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' Starts as True on every new instance; no code in this class reads it.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

#Region "====  Ссылки"

    ''' <summary>
    ''' Returns Me because this class carries its own history attributes and implements IAuditable.
    ''' RndvSpAuLang and RndvMaterialAuLang, which lack both, return their parent instead.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Overridable so that a derived proxy type can override it, as Entity Framework lazy loading
    ''' requires.
    ''' </summary>
    Public Overridable Property RndvStPpAu As RndvStPpAu

#End Region

    Public Overrides Function ToString() As String
        ' Formatting is left to the shared RnDConnection function, so every class here builds its
        ' ToString text the same way.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

#End Region

#Region "Lang"


''' <summary>
''' Модель для записи данных о переводах стандартных значений
''' </summary>
''' <remarks>
''' <CD_TABLE_NAME>RNDV_STYPE_LANG</CD_TABLE_NAME>
''' </remarks>
<HistoryTable(GetType(RndvStypeHs))>
<HistoryDetails(GetType(RndvStypeHsDetails))>
Public Class RndvStypeLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue
    Implements Common.Interfaces.IHasAuditableEntity
    Implements IEntity
    Implements IAuditable


    ''' <summary>
    ''' Same layout as RndvStPpAuLang, but with a two-part key and a separate DESCRIPTION column.
    ''' </summary>
    Public Sub New()

    End Sub

    '----  IEntity
    Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property
    '----  ILanguageEntity
    Public ReadOnly Property ParentEntity() As IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return Me.RndvStype
        End Get
    End Property

    ''' <summary>
    ''' The interface Value maps to STYPE_VALUE, not DESCRIPTION, so generic translation code never
    ''' touches DESCRIPTION.
    ''' </summary>
    Public Property Value() As String Implements Common.Interfaces.ILanguageEntityHasValue.Value
        Get
            Return STYPE_VALUE
        End Get
        Set(ByVal value As String)
            STYPE_VALUE = value
        End Set
    End Property

    ''' <summary>
    ''' STYPE and LANG_ID make up the whole key, which gives one row per STYPE and language.
    ''' </summary>
    <EntityKey(1)> Public Property STYPE As Decimal
    <EntityKey(2)> Public Property LANG_ID As Decimal
    Public Property STYPE_VALUE As String
    Public Property DESCRIPTION As String
    '====  Props
    Private Property mWHAT As String
    Public Property WHAT() As String  Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Same sticky DELETE rule as RndvStPpAuLang.WHAT: once the DELETE description is
            ' stored, later values are dropped.
            If mWHAT = Common.Enums.What.DELETE.GetDescription Then Exit Property
            mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ() As Decimal  Implements IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal  Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

#Region "====  Ссылки"

    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Target of ParentEntity; it is Nothing when the row was built without it and nothing has
    ''' loaded it.
    ''' </summary>
    Public Overridable Property RndvStype As RndvStype

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class

#End Region

#Region "Lang"


''' <summary>
''' Модель справочника переводов профилей аттрибутов
''' </summary>
''' <remarks>
''' <CD_TABLE_NAME>RNDV_SP_LANG</CD_TABLE_NAME>
''' </remarks>
Public Class RndvSpLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntity
    Implements IEntity

    ''' <summary>
    ''' Implements only ILanguageEntity, so it has no Value mapping and no audit fields. The
    ''' translated text lives in DESCRIPTION.
    ''' </summary>
    Public Sub New()

    End Sub

    '----  IEntity
    Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property
    '----  ILanguageEntity
    Public ReadOnly Property ParentEntity() As IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return Me.RndvSp
        End Get
    End Property

    ''' <summary>
    ''' Three-part key: SP and SP_VERSION identify the versioned parent, and LANG_ID picks the
    ''' language.
    ''' </summary>
    <EntityKey(1)> Public Property SP() As Decimal
    <EntityKey(2)> Public Property SP_VERSION() As Decimal
    <EntityKey(3)> Public Property LANG_ID() As Decimal
    Public Property DESCRIPTION() As String

    ''' <summary>
    ''' Navigation target of ParentEntity.
    ''' </summary>
    Public Overridable Property RndvSp As RndvSp

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

#End Region
#Region "Lang"

''' <summary>
''' Модель справочника переводов параметров профилей
''' </summary>
''' <remarks>
''' <CD_TABLE_NAME>RNDV_SP_AU_LANG</CD_TABLE_NAME>
''' </remarks>
Public Class RndvSpAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue
    Implements Common.Interfaces.IHasAuditableEntity
    Implements IEntity

    ''' <summary>
    ''' Unlike RndvStPpAuLang, this class does not implement IAuditable and has no history
    ''' attributes, so audit work is passed on to the parent.
    ''' </summary>
    Public Sub New()

    End Sub

    '----  IEntity
    Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property
    '----  ILanguageEntity
    Public ReadOnly Property ParentEntity() As IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            ' Nothing until RndvSpAu is assigned or loaded, and AuditableEntity below returns this
            ' same value.
            Return Me.RndvSpAu
        End Get
    End Property
    Public Property LanguageValue() As String Implements Common.Interfaces.ILanguageEntityHasValue.Value
        Get
            Return Me.VALUE
        End Get
        Set(ByVal value As String)
            Me.VALUE = value
        End Set
    End Property
    '----  IHasAuditableEntity
    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' Passes auditing on to the parent RndvSpAu, because this class has no WHAT or
            ' sequence fields of its own. It yields Nothing whenever the navigation property is
            ' unset.
            Return ParentEntity
        End Get
    End Property

    '===  Unique Key
    <EntityKey(1)> Public Property SP() As Decimal
    ''' <summary>
    ''' SP_VERSION follows SP in the key, so each parent version keeps its own set of translations.
    ''' </summary>
    <EntityKey(2)> Public Property SP_VERSION() As Decimal
    <EntityKey(3)> Public Property AU() As Decimal

    ''' <summary>
    ''' With SP, SP_VERSION and AU, AUSEQ and LANG_ID complete a five-part key, one row per
    ''' attribute occurrence per language.
    ''' </summary>
    <EntityKey(4)> Public Property AUSEQ() As Decimal
    <EntityKey(5)> Public Property LANG_ID() As Decimal
    Public Property VALUE() As String

    Public Overridable Property RndvSpAu As RndvSpAu

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class

#End Region

#Region "Lang"

''' <summary>
''' Модель справочника переводов характеристик материалов
''' </summary>
''' <remarks>
''' <CD_TABLE_NAME>RNDV_MATERIAL_AU_LANG</CD_TABLE_NAME>
''' </remarks>
Public Class RndvMaterialAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue
    Implements Common.Interfaces.IHasAuditableEntity
    Implements IEntity


    ''' <summary>
    ''' Built like RndvSpAuLang: the value is mapped through the interface, and auditing is passed
    ''' on to the parent RndvMaterialAu.
    ''' </summary>
    Public Sub New()

    End Sub

    '----  IEntity
    Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property
    '----  ILanguageEntity
    Public ReadOnly Property ParentEntity() As IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return Me.RndvMaterialAu
        End Get
    End Property
    Public Property LanguageValue() As String Implements Common.Interfaces.ILanguageEntityHasValue.Value
        Get
            Return Me.VALUE
        End Get
        Set(ByVal value As String)
            Me.VALUE = value
        End Set
    End Property
    '----  IHasAuditableEntity
    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' Returns the parent, not Me, because this class has no audit fields.
            Return ParentEntity
        End Get
    End Property


    ''' <summary>
    ''' Four-part key: MA, then AU and AUSEQ for the attribute occurrence, then LANG_ID.
    ''' </summary>
    <EntityKey(1)> Public Property MA As Decimal
    <EntityKey(2)> Public Property AU As Decimal
    <EntityKey(3)> Public Property AUSEQ As Decimal
    <EntityKey(4)> Public Property LANG_ID As Decimal
    Public Property VALUE() As String

    Public Overridable Property RndvMaterialAu As RndvMaterialAu

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

#End Region

#Region "Lang"


''' <summary>
''' Модель для записи данных о переводах атрибутов ПП
''' </summary>
''' <remarks>
''' <CD_TABLE_NAME>RNDV_EN_AU_LANG</CD_TABLE_NAME>
''' </remarks>
<HistoryTable(GetType(RndvEnHs))>
<HistoryDetails(GetType(RndvEnAuHsDetails))>
Public Class RndvEnAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue
    Implements Common.Interfaces.IHasAuditableEntity
    Implements IEntity
    Implements IAuditable


    ''' <summary>
    ''' Built like RndvStPpAuLang, with history attributes and IAuditable of its own, but keyed
    ''' under an EN parent.
    ''' </summary>
    Public Sub New()

    End Sub

    '----  IEntity
    Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property
    '----- ILanguageEntity
    Public ReadOnly Property ParentEntity() As IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            ' Nothing until RndvEnAu is assigned or loaded.
            Return Me.RndvEnAu
        End Get
    End Property

    Public Property LanguageValue() As String Implements Common.Interfaces.ILanguageEntityHasValue.Value
        Get
            Return Me.VALUE
        End Get
        Set(ByVal value As String)
            Me.VALUE = value
        End Set
    End Property

    ''' <summary>
    ''' An attribute on its own line still applies to the next declaration, so EN is key part 1.
    ''' </summary>
    <EntityKey(1)>
    Public Property EN As Decimal
    <EntityKey(2)> Public Property AU() As Decimal
    <EntityKey(3)> Public Property AUSEQ() As Decimal
    <EntityKey(4)> Public Property LANG_ID() As Decimal
    Public Property VALUE() As String


    '=== Props
    Private Property mWHAT As String
    Public Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' The DELETE description, once stored, blocks any later change to WHAT.
            If mWHAT = Common.Enums.What.DELETE.GetDescription Then Exit Property
            mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' Defaults to True for each new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

#Region "====  Ссылки"
    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' Returns Me, so audit and history data are kept on this row rather than on RndvEnAu.
            Return Me
        End Get
    End Property
    Public Overridable Property RndvEnAu As RndvEnAu
#End Region
    Public Overrides Function ToString() As String
        ' Formatting is left to the shared RnDConnection function, as in the other classes here.
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class

#End Region
