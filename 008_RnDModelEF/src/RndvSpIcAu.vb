' Entity storing a string value keyed by ROOT_PARENT_ID (which shares storage with SP),
' SP_VERSION, IC and ICNODE, with audit fields and navigation to RndvAu, RndvSpIc and its
' RndvSpIcAuLang rows. VALUE writes go straight to VALUE_MAIN, or through
' UpdateLanguageInstanceDelegate when one is attached. VALUE_COMPUTED_TEMP keeps the last value so
' reads through the delegate path match what was written. Language lookups fall back to RndvAu,
' whose DEFAULT_VALUE is paired with VALUE in a mapping cached per type name. The delegate must be
' attached before VALUE is assigned, or the write lands in VALUE_MAIN.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
<HistoryTable(GetType(RndvSpIcHs))>
<HistoryDetails(GetType(RndvSpIcAuHsDetails))>
Partial Public Class RndvSpIcAu
    Inherits BaseEntity
    Implements IEventRules, IHasLocalizableValue, IAttributeEntity, _
               IEntity, IAuditable, IHasAuditableEntity,
               IHasOverridableLanguageEntity, IHasParentLanguageEntity
    Implements IHasAttributeEntity(Of RndvAu)

    ''' <summary>
    ''' Seeds the temp value from VALUE_COMPUTED and turns history on. It also creates the language
    ''' collection, so AttachLanguageEntity and LanguageView never meet Nothing.
    ''' </summary>
    Sub New()
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        Me.EnableHistory = True
        Me.RndvSpIcAuLang = New HashSet(Of RndvSpIcAuLang)
    End Sub

#Region " IHasLanguageEntity "

    ''' <summary>
    ''' Parent used by the language system for fallback. It is Nothing until RndvAu is loaded or
    ''' assigned.
    ''' </summary>
    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return Me.RndvAu
        End Get
    End Property

    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' Keyed by runtime type name, so whichever mapping is stored first for that name is
            ' the one every instance gets back.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name,
                                                                              New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From
                                                                                  {
                                                                                        {GetType(RndvSpIcAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}
                                                                                  })
        End Get
    End Property


    'Saved VALUE_COMPUTED
    Private Property VALUE_COMPUTED_TEMP As String

    ''' <summary>
    ''' Locally managed reference to the ParentView (if any).
    ''' This is used for the inherit & override functionality. 
    ''' </summary>
    ''' <remarks>This is distinct from the language system's ParentView (which in case of RndvAu & Overrides is determined by context</remarks>
    Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView


    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' Without a delegate this returns the stored main value. With one, it returns the
            ' value last written through the setter or VALUE_COMPUTED.
            Return If(UpdateLanguageInstanceDelegate Is Nothing, VALUE_MAIN, VALUE_COMPUTED_TEMP)
        End Get
        Set(value As String)
            ' Blank input is normalised, so "   " is stored and returned as Nothing.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless the cached property list for RndvSpIcAu has exactly one
                ' entry named VALUE.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvSpIcAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            ' Written on both paths, so the getter returns the new value whichever branch ran.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    'Only for TbFormat
    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            ' With no parent loaded, the format falls back to an empty string instead of failing.
            If RndvAu IsNot Nothing Then Return RndvAu.FORMAT
            Return String.Empty
        End Get
    End Property

    <IgnoreSerialization> Public Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Public name of the language delegate, set by callers that create a new value.
    ''' </summary>
    <IgnoreSerialization>
    Public Property AddLanguageInstanceDelegate As AddLanguageInstance
        Get
            ' Alias over UpdateLanguageInstanceDelegate; both names read and write the same
            ' storage.
            Return UpdateLanguageInstanceDelegate
        End Get
        Set(value As AddLanguageInstance)
            UpdateLanguageInstanceDelegate = value
        End Set
    End Property

    ''' <summary>
    ''' Local language collection view
    ''' </summary>    
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView

        Get
            ' ToList builds a new list, so adding to the returned collection does not change
            ' RndvSpIcAuLang; use AttachLanguageEntity for that.
            Return Me.RndvSpIcAuLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' A possible language entity to the nested collection
    ''' </summary>    
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is ignored. Any other type than RndvSpIcAuLang makes DirectCast throw
        ' InvalidCastException.
        If aLangEntity IsNot Nothing Then Me.RndvSpIcAuLang.Add(DirectCast(aLangEntity, RndvSpIcAuLang))
    End Sub

#End Region
#Region " EntityKey "
    Public Property SP As Decimal
    ''' <summary>
    ''' Reads and writes SP's backing field, so ROOT_PARENT_ID and SP are always the same number;
    ''' setting either one changes both.
    ''' </summary>
    <EntityKey(1)> Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _SP
        End Get
        Set(value As Decimal)
            _SP = value
        End Set
    End Property

    Private _SP_VERSION As Decimal
    <EntityKey(2)> Public Property SP_VERSION As Decimal
        Get
            Return _SP_VERSION
        End Get
        Set(value As Decimal)
            _SP_VERSION = value
        End Set
    End Property

    <EntityKey(3)> Public Property IC As Decimal
    <EntityKey(4)> Public Property ICNODE As Decimal

#End Region
    Public Property AU As Decimal Implements IAttributeEntityBase.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

    Private _VALUE_COMPUTED As String
    Private _VALUE_MAIN As String

    ''' <summary>
    ''' Use this to set the value not outside the model
    ''' </summary>
    <Obsolete>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_COMPUTED = value
            ' Keeps the temp in step, so a computed value loaded here is what VALUE returns once a
            ' delegate is attached.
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


    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the DerivedValue description, later assignments are ignored. For
            ' example, Nothing then the derived description then "X" leaves the derived
            ' description in place. Nothing compares unequal here, so the first assignment always
            ' succeeds.
            If mWHAT <> Global.RnD.Common.Enums.What.DerivedValue.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#Region " History "

    <IgnoreSerialization> Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The entity is its own audit record.
    ''' </summary>
    <IgnoreSerialization> Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "Navigation properties"

    ''' <summary>
    ''' Overridable so Entity Framework can override it, for example for lazy-loading proxies.
    ''' </summary>
    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

    Public Overridable Property RndvSpIcAuLang As ICollection(Of RndvSpIcAuLang)

    Public Overridable Property RndvSpIc As RndvSpIc

#End Region

    Public Overrides Function ToString() As String
        ' The text form comes from RnDConnection.GetStringFunction rather than from any field
        ' here.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
