' Two entity classes share one shape, and each stores one attribute value row for a parent:
' RndvEtAu hangs off RndvEt, keyed by ET, and RndvSchtAu hangs off RndvScht, keyed by SCHT. Each
' row also has a VERSION and a link to RndvAu through AU, AU_VERSION and AUSEQ. The text value
' lives in VALUE_MAIN and is written through VALUE, which turns blank input into Nothing.
' Localized variants sit in a per-row collection that callers read through LanguageView and fill
' through AttachLanguageEntity. Auditing reads WHAT, the sequence numbers and EnableHistory from
' the row itself, and the class attributes name the history table and details types.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

''' <summary>
''' Rows of RndvEt attribute values; ET and ROOT_PARENT_ID are two names for the same stored number.
''' </summary>
<HistoryTable(GetType(RndvEtHs))>
<HistoryDetails(GetType(RndvEtAuHsDetails))>
Public Class RndvEtAu
    Inherits BaseEntity
    Implements IHasAttributeEntity(Of RndvAu)
    Implements Common.History.IAuditable
    Implements IAttributeEntity, IHasAuditableEntity, IHasLocalizableValue

    Private _ET As Decimal
    Public Property ET As Decimal
        Get
            Return _ET
        End Get
        Set(value As Decimal)
            _ET = value
        End Set
    End Property
    Private _VERSION As Decimal
    Private _VALUE_COMPUTED As String
    Private _VALUE_MAIN As String

    ''' <summary>
    ''' The language collection is created here so AttachLanguageEntity and LanguageView work on a
    ''' new row before any language rows are loaded.
    ''' </summary>
    Public Sub New()
        Me.RndvEtAuLang = New HashSet(Of RndvEtAuLang)
    End Sub

    Public Property VALUE As String Implements IAttributeEntity.VALUE, IHasLocalizableValue.VALUE
        Get
            Return VALUE_MAIN
        End Get
        Set(value As String)
            ' Blank input is stored as Nothing: "", "   " or Nothing all leave VALUE_MAIN as
            ' Nothing, while " a " is kept as given, spaces included.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            VALUE_MAIN = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the format from the linked RndvAu and falls back to an empty string when that link is
    ''' Nothing, so callers never get Nothing here.
    ''' </summary>
    ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            If RndvAu IsNot Nothing Then
                Return RndvAu.FORMAT
            End If

            Return String.Empty
        End Get
    End Property

    <IgnoreSerialization>
    Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' ToList builds a fresh list on each read, so adding to or removing from the result
            ' leaves RndvEtAuLang unchanged; use AttachLanguageEntity to add.
            Return Me.RndvEtAuLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is skipped; otherwise the entity is converted to RndvEtAuLang on the call, so it
        ' must be of that type, and with the HashSet from the constructor the same instance added
        ' twice is kept once.
        If aLangEntity IsNot Nothing Then
            RndvEtAuLang.Add(aLangEntity)
        End If
    End Sub

    ''' <summary>
    ''' First part of the composite key; it reads and writes _ET, so setting ROOT_PARENT_ID to 5
    ''' also makes ET 5.
    ''' </summary>
    <EntityKey(1)> Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _ET
        End Get
        Set(value As Decimal)
            _ET = value
        End Set
    End Property

    ''' <summary>
    ''' Second part of the composite key, ordered after ROOT_PARENT_ID.
    ''' </summary>
    <EntityKey(2)> Public Property VERSION As Decimal
        Get
            Return _VERSION
        End Get
        Set(value As Decimal)
            _VERSION = value
        End Set
    End Property

    Public Property AU As Decimal Implements IAttributeEntity.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntity.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntity.AUSEQ
    ''' <summary>
    ''' Initializers run before the constructor body, when _VALUE_COMPUTED is still Nothing, so this
    ''' starts as Nothing.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String = VALUE_COMPUTED

    <Obsolete>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            ' Both fields take the same value, so the private copy follows every set.
            _VALUE_COMPUTED = value
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    <Obsolete>
    Public Property VALUE_MAIN As String
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_MAIN = value
        End Set
    End Property

    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the DELETED description, any later assignment is ignored, so a
            ' deleted row stays deleted; while mWHAT is Nothing, VB compares it as an empty string
            ' and the first value is accepted.
            If mWHAT <> Common.Enums.What.DELETED.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Private Property mWHAT As String

    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    ''' <summary>
    ''' History is recorded by default until a caller turns it off for this row.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' The row is its own auditable record.
            Return Me
        End Get
    End Property

    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
    Public Overridable Property RndvEt As RndvEt
    Public Overridable Property RndvEtAuLang As ICollection(Of RndvEtAuLang)

    Public Overrides Function ToString() As String
        ' The text form comes from the function held by RnDConnection, not from the fields here.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' Same layout as RndvEtAu, for RndvScht rows; SCHT and ROOT_PARENT_ID share _SCHT.
''' </summary>
<HistoryTable(GetType(RndvSchtHs))>
<HistoryDetails(GetType(RndvSchtAuHsDetails))>
Public Class RndvSchtAu
    Inherits BaseEntity
    Implements IHasAttributeEntity(Of RndvAu)
    Implements Common.History.IAuditable
    Implements IAttributeEntity, IHasAuditableEntity, IHasLocalizableValue

    Private _SCHT As Decimal
    Public Property SCHT As Decimal
        Get
            Return _SCHT
        End Get
        Set(value As Decimal)
            _SCHT = value
        End Set
    End Property
    Private _VERSION As Decimal
    Private _VALUE_COMPUTED As String
    Private _VALUE_MAIN As String

    Public Sub New()
        Me.RndvSchtAuLang = New HashSet(Of RndvSchtAuLang)
    End Sub

    Public Property VALUE As String Implements IAttributeEntity.VALUE, IHasLocalizableValue.VALUE
        Get
            Return VALUE_MAIN
        End Get
        Set(value As String)
            ' Same blank-to-Nothing rule as RndvEtAu.VALUE.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            VALUE_MAIN = value
        End Set
    End Property

    ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            If RndvAu IsNot Nothing Then
                Return RndvAu.FORMAT
            End If

            Return String.Empty
        End Get
    End Property

    <IgnoreSerialization>
    Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a new list on each read; changes to it do not reach RndvSchtAuLang.
            Return Me.RndvSchtAuLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' The entity must be a RndvSchtAuLang for the add to succeed; Nothing is skipped.
        If aLangEntity IsNot Nothing Then
            RndvSchtAuLang.Add(aLangEntity)
        End If
    End Sub

    ''' <summary>
    ''' First key part; setting it to 7 also sets SCHT to 7.
    ''' </summary>
    <EntityKey(1)> Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _SCHT
        End Get
        Set(value As Decimal)
            _SCHT = value
        End Set
    End Property

    <EntityKey(2)> Public Property VERSION As Decimal
        Get
            Return _VERSION
        End Get
        Set(value As Decimal)
            _VERSION = value
        End Set
    End Property

    Public Property AU As Decimal Implements IAttributeEntity.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntity.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntity.AUSEQ
    ''' <summary>
    ''' Starts as Nothing for the same reason as in RndvEtAu.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String = VALUE_COMPUTED

    <Obsolete>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_COMPUTED = value
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    <Obsolete>
    Public Property VALUE_MAIN As String
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_MAIN = value
        End Set
    End Property

    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' A DELETED marker is final, as in RndvEtAu.WHAT.
            If mWHAT <> Common.Enums.What.DELETED.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Private Property mWHAT As String
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
    Public Overridable Property RndvScht As RndvScht
    Public Overridable Property RndvSchtAuLang As ICollection(Of RndvSchtAuLang)

    Public Overrides Function ToString() As String
        ' ToString delegates to RnDConnection.GetStringFunction, as RndvEtAu does.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
