' RndvPl is a plate entity that stores typed values as strings and forwards many interface members
' to its own properties and collections. Flags and the access right are kept in *_STR fields and
' converted to enums on each read, and converted back to description strings on each write. The
' two localizable texts have two modes: while UpdateLanguageInstanceDelegate is set, writes are
' passed to that delegate and reads come from the *_COMPUTED fields; otherwise both use the *_MAIN
' fields. Access rights, language rows and child records live in collections that start as empty
' HashSets. Audit fields, lifecycle ids and history settings are exposed through the interfaces
' the class implements.
Imports RnD.Model.EF.Interfaces
Imports RnD.Common.Interfaces
Imports System.ComponentModel
Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnD.Model.EF.Language
Imports RnD.Common.MetaData

<ObjectType(ObjectType.Plate, 32), HistoryTable(GetType(RndvPlHs)), HistoryDetails(GetType(RndvPlHsDetails))>
Partial Public Class RndvPl
  Inherits BaseEntity
  Implements IEventRules, IUiSynchronizable, IEntityWithAccessRights,
    IHasLanguageEntity, IHasDescriptions, IHasParentLanguageEntity, IEntityWithLifecycle, IAuditable,
    IHasAuditableEntity, IEntityWithExecDates, IDeactivatableEntity, IHasSequence, IStatusChangingEntity, IEntityWithLastComment

  ''' <summary>
  ''' Forwards to AR, so reading and writing the access right goes through the string conversion in
  ''' AR and AR_STR.
  ''' </summary>
  Private Property AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
    Get
      Return AR
    End Get
    Set(value As AccessRight)
      AR = value
    End Set
  End Property

  ''' <summary>
  ''' ToList builds a new list on each call, so adding to the result does not change RndvPlAc.
  ''' </summary>
  Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
    Get
      Return RndvPlAc.Cast(Of IAccessRightEntity)().ToList()
    End Get
  End Property

  ''' <summary>
  ''' The plate type RndvPlt is the parent language entity; LocalizablePropertyNameMapping maps this
  ''' entity's language columns onto that parent's columns.
  ''' </summary>
  Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
    Get
      Return RndvPlt
    End Get
  End Property


  Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
    Get
      ' The mapping is cached under the runtime type name, and the first dictionary stored for a
      ' name is kept. The new dictionary passed to GetOrAdd is still built on every call, even
      ' when a cached one is returned. PT_SHORT_DESC maps to the parent's SHORT_DESC, and
      ' DESCRIPTION maps to DESCRIPTION.
      Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, New Dictionary(Of PropertyInfo, PropertyInfo) From {
        {GetType(RndvPlLang).GetProperty("PT_SHORT_DESC"), GetType(RndvPltLang).GetProperty("SHORT_DESC")},
        {GetType(RndvPlLang).GetProperty("DESCRIPTION"), GetType(RndvPltLang).GetProperty("DESCRIPTION")}
      })
    End Get
  End Property

  ''' <summary>
  ''' Every localizable View should implement this interface in order to support multilanguage (will be set with the Language View in the filter process)
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  ''' 

  <IgnoreTrack, Filterable>
  Public Property PT_SHORT_DESC As String
    Get
      ' Language mode is on only while the delegate is set. In that mode the getter returns the
      ' computed value, which is the last value written through this setter or loaded into that
      ' field.
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return PT_SHORT_DESC_COMPUTED
      Else
        Return PT_SHORT_DESC_MAIN
      End If
    End Get
    Set(value As String)
      ' Blank input is normalized, so for example "   " or "" is stored as Nothing.
      If String.IsNullOrWhiteSpace(value) Then value = Nothing
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        ' Single throws unless the cached localizable properties of RndvPl contain exactly one
        ' property named PT_SHORT_DESC. In this branch the MAIN field is left unchanged.
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvPl)).Single(Function(x) x.Name = NameOf(PT_SHORT_DESC)), value, Me)
      Else
        PT_SHORT_DESC_MAIN = value
      End If
      ' The computed field is updated in both modes, so a read in language mode right after a
      ' write returns the new value.
      PT_SHORT_DESC_COMPUTED = value
    End Set
  End Property

  ''' <summary>
  ''' Follows the same two-mode pattern as PT_SHORT_DESC, using DESCRIPTION_MAIN and
  ''' DESCRIPTION_COMPUTED.
  ''' </summary>
  Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
    Get
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return DESCRIPTION_COMPUTED
      Else
        Return DESCRIPTION_MAIN
      End If
    End Get
    Set(value As String)
      If String.IsNullOrWhiteSpace(value) Then value = Nothing
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvPl)).Single(Function(x) x.Name = NameOf(DESCRIPTION)), value, Me)
      Else
        DESCRIPTION_MAIN = value
      End If
      DESCRIPTION_COMPUTED = value
    End Set
  End Property

