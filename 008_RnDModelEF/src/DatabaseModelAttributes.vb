' Three data entities follow one pattern. Each holds an attribute value for a parent row, keyed by
' that parent's ID, and links to an RndvAu definition and to a set of per-language rows. Reads and
' writes of VALUE depend on whether a language-update delegate has been assigned. Without one, the
' value goes straight to VALUE_MAIN. With one, the delegate receives the value and a private
' shadow copy answers later reads. Each class also carries audit fields whose WHAT status stops
' changing once it reaches the in-process description, and its attributes name the matching
' history and history-detail types.
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Common.Base
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes



<HistoryTable(GetType(RndvUsHs)), HistoryDetails(GetType(RndvUsAuHsDetails))>
Partial Public Class RndvUsAu
    Inherits BaseEntity
    Implements IHasAttributeEntity(Of RndvAu)
    Implements Common.IEntity, IHasLocalizableValue, IAttributeEntity, IAuditable, IHasAuditableEntity

    ''' <summary>
    ''' Seeds the shadow value from VALUE_COMPUTED and starts with history enabled. It also gives
    ''' the language collection an empty set, so AttachLanguageEntity never adds to Nothing.
    ''' </summary>
    Public Sub New()
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        Me.EnableHistory = True
        Me.RndvUsAuLang = New HashSet(Of RndvUsAuLang)()

    End Sub

    ''' <summary>
    ''' Holds the last value written through VALUE or VALUE_COMPUTED. VALUE returns it while a
    ''' language delegate is set, because in that mode VALUE_MAIN is not updated.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String
    Property VALUE As String Implements IHasLocalizableValue.VALUE
        Get
            Dim lValue As String

            ' For example, after VALUE is set to "abc" with no delegate, VALUE_MAIN and the shadow
            ' both hold "abc". With a delegate, VALUE_MAIN keeps its old content and only the
            ' shadow shows "abc".
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then lValue = VALUE_COMPUTED_TEMP Else lValue = VALUE_MAIN

            Return lValue
        End Get
        Set(value As String)
            ' Blank input is stored as Nothing, so "" and "   " both become Nothing before either
            ' branch runs.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The lookup uses Single, so it throws unless the cache lists exactly one property
                ' named VALUE under "RndvUsAu". Where the localized value is stored is up to the
                ' delegate, not this class.
                Me.UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvUsAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If

            ' Runs in both branches, so in delegate mode the getter returns what was just written
            ' even though VALUE_MAIN did not change.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private ReadOnly Property Format As String Implements RnD.Common.Interfaces.IEntityWithFormat.Format
        Get
            ' Falls back to an empty string when the RndvAu navigation is not set or loaded, so
            ' this never returns Nothing because of a missing definition.
            Return If(Me.RndvAu IsNot Nothing, Me.RndvAu.FORMAT, String.Empty)
        End Get
    End Property

    <IgnoreSerialization()>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
    ''' <summary>
    ''' Builds a new list on every read. Adding to or removing from the result leaves RndvUsAuLang
    ''' unchanged, so use AttachLanguageEntity to add.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvUsAuLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A null entity is ignored without error. A duplicate is dropped according to the equality
        ' of the HashSet created in the constructor.
        If aLangEntity IsNot Nothing Then
            Me.RndvUsAuLang.Add(aLangEntity)

        End If
    End Sub

    Public Property US As Decimal
    ''' <summary>
    ''' ROOT_PARENT_ID reads and writes _US, the backing field of US, so the two names share one
    ''' stored value and setting either one changes both.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _US
        End Get
        Set(value As Decimal)
            _US = value
        End Set
    End Property
    Public Property AU As Decimal Implements IAttributeEntityBase.AU

    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION

    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

    Private _VALUE_COMPUTED As String
    <Obsolete()>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_COMPUTED = value
            ' Keeps the shadow in step whenever the computed value is assigned, so VALUE in
            ' delegate mode reflects it.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private _VALUE_MAIN As String
    <Obsolete()>
    Public Property VALUE_MAIN As String Implements IAttributeEntity.VALUE
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_MAIN = value
        End Set
    End Property

    Private Property mWHAT As String
    Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT equals the description of What.In_Process, later assignments are ignored.
            ' The first assignment always passes, because Visual Basic string inequality treats
            ' Nothing as an empty string.
            If mWHAT <> EnumExtensions.GetDescription(Common.Enums.What.In_Process) Then mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' Returns the entity itself, so audit code works on this same object for both
            ' interfaces.
            Return Me
        End Get
    End Property

    Public Overridable Property RndvUs As RndvUs
    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
    Public Overridable Property RndvUsAuLang As ICollection(Of RndvUsAuLang)
    Public Overrides Function ToString() As String
        ' The text form comes from the shared RnDConnection.GetStringFunction, so changes to the
        ' output belong there.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

<HistoryTable(GetType(RndvWtHs)), HistoryDetails(GetType(RndvWtIpAuHsDetails))>
Partial Public Class RndvWtIpAu
    Inherits BaseEntity
    Implements IHasAttributeEntity(Of RndvAu)
    Implements Common.IEntity, IHasLocalizableValue, IAttributeEntity, IAuditable, IHasAuditableEntity

    ''' <summary>
    ''' Same starting state as RndvUsAu: the shadow is seeded from VALUE_COMPUTED, history is on,
    ''' and an empty language set is ready for AttachLanguageEntity.
    ''' </summary>
    Public Sub New()
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        Me.EnableHistory = True
        Me.RndvWtIpAuLang = New HashSet(Of RndvWtIpAuLang)()

    End Sub

    Private Property VALUE_COMPUTED_TEMP As String
    Property VALUE As String Implements IHasLocalizableValue.VALUE
        Get
            Dim lValue As String

            ' Delegate mode returns the shadow and plain mode returns VALUE_MAIN, so the two reads
            ' can differ while a delegate is set.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then lValue = VALUE_COMPUTED_TEMP Else lValue = VALUE_MAIN

            Return lValue
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The metadata key is "RndvWtIpAu". It must match the name the cache uses for this
                ' type, or Single throws.
                Me.UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvWtIpAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If

            ' Updated in both branches so the delegate-mode getter returns the value just set.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private ReadOnly Property Format As String Implements RnD.Common.Interfaces.IEntityWithFormat.Format
        Get
            ' Returns an empty string when RndvAu is not set or loaded.
            Return If(Me.RndvAu IsNot Nothing, Me.RndvAu.FORMAT, String.Empty)
        End Get
    End Property

    <IgnoreSerialization()>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Each read returns a fresh copy, so edits to the result do not reach RndvWtIpAuLang.
            Return Me.RndvWtIpAuLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' Null is ignored, and duplicates are dropped by the HashSet.
        If aLangEntity IsNot Nothing Then
            Me.RndvWtIpAuLang.Add(aLangEntity)

        End If
    End Sub

    Public Property WT As Decimal
    ''' <summary>
    ''' ROOT_PARENT_ID is an alias for WT through _WT. Together with VERSION, IP and SEQ it forms
    ''' the key at positions 1, 2, 3 and 5, while IP_VERSION carries no key attribute.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _WT
        End Get
        Set(value As Decimal)
            _WT = value
        End Set
    End Property
    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal
    <Attributes.EntityKey(3)>
    Public Property IP As Decimal
    Public Property IP_VERSION As Decimal
    <Attributes.EntityKey(5)>
    Public Property SEQ As Decimal

    Public Property AU As Decimal Implements IAttributeEntityBase.AU

    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION

    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

    Private _VALUE_COMPUTED As String
    <Obsolete()>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_COMPUTED = value
            ' Setting the computed value also refreshes the shadow that VALUE reads in delegate
            ' mode.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private _VALUE_MAIN As String
    <Obsolete()>
    Public Property VALUE_MAIN As String Implements IAttributeEntity.VALUE
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_MAIN = value
        End Set
    End Property

    Private Property mWHAT As String
    Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' The WHAT value freezes once it matches the In_Process description, and any later
            ' assignment is ignored.
            If mWHAT <> EnumExtensions.GetDescription(Common.Enums.What.In_Process) Then mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity serves as its own auditable object.
            Return Me
        End Get
    End Property

    Public Overridable Property RndvWtIp As RndvWtIp
    Public Overridable Property RndvWtIpAuLang As ICollection(Of RndvWtIpAuLang)
    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class

