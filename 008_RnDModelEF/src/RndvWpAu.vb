' Represents one attribute value of a work package, keyed by WP (exposed again as ROOT_PARENT_ID)
' and by AU, AU_VERSION and AUSEQ, with a comment, audit fields and per-language child rows. VALUE
' writes either straight to VALUE_MAIN or, once UpdateLanguageInstanceDelegate is attached,
' through that delegate. In both modes VALUE keeps VALUE_COMPUTED_TEMP up to date, and in delegate
' mode reads come from that cache. The delegate should be attached before VALUE is assigned if the
' write is meant to reach a language instance. History is switched on in the constructor.
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Common

<HistoryTable(GetType(RndvWpHs))>
<HistoryDetails(GetType(RndvWpAuHsDetails))>
Partial Public Class RndvWpAu
    Inherits BaseEntity
    Implements IHasAttributeEntity(Of RndvAu)
    Implements IEntityWithComment
    Implements IHasLocalizableValue
    Implements IAttributeEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity

    Public Sub New()
        ' Seeds the cache from VALUE_COMPUTED. The VALUE_COMPUTED setter keeps the two in step
        ' whenever it is assigned later.
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        Me.EnableHistory = True
        ' Creates the child set up front, so AttachLanguageEntity and LanguageView work on a new
        ' entity without a null check.
        RndvWpAuLang = New HashSet(Of RndvWpAuLang)
    End Sub

#Region "Comment Properties"
    ''' <summary>
    ''' Contains a comment describing the reason of the attrivute value
    ''' </summary>
    ''' <returns></returns>
    Public Property WHY As String Implements IEntityWithComment.WHY

#End Region

#Region "VALUE Properties"
    'Contains temporary VALUE convert to native type (used when local database contains localized values)
    Private Property VALUE_COMPUTED_TEMP As String

    ''' <summary>
    ''' Work package attribute value
    ''' </summary>
    <KeepOriginalDataAfterEdit>
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' In delegate mode VALUE_MAIN is not written by the setter, so the cached value is
            ' returned instead.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            Else
                Return VALUE_MAIN
            End If
        End Get
        Set(value As String)
            ' Empty or whitespace-only input is stored as Nothing. For example, "  " becomes
            ' Nothing in both branches below.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless the metadata for "RndvWpAu" has exactly one localizable
                ' property named "VALUE".
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWpAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            ' Runs in both branches, so a delegate attached later still reads back the last
            ' assigned value.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property
#End Region

#Region "Attribute Formatting"
    ''' <summary>
    ''' returns formatting rules defined in parent audit
    ''' </summary>
    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            ' Gives an empty string when the parent attribute is not loaded.
            Return If(Me.RndvAu IsNot Nothing, Me.RndvAu.FORMAT, String.Empty)
        End Get
    End Property
#End Region

#Region "Language entity Properties"
    ''' <summary>
    ''' Delegate to attache language instance
    ''' </summary>
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Collection of RndvWpAuLang defined for given work package attribute value (used only for multilingual WPs)
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Builds a new list on each call, so adding to the result does not change
            ' RndvWpAuLang. Use AttachLanguageEntity instead.
            Return RndvWpAuLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is ignored. An entity of any other type makes DirectCast throw
        ' InvalidCastException.
        If aLangEntity IsNot Nothing Then
            RndvWpAuLang.Add(DirectCast(aLangEntity, RndvWpAuLang))
        End If
    End Sub
#End Region

#Region "Normal Properties"
    Public Property WP As Decimal
    ''' <summary>
    ''' ROOT_PARENT_ID reads and writes WP itself, so the key and WP can never differ.
    ''' </summary>
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return WP
        End Get
        Set(value As Decimal)
            WP = value
        End Set
    End Property

    Public Property AU As Decimal Implements IAttributeEntityBase.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntity.AUSEQ
#End Region

#Region "Old Properties"
    Private _VALUE_COMPUTED As String
    ''' <summary>
    ''' Work package attribute value as string
    ''' </summary>
    <Obsolete> Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            ' Keeps the cache used by VALUE in step with this value.
            _VALUE_COMPUTED = value
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private _VALUE_MAIN As String
    ''' <summary>
    ''' Work package attribute value in proper (native) data format
    ''' </summary>
    <Obsolete> Public Property VALUE_MAIN As String
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_MAIN = value
        End Set
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' Item about which is the work package
    ''' </summary>
    ''' <returns></returns>
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT equals the Topic description, later assignments are ignored. For example,
            ' after WHAT is set to that description, setting "X" leaves it unchanged. Before that,
            ' Nothing compares as an empty string, so the first assignment is accepted.
            If mWHAT <> Global.RnD.Common.Enums.What.Topic.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity is its own auditable entity.
            Return Me
        End Get
    End Property
#End Region

#Region "Parent entities"

    Public Overridable Property RndvWp As RndvWp

    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
#End Region

#Region "Child entities"
    ''' <summary>
    ''' Collection of RndvWpAuLang defined for given work package attribute value (used only for multilingual WPs)
    ''' </summary>
    Public Overridable Property RndvWpAuLang As ICollection(Of RndvWpAuLang)

#End Region

#Region "Methods"
    Public Overrides Function ToString() As String
        ' The text is produced by RnDConnection.GetStringFunction for this instance.
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region

End Class
