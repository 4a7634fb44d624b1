' Entity for an attribute value, keyed by LC and VERSION, whose VALUE text can be localized and
' whose changes feed an audit trail. Reads and writes of VALUE switch on whether a language
' delegate has been attached: with one, writes go through the delegate and reads come from a
' cached copy; without one, VALUE maps onto VALUE_MAIN. VALUE_COMPUTED_TEMP is the cache shared by
' the VALUE getter and setter and by the VALUE_COMPUTED setter. History tracking is switched on at
' construction, and the class attributes name the history table and details types.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity.ModelConfiguration
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvLcHs))>
<HistoryDetails(GetType(RndvLcAuHsDetails))>
Public Class RndvLcAu
    Inherits BaseEntity
    Implements IHasLocalizableValue
    Implements IAttributeEntityWithoutRootId
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity

    Private _VALUE_COMPUTED As String
    Private _VALUE_MAIN As String

    Sub New()
        Me.VALUE_COMPUTED_TEMP = Me.VALUE_COMPUTED
        Me.EnableHistory = True
        ' The collection is created here so that LanguageView and AttachLanguageEntity never see a
        ' null collection on a new instance.
        RndvLcAuLang = New HashSet(Of RndvLcAuLang)
    End Sub
    Private Property VALUE_COMPUTED_TEMP As String
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' In delegate mode the main column is bypassed, so the last value written (or loaded
            ' into VALUE_COMPUTED) is returned instead.
            If Me.AddLanguageInstanceDelegate IsNot Nothing Then
                Return Me.VALUE_COMPUTED_TEMP
            Else
                Return Me.VALUE_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input is stored as Nothing, so "   " and "" both clear the value.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If Me.AddLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws if the metadata cache lists zero, or more than one, localizable
                ' "VALUE" property for "RndvLcAu".
                Me.AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvLcAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                Me.VALUE_MAIN = value
            End If
            ' Updated in both branches so a later read in delegate mode returns what was just set.
            Me.VALUE_COMPUTED_TEMP = value
        End Set
    End Property
    ''' <summary>
    ''' The format comes from the parent RndvAu; it is empty when that navigation property is not
    ''' loaded.
    ''' </summary>
    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            If Me.RndvAu IsNot Nothing Then
                Return Me.RndvAu.FORMAT
            Else
                Return String.Empty
            End If
        End Get
    End Property

    <IgnoreSerialization> Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As System.Collections.Generic.ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a new list, so adding to it does not change RndvLcAuLang.
            Return RndvLcAuLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A null entity is ignored rather than added.
        If aLangEntity IsNot Nothing Then
            RndvLcAuLang.Add(aLangEntity)
        End If
    End Sub

    ''' <summary>
    ''' Composite key order: LC first, VERSION second.
    ''' </summary>
    <EntityKey(1)>
    Public Property LC As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    Public Property AU As Decimal Implements IAttributeEntityBase.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ
    <Obsolete>
    Public Property VALUE_COMPUTED As String
        Protected Set(value As String)
            Me._VALUE_COMPUTED = value
            ' Keeps the cache in step so the VALUE getter in delegate mode shows the loaded
            ' computed value.
            VALUE_COMPUTED_TEMP = value
        End Set
        Get
            Return Me._VALUE_COMPUTED
        End Get
    End Property
    <Obsolete>
    Public Property VALUE_MAIN As String
        Protected Set(value As String)
            Me._VALUE_MAIN = value
        End Set
        Get
            Return Me._VALUE_MAIN
        End Get
    End Property
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the E3TI_Comments description it becomes fixed and later assignments
            ' are ignored.
            If mWHAT <> Global.RnD.Common.Enums.What.E3TI_Comments.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The entity acts as its own auditable record.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    ''' <summary>
    ''' Gets or sets the rndvau.
    ''' </summary>
    Public Overridable Property RndvAu As RndvAu

    ''' <summary>
    ''' Gets or sets the rndvlcaulang.
    ''' </summary>
    Public Overridable Property RndvLcAuLang As ICollection(Of RndvLcAuLang)

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
