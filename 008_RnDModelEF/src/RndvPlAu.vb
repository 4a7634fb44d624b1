' Defines two Entity Framework entity classes that each hold one attribute value, tied to an
' attribute definition (RndvAu) and to a set of per-language rows. The first is keyed by the plate
' alone; the second is keyed by the plate together with IC and ICNODE. Writes to VALUE go to the
' main column, or, when a language update delegate has been set, through that delegate, and a temp
' field caches the last written value for reads. LocalizablePropertyNameMapping links the language
' row's VALUE to the definition's DEFAULT_VALUE, and ParentView points at the definition. Both
' classes carry audit fields whose WHAT value stays fixed once it records object creation.
Imports RnD.Model.EF.Attributes
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Reflection

#Region "Entity Classes"
''' <summary>
''' Attribute value row for a plate; the history attributes name the types used for its change
''' records.
''' </summary>
<ObjectType(ObjectType.PlateAttribute, 33), HistoryTable(GetType(RndvPlHs)), HistoryDetails(GetType(RndvPlAuHsDetails))>
Public Class RndvPlAu
   Inherits BaseEntity
   Implements IHasAttributeEntity(Of RndvAu)

   Implements IEntityWithComment
   Implements IEventRules
   Implements IHasLocalizableValue
   Implements IAttributeEntity
   Implements IHasOverridableLanguageEntity
   Implements IHasParentLanguageEntity
   Implements IEntity
   Implements IAuditable
   Implements IHasAuditableEntity

   ''' <summary>
   ''' _PL backs both PL and ROOT_PARENT_ID, so writing either changes the other; e.g. setting
   ''' ROOT_PARENT_ID to 5 makes PL read 5.
   ''' </summary>
   Private _PL As Decimal
   Public Property PL As Decimal
       Get
           Return _PL
       End Get
       Set(value As Decimal)
           _PL = value
       End Set
   End Property
   ''' <summary>
   ''' Only written through the protected VALUE_COMPUTED setter, which also refreshes
   ''' VALUE_COMPUTED_TEMP.
   ''' </summary>
   Private _VALUE_COMPUTED As String
   Private _VALUE_MAIN As String

   Public Property WHY As String Implements IEntityWithComment.WHY

   ''' <summary>
   ''' Exposes the attribute definition to language handling; it is Nothing while RndvAu is not set
   ''' or loaded.
   ''' </summary>
   Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
      Get
         Return Me.RndvAu
      End Get
   End Property

   Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasOverridableLanguageEntity.LocalizablePropertyNameMapping
      Get
         ' Cached per runtime type name: the first call stores a map from RndvPlAuLang.VALUE to
         ' RndvAuLang.DEFAULT_VALUE, and later calls return that stored dictionary, though a new
         ' argument dictionary is still built on each call.
         Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name, New Dictionary(Of PropertyInfo, PropertyInfo) From {{GetType(RndvPlAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}})
      End Get
   End Property

   ''' <summary>
   ''' Holds the last value given to the VALUE or VALUE_COMPUTED setter; VALUE's getter reads it
   ''' only while a language delegate is set. It starts from VALUE_COMPUTED as it stands when
   ''' initializers run.
   ''' </summary>
   Private Property VALUE_COMPUTED_TEMP As String = VALUE_COMPUTED

   Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

   ''' <summary>
   ''' With no delegate, reads and writes use VALUE_MAIN; with a delegate, writes are handed to it
   ''' and reads return the cached temp copy, so the getter never queries the language rows.
   ''' </summary>
   Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
      Get
         If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
            Return VALUE_COMPUTED_TEMP
         Else
            Return VALUE_MAIN
         End If
      End Get
      Set(value As String)
         ' Blank or whitespace-only input is stored as Nothing, e.g. "  " becomes Nothing in both
         ' the main column and the temp copy.
         If String.IsNullOrWhiteSpace(value) Then
            value = Nothing
         End If
         If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
            ' The PropertyInfo comes from the metadata cache under the literal "RndvPlAu"; Single
            ' throws unless exactly one entry named VALUE is listed there.
            Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvPlAu").Single(Function(x) x.Name = "VALUE"), value, Me)
         Else
            VALUE_MAIN = value
         End If
         ' Set after either branch, so a following read under a delegate returns what was just
         ' written.
         VALUE_COMPUTED_TEMP = value
      End Set
   End Property

   Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
      Get
         ' Gives an empty string, not Nothing, when no attribute definition is attached.
         If Me.RndvAu IsNot Nothing Then
            Return Me.RndvAu.FORMAT
         Else
            Return String.Empty
         End If
      End Get
   End Property

   ''' <summary>
   ''' While set, VALUE writes go to this delegate instead of VALUE_MAIN; it is excluded from
   ''' serialization.
   ''' </summary>
   <IgnoreSerialization>
   Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

   Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
      Get
         ' Returns a new list on each call, so adding to it does not change RndvPlAuLang; use
         ' AttachLanguageEntity to add rows.
         Return Me.RndvPlAuLang.Cast(Of ILanguageEntity)().ToList()
      End Get
   End Property

   Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
      ' Nothing is ignored; an object that is not a RndvPlAuLang makes DirectCast throw
      ' InvalidCastException.
      If aLangEntity IsNot Nothing Then
         Me.RndvPlAuLang.Add(DirectCast(aLangEntity, RndvPlAuLang))
      End If
   End Sub

   ''' <summary>
   ''' First key part; it shares its storage with PL.
   ''' </summary>
   <EntityKey(1)>
   Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
      Get
         Return _PL
      End Get
      Set(value As Decimal)
         _PL = value
      End Set
   End Property

   Public Property AU As Decimal Implements IAttributeEntity.AU

   Public Property AU_VERSION As Decimal Implements IAttributeEntity.AU_VERSION

   Public Property AUSEQ As Decimal Implements IAttributeEntity.AUSEQ

   ''' <summary>
   ''' Read-only from outside; the protected setter keeps VALUE_COMPUTED_TEMP in step.
   ''' </summary>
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

   Private Property mWHAT As String

   Public Property WHAT As String Implements IAuditable.WHAT
      Get
         Return mWHAT
      End Get
      Set(value As String)
         ' Once WHAT holds the ObjectCreated description, later assignments are ignored. For
         ' example, setting it to that description and then to another value leaves the creation
         ' marker in place.
         If mWHAT <> EnumExtensions.GetDescription(RnD.Common.Enums.What.ObjectCreated) Then
            mWHAT = value
         End If
      End Set
   End Property

   Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

   Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

   Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

   ''' <summary>
   ''' History recording is on by default for each new instance.
   ''' </summary>
   Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

   Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
      Get
         ' The entity carries its own audit fields, so it is its own auditable entity.
         Return Me
      End Get
   End Property

   Public Overridable Property RndvPl As RndvPl

   Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

   Public Overridable Property RndvPlAuLang As ICollection(Of RndvPlAuLang)

   Public Sub New()
      ' Starts with an empty set so AttachLanguageEntity and LanguageView work before any rows are
      ' loaded.
      Me.RndvPlAuLang = New HashSet(Of RndvPlAuLang)
   End Sub

   Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
   End Function

