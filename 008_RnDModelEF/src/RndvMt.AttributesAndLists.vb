' Defines three entity classes that share one pattern for a localizable string value and for
' auditing: an attribute value of an RndvMt, a cell-list value of an RndvMt addressed by cell and
' X/Y index, and a list entry of an RndvAu. Each keeps a stored main value and a computed value.
' Until an update-language delegate is assigned, its public VALUE or VALUE_S reads and writes the
' main value. After that, writes go to the delegate and reads come from a temp copy. Each entity
' returns itself as its auditable record, names its history types through attributes, and keeps
' its language rows in a HashSet that AttachLanguageEntity fills.
Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

#Disable Warning IDE1006 ' Naming Styles
''' <summary>
''' Represents the RndvMtAu entity.
''' </summary>
<HistoryTable(GetType(RndvMtHs)),
 HistoryDetails(GetType(RndvMtAuHsDetails))>
Public Class RndvMtAu
#Enable Warning IDE1006 ' Naming Styles
    Inherits BaseEntity
    Implements IHasInternalAttributeEntity(Of RndvAu)
    Implements IHasAuditableEntity,
               IEntity,
               IAuditable,
               IHasLocalizableValue,
               IHasParentLanguageEntity

#Region "RnD.Common.Interfaces.IHasInternalAttributeEntity<RndvAu> Implementation"
    ''' <summary>
    ''' Backing field for the interface-only attribute link. It is separate from the public RndvAu
    ''' navigation property, so setting one does not set the other.
    ''' </summary>
    Private _RndvAuInternal As RndvAu

    ''' <summary>
    ''' Private, so it is reachable only through IHasInternalAttributeEntity. ParentView reads it,
    ''' while Format reads the RndvAu navigation property instead.
    ''' </summary>
    Private Property InternalRndvAu As RndvAu Implements IHasInternalAttributeEntity(Of RndvAu).InternalRndvAu
        Get
            Return _RndvAuInternal
        End Get
        Set(value As RndvAu)
            _RndvAuInternal = value
        End Set
    End Property
#End Region
#Region "IHasParentLanguageEntity Implementation"
    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            ' The parent language view is the internal attribute entity, not the RndvAu navigation
            ' property. It is Nothing until something assigns InternalRndvAu through the
            ' interface.
            Return InternalRndvAu
        End Get
    End Property
#End Region
#Region "Localization Support"

#Region "IHasLocalizableValue"
    Friend ReadOnly Property LocalizablePropertyNameMapping() As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' Cached per runtime type name, so a subclass instance gets its own entry. The single
            ' mapping pairs RndvMtAuLang.VALUE with RndvAuLang.DEFAULT_VALUE. Reflection's
            ' GetProperty yields Nothing for either side if a property with that exact name is
            ' missing.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, New Dictionary(Of PropertyInfo, PropertyInfo) From {
                {GetType(RndvMtAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}})
        End Get
    End Property
#End Region

    ''' <summary>
    ''' The initializer runs at construction, while _VALUE_COMPUTED is still Nothing, so the temp
    ''' starts as Nothing. It only catches up when the VALUE_COMPUTED setter runs or VALUE is
    ''' assigned.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String = VALUE_COMPUTED

    ''' <summary>
    ''' The getter switches source on the delegate. Without it, VALUE_MAIN is returned. With it, the
    ''' temp is returned, which holds the last value set or the loaded computed value.
    ''' </summary>
    <IgnoreTrack>
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            If UpdateLanguageInstanceDelegate Is Nothing Then
                Return VALUE_MAIN
            Else
                Return VALUE_COMPUTED_TEMP
            End If
        End Get
        Set(value As String)
            ' Blank input is stored as Nothing. For example, "   " or "" become Nothing, so empty
            ' text never reaches the main value or the delegate.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' With a delegate, VALUE_MAIN is left untouched and the change is handed over
                ' together with the VALUE PropertyInfo and this entity. Single throws unless the
                ' cache holds exactly one property named VALUE for "RndvMtAu".
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvMtAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            ' Updated on both paths, so the getter returns the value just written even when it is
            ' reading the temp rather than VALUE_MAIN.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property
#End Region
#Region "IEntityWithFormat Implementation"
    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            ' Uses the RndvAu navigation property, not InternalRndvAu. If no RndvAu is set, an
            ' empty string is returned rather than Nothing.
            If RndvAu IsNot Nothing Then
                Return RndvAu.FORMAT
            Else
                Return String.Empty
            End If
        End Get
    End Property
#End Region

#Region "IHasLanguageEntity Implementation"
    Private _AddLanguageInstanceDelegate As AddLanguageInstance

    ''' <summary>
    ''' Excluded from serialization. Whether it is assigned decides which storage VALUE reads and
    ''' writes, so a copy without it falls back to VALUE_MAIN.
    ''' </summary>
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
            ' Returns a new list on each call. Adding to or removing from the result does not
            ' change RndvMtAuLang, so use AttachLanguageEntity to add rows.
            Return Me.RndvMtAuLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is ignored. The argument is converted to RndvMtAuLang on the way into the typed
        ' set, so a language entity of another type fails with a cast error. The HashSet does not
        ' add a duplicate twice.
        If aLangEntity IsNot Nothing Then
            Me.RndvMtAuLang.Add(aLangEntity)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Shared backing field for MT and ROOT_PARENT_ID. For example, setting ROOT_PARENT_ID to 7
    ''' makes MT read 7, and setting MT changes the first key part.
    ''' </summary>
    Private _MT As Decimal
    Public Property MT As Decimal
        Get
            Return _MT
        End Get
        Set(value As Decimal)
            _MT = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the RndvMtAu ROOT_PARENT_ID (PK).
    ''' </summary>
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            ' Same field as MT, so this key part and MT can never differ.
            Return _MT
        End Get
        Set(value As Decimal)
            _MT = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the RndvMtAu VERSION (PK).
    ''' </summary>
    <EntityKey(2)>
    Public Property VERSION As Decimal

    ''' <summary>
    ''' Gets or sets the AU.
    ''' </summary>
    Public Property AU As Decimal Implements IAttributeEntityBase.AU

    ''' <summary>
    ''' Gets or sets the AU_VERSION.
    ''' </summary>
    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION

    ''' <summary>
    ''' Gets or sets the AUSEQ.
    ''' </summary>
    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

    ''' <summary>
    ''' Backing field for VALUE_COMPUTED. Its protected setter also refreshes VALUE_COMPUTED_TEMP.
    ''' </summary>
    Private _VALUE_COMPUTED As String

    <Obsolete>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_COMPUTED = value
            ' Keeps the temp in step with a loaded computed value, because the temp's initializer
            ' ran before this field had any value.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for VALUE_MAIN. VALUE reads and writes it only while no language delegate is
    ''' assigned.
    ''' </summary>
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
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set
            ' Once WHAT holds the CONFIGURATION description, later writes are ignored. For
            ' example, after it is set to that description, assigning another value leaves the
            ' CONFIGURATION description in place. The first write from Nothing is accepted.
            If Not (mWHAT = RnD.Common.Enums.What.CONFIGURATION.GetDescription()) Then
                mWHAT = [Value]
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the WHAT_DESCRIPTION.
    ''' </summary>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' History is on by default for each new instance until a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The entity serves as its own audit record, so WHAT, TR_SEQ and EV_SEQ on this object are the
    ''' audit fields.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the corresponding RndvAu entity for this RndvMtAu.
    ''' </summary>
    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

    ''' <summary>
    ''' Gets or sets the corresponding RndvMt entity for this RndvMtAu.
    ''' </summary>
    Public Overridable Property RndvMt As RndvMt
    ''' <summary>
    ''' Gets or sets the associated RndvMtAuLang entities for this RndvMtAu, representing translated values.
    ''' </summary>
    Public Overridable Property RndvMtAuLang As ICollection(Of RndvMtAuLang) = New HashSet(Of RndvMtAuLang)

    Public Overrides Function ToString() As String
        ' The text comes from a shared function on RnDConnection, so every instance's string form
        ' depends on what that function is set to.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Represents the RndvMtCellList entity.
