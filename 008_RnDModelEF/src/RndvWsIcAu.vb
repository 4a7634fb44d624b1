Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Common.MetaData
<HistoryTable(GetType(RndvWsIcHs))>
<HistoryDetails(GetType(RndvWsIcAuHsDetails))>
Partial Public Class RndvWsIcAu
    Inherits BaseEntity
    Implements IHasAttributeEntity(Of RndvAu)
    Implements IHasAuditableEntity
    Implements IAuditable
    Implements IEntityWithComment, IEventRules, IHasLocalizableValue, IAttributeEntity,
               IHasOverridableLanguageEntity,
               IHasParentLanguageEntity

#Region "Constructors"

    ''' <summary>
    ''' Copies the computed value into the cache before any load; the VALUE_COMPUTED setter keeps
    ''' both aligned from then on.
    ''' </summary>
    Public Sub New()
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        ' New instances record history unless this is later set to False.
        EnableHistory = True
        ' Initialised so AttachLanguageEntity can add to it at once.
        RndvWsIcAuLang = New HashSet(Of RndvWsIcAuLang)()
    End Sub

#End Region

#Region "History"

    ''' <summary>
    ''' Get il valore comentato
    '''This is the piece of information that allows you to check if the change was successful.
    ''' the WHY is the comment field that you fill in when changing the value of a data field.
    ''' This text remains stored in the relative copy of the record in the history table.
    ''' </summary>
    Public Property WHY As String Implements IEntityWithComment.WHY
#End Region

#Region "Language"

    ''' <summary>
    ''' Localized fallback is taken from the parent attribute RndvAu, which must be loaded.
    ''' </summary>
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
            ' Stored per runtime type name. The dictionary is rebuilt on each call but discarded
            ' once an entry exists. Each language VALUE falls back to the parent's DEFAULT_VALUE.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name,
                New Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) From
                {
                    {GetType(RndvWsIcAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}
                })
        End Get
    End Property

    ''' <summary>
    ''' Holds what VALUE returns while a language delegate is attached.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String

    Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' When the delegate handles writes, VALUE_MAIN is not updated, so the cached copy is
            ' the current value.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            End If
            Return VALUE_MAIN
        End Get
        Set(value As String)
            ' Blank strings become Nothing before either write path.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Looked up by class name; Single fails if the cached properties hold no VALUE or
                ' more than one.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvWsIcAu)).Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            ' Updated in both branches so reading VALUE reflects the last assignment.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property
    ''' <summary>è la mappa del formato uno diverso per ogni W</summary>
    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            ' Returns String.Empty when RndvAu is not loaded.
            If RndvAu IsNot Nothing Then
                Return RndvAu.FORMAT
            End If
            Return String.Empty
        End Get
    End Property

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
    ''' <summary>
    ''' A copy; changes to this list are not saved to RndvWsIcAuLang.
    ''' </summary>
    Friend ReadOnly Property LanguageView As Generic.ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvWsIcAuLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' Skips Nothing; other language entity types fail the DirectCast.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity)
        If aLangEntity Is Nothing Then Exit Sub
        RndvWsIcAuLang.Add(DirectCast(aLangEntity, RndvWsIcAuLang))
    End Sub

    Private Sub IHasLanguageEntity_AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        AttachLanguageEntity(aLangEntity)
    End Sub

#End Region

#Region "Composite PK"

    Public Property WS As Decimal
    ''' <summary>
    ''' Key part 1 of 3, backed by _WS; with IC and ICNODE it identifies one item node's attribute.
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

    <EntityKey(2)>
    Public Property IC As Decimal

    <EntityKey(3)>
    Public Property ICNODE As Decimal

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
            ' Setting the computed value also refreshes what VALUE returns while a delegate is
            ' set.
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
            ' Does not touch the cache, so with a delegate attached VALUE keeps returning the
            ' cached value.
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
            ' After WHAT equals the RndvAuLng description, it can no longer be changed.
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

    ''' <summary>
    ''' Auditing is done on this same instance.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#Region "Navigation Proprerty"

    Public Overridable Property RndvWsIc As RndvWsIc

    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

    Public Overridable Property RndvWsIcAuLang As Generic.ICollection(Of RndvWsIcAuLang)

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
