' Represents one localizable attribute value of an entity, plus its language rows, audit fields
' and history mapping. Reading and writing VALUE works in one of two modes. With no language
' delegate set, VALUE reads and writes VALUE_MAIN. Once AddLanguageInstanceDelegate is assigned,
' writes go through that delegate instead, and reads return the last value kept in
' VALUE_COMPUTED_TEMP. Language data falls back to the parent RndvAu: this row's VALUE maps to the
' parent's DEFAULT_VALUE, and Format comes from the parent.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvEnHs))>
<HistoryDetails(GetType(RndvEnAuHsDetails))>
Partial Public Class RndvEnAu
    Inherits BaseEntity
    Implements IEventRules
    Implements IHasLocalizableValue
    Implements IAttributeEntity
    Implements IHasParentLanguageEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IHasAttributeEntity(Of RndvAu)

    ''' <summary>
    ''' Holds the last value assigned through VALUE or the VALUE_COMPUTED setter; VALUE returns it
    ''' while a language delegate is set.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String

    ''' <summary>
    ''' Each time VALUE is changed, it will be automatically assigned to VALUE_COMPUTED
    ''' It's better than manually setting on each VALUE change, this approach is easier to maintain
    ''' </summary>
    Public Sub New()
        ' Seeds the temp value from VALUE_COMPUTED; values assigned later through that setter also
        ' reach the temp value.
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        Me.EnableHistory = True
        ' Starts with an empty collection so AttachLanguageEntity and LanguageView work on a new
        ' entity.
        Me.RndvEnAuLang = New HashSet(Of RndvEnAuLang)()
    End Sub

        Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
            Get
                Return Me.RndvAu
            End Get
        End Property

        Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
            Get
                ' Maps this language row's VALUE to the parent RndvAuLang's DEFAULT_VALUE, cached
                ' by type name, so later calls get the first dictionary stored.
                Return Common.MetaData.LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From {{GetType(RndvEnAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}})
            End Get
        End Property

        Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
            Get
                ' In delegate mode VALUE_MAIN is not written, so the getter returns the temp value
                ' instead.
                If UpdateLanguageInstanceDelegate IsNot Nothing Then
                    Return VALUE_COMPUTED_TEMP
                End If
                Return VALUE_MAIN
            End Get
            Set(value As String)
                ' Blank input such as "  " is stored as Nothing on both paths.
                If String.IsNullOrWhiteSpace(value) Then
                    value = Nothing
                End If
                If UpdateLanguageInstanceDelegate IsNot Nothing Then
                    ' Looks up the VALUE PropertyInfo cached under "RndvEnAu"; Single throws
                    ' unless exactly one match exists.
                    UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties(NameOf(RndvEnAu)).Single(Function(x) x.Name = "VALUE"), value, Me)
                Else
                    VALUE_MAIN = value
                End If
                ' Updated on both paths so the getter in delegate mode returns the value just set.
                VALUE_COMPUTED_TEMP = value
            End Set
        End Property

        Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
            Get
                If Me.RndvAu IsNot Nothing Then
                    Return Me.RndvAu.FORMAT
                End If
                ' Without a loaded parent the format is an empty string.
                Return String.Empty
            End Get
        End Property

        Public Property AddLanguageInstanceDelegate As AddLanguageInstance
        ''' <summary>
        ''' Shares its backing field with AddLanguageInstanceDelegate, so setting either property
        ''' switches VALUE into delegate mode.
        ''' </summary>
        <IgnoreSerialization>
        Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
            Get
                Return _AddLanguageInstanceDelegate
            End Get
            Set(value As AddLanguageInstance)
                _AddLanguageInstanceDelegate = value
            End Set
        End Property

        Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
            Get
                ' Returns a new list, so adding to it leaves RndvEnAuLang unchanged; use
                ' AttachLanguageEntity instead.
                Return RndvEnAuLang.Cast(Of ILanguageEntity).ToList
            End Get
        End Property

        Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity

            ' Nothing is ignored; any other entity must convert to RndvEnAuLang to be added to the
            ' collection.
            If aLangEntity IsNot Nothing Then
                RndvEnAuLang.Add(aLangEntity)
            End If

        End Sub

        Public Property EN As Decimal
        ''' <summary>
        ''' Reads and writes EN's backing field, so ROOT_PARENT_ID and EN always hold the same key
        ''' value.
        ''' </summary>
        <EntityKey(1)>
        Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
            Get
                Return _EN
            End Get
            Set(ByVal Value As Decimal)
                _EN = Value
            End Set
        End Property

        Public Property AU As Decimal Implements IAttributeEntityBase.AU

        Public Property [AU_VERSION] As Decimal Implements IAttributeEntityBase.AU_VERSION

        Public Property [AUSEQ] As Decimal Implements Common.Interfaces.IAttributeEntity.AUSEQ

        Private _VALUE_COMPUTED As String
        <Obsolete>
        Public Property VALUE_COMPUTED As String
            Get
                Return _VALUE_COMPUTED
            End Get
            Protected Set(ByVal value As String)
            _VALUE_COMPUTED = value
            ' Keeps the temp value in step when VALUE_COMPUTED is assigned.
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
        Public Property WHAT As String Implements IAuditable.WHAT
            Get
                Return mWHAT
            End Get
            Set(value As String)
                ' Once WHAT equals the description of AtomicValue_namespace_set, later assignments
                ' are ignored; a first assignment from Nothing always succeeds.
                If mWHAT <> Global.RnD.Common.Enums.What.AtomicValue_namespace_set.GetDescription Then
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
            ' The entity audits itself, so its own WHAT, TR_SEQ and EV_SEQ are the audit fields.
            Return Me
        End Get
    End Property

        Public Overridable Property RndvEnAuLang As ICollection(Of RndvEnAuLang)

        Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu


    Public Overrides Function ToString() As String
        ' The text comes from RnDConnection.GetStringFunction rather than being built here.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