''' </summary>
<HistoryTable(GetType(RndvMtHs)),
 HistoryDetails(GetType(RndvMtCellListHsDetails))>
Public Class RndvMtCellList
    Inherits BaseEntity
    Implements IHasAuditableEntity,
               IEntity,
               IAuditable,
               IHasLanguageEntity

    ''' <summary>
    ''' Starts as Nothing because _VALUE_S_COMPUTED is still unset during construction. The
    ''' VALUE_S_COMPUTED setter and the VALUE_S setter keep it current afterwards.
    ''' </summary>
    Private Property VALUE_S_COMPUTED_TEMP As String = VALUE_S_COMPUTED

    <IgnoreTrack>
    Public Property VALUE_S As String
        Get
            ' Reads VALUE_S_MAIN when no delegate is set, and otherwise reads the temp copy of the
            ' last written or loaded computed value.
            If UpdateLanguageInstanceDelegate Is Nothing Then
                Return VALUE_S_MAIN
            Else
                Return VALUE_S_COMPUTED_TEMP
            End If
        End Get
        Set(value As String)
            ' Whitespace-only or empty input is stored as Nothing before either path runs.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The change goes to the delegate with the VALUE_S PropertyInfo, leaving
                ' VALUE_S_MAIN unchanged. Single throws unless exactly one cached property of
                ' "RndvMtCellList" is named VALUE_S.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvMtCellList").Single(Function(x) x.Name = "VALUE_S"), value, Me)
            Else
                VALUE_S_MAIN = value
            End If
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property

#Region "IHasLanguageEntity Implementation"
    Private _AddLanguageInstanceDelegate As AddLanguageInstance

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
            ' A fresh copy of the language rows. Changes to it are not written back to
            ' RndvMtCellListLang.
            Return Me.RndvMtCellListLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is skipped. Non-null input is converted to RndvMtCellListLang when added to the
        ' set.
        If aLangEntity IsNot Nothing Then
            Me.RndvMtCellListLang.Add(aLangEntity)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Gets or sets the RndvMtCellList MT (PK). 
    ''' </summary>
    <EntityKey(1)>
    Public Property MT As Decimal

    ''' <summary>
    ''' Gets or sets the RndvMtCellList VERSION (PK).
    ''' </summary>
    <EntityKey(2)>
    Public Property VERSION As Decimal

    ''' <summary>
    ''' Gets or sets the RndvMtCellList CELL (PK). 
    ''' </summary>
    <EntityKey(3)>
    Public Property CELL As Decimal

    ''' <summary>
    ''' Gets or sets the INDEX_X (PK).
    ''' </summary>
    <EntityKey(4)>
    Public Property INDEX_X As Decimal

    ''' <summary>
    ''' Gets or sets the INDEX_Y (PK).
    ''' </summary>
    <EntityKey(5)>
    Public Property INDEX_Y As Decimal

    ''' <summary>
    ''' Gets or sets the VALUE_F (double) (nullable).
    ''' </summary>
    Public Property VALUE_F As Nullable(Of Double)

    Private _VALUE_S_COMPUTED As String

    <Obsolete>
    Public Property VALUE_S_COMPUTED As String
        Get
            Return _VALUE_S_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_S_COMPUTED = value
            ' Mirrors a loaded computed value into the temp so that VALUE_S returns it once a
            ' delegate is assigned.
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property

    Private _VALUE_S_MAIN As String

    <Obsolete>
    Public Property VALUE_S_MAIN As String
        Get
            Return _VALUE_S_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_S_MAIN = value
        End Set
    End Property

    ''' <summary>
    ''' Stored text form of SELECTED. Only SELECTED converts it to and from the ThreeState enum.
    ''' </summary>
    Private _SELECTED_STR As String

    ''' <summary>
    ''' Gets or sets the SELECTED_STR (string).
    ''' </summary>
    <Obsolete>
    Public Property SELECTED_STR As String
        Get
            Return _SELECTED_STR
        End Get
        Protected Set(value As String)
            _SELECTED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the SELECTED enum.
    ''' </summary>
    Public Property SELECTED As ThreeState
        Get
            ' Converts the stored string through ConvertThreeState on each read, so the enum is
            ' never cached. It round-trips with the setter, which writes the enum's description.
            Return Enums.EdmFunctions.ConvertThreeState(SELECTED_STR)
        End Get
        Set(value As ThreeState)
            SELECTED_STR = value.GetDescription()
        End Set
    End Property

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set
            ' Once the value equals the CONFIGURATION description, it is locked and later
            ' assignments have no effect.
            If Not (mWHAT = RnD.Common.Enums.What.CONFIGURATION.GetDescription()) Then
                mWHAT = [Value]
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the WHAT_DESCRIPTION (string). 
    ''' </summary>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' New instances take part in history until this is set to False.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns this entity, so its own audit fields are the ones recorded.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the associated RndvMtCellListLang entities.
    ''' </summary>
    Public Overridable Property RndvMtCellListLang As ICollection(Of RndvMtCellListLang) = New HashSet(Of RndvMtCellListLang)

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Represents an RndvAu list entry keyed by AU, VERSION and SEQ. Its VALUE is localizable in the
''' same way as the other two entities, and its history goes to the RndvAuHs table.
''' </summary>
<HistoryTable(GetType(RndvAuHs)),
 HistoryDetails(GetType(RndvAuListHsDetails))>
