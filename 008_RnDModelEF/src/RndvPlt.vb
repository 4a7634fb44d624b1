' RndvPlt is a partial Entity Framework entity for one configuration record: numeric id, version,
' effective dates, grid limits, lifecycle, status and audit fields, and child collections. The
' attributes tag it as object type PlateType and link it to its history table and history detail
' types. Flags stored as strings in the `*_STR` properties are exposed as typed values that
' convert through EdmFunctions on each read and through GetDescription on each write. The short
' description and description go through UpdateLanguageInstanceDelegate when it is set, and
' otherwise through the `*_MAIN` columns. Many interface members are explicit aliases over these
' same properties, so both views share one stored value.
Imports System.Data.Entity
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Common.History
Imports RnD.Model.EF.Enums


<Attributes.ObjectType(ObjectType.PlateType, 36)>
<Attributes.HistoryTable(GetType(RndvPltHs))>
<Attributes.HistoryDetails(GetType(RndvPltHsDetails))>
Partial Public Class RndvPlt
 INHERITS BaseEntity
 IMPLEMENTS IEntityWithAccessRights
 IMPLEMENTS IHasLanguageEntity
 IMPLEMENTS IHasDescriptions
 IMPLEMENTS IEntityWithLifecycle
 IMPLEMENTS IAuditable
 IMPLEMENTS IHasAuditableEntity
 IMPLEMENTS IEntityWithAttributes
 IMPLEMENTS IConfigurationalEntityWithVersioning
 IMPLEMENTS IDeactivatableEntity
 IMPLEMENTS ITransferableEntityWithVersioning
 IMPLEMENTS RnD.Common.Interfaces.IHasSequence
 IMPLEMENTS IEntityWithEffectiveDates
 IMPLEMENTS IConfEntityWithNumericId
 IMPLEMENTS IStatusChangingEntity
 IMPLEMENTS IStatusChangingConfigurationEntity
 IMPLEMENTS IAssignableToWorkspace

 ''' <summary>
 ''' History is on from construction, and all seven child collections start as empty HashSets.
 ''' Children can then be added to a new entity before anything is loaded, and the collection
 ''' properties are not Nothing on it.
 ''' </summary>
 Public Sub New()
  EnableHistory = True
  Me.RndvPltAc = New HashSet(Of RndvPltAc)
  Me.RndvPltAu = New HashSet(Of RndvPltAu)
  Me.RndvPltWell = New HashSet(Of RndvPltWell)
  Me.RndvPltIp = New HashSet(Of RndvPltIp)
  Me.RndvPltMtCells = New HashSet(Of RndvPltMtCells)
  Me.RndvPl = New HashSet(Of RndvPl)
  Me.RndvPltLang = New HashSet(Of RndvPltLang)
 End Sub

 ''' <summary>
 ''' The interface view forwards to AR, which stores its value in AR_STR, so both names read and
 ''' write the same string.
 ''' </summary>
 Private Property IEntityWithAccessRights_AccessRight() As AccessRight Implements IEntityWithAccessRights.AccessRight
  Get
   Return Me.AR
  End Get
  Set(ByVal value As AccessRight)
   Me.AR = value
  End Set
 End Property

 ''' <summary>
 ''' Returns a new list on every call, so adding to or removing from the result does not change
 ''' RndvPltAc.
 ''' </summary>
 Private ReadOnly Property IEntityWithAccessRights_AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
  Get
   Return Me.RndvPltAc.Cast(Of IAccessRightEntity)().ToList()
  End Get
 End Property

 <Attributes.IgnoreSerialization()>
 Public Overloads Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
  Get
   ' While a language delegate is attached, reads return the last value passed to the setter
   ' rather than the main column.
   If UpdateLanguageInstanceDelegate IsNot Nothing Then Return Me.SHORT_DESC_COMPUTED
   Return Me.SHORT_DESC_MAIN
  End Get
  Set(ByVal value As String)
   ' Empty and whitespace-only text is stored as Nothing, so "" and "   " both end up null.
   If String.IsNullOrWhiteSpace(value) Then value = Nothing
   If UpdateLanguageInstanceDelegate IsNot Nothing Then
    ' Single throws if the cached metadata for "RndvPlt" has no entry named SHORT_DESC, or more
    ' than one.
    UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvPlt").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
   Else
    Me.SHORT_DESC_MAIN = value
   End If
   ' The computed value is updated on both branches, so a read after a write returns the value
   ' just written in either mode.
   Me.SHORT_DESC_COMPUTED = value
  End Set
 End Property

 <Attributes.IgnoreSerialization()>
 Public Overloads Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
  Get
   If UpdateLanguageInstanceDelegate IsNot Nothing Then Return Me.DESCRIPTION_COMPUTED
   Return Me.DESCRIPTION_MAIN
  End Get
  Set(ByVal value As String)
   ' Same normalisation and routing as SHORT_DESC: blank becomes Nothing, and the delegate gets
   ' the DESCRIPTION metadata entry.
   If String.IsNullOrWhiteSpace(value) Then value = Nothing
   If UpdateLanguageInstanceDelegate IsNot Nothing Then
    UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvPlt").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
   Else
    Me.DESCRIPTION_MAIN = value
   End If
   Me.DESCRIPTION_COMPUTED = value
  End Set
 End Property

 ''' <summary>
 ''' Attaching a delegate here switches SHORT_DESC and DESCRIPTION from the main columns to the
 ''' language path. The property is excluded from serialization.
 ''' </summary>
 <Attributes.IgnoreSerialization> Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

 Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
  Get
   ' Like the access-rights view, this is a snapshot copy of RndvPltLang.
   Return Me.RndvPltLang.Cast(Of ILanguageEntity)().ToList()
  End Get
 End Property

 ''' <summary>
 ''' Nothing is ignored without error. Any other object that is not a RndvPltLang makes DirectCast
 ''' throw InvalidCastException. Because the collection starts as a HashSet, an instance already in
 ''' it is not added twice.
 ''' </summary>
 Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity)
  If aLangEntity Is Nothing Then Return
  Me.RndvPltLang.Add(DirectCast(aLangEntity, RndvPltLang))
 End Sub

 Private Sub IHasLanguageEntity_AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
  AttachLanguageEntity(aLangEntity)
 End Sub

 Public Property PT As Decimal
 <Attributes.EntityKey(1)>
 Public Overloads Property ID As Decimal Implements IConfEntityWithNumericId.ID
  Get
   Return _PT
  End Get
  Set(ByVal value As Decimal)
   _PT = value
  End Set
 End Property

 ''' <summary>
 ''' The protected setter means outside code changes this value only through SHORT_DESC.
 ''' </summary>
 <Obsolete()>
 Public Property SHORT_DESC_COMPUTED As String
  Get
   Return _SHORT_DESC_COMPUTED
  End Get
  Protected Set(ByVal value As String)
   _SHORT_DESC_COMPUTED = value
  End Set
 End Property
 Private _SHORT_DESC_COMPUTED As String

 <Obsolete()>
 Public Property SHORT_DESC_MAIN As String
  Get
   Return _SHORT_DESC_MAIN
  End Get
  Protected Set(ByVal value As String)
   _SHORT_DESC_MAIN = value
  End Set
 End Property
 Private _SHORT_DESC_MAIN As String

 ''' <summary>
 ''' VERSION goes with the numeric ID for versioned configuration. The unversioned PL_LC and WELL_*
 ''' layout references below each have a matching VERSION column.
 ''' </summary>
 Public Property VERSION As Decimal Implements IConfigurationalEntityWithVersioning.VERSION

 Public Property EFFECTIVE_FROM As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_FROM

 Public Property EFFECTIVE_TILL As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_TILL

 <Obsolete()>
 Public Property DESCRIPTION_COMPUTED As String
  Get
   Return _DESCRIPTION_COMPUTED
  End Get
  Protected Set(ByVal value As String)
   _DESCRIPTION_COMPUTED = value
  End Set
 End Property
 Private _DESCRIPTION_COMPUTED As String

 <Obsolete()>
 Public Property DESCRIPTION_MAIN As String
  Get
   Return _DESCRIPTION_MAIN
  End Get
  Protected Set(ByVal value As String)
   _DESCRIPTION_MAIN = value
  End Set
 End Property
 Private _DESCRIPTION_MAIN As String

 Public Property COL_MAX As Decimal

 Public Property ROW_MAX As Decimal

 Public Property PLATEHEADER_CF As String

 Public Property RESULTVALIDATION_CF As String

 Public Property FILLING_PATTERN_CF As String

 Public Property PL_TP As String

 Public Property PL_LC As Decimal?

 Public Property PL_LC_VERSION As Decimal?

 Public Property PL_UC As String

 <Obsolete()>
 Public Property INHERIT_AU_STR As String
  Get
   Return _INHERIT_AU_STR
  End Get
  Protected Set(ByVal value As String)
   _INHERIT_AU_STR = value
  End Set
 End Property
 Private _INHERIT_AU_STR As String

 ''' <summary>
 ''' The getter converts the stored text on every read, so INHERIT_AU is only as correct as the
 ''' match between GetDescription and ConvertThreeState.
 ''' </summary>
 Public Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
  Get
   Return EdmFunctions.ConvertThreeState(Me.INHERIT_AU_STR)
  End Get
  Set(ByVal value As ThreeState)
   Me.INHERIT_AU_STR = value.GetDescription()
  End Set
 End Property

 <Obsolete()>
 Public Property ALLOW_MODIFY_STR As String
  Get
   Return _ALLOW_MODIFY_STR
  End Get
  Protected Set(ByVal value As String)
   _ALLOW_MODIFY_STR = value
  End Set
 End Property
 Private _ALLOW_MODIFY_STR As String

 ''' <summary>
 ''' ALLOW_MODIFY uses the same round trip between string and enum, through ConvertAllowModify.
 ''' </summary>
 Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
  Get
   Return EdmFunctions.ConvertAllowModify(Me.ALLOW_MODIFY_STR)
  End Get
  Set(ByVal value As AllowModify)
   Me.ALLOW_MODIFY_STR = value.GetDescription()
  End Set
 End Property

 <Obsolete()>
 Public Property ACTIVE_STR As String
  Get
   Return _ACTIVE_STR
  End Get
  Protected Set(ByVal value As String)
   _ACTIVE_STR = value
  End Set
 End Property
 Private _ACTIVE_STR As String

 ''' <summary>
 ''' ACTIVE, TRANSFERRED, ALLOW_ANY_IP and LOG_HS all use ConvertNullableBool on their own `*_STR`
 ''' column, so the stored text alone decides each value.
 ''' </summary>
 Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
  Get
   Return EdmFunctions.ConvertNullableBool(Me.ACTIVE_STR)
  End Get
  Set(ByVal value As NullableBool)
   Me.ACTIVE_STR = value.GetDescription()
  End Set
 End Property

 Public Property LC As Decimal? Implements RnD.Common.Interfaces.IEntityWithLifecycle.LC

 Public Property LC_VERSION As Decimal? Implements RnD.Common.Interfaces.IEntityWithLifecycle.LC_VERSION

 Public Property SS As Decimal? Implements RnD.Common.Interfaces.IStatusChangingEntity.SS

 <Obsolete()>
 Public Property TRANSFERRED_STR As String
  Get
   Return _TRANSFERRED_STR
  End Get
  Protected Set(ByVal value As String)
   _TRANSFERRED_STR = value
  End Set
 End Property
 Private _TRANSFERRED_STR As String

 ''' <summary>
 ''' This implements ITransferableEntity.TRANSFERRED, which is reached through the
 ''' ITransferableEntityWithVersioning declared on the class.
 ''' </summary>
 Public Property TRANSFERRED As NullableBool Implements ITransferableEntity.TRANSFERRED
  Get
   Return EdmFunctions.ConvertNullableBool(Me.TRANSFERRED_STR)
  End Get
  Set(ByVal value As NullableBool)
   Me.TRANSFERRED_STR = value.GetDescription()
  End Set
 End Property

 Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

 <Obsolete()>
 Public Property ALLOW_ANY_IP_STR As String
  Get
   Return _ALLOW_ANY_IP_STR
  End Get
  Protected Set(ByVal value As String)
   _ALLOW_ANY_IP_STR = value
  End Set
 End Property
 Private _ALLOW_ANY_IP_STR As String

 Public Property ALLOW_ANY_IP As NullableBool
  Get
   Return EdmFunctions.ConvertNullableBool(Me.ALLOW_ANY_IP_STR)
  End Get
  Set(ByVal value As NullableBool)
   Me.ALLOW_ANY_IP_STR = value.GetDescription()
  End Set
 End Property

 <Obsolete()>
 Public Property LOG_HS_STR As String
  Get
   Return _LOG_HS_STR
  End Get
  Protected Set(ByVal value As String)
   _LOG_HS_STR = value
  End Set
 End Property
 Private _LOG_HS_STR As String

 Public Property LOG_HS As NullableBool
  Get
   Return EdmFunctions.ConvertNullableBool(Me.LOG_HS_STR)
  End Get
  Set(ByVal value As NullableBool)
   Me.LOG_HS_STR = value.GetDescription()
  End Set
 End Property

 <Obsolete()>
 Public Property AR_STR As String
  Get
   Return _AR_STR
  End Get
  Protected Set(ByVal value As String)
   _AR_STR = value
  End Set
 End Property
 Private _AR_STR As String

 ''' <summary>
 ''' AR is the typed side of the access right. Both AR and the explicit
 ''' IEntityWithAccessRights.AccessRight write AR_STR.
 ''' </summary>
 Public Property AR As AccessRight
  Get
   Return EdmFunctions.ConvertAccessRight(Me.AR_STR)
  End Get
  Set(ByVal value As AccessRight)
   Me.AR_STR = value.GetDescription()
  End Set
 End Property

 Public Property WELL_ASSIGNMENT_LY As Decimal?

 Public Property WELL_ASSIGNMENT_LY_VERSION As Decimal

 Public Property WELL_DATA_ENTRY_LY As Decimal?

 Public Property WELL_DATA_ENTRY_LY_VERSION As Decimal

 Public Property WELL_VALIDATION_LY As Decimal?

 Public Property WELL_VALIDATION_LY_VERSION As Decimal

 ''' <summary>
 ''' The list is created on first access and then reused, so entries added through the property stay
 ''' for the life of this instance.
 ''' </summary>
 Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing
 Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
  Get
   If mLifeCycleEvaluationPath Is Nothing Then
    mLifeCycleEvaluationPath = New List(Of Decimal?)
   End If
   Return mLifeCycleEvaluationPath
  End Get
 End Property

 Private Property mWHAT As String

 Public Property WHAT As String Implements IAuditable.WHAT
  Get
   Return Me.mWHAT
  End Get
  Set(value As String)
   ' Once mWHAT holds the description text of What.Description, every later assignment is ignored.
   ' For example, setting it to that text and then to another value leaves the first value in
   ' place.
   If Me.mWHAT = Global.RnD.Common.Enums.What.Description.GetDescription() Then Return
   Me.mWHAT = value
  End Set
 End Property

 Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

 Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

 Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

 Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

 ''' <summary>
 ''' The entity is its own auditable object, so audit code reached through IHasAuditableEntity reads
 ''' WHAT, TR_SEQ and EV_SEQ from this instance.
 ''' </summary>
 ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
  Get
   Return Me
  End Get
 End Property

 ''' <summary>
 ''' This attribute marks RndvPltAc as the collection that holds access-right entries. The same
 ''' collection is what IEntityWithAccessRights.AccessRights casts and returns.
 ''' </summary>
 <Attributes.AccessRightObject()>
 Public Overridable Property RndvPltAc As ICollection(Of RndvPltAc)

 Public Overridable Property RndvPltAu As ICollection(Of RndvPltAu)

 Public Overridable Property RndvPltWell As ICollection(Of RndvPltWell)

 Public Overridable Property RndvPltIp As ICollection(Of RndvPltIp)

 Public Overridable Property RndvPltMtCells As ICollection(Of RndvPltMtCells)

 ''' <summary>
 ''' RndvSs and RndvLc are single navigation references. They sit next to the SS and LC ids above
 ''' and, unlike the collections, are not initialised in the constructor.
 ''' </summary>
 Public Overridable Property RndvSs As RndvSs

 Public Overridable Property RndvLc As RndvLc

 Public Overridable Property RndvPl As ICollection(Of RndvPl)

 Public Overridable Property RndvPltLang As ICollection(Of RndvPltLang)

 ''' <summary>
 ''' The text form comes entirely from RnDConnection.GetStringFunction, with this entity passed in.
 ''' </summary>
 Public Overrides Function ToString() As String
  Return RnDConnection.GetStringFunction(Me)
 End Function

End Class
