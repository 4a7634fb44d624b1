' Holds one attribute value for an RndvPlt record, keyed by ROOT_PARENT_ID plus VERSION and linked
' to its attribute definition in RndvAu. VALUE picks its storage on every call: when a language
' delegate has been assigned, writes go through that delegate and reads come from a private cache;
' otherwise VALUE_MAIN is used directly. Localized rows sit in RndvPltAuLang. The filtering parent
' and the value format are both taken from RndvAu. The object also carries its own audit fields,
' with history on from construction.
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Common
Imports RnD.Common.MetaData
Imports RnD.Common.History

<HistoryTable(GetType(RndvPltHs))>
<HistoryDetails(GetType(RndvPltAuHsDetails))>
Public Class RndvPltAu
    Inherits BaseEntity
    Implements IAuditable
    Implements IHasAttributeEntity(Of RndvAu)
    Implements IFilterableEntity
    Implements IHasLocalizableValue
    Implements IAttributeEntity
    Implements IHasAuditableEntity
    Public Sub New()
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
        Me.RndvPltAuLang = New HashSet(Of RndvPltAuLang)
    End Sub

    Private ReadOnly Property ConfigurationalEntityValue As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            Return Me.RndvAu
        End Get
    End Property
    ''' <summary>
    ''' Cache that VALUE reads in delegate mode. Both the VALUE setter and the VALUE_COMPUTED setter
    ''' write it, so it holds whichever was assigned last.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String
    Public Shadows Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            Return If(UpdateLanguageInstanceDelegate IsNot Nothing, VALUE_COMPUTED_TEMP, Me.VALUE_MAIN)
        End Get
        Set(value As String)
            ' Blank input is stored as Nothing, so "  " and "" both become Nothing before either
            ' branch runs.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless exactly one localizable property named "VALUE" is
                ' registered for "RndvPltAu". The entity name here must stay in step with this
                ' class.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvPltAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            ' Runs in both branches, so a later read in delegate mode returns the value just set
            ' even though VALUE_MAIN was not written.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property
    Private ReadOnly Property IEntityWithFormat_Format As String Implements IEntityWithFormat.Format
        Get
            ' When RndvAu is not loaded, the format is String.Empty rather than Nothing.
            If Me.RndvAu IsNot Nothing Then Return Me.RndvAu.FORMAT
            Return String.Empty
        End Get
    End Property
    <IgnoreSerialization> Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Builds a new list on each call, so adding to the result does not change
            ' RndvPltAuLang.
            Return Me.RndvPltAuLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property
    Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            ' Nothing is silently ignored. The ILanguageEntity is narrowed to RndvPltAuLang at run
            ' time, so any other implementation fails with a cast error. While the collection is
            ' still the constructor's HashSet, adding the same row twice leaves one entry.
            Me.RndvPltAuLang.Add(aLangEntity)
        End If
    End Sub

    ' The PT key column; ROOT_PARENT_ID is the same value under the attribute interface name.
    Public Property PT As Decimal
        Get
            Return ROOT_PARENT_ID
        End Get
        Set(value As Decimal)
            ROOT_PARENT_ID = value
        End Set
    End Property
    ''' <summary>
    ''' Key order is ROOT_PARENT_ID first, then VERSION. PT reads and writes the same backing value.
    ''' </summary>
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
    <EntityKey(2)>
    Public Property VERSION As Decimal

    Public Property AU As Decimal Implements IAttributeEntityBase.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ
    Private _VALUE_COMPUTED As String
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
    Private _VALUE_MAIN As String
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
    ''' <summary>
    ''' mWHAT starts as Nothing, which VB string comparison treats as "", so the first assignment
    ''' always takes effect.
    ''' </summary>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' After WHAT holds the ObjectCreated description, further assignments have no effect.
            If mWHAT <> Global.RnD.Common.Enums.What.ObjectCreated.GetDescription() Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The entity acts as its own audit record.
    ''' </summary>
    ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvPlt As RndvPlt
    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
    Public Overridable Property RndvPltAuLang As ICollection(Of RndvPltAuLang)
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