Public Class RndvAuList
    Inherits BaseEntity
    Implements IHasAuditableEntity,
               IEntity,
               IAuditable,
               IHasLanguageEntity

    ''' <summary>
    ''' Initialized while _VALUE_COMPUTED is still Nothing. The VALUE_COMPUTED setter and the VALUE
    ''' setter refresh it.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String = VALUE_COMPUTED

    <IgnoreTrack>
    Public Property VALUE As String
        Get
            ' Falls back to VALUE_MAIN when no delegate is set. Otherwise returns the temp copy,
            ' which the setter and VALUE_COMPUTED keep current.
            If UpdateLanguageInstanceDelegate Is Nothing Then
                Return VALUE_MAIN
            Else
                Return VALUE_COMPUTED_TEMP
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless the "RndvAuList" cache holds exactly one property named
                ' VALUE. VALUE_MAIN is not written on this path.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvAuList").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            ' Written on both paths, so reads after a write return the new value whichever source
            ' the getter uses.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

#Region "IHasLanguageEntity Implementation"
    Private _AddLanguageInstanceDelegate As AddLanguageInstance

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
            ' Each call builds a new list, so callers can't change RndvAuListLang through it.
            Return Me.RndvAuListLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            ' Nothing is ignored. Other input is converted to RndvAuListLang, and duplicates are
            ' not added twice to the HashSet.
            Me.RndvAuListLang.Add(aLangEntity)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Gets or sets the RndvAuList AU (PK).
    ''' </summary>
    <EntityKey(1)>
    Public Property AU As Decimal

    ''' <summary>
    ''' Gets or sets the RndvAuList VERSION (PK).
    ''' </summary>
    <EntityKey(2)>
    Public Property VERSION As Decimal

    ''' <summary>
    ''' Gets or sets the RndvAuList SEQ (PK).
    ''' </summary>
    <EntityKey(3)>
    Public Property SEQ As Decimal

    Private _VALUE_COMPUTED As String

    <Obsolete>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_COMPUTED = value
            ' Keeps the temp equal to the computed value whenever that value is assigned.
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
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set
            ' WHAT stops accepting new values once it equals the CONFIGURATION description.
            If Not (mWHAT = RnD.Common.Enums.What.CONFIGURATION.GetDescription()) Then
                mWHAT = [Value]
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the WHAT_DESCRIPTION.
    ''' </summary>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' History is enabled by default on each new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the associated RndvAuListLang entities.
    ''' </summary>
    Public Overridable Property RndvAuListLang As ICollection(Of RndvAuListLang) = New HashSet(Of RndvAuListLang)

    Public Overrides Function ToString() As String
        ' The string form is produced by RnDConnection's shared function, the same as for the
        ' other two entities.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