<HistoryTable(GetType(RndvContactHs)), HistoryDetails(GetType(RndvContactAuHsDetails))>
Partial Public Class RndvContactAu
    Inherits BaseEntity
    Implements IHasAttributeEntity(Of RndvAu)
    Implements Common.IEntity, IHasLocalizableValue, IAttributeEntity, IAuditable, IHasAuditableEntity

    ''' <summary>
    ''' Starts with history enabled and an empty RndvContactAuLang set, with the shadow seeded from
    ''' VALUE_COMPUTED, as in the other two classes.
    ''' </summary>
    Public Sub New()
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        Me.EnableHistory = True
        Me.RndvContactAuLang = New HashSet(Of RndvContactAuLang)()

    End Sub

    Private Property VALUE_COMPUTED_TEMP As String
    Property VALUE As String Implements IHasLocalizableValue.VALUE
        Get
            Dim lValue As String

            ' With a delegate the shadow is returned, otherwise VALUE_MAIN.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then lValue = VALUE_COMPUTED_TEMP Else lValue = VALUE_MAIN

            Return lValue
        End Get
        Set(value As String)
            ' Empty or whitespace-only input is turned into Nothing before it is stored.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Uses the "RndvContactAu" metadata entry. Single throws if the cache holds zero
                ' or several properties named VALUE for it.
                Me.UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvContactAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If

            ' Runs in both branches so later reads in delegate mode see this write.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private ReadOnly Property Format As String Implements RnD.Common.Interfaces.IEntityWithFormat.Format
        Get
            ' An empty string stands in when the RndvAu definition is not set or loaded.
            Return If(Me.RndvAu IsNot Nothing, Me.RndvAu.FORMAT, String.Empty)
        End Get
    End Property

    <IgnoreSerialization()>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a new list on each call, so to add entries use AttachLanguageEntity rather
            ' than the returned list.
            Return Me.RndvContactAuLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A null argument is skipped, and duplicates are dropped by the HashSet.
        If aLangEntity IsNot Nothing Then
            Me.RndvContactAuLang.Add(aLangEntity)

        End If
    End Sub

    Public Property CONTACT As Decimal
    ''' <summary>
    ''' The single key is ROOT_PARENT_ID, which stores its value in _CONTACT. Writing CONTACT or
    ''' ROOT_PARENT_ID therefore changes the same value.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _CONTACT
        End Get
        Set(value As Decimal)
            _CONTACT = value
        End Set
    End Property
    Public Property AU As Decimal Implements IAttributeEntityBase.AU

    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION

    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

    Private _VALUE_COMPUTED As String
    <Obsolete()>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_COMPUTED = value
            ' Keeps the shadow equal to the computed value whenever that value is assigned.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private _VALUE_MAIN As String
    <Obsolete()>
    Public Property VALUE_MAIN As String Implements IAttributeEntity.VALUE
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_MAIN = value
        End Set
    End Property

    Private Property mWHAT As String
    Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' After WHAT equals the In_Process description, any further assignment is ignored.
            If mWHAT <> EnumExtensions.GetDescription(Common.Enums.What.In_Process) Then mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' Returns this same instance as the auditable entity.
            Return Me
        End Get
    End Property

    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
    Public Overridable Property RndvContactAuLang As ICollection(Of RndvContactAuLang)
    Public Overridable Property RndvContact As RndvContact
    Public Overrides Function ToString() As String
        ' The text form comes from RnDConnection.GetStringFunction rather than from this class.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
