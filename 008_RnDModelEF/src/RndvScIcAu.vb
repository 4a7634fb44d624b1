' Represents one attribute value of a node identified by SC, IC and ICNODE (entity keys 1 to 3),
' linked to its RndvAu definition and to per-language rows in RndvScIcAuLang. VALUE has two modes.
' When AddLanguageInstanceDelegate is unset, reads and writes go to VALUE_MAIN. When it is set,
' writes are handed to that delegate and reads come from VALUE_COMPUTED_TEMP. VALUE_COMPUTED_TEMP
' is refreshed by the constructor, by every VALUE write and by the VALUE_COMPUTED setter, so both
' modes can answer reads. Audit fields feed the history types named in the attributes, and
' EnableHistory starts as True.
Imports RnD.Common.Enums

<Attributes.HistoryTable(GetType(RndvScIcHs))>
<Attributes.HistoryDetails(GetType(RndvScIcAuHsDetails))>
Public Class RndvScIcAu
    Inherits BaseEntity
    Implements IHasAttributeEntity(Of RndvAu)
    Implements Common.Interfaces.IEntityWithComment
    Implements Common.Interfaces.IEventRules
    Implements Common.Interfaces.IHasLocalizableValue
    Implements Common.Interfaces.IAttributeEntity
    Implements Common.Interfaces.IHasOverridableLanguageEntity
    Implements Common.Interfaces.IHasParentLanguageEntity
    Implements Common.IEntity
    Implements Common.History.IAuditable
    Implements Common.Interfaces.IHasAuditableEntity
    Public Sub New()
        ' Copies whatever VALUE_COMPUTED holds at construction, so VALUE has a fallback in
        ' delegate mode before any assignment.
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
        RndvScIcAuLang = New HashSet(Of RndvScIcAuLang)
    End Sub
    Public Property WHY As String Implements Common.Interfaces.IEntityWithComment.WHY


    ''' <summary>
    ''' Exposes the RndvAu definition as the parent language entity, which may be Nothing until the
    ''' navigation is loaded.
    ''' </summary>
    Private ReadOnly Property ParentView As Common.Interfaces.IHasLanguageEntity Implements Common.Interfaces.IHasParentLanguageEntity.ParentView
        Get
            Return RndvAu
        End Get
    End Property
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements Common.Interfaces.IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' The map is cached per type name by the first call. It links this entity's language
            ' VALUE to the parent definition's DEFAULT_VALUE, presumably so a missing translation
            ' can resolve to the default.
            Return Common.MetaData.LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name,
                                   New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From
                                   {{GetType(RndvScIcAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}})
        End Get
    End Property
    Private Property VALUE_COMPUTED_TEMP As String
    Friend Property OverridableParentView As Common.Interfaces.IHasLanguageEntity Implements Common.Interfaces.IHasOverridableLanguageEntity.OverridableParentView
    Public Property VALUE As String Implements Common.Interfaces.IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' In delegate mode VALUE_MAIN is not updated by the setter, so the last assigned or
            ' computed value is returned instead.
            If _AddLanguageInstanceDelegate IsNot Nothing Then Return VALUE_COMPUTED_TEMP
            Return VALUE_MAIN
        End Get
        Set(value As String)
            ' Blank input is stored as Nothing. For example, "  " becomes Nothing, and a later
            ' read returns Nothing rather than spaces.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            ' The delegate receives the PropertyInfo of VALUE from the cached localizable-property
            ' list, the new value and this entity. Single requires exactly one property named
            ' VALUE in that list.
            If _AddLanguageInstanceDelegate IsNot Nothing Then
                _AddLanguageInstanceDelegate( _
                    Common.MetaData.LanguageMetadataCache.LocalizableProperties(NameOf(RndvScIcAu)). _
                    Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            ' Runs in both branches. After setting "abc" with a delegate attached, VALUE_MAIN
            ' keeps its old content while VALUE reads "abc".
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private ReadOnly Property Format As String Implements Common.Interfaces.IEntityWithFormat.Format
        Get
            ' Returns an empty string rather than failing when the definition is not loaded.
            Return If(RndvAu Is Nothing, String.Empty, RndvAu.FORMAT)
        End Get
    End Property
    <Attributes.IgnoreSerialization>
    Public Property AddLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance Implements Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate
    Friend ReadOnly Property LanguageView As ICollection(Of Common.Interfaces.ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Builds a new list on each call, so adding to the result does not change
            ' RndvScIcAuLang. Use AttachLanguageEntity instead.
            Return RndvScIcAuLang.Cast(Of Common.Interfaces.ILanguageEntity).ToList
        End Get
    End Property
    ''' <summary>
    ''' A Nothing argument is ignored. Otherwise the argument is converted to RndvScIcAuLang on
    ''' insertion, so it must be of that type.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity Is Nothing Then Exit Sub
        RndvScIcAuLang.Add(aLangEntity)

    End Sub
    Public Property SC As Decimal
    ''' <summary>
    ''' ROOT_PARENT_ID reads and writes _SC, the backing field of the SC auto-property. The two
    ''' names are the same stored value and the first key part.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements Common.Interfaces.IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _SC
        End Get
        Set(value As Decimal)
            _SC = value
        End Set
    End Property
    Private _IC As Decimal
    <Attributes.EntityKey(2)>
    Public Property IC As Decimal
        Get
            Return _IC
        End Get
        Set(value As Decimal)
            _IC = value
        End Set
    End Property
    Private _ICNODE As Decimal
    <Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal
        Get
            Return _ICNODE
        End Get
        Set(value As Decimal)
            _ICNODE = value
        End Set
    End Property


    Public Property AU As Decimal Implements IAttributeEntityBase.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ
    Private _VALUE_COMPUTED As String
    <Obsolete>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            ' Keeps VALUE_COMPUTED_TEMP in step whenever VALUE_COMPUTED is assigned, so
            ' delegate-mode reads of VALUE return the loaded computed value.
            _VALUE_COMPUTED = value
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property
    Private _VALUE_MAIN As String
    <Obsolete>
    Public Property VALUE_MAIN As String
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(ByVal value As String)
            _VALUE_MAIN = value
        End Set
    End Property


    Private Property mWHAT As String
    ''' <summary>
    ''' Once WHAT holds the PROPERTY_VALUE description, later assignments are dropped, so that
    ''' marker cannot be overwritten by other actions on the same instance.
    ''' </summary>
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            'As this field is calculated on the fly there is no need to change it or validate it
            'on the other hand must me set for every action so that EventRule can be triggered so
            'to optimize performance do not make unnecessary assignments
            If mWHAT <> Common.Enums.What.PROPERTY_VALUE.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property


    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ


    Public Property EnableHistory As Boolean Implements Common.History.IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvScIc As RndvScIc

    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
    Public Overridable Property RndvScIcAuLang As ICollection(Of RndvScIcAuLang)
    ''' <summary>
    ''' Text formatting is delegated entirely to RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
