' Defines three entity classes whose text values can be language dependent. Each localizable
' property is routed through a private AddLanguageInstance delegate once one is assigned through
' IHasLanguageEntity. Without that delegate, the value goes to a *_MAIN backing property. Either
' way the setter also writes a computed copy, which the getter returns whenever the delegate is
' present. Language rows are kept in each class's *Lang collection, which starts empty and grows
' through AttachLanguageEntity. RndvIeAu and RndvIeList also carry audit fields, and all three
' hand ToString to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.MetaData
Imports RnD.Common.History
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Data.Entity.Spatial
Imports System.Reflection
''' <summary>
''' Entity keyed by EQ_TP alone, with two localizable descriptions, a transfer flag stored as text
''' and three child collections.
''' </summary>
<ObjectType(Common.Enums.ObjectType.EquipmentType, 17)>
Public Class RndvEqTp
    Inherits BaseEntity
    Implements IHasLanguageEntity, IHasDescriptions, IEntity, ITransferableEntity, IHasSequence, IAssignableToWorkspace

    ''' <summary>
    ''' All three collections start as empty HashSets, so navigation properties are not Nothing on a
    ''' new instance and AttachLanguageEntity can add to RndvEqTpLang at once.
    ''' </summary>
    Public Sub New()
        Me.RndvEqEqTp = New HashSet(Of RndvEqEqTp)
        Me.RndvMtEqTp = New HashSet(Of RndvMtEqTp)
        Me.RndvEqTpLang = New HashSet(Of RndvEqTpLang)
    End Sub

    ''' <summary>
    ''' With a delegate attached the value comes from SHORT_DESC_COMPUTED; otherwise it comes from
    ''' SHORT_DESC_MAIN.
    ''' </summary>
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            Else
                Return SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank or whitespace-only input is stored as Nothing, so both "" and "   " read back
            ' as Nothing.
            If String.IsNullOrWhiteSpace(value) = True Then
                value = Nothing
            End If

            If AddLanguageInstanceDelegate IsNot Nothing Then
                ' The delegate is handed the SHORT_DESC entry from the cached localizable property
                ' list for "RndvEqTp"; Single throws if that list has no such entry or more than
                ' one.
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvEqTp").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If
            ' Written on both paths, so if a delegate is attached after this set, the getter's
            ' computed branch still returns the value set here.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property
    ''' <summary>
    ''' Same rules as SHORT_DESC: whitespace becomes Nothing, and values are routed via the delegate
    ''' or DESCRIPTION_MAIN and mirrored into DESCRIPTION_COMPUTED.
    ''' </summary>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) = True Then
                value = Nothing
            End If

            If AddLanguageInstanceDelegate IsNot Nothing Then
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvEqTp").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Private, so it can only be assigned through
    ''' IHasLanguageEntity.UpdateLanguageInstanceDelegate; whether it is Nothing alone decides which
    ''' path every localizable getter and setter in this class takes.
    ''' </summary>
    <IgnoreSerialization()> Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a new list on each call, so adding to the result does not change
            ' RndvEqTpLang; AttachLanguageEntity is the way to add a row.
            Return RndvEqTpLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property
    ''' <summary>
    ''' Nothing is ignored; any other object must be an RndvEqTpLang or CType throws
    ''' InvalidCastException.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvEqTpLang.Add(CType(aLangEntity, RndvEqTpLang))
        End If
    End Sub

    <EntityKey(1)>
    Public Property EQ_TP As Decimal


    Private _SHORT_DESC_COMPUTED As String
    ''' <summary>
    ''' The *_COMPUTED and *_MAIN pairs have protected setters, so outside code can read them but
    ''' changes them only through SHORT_DESC and DESCRIPTION.
    ''' </summary>
    <Obsolete()>
    Public Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property
    Private _SHORT_DESC_MAIN As String
    <Obsolete()>
    Public Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property
    Private _DESCRIPTION_COMPUTED As String
    <Obsolete()>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property
    Private _DESCRIPTION_MAIN As String
    <Obsolete()>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    Public Property LAST_MODIFIED As DateTimeOffset?

    Private _TRANSFERRED_STR As String
    <Obsolete()>
    Public Property TRANSFERRED_STR As String
        Get
            Return _TRANSFERRED_STR
        End Get
        Protected Set(value As String)
            _TRANSFERRED_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as text: the setter writes the value's GetDescription string into TRANSFERRED_STR and
    ''' the getter turns it back with EdmFunctions.ConvertNullableBool, so those two conversions
    ''' must stay inverse to each other.
    ''' </summary>
    Public Property TRANSFERRED As NullableBool Implements ITransferableEntity.TRANSFERRED
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set(value As NullableBool)
            TRANSFERRED_STR = value.GetDescription()
        End Set
    End Property

#Region "CUSTOM PROPERTIES"
    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID


#End Region

#Region "Virtuals"

    <ChildAssociationsObject()>
    Public Overridable Property RndvEqEqTp As ICollection(Of RndvEqEqTp)

    Public Overridable Property RndvMtEqTp As ICollection(Of RndvMtEqTp)

    Public Overridable Property RndvEqTpLang As ICollection(Of RndvEqTpLang)

#End Region

    ''' <summary>
    ''' The text form is built by the shared RnDConnection.GetStringFunction rather than by this
    ''' class.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Attribute value row keyed by ROOT_PARENT_ID and VERSION, with a localizable VALUE and audit
