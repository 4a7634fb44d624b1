' Holds one attribute value linked to an RndvUp and an RndvAu, identified by ROOT_PARENT_ID,
' VERSION and AUSEQ, and keeps its language rows in RndvUpAuLang. VALUE follows the localizable
' pattern of a delegate path or a main field. While a delegate is attached, it reads the private
' VALUE_COMPUTED_TEMP, which also follows every assignment to VALUE_COMPUTED. Format is taken from
' the linked RndvAu, and the WHAT rules and audit members match those of the other audited
' entities.
Imports RnD.Model.EF.Enums
Imports RnD.Common.Enums
Imports RnD.Common
Imports RnD.Model.EF.Attributes


<HistoryTable(GetType(RndvUpHs))>
<HistoryDetails(GetType(RndvUpAuHsDetails))>
Partial Public Class RndvUpAu
    Inherits BaseEntity
    Implements IHasAttributeEntity(Of RndvAu)
    Implements Common.Interfaces.IHasLocalizableValue, Common.Interfaces.IAttributeEntity, Common.IEntity, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity
    ''' <summary>
    ''' Copies whatever VALUE_COMPUTED holds at construction; later assignments to VALUE_COMPUTED
    ''' update the copy through that property's setter.
    ''' </summary>
    Public Sub New()
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
        Me.RndvUpAuLang = New HashSet(Of RndvUpAuLang)()
    End Sub

    ''' <summary>
    ''' Working copy that VALUE returns while a language delegate is attached; it is written by
    ''' VALUE's setter and by VALUE_COMPUTED's setter.
    ''' </summary>
    Private _VALUE_COMPUTED_TEMP As String
    Private Property VALUE_COMPUTED_TEMP As String
        Get
            Return _VALUE_COMPUTED_TEMP
        End Get
        Set(ByVal value As String)
            _VALUE_COMPUTED_TEMP = value
        End Set
    End Property
    <IgnoreTrack()>
    Public Property VALUE As String Implements Common.Interfaces.IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' Uses the temp copy when a delegate is attached and VALUE_MAIN otherwise.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            Else
                Return VALUE_MAIN
            End If
        End Get
        Set(ByVal value As String)
            ' Blank or whitespace-only input becomes Nothing before either path runs.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Metadata is looked up by the literal "VALUE"; Single throws if the cache has no
                ' such entry, or several, for RndvUpAu, and then nothing is stored.
                UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties(NameOf(RndvUpAu)).Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If

            ' Set on both paths so the getter shows the new value at once; VALUE_COMPUTED itself
            ' is not changed here.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private ReadOnly Property Format As String Implements Common.Interfaces.IEntityWithFormat.Format
        Get
            ' Returns an empty string when no RndvAu is linked.
            If RndvAu IsNot Nothing Then Return RndvAu.FORMAT
            Return String.Empty
        End Get
    End Property

    Public Property AddLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance
    <IgnoreSerialization()>
    Private Property UpdateLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance Implements Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(ByVal value As Common.Interfaces.AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property

    Friend ReadOnly Property LanguageView As ICollection(Of Common.Interfaces.ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvUpAuLang.Cast(Of Common.Interfaces.ILanguageEntity).ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(ByVal aLangEntity As Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            Me.RndvUpAuLang.Add(aLangEntity)
        End If
    End Sub


    ''' <summary>
    ''' ROOT_PARENT_ID reads and writes _UP, the backing field of this auto-property, so UP and
    ''' ROOT_PARENT_ID are the same value and form the first key part.
    ''' </summary>
    Public Property UP As Decimal
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements Common.Interfaces.IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _UP
        End Get
        Set(ByVal value As Decimal)
            _UP = value
        End Set
    End Property

    Private _VERSION As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
        Get
            Return _VERSION
        End Get
        Set(ByVal value As Decimal)
            _VERSION = value
        End Set
    End Property

    Public Property AU As Decimal Implements Common.Interfaces.IAttributeEntity.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
    ''' <summary>
    ''' Third key part after ROOT_PARENT_ID (1) and VERSION (2).
    ''' </summary>
    <EntityKey(8)>
    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ
    Private _VALUE_COMPUTED As String
    <Obsolete()>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _VALUE_COMPUTED = value
            ' Keeps the temp copy in step, so a value placed in VALUE_COMPUTED becomes what VALUE
            ' returns while a delegate is attached.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private _VALUE_MAIN As String
    <Obsolete()>
    Public Property VALUE_MAIN As String
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(ByVal value As String)
            ' Base value that VALUE reads and writes when no language delegate is attached.
            _VALUE_MAIN = value
        End Set
    End Property

    Private _mWHAT As String
    Private Property mWHAT As String
        Get
            Return _mWHAT
        End Get
        Set(ByVal value As String)
            _mWHAT = value
        End Set
    End Property
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once WHAT holds the description of What.PROTECTED, every later assignment is
            ' ignored.
            If mWHAT = Common.Enums.What.PROTECTED.GetDescription Then       ' What nicht mehr ändern, wenn vorher "Protected" (Rest)
                Exit Property
            End If
            mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements Common.History.IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' Returns this same object, which carries its own audit fields.
            Return Me
        End Get
    End Property

    Private _RndvUp As RndvUp
    Public Overridable Property RndvUp As RndvUp
        Get
            Return _RndvUp
        End Get
        Set(ByVal value As RndvUp)
            _RndvUp = value
        End Set
    End Property
    ''' <summary>
    ''' Source of the FORMAT value that Format returns.
    ''' </summary>
    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
    Private _RndvUpAuLang As ICollection(Of RndvUpAuLang)
    Public Overridable Property RndvUpAuLang As ICollection(Of RndvUpAuLang)
        Get
            Return _RndvUpAuLang
        End Get
        Set(ByVal value As ICollection(Of RndvUpAuLang))
            _RndvUpAuLang = value
        End Set
    End Property
    ''' <summary>
    ''' The text comes from RnDConnection.GetStringFunction, so its format is decided there.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
