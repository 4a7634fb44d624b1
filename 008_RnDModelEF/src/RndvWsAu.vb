' Defines an Entity Framework entity that stores one attribute value for a worksheet, together
' with audit fields and per-language rows. Reads and writes of VALUE go through a language
' delegate when one is set; otherwise they use VALUE_MAIN, and VALUE_COMPUTED_TEMP always caches
' the last value assigned. Lookups for language, filtering and format all resolve through the
' RndvAu navigation property. Translated rows are added to the RndvWsAuLang collection through
' AttachLanguageEntity, and the class attributes direct history copies to RndvWsHs and
' RndvWsAuHsDetails.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Common.MetaData
<ObjectType(ObjectType.WorksheetAttribute, 80)>
<HistoryTable(GetType(RndvWsHs))>
<HistoryDetails(GetType(RndvWsAuHsDetails))>
Partial Public Class RndvWsAu
    Inherits BaseEntity
    Implements IHasAttributeEntity(Of RndvAu)
    Implements IHasAuditableEntity
    Implements IAuditable
    Implements IEntityWithComment, IEventRules, IFilterableEntity, IUiSynchronizable, IHasLocalizableValue, IAttributeEntity

    Implements IHasOverridableLanguageEntity,
               IHasParentLanguageEntity

#Region "Constructors"

    Public Sub New()
        ' Seeds the cache from VALUE_COMPUTED so that VALUE read through a delegate starts from
        ' that value.
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
        ' The collection must exist before AttachLanguageEntity or LanguageView run, since both
        ' dereference it.
        RndvWsAuLang = New HashSet(Of RndvWsAuLang)()
    End Sub

#End Region

#Region "History"

    ''' <summary>
    ''' Get il valore comentato
    ''' </summary>
    Public Property WHY As String Implements IEntityWithComment.WHY

#End Region

#Region "Filter by Plus"

    ''' <summary>
    ''' Filtering rules are taken from the linked attribute, so this returns Nothing until RndvAu is
    ''' loaded.
    ''' </summary>
    Private ReadOnly Property ConfigurationalEntity As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            Return RndvAu
        End Get
    End Property

#End Region

#Region "Language"

    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return RndvAu
        End Get
    End Property

    ''' <summary>
    ''' Gets the attribute language map for localization.
    ''' </summary>
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' The cache is keyed by the runtime type name, and only the first mapping stored under
            ' that name is kept. It pairs the language row's VALUE with the parent attribute's
            ' DEFAULT_VALUE.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name,
                New Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) From
                {
                    {GetType(RndvWsAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}
                })
        End Get
    End Property

    Private Property VALUE_COMPUTED_TEMP As String

    Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

    ''' <summary>
    ''' The value comes from one of two sources, chosen by whether UpdateLanguageInstanceDelegate is
    ''' set.
    ''' </summary>
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' When a delegate is present, reads return the cached value instead of VALUE_MAIN.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            End If
            Return VALUE_MAIN
        End Get
        Set(value As String)
            ' Blank input such as "  " is normalised to Nothing before it is stored.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws if the metadata for RndvWsAu lists no property named VALUE or
                ' lists more than one.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvWsAu)).Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            ' The cache is updated in both branches, so a read under a delegate returns exactly
            ' what was last set.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property
    ''' <summary>è la mappa del formato uno diverso per ogni W</summary>
    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            If RndvAu IsNot Nothing Then
                Return RndvAu.FORMAT
            End If
            ' With no attribute loaded, the format falls back to an empty string rather than
            ' Nothing.
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Its backing field _AddLanguageInstanceDelegate is also used by
    ''' UpdateLanguageInstanceDelegate, so setting either property sets both.
    ''' </summary>
    Public Property AddLanguageInstanceDelegate As AddLanguageInstance
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set
            _AddLanguageInstanceDelegate = Value
        End Set
    End Property
    Friend ReadOnly Property LanguageView As Generic.ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' A new list is built on every call, so adding to it does not change RndvWsAuLang; use
            ' AttachLanguageEntity instead.
            Return RndvWsAuLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity)
        ' A Nothing entity is ignored silently.
        If aLangEntity Is Nothing Then Exit Sub
        ' DirectCast throws InvalidCastException for any language entity that is not a
        ' RndvWsAuLang.
        RndvWsAuLang.Add(DirectCast(aLangEntity, RndvWsAuLang))
    End Sub

    Private Sub IHasLanguageEntity_AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        AttachLanguageEntity(aLangEntity)
    End Sub

#End Region


#Region "Composite PK"

    Public Property WS As Decimal
    ''' <summary>
    ''' ROOT_PARENT_ID has no storage of its own: it reads and writes WS's backing field, so setting
    ''' either changes both.
    ''' </summary>
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _WS
        End Get
        Set(value As Decimal)
            _WS = value
        End Set
    End Property

#End Region

    Public Property AU As Decimal Implements IAttributeEntity.AU

    Public Property AU_VERSION As Decimal Implements IAttributeEntity.AU_VERSION

    Public Property AUSEQ As Decimal Implements IAttributeEntity.AUSEQ

#Region "Summary"
    Private _VALUE_COMPUTED As String
    ''' <summary>è un campo calcolato che contiene il valore dell'awu di primo livello</summary>
    <Obsolete> Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_COMPUTED = value
            ' Changing VALUE_COMPUTED also refreshes the cache used by VALUE under a delegate;
            ' VALUE_MAIN does not do this.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property
    Private _VALUE_MAIN As String
    ''' <summary> è un campo calcolato che contiene il valore originale dell'awu di primo livello</summary>
    <Obsolete> Public Property VALUE_MAIN As String
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_MAIN = value
        End Set
    End Property
#End Region

    ''' <summary>Che cosa: il puntatore a una tabella</summary>
    Private Property mWHAT As String

    ''' <summary>
    ''' Restituisce il Codice dell'Oggetto
    ''' </summary>
    ''' <value>
    ''' Al momento forziamolo perchè è un campo complesso che abbiam fatto sparire.
    ''' </value>
    ''' <returns>
    ''' Se non è impostato torna il descrittivo del Cosa.
    ''' </returns>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' After mWHAT equals the description of What.RndvAuLng, every later assignment is
            ' ignored, so that value cannot be replaced. Until then, each set is stored.
            If mWHAT = Global.RnD.Common.Enums.What.RndvAuLng.GetDescription Then Exit Property
            mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    ''' <summary>
    ''' Contatore che identifica RENDEVOUZ.TR
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    ''' <summary>
    ''' il numero progressivo di evento di quel modello di tabella 
    ''' </summary>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' Specifies if history should be active; default set to TRUE
    ''' </summary>
    ''' <remarks>Works in relation with EnableHistory Method</remarks>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity acts as its own auditable record.
            Return Me
        End Get
    End Property

#Region "Navigation Proprerty"
    Public Overridable Property RndvWs As RndvWs

    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

    Public Overridable Property RndvWsAuLang As Generic.ICollection(Of RndvWsAuLang)

#End Region

    Public Overrides Function ToString() As String
        ' Text output is produced entirely by RnDConnection.GetStringFunction.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
