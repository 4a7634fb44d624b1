' Mirrors the Plt variant for RndvWt records. Each attribute value row is keyed by ROOT_PARENT_ID
' then VERSION, with WT as an alias for the first key, and is tied to its definition in RndvAu,
' which also provides the filter parent and the format. VALUE routes writes either to an assigned
' language delegate or to VALUE_MAIN, and keeps a private cache for delegate-mode reads. Localized
' rows are held in RndvWtAuLang. Audit fields live on the row itself.
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Common
Imports RnD.Common.MetaData
Imports RnD.Common.History

<HistoryTable(GetType(RndvWtHs))>
<HistoryDetails(GetType(RndvWtAuHsDetails))>
Public Class RndvWtAu
    Inherits BaseEntity
    Implements IAuditable
    Implements IHasAttributeEntity(Of RndvAu)
    Implements IFilterableEntity
    Implements IHasLocalizableValue
    Implements IAttributeEntity
    Implements IHasAuditableEntity

    Public Sub New()
        ' _VALUE_COMPUTED is still Nothing at this point, so the cache starts empty. Later
        ' assignments to VALUE_COMPUTED refresh it through its setter.
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        ' New rows are created with history enabled. Callers must switch it off explicitly to opt
        ' out.
        EnableHistory = True
        Me.RndvWtAuLang = New HashSet(Of RndvWtAuLang)
    End Sub

    Private ReadOnly Property ConfigurationalEntityValue As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            Return Me.RndvAu
        End Get
    End Property
    Private Property VALUE_COMPUTED_TEMP As String
    Public Shadows Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' Which source is read depends on whether the delegate is set at the moment of the
            ' read. For example, after setting "abc" without a delegate and then assigning one, a
            ' read returns the cache, which holds "abc".
            Return If(UpdateLanguageInstanceDelegate IsNot Nothing, VALUE_COMPUTED_TEMP, Me.VALUE_MAIN)
        End Get
        Set(value As String)
            ' Whitespace-only strings are stored as Nothing.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The metadata lookup is keyed on "RndvWtAu". It throws when no match or more than
                ' one match is registered.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWtAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property
    Private ReadOnly Property IEntityWithFormat_Format As String Implements IEntityWithFormat.Format
        Get
            ' Returns String.Empty when the RndvAu navigation is Nothing.
            If Me.RndvAu IsNot Nothing Then Return Me.RndvAu.FORMAT
            Return String.Empty
        End Get
    End Property
    <IgnoreSerialization> Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a fresh copy each time, so edits to it are not written back.
            Return Me.RndvWtAuLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property
    Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            ' A Nothing argument is skipped. Any object that is not an RndvWtAuLang fails the
            ' implicit conversion at run time.
            Me.RndvWtAuLang.Add(aLangEntity)
        End If
    End Sub

    ' The WT key column; ROOT_PARENT_ID is the same value under the attribute interface name.
    Public Property WT As Decimal
        Get
            Return ROOT_PARENT_ID
        End Get
        Set(value As Decimal)
            ROOT_PARENT_ID = value
        End Set
    End Property
    ''' <summary>
    ''' Composite key: ROOT_PARENT_ID first, then VERSION.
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
    ''' Because mWHAT starts as Nothing, which compares equal to "", the first assignment is always
    ''' accepted.
    ''' </summary>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once the stored value equals the ObjectCreated description, later assignments are
            ' ignored.
            If mWHAT <> Global.RnD.Common.Enums.What.ObjectCreated.GetDescription() Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' Returns the entity itself as its audit record.
    ''' </summary>
    ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overridable Property RndvWt As RndvWt
    Public Overridable Property RndvWtAuLang As ICollection(Of RndvWtAuLang)
    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