#Region "Properties For Language Table"

   ''' <summary>
   ''' Main-column value that VALUE reads and writes when no language delegate is set.
   ''' </summary>
   <Obsolete>
   Public Property VALUE_MAIN As String
      Get
         Return _VALUE_MAIN
      End Get
      Protected Set(value As String)
         _VALUE_MAIN = value
      End Set
   End Property
#End Region

End Class
#End Region


''' <summary>
''' Uses the same value, language and audit handling as RndvPlAu, but is keyed by the plate plus IC
''' and ICNODE and linked to RndvPlIc instead of RndvPl.
''' </summary>
<HistoryTable(GetType(RndvPlIcHs))>
<HistoryDetails(GetType(RndvPlIcAuHsDetails))>
Public Class RndvPlIcAu
   Inherits BaseEntity
   Implements IHasAttributeEntity(Of RndvAu)

   Implements IEntityWithComment
   Implements IEventRules
   Implements IHasLocalizableValue
   Implements IAttributeEntity
   Implements IHasOverridableLanguageEntity
   Implements IHasParentLanguageEntity
   Implements IEntity
   Implements IAuditable
   Implements IHasAuditableEntity

   ''' <summary>
   ''' Shared with ROOT_PARENT_ID, exactly as in RndvPlAu.
   ''' </summary>
   Private _PL As Decimal
   Public Property PL As Decimal
       Get
           Return _PL
       End Get
       Set(value As Decimal)
           _PL = value
       End Set
   End Property
   Private _VALUE_COMPUTED As String
   Private _VALUE_MAIN As String

   Public Property WHY As String Implements IEntityWithComment.WHY

   Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
      Get
         Return Me.RndvAu
      End Get
   End Property

   Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasOverridableLanguageEntity.LocalizablePropertyNameMapping
      Get
         ' Cached under this class's runtime type name, and maps RndvPlIcAuLang.VALUE to the
         ' definition's DEFAULT_VALUE.
         Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name, New Dictionary(Of PropertyInfo, PropertyInfo) From {{GetType(RndvPlIcAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}})
      End Get
   End Property

   ''' <summary>
   ''' Cache of the last written value, read by VALUE only while a language delegate is set.
   ''' </summary>
   Private Property VALUE_COMPUTED_TEMP As String = VALUE_COMPUTED

   Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

   Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
      Get
         If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
            Return VALUE_COMPUTED_TEMP
         Else
            Return VALUE_MAIN
         End If
      End Get
      Set(value As String)
         ' As in RndvPlAu, blank input becomes Nothing before either branch stores it.
         If String.IsNullOrWhiteSpace(value) Then
            value = Nothing
         End If
         If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
            ' The lookup uses the literal "RndvPlIcAu", which must match the cache entry for this
            ' class; Single throws unless exactly one VALUE entry exists.
            Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvPlIcAu").Single(Function(x) x.Name = "VALUE"), value, Me)
         Else
            VALUE_MAIN = value
         End If
         VALUE_COMPUTED_TEMP = value
      End Set
   End Property

   Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
      Get
         If Me.RndvAu IsNot Nothing Then
            Return Me.RndvAu.FORMAT
         Else
            Return String.Empty
         End If
      End Get
   End Property

   <IgnoreSerialization>
   Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

   Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
      Get
         ' A copy; changes to it do not reach RndvPlIcAuLang.
         Return Me.RndvPlIcAuLang.Cast(Of ILanguageEntity)().ToList()
      End Get
   End Property

   Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
      If aLangEntity IsNot Nothing Then
         ' Throws InvalidCastException for a language row of any other type.
         Me.RndvPlIcAuLang.Add(DirectCast(aLangEntity, RndvPlIcAuLang))
      End If
   End Sub

   <EntityKey(1)>
   Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
      Get
         Return _PL
      End Get
      Set(value As Decimal)
         _PL = value
      End Set
   End Property

   ''' <summary>
   ''' IC and ICNODE complete the three-part key after ROOT_PARENT_ID.
   ''' </summary>
   <EntityKey(2)>
   Public Property IC As Decimal

   <EntityKey(3)>
   Public Property ICNODE As Decimal

   Public Property AU As Decimal Implements IAttributeEntity.AU

   Public Property AU_VERSION As Decimal Implements IAttributeEntity.AU_VERSION

   Public Property AUSEQ As Decimal Implements IAttributeEntity.AUSEQ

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

   Private Property mWHAT As String

   Public Property WHAT As String Implements IAuditable.WHAT
      Get
         Return mWHAT
      End Get
      Set(value As String)
         ' Same rule as in RndvPlAu: once the ObjectCreated description is stored, it is never
         ' replaced.
         If mWHAT <> EnumExtensions.GetDescription(RnD.Common.Enums.What.ObjectCreated) Then
            mWHAT = value
         End If
      End Set
   End Property

   Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

   Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

   Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

   Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

   Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
      Get
         Return Me
      End Get
   End Property

   Public Overridable Property RndvPlIc As RndvPlIc

   Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

   Public Overridable Property RndvPlIcAuLang As ICollection(Of RndvPlIcAuLang)

#Region "Properties for language tables"

   <Obsolete>
   Public Property VALUE_MAIN As String
      Get
         Return _VALUE_MAIN
      End Get
      Protected Set(value As String)
         _VALUE_MAIN = value
      End Set
   End Property

#End Region

   Public Sub New()
      ' New instances get a non-null, empty language set.
      Me.RndvPlIcAuLang = New HashSet(Of RndvPlIcAuLang)
   End Sub

   Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
   End Function

End Class
