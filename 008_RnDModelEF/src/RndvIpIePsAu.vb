' Holds one attribute value attached to a RndvIpIePs row, identified by the parent's key fields
' plus AU and AUSEQ, and exposes it through the attribute, localizable-value and auditing
' interfaces. VALUE reads the stored main value or, once a language delegate is installed, a
' private working copy that follows VALUE_COMPUTED. Writes go through the delegate when present
' and otherwise to VALUE_MAIN. The format comes from the linked RndvAu, and IP is also reachable
' under the name ROOT_PARENT_ID. WHAT, TR_SEQ and EV_SEQ feed the history types named in the class
' attributes.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Runtime.CompilerServices
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Helpers
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

<Attributes.HistoryTable(GetType(RndvIpHs))>
<Attributes.HistoryDetails(GetType(RndvIpIePsAuHsDetails))>
Partial Public Class RndvIpIePsAu
    Inherits BaseEntity
    Implements IHasAttributeEntity(Of RndvAu)
    Implements Common.History.IAuditable
    Implements IHasLanguageEntity
    Implements IHasLocalizableValue
    Implements IAttributeEntity
    Implements IHasAuditableEntity
    ''' <summary>
    ''' Language children start as an empty set so they can be attached before any are loaded.
    ''' </summary>
    Sub New()
        Me.RndvIpIePsAuLang = New HashSet(Of RndvIpIePsAuLang)
    End Sub

    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' This starts as Nothing because the computed field is still empty when the initializer runs,
    ''' and it is refreshed whenever VALUE_COMPUTED or VALUE is assigned.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String = Me.VALUE_COMPUTED
    Public Property VALUE As String Implements IHasLocalizableValue.Value, IAttributeEntityWithoutRootId.VALUE
        Get
            ' With a delegate present, reads come from the working copy rather than
            ' VALUE_COMPUTED, so a value just written is visible at once.
            If DirectCast(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            End If
            Return VALUE_MAIN
        End Get
        Set(value As String)
            ' Blank or whitespace-only input becomes Nothing.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If DirectCast(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The VALUE metadata is found by name for this entity, and Single throws if it is
                ' absent or duplicated.
                DirectCast(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvIpIePsAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                Me.VALUE_MAIN = value
            End If
            ' Only the working copy changes here. For example, setting "12.5" with a delegate
            ' installed leaves VALUE_COMPUTED as it was loaded, while VALUE returns "12.5".
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property
    Private ReadOnly Property IEntityWithFormat_Format As String Implements IEntityWithFormat.Format
        Get
            ' Without a linked attribute definition the format is the empty string.
            If Me.RndvAu IsNot Nothing Then Return Me.RndvAu.FORMAT
            Return String.Empty
        End Get
    End Property

    Public Property AddLanguageInstanceDelegate As AddLanguageInstance
    <IgnoreSerialization()>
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
            ' Returns a new list, so changes to it do not reach RndvIpIePsAuLang.
            Return RndvIpIePsAuLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property
    Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored.
        If aLangEntity IsNot Nothing Then
            RndvIpIePsAuLang.Add(aLangEntity)
        End If
    End Sub
    Public Property IP As Decimal
    ''' <summary>
    ''' ROOT_PARENT_ID reads and writes IP's backing field, so the two are one value, and the key
    ''' mark sits on this alias rather than on IP.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _IP
        End Get
        Set(value As Decimal)
            _IP = value
        End Set
    End Property
    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal
    <Attributes.EntityKey(3)>
    Public Property IE As Decimal
    ''' <summary>
    ''' IE_VERSION and AU_VERSION carry no key mark, and unlike the parent row there are no PR or
    ''' PR_VERSION fields.
    ''' </summary>
    Public Property IE_VERSION As Decimal
    <Attributes.EntityKey(5)>
    Public Property IE_SEQ As Decimal
    ''' <summary>
    ''' PR_SEQ is key position 6 here; position 4 carries no mark.
    ''' </summary>
    <Attributes.EntityKey(6)>
    Public Property PR_SEQ As Decimal
    <Attributes.EntityKey(7)>
    Public Property AU As Decimal Implements IAttributeEntity.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
    <Attributes.EntityKey(8)>
    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ
    Private _VALUE_COMPUTED As String
    <Obsolete>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_COMPUTED = value
            ' The working copy is kept in step so that VALUE returns the computed value on the
            ' delegate path.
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

    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Set(value As String)
            ' Once the stored value equals the REMOVED description, later assignments are ignored,
            ' so a removal mark cannot be overwritten.
            If mWHAT <> Common.Enums.What.REMOVED.GetDescription Then
                Me.mWHAT = value
            End If
        End Set
        Get
            Return Me.mWHAT
        End Get
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

    ''' <summary>
    ''' This linked attribute definition supplies the value's format.
    ''' </summary>
    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

    Public Overridable Property RndvIpIePs As RndvIpIePs

    Public Overridable Property RndvIpIePsAuLang As ICollection(Of RndvIpIePsAuLang)


    Public Overridable Property RndvIp As RndvIp

    Public Overrides Function ToString() As String
        ' The text form comes from the connection-level string function.
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