#Region " Language Interface implementation "

  ''' <summary>
  ''' This backing field is the only place the language delegate is stored. Whether it is Nothing
  ''' decides which mode PT_SHORT_DESC and DESCRIPTION use.
  ''' </summary>
  Private _AddLanguageInstanceDelegate As AddLanguageInstance

  <IgnoreSerialization>
  Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
    Get
      Return _AddLanguageInstanceDelegate
    End Get
    Set(value As AddLanguageInstance)
      _AddLanguageInstanceDelegate = value
    End Set
  End Property

  ''' <summary>
  ''' This returns a new list copied from RndvPlLang; to add a language row, use
  ''' AttachLanguageEntity rather than adding to this result.
  ''' </summary>
  Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
    Get
      Return RndvPlLang.Cast(Of ILanguageEntity).ToList
    End Get
  End Property
  ''' <summary>
  ''' fills the correct collection with the parent entity
  ''' </summary>
  ''' <param name="aLangEntity"></param>
  ''' <remarks>must be implemented from the parent entity</remarks>
  Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
    ' A Nothing argument is ignored. Any entity that is not an RndvPlLang makes DirectCast throw
    ' InvalidCastException.
    If aLangEntity IsNot Nothing Then Me.RndvPlLang.Add(DirectCast(aLangEntity, RndvPlLang))
  End Sub
#End Region

  ''' <summary>
  ''' Marked as key part 1 of the entity.
  ''' </summary>
  <EntityKey(1)>
  Public Property PL As Decimal

  Private _PL_VALUE As String
  ''' <summary>
  ''' PL_VALUE and SHORT_DESC share _PL_VALUE, so setting either one changes both.
  ''' </summary>
  Public Property PL_VALUE As String
      Get
          Return _PL_VALUE
      End Get
      Set(value As String)
          _PL_VALUE = value
      End Set
  End Property

  ''' <summary>
  ''' Used as the IHasDescriptions short description; it is another view of the value stored in
  ''' _PL_VALUE.
  ''' </summary>
  <Filterable>
  Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
    Get
      Return _PL_VALUE
    End Get
    Set(value As String)
      _PL_VALUE = value
    End Set
  End Property

  Public Property PT As Decimal?

  Public Property PT_VERSION As Decimal?

  Private _PT_SHORT_DESC_MAIN As String
  ''' <summary>
  ''' Equivalent to RndvMePt.SHORT_DESC
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks>
  ''' </remarks>
  <Obsolete> Public Property PT_SHORT_DESC_MAIN As String
    Get
      Return _PT_SHORT_DESC_MAIN
    End Get
    Protected Set(value As String)
      _PT_SHORT_DESC_MAIN = value
    End Set
  End Property

  Private _PT_SHORT_DESC_COMPUTED As String
  ''' <summary>
  ''' Holds the value returned by PT_SHORT_DESC in language mode.
  ''' </summary>
  <Obsolete> Public Property PT_SHORT_DESC_COMPUTED As String
    Get
      Return _PT_SHORT_DESC_COMPUTED
    End Get
    Protected Set(value As String)
      _PT_SHORT_DESC_COMPUTED = value
    End Set
  End Property


  Public Property COL_MAX As Decimal
  Public Property ROW_MAX As Decimal

  Private _COMPLETE_STR As String
  <Obsolete> Public Property COMPLETE_STR As String
    Get
      Return _COMPLETE_STR
    End Get
    Protected Set(value As String)
      _COMPLETE_STR = value
    End Set
  End Property
  ''' <summary>
  ''' Reads convert the stored string with ConvertNullableBool, and writes store the enum's
  ''' description text. LOG_HS, ACTIVE and ALLOW_ANY_IP follow the same pattern.
  ''' </summary>
  <Filterable> Public Property COMPLETE As NullableBool
    Get
      Return ConvertNullableBool(COMPLETE_STR)
    End Get
    Set(value As NullableBool)
      COMPLETE_STR = value.GetDescription
    End Set
  End Property

  Public Property RESULTVALIDATION_CF As String
  Public Property PLATEHEADER_CF As String
  <Filterable> Public Property PL_TP As String

  Private _DESCRIPTION_MAIN As String
  ''' <summary>
  ''' Holds the non-localized description used when no language delegate is set. The setter is
  ''' protected.
  ''' </summary>
  <Obsolete> Public Property DESCRIPTION_MAIN As String
    Get
      Return _DESCRIPTION_MAIN
    End Get
    Protected Set(value As String)
      _DESCRIPTION_MAIN = value
    End Set
  End Property

  Private _DESCRIPTION_COMPUTED As String
  ''' <summary>
  ''' Holds the value returned by DESCRIPTION in language mode.
  ''' </summary>
  <Obsolete> Public Property DESCRIPTION_COMPUTED As String
    Get
      Return _DESCRIPTION_COMPUTED
    End Get
    Protected Set(value As String)
      _DESCRIPTION_COMPUTED = value
    End Set
  End Property

  Private _CREATION_DATE As DateTimeOffset?
  <Filterable> Public Property CREATION_DATE As DateTimeOffset?
    Get
      Return _CREATION_DATE
    End Get
    Set(value As DateTimeOffset?)
      _CREATION_DATE = value
    End Set
  End Property

  Public Property EXEC_START_DATE As DateTimeOffset? Implements IEntityWithExecDates.EXEC_START_DATE

  Public Property EXEC_END_DATE As DateTimeOffset? Implements IEntityWithExecDates.EXEC_END_DATE

  ''' <summary>
  ''' Person Id who created the entity
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Filterable> Public Property CREATED_BY As Decimal?

  ''' <summary>
  ''' Good if it's possible to groups Experiments into buckets
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Filterable> Public Property PRIORITY As Decimal?
  <Filterable> Public Property DUE_DATE As DateTimeOffset?

  <Filterable> Public Property RESPONSIBLE As Decimal?

  <Filterable> Public Property DATE1 As DateTimeOffset?
  <Filterable> Public Property DATE2 As DateTimeOffset?
  <Filterable> Public Property DATE3 As DateTimeOffset?
  <Filterable> Public Property DATE4 As DateTimeOffset?
  <Filterable> Public Property DATE5 As DateTimeOffset?
  Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT

  Private _LOG_HS_STR As String
  <Obsolete>
  Public Property LOG_HS_STR As String
    Get
      Return _LOG_HS_STR
    End Get
    Protected Set(value As String)
      _LOG_HS_STR = value
    End Set
  End Property
  Public Property LOG_HS As NullableBool
    Get
      Return ConvertNullableBool(LOG_HS_STR)
    End Get
    Set(value As NullableBool)
      LOG_HS_STR = value.GetDescription
    End Set
  End Property

  Private _ALLOW_MODIFY_STR As String
  <Obsolete>
  Public Property ALLOW_MODIFY_STR As String
    Get
      Return _ALLOW_MODIFY_STR
    End Get
    Protected Set(value As String)
      _ALLOW_MODIFY_STR = value
    End Set
  End Property
  ''' <summary>
  ''' Backed by ALLOW_MODIFY_STR through ConvertAllowModify and GetDescription, so the stored string
  ''' must match an AllowModify description to round-trip.
  ''' </summary>
  Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
    Get
      Return ConvertAllowModify(ALLOW_MODIFY_STR)
    End Get
    Set(value As AllowModify)
      ALLOW_MODIFY_STR = value.GetDescription
    End Set
  End Property

  Private _ACTIVE_STR As String
  <Obsolete> Public Property ACTIVE_STR As String
    Get
      Return _ACTIVE_STR
    End Get
    Protected Set(value As String)
      _ACTIVE_STR = value
    End Set
  End Property

  Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
    Get
      Return ConvertNullableBool(ACTIVE_STR)
    End Get
    Set(value As NullableBool)
      ACTIVE_STR = value.GetDescription
    End Set
  End Property

  Public Property LC As Decimal? Implements IEntityWithLifecycle.LC

  Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION

  Public Property SS As Decimal? Implements IEntityWithLifecycle.SS


  Private _ALLOW_ANY_IP_STR As String
  <Obsolete> Public Property ALLOW_ANY_IP_STR As String
    Get
      Return _ALLOW_ANY_IP_STR
    End Get
    Protected Set(value As String)
      _ALLOW_ANY_IP_STR = value
    End Set
  End Property
  Public Property ALLOW_ANY_IP As NullableBool
    Get
      Return ConvertNullableBool(ALLOW_ANY_IP_STR)
    End Get
    Set(value As NullableBool)
      ALLOW_ANY_IP_STR = value.GetDescription
    End Set
  End Property

  Private _AR_STR As String
  ''' <summary>
  ''' Defined the access level and gives information about type of personell you need to work in this domain.
  ''' like Engineer in Chemistry lab.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Obsolete> Public Property AR_STR As String
    Get
      Return _AR_STR
    End Get
    Protected Set(value As String)
      _AR_STR = value
    End Set
  End Property
  ''' <summary>
  ''' Backed by AR_STR through ConvertAccessRight and GetDescription; the private AccessRight
  ''' interface member reads and writes through here.
  ''' </summary>
  Public Property AR As AccessRight
    Get
      Return ConvertAccessRight(AR_STR)
    End Get
    Set(value As AccessRight)
      AR_STR = value.GetDescription
    End Set
  End Property

  Public Property WELL_ASSIGNMENT_LY As Decimal?
  Public Property WELL_ASSIGNMENT_LY_VERSION As Decimal?
  Public Property WELL_DATA_ENTRY_LY As Decimal?
  Public Property WELL_DATA_ENTRY_LY_VERSION As Decimal?
  Public Property WELL_VALIDATION_LY As Decimal?
  Public Property WELL_VALIDATION_LY_VERSION As Decimal?

  ''' <summary>
  ''' Starts as Nothing and is created on first access, so LifeCycleEvaluationPath never returns
  ''' Nothing. Callers share and change this one list.
  ''' </summary>
  Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

  Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
    Get
      If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)
      Return mLifeCycleEvaluationPath
    End Get
  End Property

  Private Property mWHAT As String

  ''' <summary>
  ''' Once WHAT holds the batch-delete description, later writes are ignored, so a batch-delete mark
  ''' cannot be overwritten. The first write always succeeds, because VB compares a Nothing string
  ''' as empty.
  ''' </summary>
  Public Property WHAT As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get

    Set(value As String)
      If mWHAT <> Global.RnD.Common.Enums.What.WHAT_BTCH_DELETE.GetDescription Then
        mWHAT = value
      End If
    End Set
  End Property

  Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ


  ''' <summary>
  ''' History is on by default for new instances.
  ''' </summary>
  Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

  ''' <summary>
  ''' The entity is its own auditable object.
  ''' </summary>
  Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property

  ''' <summary>
  ''' Starts as an empty HashSet, so AccessRights works on a new instance. This collection is the
  ''' source of the AccessRights list.
  ''' </summary>
  <AccessRightObject>
  Public Overridable Property RndvPlAc As ICollection(Of RndvPlAc) = New HashSet(Of RndvPlAc)

  ''' <summary>
  ''' Reference to the current RndvLc of this entity.
  ''' For entities without a RndvLc (not having an column LC in the db), this value is null
  ''' </summary>
  Public Overridable Property RndvLc As RndvLc

  ''' <summary>
  ''' Reference to the current RndvSs of this entity.
  ''' For entities without a RndvSs (not having an column SS in the db), this value is null
  ''' </summary>
  Public Overridable Property RndvSs As RndvSs

  ''' <summary>
  ''' Backs LanguageView and receives entities passed to AttachLanguageEntity.
  ''' </summary>
  Public Overridable Property RndvPlLang As ICollection(Of RndvPlLang) = New HashSet(Of RndvPlLang)

  ''' <summary>
  ''' Claas generator will define the type of the plate in Domain lookup ;)
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  <ConfigurationalObject> Public Overridable Property RndvPlt As RndvPlt

  ''' <summary>
  ''' Like the other child collections below, this starts empty, so code can enumerate or add to it
  ''' without a null check.
  ''' </summary>
  Public Overridable Property RndvPlAu As ICollection(Of RndvPlAu) = New HashSet(Of RndvPlAu)

  Public Overridable Property RndvPlIc As ICollection(Of RndvPlIc) = New HashSet(Of RndvPlIc)

  Public Overridable Property RndvPlIi As ICollection(Of RndvPlIi) = New HashSet(Of RndvPlIi)

  Public Overridable Property RndvRqPl As ICollection(Of RndvRqPl) = New HashSet(Of RndvRqPl)

  Public Overridable Property RndvPlScMeCell As ICollection(Of RndvPlScMeCell) = New HashSet(Of RndvPlScMeCell)

  Public Overridable Property RndvPlSc As ICollection(Of RndvPlSc) = New HashSet(Of RndvPlSc)

  Public Overrides Function ToString() As String
    ' The text is produced entirely by RnDConnection.GetStringFunction for this instance.
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class