''' fields, linked by attributes to RndvIeHs and RndvIeAuHsDetails.
''' </summary>
<HistoryTable(GetType(RndvIeHs))>
<HistoryDetails(GetType(RndvIeAuHsDetails))>
Public Class RndvIeAu
    Inherits BaseEntity
    Implements IHasInternalAttributeEntity(Of RndvAu)
    Implements IHasLocalizableValue, IHasParentLanguageEntity, IEntity, IAuditable, IHasAuditableEntity

    Public Sub New()
        Me.RndvIeAuLang = New HashSet(Of RndvIeAuLang)
    End Sub

    'its used to store the Language dependant field value here only for Lag Tracking
    Private Property VALUE_COMPUTED_TEMP() As String = VALUE_COMPUTED

    ''' <summary>
    ''' Cached per type name: GetOrAdd stores the mapping of RndvIeAuLang.VALUE to
    ''' RndvAuLang.DEFAULT_VALUE on first use. The argument dictionary is built on every call, but
    ''' later calls return the stored one.
    ''' </summary>
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name, New Dictionary(Of PropertyInfo, PropertyInfo) From {{GetType(RndvIeAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}})
        End Get
    End Property


    ''' <summary>
    ''' With a delegate attached this reads VALUE_COMPUTED_TEMP rather than VALUE_COMPUTED. Both
    ''' this setter and VALUE_COMPUTED's setter refresh that copy, so a write through either one is
    ''' what the getter returns.
    ''' </summary>
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            Else
                Return VALUE_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) = True Then
                value = Nothing
            End If
            If AddLanguageInstanceDelegate IsNot Nothing Then
                ' Looks up the VALUE entry of the "RndvIeAu" localizable property list; Single
                ' throws unless exactly one entry matches.
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvIeAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            VALUE_COMPUTED_TEMP = value

        End Set
    End Property

    ''' <summary>
    ''' Gives an empty string, not Nothing, when RndvAu is not loaded, so callers can use the result
    ''' without a null check.
    ''' </summary>
    Public ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            If RndvAu IsNot Nothing Then
                Return RndvAu.FORMAT
            Else
                Return String.Empty
            End If
        End Get
    End Property

    <IgnoreSerialization()> Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvIeAuLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvIeAuLang.Add(CType(aLangEntity, RndvIeAuLang))
        End If
    End Sub

    Private _IE As Decimal
    Public Property IE As Decimal
        Get
            Return _IE
        End Get
        Set(value As Decimal)
            _IE = value
        End Set
    End Property
    ''' <summary>
    ''' ROOT_PARENT_ID has no storage of its own and shares _IE with IE, so the two always agree;
    ''' setting ROOT_PARENT_ID to 5 makes IE return 5, and the reverse also holds.
    ''' </summary>
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _IE
        End Get
        Set(value As Decimal)
            _IE = value
        End Set
    End Property
    ''' <summary>
    ''' Second part of the key, after ROOT_PARENT_ID.
    ''' </summary>
    <EntityKey(2)>
    Public Property VERSION As Decimal
    Public Property AU As Decimal Implements IAttributeEntityBase.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

#Region "LanguageEntity"
    Private _VALUE_COMPUTED As String
    <Obsolete()>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_COMPUTED = value
            'this is set here to keep in sync in all the places this propery is used
            VALUE_COMPUTED_TEMP = value

        End Set
    End Property
    Private _VALUE_MAIN As String
    <Obsolete()>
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
            ' Once WHAT holds the IGNORE_TR_SEQ description, later assignments are silently
            ' dropped. Setting it to that marker and then to "X" leaves the marker in place, while
            ' any other value can be overwritten freely.
            If mWHAT = RnD.Common.Enums.What.IGNORE_TR_SEQ.GetDescription Then
                Exit Property
            End If
            mWHAT = value
        End Set
    End Property

    ''' <summary>
    ''' Shadows hides any same-named member inherited from BaseEntity; these three values are left
    ''' out of serialization.
    ''' </summary>
    <IgnoreSerialization()> Public Shadows Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    <IgnoreSerialization()> Public Shadows Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    <IgnoreSerialization()> Public Shadows Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' History is on by default for every new instance until a caller sets this to False.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' ParentView returns this property, not the RndvAu navigation property, so ParentView stays
    ''' Nothing until InternalRndvAu is assigned, even when RndvAu is loaded.
    ''' </summary>
    <IgnoreSerialization()> Property RndvAuInternal As RndvAu Implements IHasInternalAttributeEntity(Of RndvAu).InternalRndvAu
    ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return RndvAuInternal
        End Get
    End Property
#End Region

#Region "Virtuals"

    Public Overridable Property RndvIe As RndvIe

    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

    Public Overridable Property RndvIeAuLang As ICollection(Of RndvIeAuLang)


#End Region
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class


''' <summary>
''' List row keyed by IE, VERSION and SEQ, with a localizable VALUE, the same audit fields as
''' RndvIeAu and a link to RndvIeListHsDetails.
''' </summary>
<HistoryTable(GetType(RndvIeHs))>
<HistoryDetails(GetType(RndvIeListHsDetails))>
Public Class RndvIeList
    Inherits BaseEntity
    Implements IHasLanguageEntity, IEntity, IAuditable, IHasAuditableEntity

    ''' <summary>
    ''' Starts RndvIeListLang empty so AttachLanguageEntity can add rows at once.
    ''' </summary>
    Public Sub New()
        Me.RndvIeListLang = New HashSet(Of RndvIeListLang)
    End Sub

    'its used to store the Language dependant field value here only for Lag Tracking
    Private Property VALUE_COMPUTED_TEMP() As String = VALUE_COMPUTED


    ''' <summary>
    ''' Same read and write routing as RndvIeAu.VALUE, but it looks up the "RndvIeList" entry of the
    ''' localizable property cache and is not exposed through IHasLocalizableValue.
    ''' </summary>
    <IgnoreTrack()>
    Public Property VALUE As String
        Get
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            Else
                Return VALUE_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) = True Then
                value = Nothing
            End If

            If AddLanguageInstanceDelegate IsNot Nothing Then
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvIeList").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            VALUE_COMPUTED_TEMP = value

        End Set
    End Property


#Region "LanguageEntity"

    <IgnoreSerialization()> Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvIeListLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property
    ''' <summary>
    ''' Nothing is ignored; any other object must be an RndvIeListLang or CType throws.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvIeListLang.Add(CType(aLangEntity, RndvIeListLang))
        End If
    End Sub


    Private _VALUE_COMPUTED As String
    <Obsolete()>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_COMPUTED = value
            'this is set here to keep in sync in all the places this propery is used
            VALUE_COMPUTED_TEMP = value

        End Set
    End Property

    Private _VALUE_MAIN As String
    <Obsolete()>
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
            ' Same lock as in RndvIeAu: after the IGNORE_TR_SEQ description is stored, later
            ' values are dropped without error.
            If mWHAT = RnD.Common.Enums.What.IGNORE_TR_SEQ.GetDescription Then
                Exit Property
            End If
            mWHAT = value
        End Set
    End Property

    <IgnoreSerialization()> Public Shadows Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    <IgnoreSerialization()> Public Shadows Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    <IgnoreSerialization()> Public Shadows Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

    ''' <summary>
    ''' With VERSION and SEQ this forms a three-part key, so one IE and VERSION pair can hold
    ''' several rows that differ by SEQ.
    ''' </summary>
    <EntityKey(1)>
    Public Property IE As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property SEQ As Decimal

#Region "Virtuals"

    Public Overridable Property RndvIeListLang As ICollection(Of RndvIeListLang)

#End Region
    ''' <summary>
    ''' Text form comes from the shared RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
