' Defines two versioned association entities, RndvStIp and RndvRtIp, with the same members except
' for their first key (ST or RT), their language collection and their history types. Each stores
' its flag and frequency settings as text and exposes them through enum-typed wrappers that
' convert on every read and write. DSP_TITLE is read from and written to different places
' depending on whether UpdateLanguageInstanceDelegate is set, so assign the delegate before
' writing titles. WHAT keeps its value once it records a deletion.
Imports System.ComponentModel
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.AssignmentFrequency
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData

''' <summary>
''' The two class attributes pair this entity with RndvStHs and RndvStIpHsDetails.
''' </summary>
<EF.Attributes.HistoryTable(GetType(RndvStHs))>
<EF.Attributes.HistoryDetails(GetType(RndvStIpHsDetails))>
Public Class RndvStIp
  Inherits BaseEntity
  Implements IHasLanguageEntity, IEntity, IAuditable, IHasAuditableEntity, IHasAssignmentFrequency, IEntityWithAttributes, IConfigurationalAssociationEntityWithVersioning

  <EF.Attributes.IgnoreTrack>
  Public Property DSP_TITLE As String
    Get
      ' Without a delegate the title comes from DSP_TITLE_MAIN. With one, it comes from
      ' DSP_TITLE_COMPUTED, which holds only what this setter last wrote. A title already in
      ' DSP_TITLE_MAIN therefore reads as Nothing after a delegate is attached, until the setter
      ' runs.
      Return If(UpdateLanguageInstanceDelegate Is Nothing, DSP_TITLE_MAIN, DSP_TITLE_COMPUTED)
    End Get
    Set(value As String)
      ' Blank input such as "" or "   " becomes Nothing, so an empty title is stored the same way
      ' as a missing one.
      If String.IsNullOrWhiteSpace(value) Then value = Nothing

      If Not UpdateLanguageInstanceDelegate Is Nothing Then
        ' Single finds the one localizable property named DSP_TITLE for this entity type and
        ' throws if the cache holds none or more than one. The delegate receives that metadata,
        ' the normalized value and this entity.
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvStIp").Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
      Else
        DSP_TITLE_MAIN = value
      End If

      ' This runs on both branches, so the getter's delegate path always returns the latest
      ' written value.
      DSP_TITLE_COMPUTED = value
    End Set
  End Property

  ''' <summary>
  ''' Setting or clearing this delegate switches DSP_TITLE between delegated storage and the local
  ''' DSP_TITLE_MAIN field.
  ''' </summary>
  <EF.Attributes.IgnoreSerialization>
  Property UpdateLanguageInstanceDelegate() As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

  Friend ReadOnly Property LanguageView() As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
    Get
      ' ToList builds a new list on each call, so changing the result leaves RndvStIpLang
      ' untouched. Use AttachLanguageEntity to add.
      Return RndvStIpLang.Cast(Of ILanguageEntity).ToList()
    End Get
  End Property

  Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
    ' Nothing is ignored. Other values are converted to RndvStIpLang when added to the collection.
    If Not aLangEntity Is Nothing Then
      RndvStIpLang.Add(aLangEntity)
    End If
  End Sub


  ''' <summary>
  ''' ST, VERSION, IP and SEQ carry key positions 1, 2, 3 and 5. Keep these numbers
  ''' when adding key parts.
  ''' </summary>
  <EF.Attributes.EntityKey(1)>
  Public Property ST() As Decimal

  <EF.Attributes.EntityKey(2)>
  Property VERSION As Decimal Implements IConfigurationalAssociationEntityWithVersioning.VERSION
  <EF.Attributes.EntityKey(3)>
  Public Property IP() As Decimal
  ''' <summary>
  ''' IP_VERSION is nullable and has no EntityKey attribute, so it does not take part in identifying
  ''' a row.
  ''' </summary>
  Public Property IP_VERSION() As [Decimal]?
  <EF.Attributes.EntityKey(5)>
  Public Property SEQ() As Decimal

  ''' <summary>
  ''' Raw text behind FREQ_TP. Because its setter is Protected, outside code changes it only through
  ''' FREQ_TP.
  ''' </summary>
  Private _FREQ_TP_STR As String

  <Obsolete()>
  Public Property FREQ_TP_STR As String
    Get
      Return _FREQ_TP_STR
    End Get
    Protected Set(value As String)
      _FREQ_TP_STR = value
    End Set
  End Property

  <[ReadOnly](True)>
  Property FREQ_TP As FrequencyType Implements IHasAssignmentFrequency.FREQ_TP
    Get
      ' Each read parses the stored text again, and each write stores value.GetDescription(), so
      ' the string column is the only state.
      Return Enums.EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
    End Get
    Set(value As FrequencyType)
      FREQ_TP_STR = value.GetDescription()
    End Set
  End Property

  Property FREQ_VAL As Decimal Implements IHasAssignmentFrequency.FREQ_VAL
  Property FREQ_UNIT As String Implements IHasAssignmentFrequency.FREQ_UNIT

  Private _INVERT_FREQ_STR As String

  <Obsolete()>
  Public Property INVERT_FREQ_STR As String
    Get
      Return _INVERT_FREQ_STR
    End Get
    Protected Set(value As String)
      _INVERT_FREQ_STR = value
    End Set
  End Property

  <[ReadOnly](True)>
  Property INVERT_FREQ As NullableBool Implements IHasAssignmentFrequency.INVERT_FREQ
    Get
      ' Same text-backed pattern as FREQ_TP, using ConvertNullableBool over INVERT_FREQ_STR.
      Return Enums.EdmFunctions.ConvertNullableBool(INVERT_FREQ_STR)
    End Get
    Set(value As NullableBool)
      INVERT_FREQ_STR = value.GetDescription()
    End Set
  End Property

  Property LAST_SCHED As DateTimeOffset? Implements IHasAssignmentFrequency.LAST_SCHED
  Property LAST_CNT As Decimal Implements IHasAssignmentFrequency.LAST_CNT
  Property LAST_VAL As String Implements IHasAssignmentFrequency.LAST_VAL

  Private _INHERIT_AU_STR As String

  <Obsolete()>
  Public Property INHERIT_AU_STR As String
    Get
      Return _INHERIT_AU_STR
    End Get
    Protected Set(value As String)
      _INHERIT_AU_STR = value
    End Set
  End Property

  <[ReadOnly](True)>
  Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
    Get
      ' Same text-backed pattern, with INHERIT_AU_STR parsed by ConvertThreeState.
      Return Enums.EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
    End Get
    Set(value As ThreeState)
      INHERIT_AU_STR = value.GetDescription()
    End Set
  End Property

  Private _IS_PROTECTED_STR As String

  <Obsolete()>
  Public Property IS_PROTECTED_STR As String
    Get
      Return _IS_PROTECTED_STR
    End Get
    Protected Set(value As String)
      _IS_PROTECTED_STR = value
    End Set
  End Property

  ''' <summary>
  ''' Text-backed like INHERIT_AU, but it belongs to no interface and has no ReadOnly attribute.
  ''' </summary>
  Public Property IS_PROTECTED As ThreeState
    Get
      Return Enums.EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
    End Get
    Set(value As ThreeState)
      IS_PROTECTED_STR = value.GetDescription()
    End Set
  End Property

  Private _HIDDEN_STR As String

  <Obsolete()>
  Public Property HIDDEN_STR As String
    Get
      Return _HIDDEN_STR
    End Get
    Protected Set(value As String)
      _HIDDEN_STR = value
    End Set
  End Property

  ''' <summary>
  ''' HIDDEN follows the same ThreeState conversion over HIDDEN_STR.
  ''' </summary>
  Public Property HIDDEN As ThreeState
    Get
      Return Enums.EdmFunctions.ConvertThreeState(HIDDEN_STR)
    End Get
    Set(value As ThreeState)
      HIDDEN_STR = value.GetDescription()
    End Set
  End Property
  Public Property IMG_LINK() As String

  Private _DSP_TITLE_COMPUTED As String

  ''' <summary>
  ''' Written by the DSP_TITLE setter on every assignment, and read by its getter only while a
  ''' delegate is attached.
  ''' </summary>
  <Obsolete()>
  Public Property DSP_TITLE_COMPUTED As String
    Get
      Return _DSP_TITLE_COMPUTED
    End Get
    Protected Set(value As String)
      _DSP_TITLE_COMPUTED = value
    End Set
  End Property

  Private _DSP_TITLE_MAIN As String

  ''' <summary>
  ''' Written by the DSP_TITLE setter only when no delegate is attached.
  ''' </summary>
  <Obsolete>
  Public Property DSP_TITLE_MAIN As String
    Get
      Return _DSP_TITLE_MAIN
    End Get
    Protected Set(value As String)
      _DSP_TITLE_MAIN = value
    End Set
  End Property

  Public Property POSITION As Decimal

  ''' <summary>
  ''' Backing store for WHAT. It is private, so the Deleted guard in WHAT cannot be bypassed from
  ''' outside.
  ''' </summary>
  Private Property mWHAT As String

  <[ReadOnly](True)>
  Property WHAT As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(value As String)
      ' Once mWHAT holds What.Deleted.GetDescription(), every later assignment returns early. For
      ' example, setting WHAT to the Deleted description and then to any other text leaves it at
      ' Deleted.
      If mWHAT = Global.RnD.Common.Enums.What.Deleted.GetDescription() Then Return

      mWHAT = value
    End Set
  End Property

  Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

  ''' <summary>
  ''' Every new instance starts with EnableHistory True until a caller turns it off.
  ''' </summary>
  Public Property EnableHistory() As Boolean = True Implements IAuditable.EnableHistory

  Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      ' The entity serves as its own audit record, so IHasAuditableEntity callers see these same
      ' WHAT, TR_SEQ and EV_SEQ values.
      Return Me
    End Get
  End Property

  ''' <summary>
  ''' Starts as an empty HashSet, so LanguageView and AttachLanguageEntity work on a new instance
  ''' without setup.
  ''' </summary>
  Public Overridable Property RndvStIpLang() As ICollection(Of RndvStIpLang) = New HashSet(Of RndvStIpLang)

  Public Overrides Function ToString() As String
    ' Text output comes entirely from RnDConnection.GetStringFunction, with no fields formatted
    ' here.
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class

''' <summary>
''' Mirrors RndvStIp member for member. Here the history types are RndvRtHs and RndvRtIpHsDetails,
''' and RT takes key position 1.
''' </summary>
<EF.Attributes.HistoryTable(GetType(RndvRtHs))>
<EF.Attributes.HistoryDetails(GetType(RndvRtIpHsDetails))>
Public Class RndvRtIp
  Inherits BaseEntity
  Implements IHasLanguageEntity, IEntity, IAuditable, IHasAuditableEntity, IHasAssignmentFrequency, IEntityWithAttributes, IConfigurationalAssociationEntityWithVersioning

  <EF.Attributes.IgnoreTrack>
  Public Property DSP_TITLE As String
    Get
      ' Same routing as RndvStIp: DSP_TITLE_MAIN without a delegate, otherwise the last value
      ' written to DSP_TITLE_COMPUTED.
      Return If(UpdateLanguageInstanceDelegate Is Nothing, DSP_TITLE_MAIN, DSP_TITLE_COMPUTED)
    End Get
    Set(value As String)
      If String.IsNullOrWhiteSpace(value) Then value = Nothing

      If Not UpdateLanguageInstanceDelegate Is Nothing Then
        ' The lookup key is "RndvRtIp", so the language cache needs exactly one DSP_TITLE entry
        ' under that name, or Single throws.
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvRtIp").Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
      Else
        DSP_TITLE_MAIN = value
      End If

      DSP_TITLE_COMPUTED = value
    End Set
  End Property

  <EF.Attributes.IgnoreSerialization>
  Property UpdateLanguageInstanceDelegate() As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

  Friend ReadOnly Property LanguageView() As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
    Get
      ' Returns a fresh copy of RndvRtIpLang, so edits to it are not kept.
      Return RndvRtIpLang.Cast(Of ILanguageEntity).ToList()
    End Get
  End Property

  Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
    ' Nothing is skipped. Other values are converted to RndvRtIpLang on Add.
    If Not aLangEntity Is Nothing Then
      RndvRtIpLang.Add(aLangEntity)
    End If
  End Sub


  ''' <summary>
  ''' RT replaces ST at key position 1. VERSION, IP and SEQ keep positions 2, 3 and 5.
  ''' </summary>
  <EF.Attributes.EntityKey(1)>
  Public Property RT() As Decimal

  <EF.Attributes.EntityKey(2)>
  Property VERSION As Decimal Implements IConfigurationalAssociationEntityWithVersioning.VERSION
  <EF.Attributes.EntityKey(3)>
  Public Property IP() As Decimal
  ''' <summary>
  ''' IP_VERSION is not part of the key here either.
  ''' </summary>
  Public Property IP_VERSION() As [Decimal]?
  <EF.Attributes.EntityKey(5)>
  Public Property SEQ() As Decimal

  Private _FREQ_TP_STR As String

  <Obsolete()>
  Public Property FREQ_TP_STR As String
    Get
      Return _FREQ_TP_STR
    End Get
    Protected Set(value As String)
      _FREQ_TP_STR = value
    End Set
  End Property

  <[ReadOnly](True)>
  Property FREQ_TP As FrequencyType Implements IHasAssignmentFrequency.FREQ_TP
    Get
      ' Each read parses FREQ_TP_STR, and each write stores the enum description. The other *_STR
      ' pairs below work the same way.
      Return Enums.EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
    End Get
    Set(value As FrequencyType)
      FREQ_TP_STR = value.GetDescription()
    End Set
  End Property

  Property FREQ_VAL As Decimal Implements IHasAssignmentFrequency.FREQ_VAL
  Property FREQ_UNIT As String Implements IHasAssignmentFrequency.FREQ_UNIT

  Private _INVERT_FREQ_STR As String

  <Obsolete()>
  Public Property INVERT_FREQ_STR As String
    Get
      Return _INVERT_FREQ_STR
    End Get
    Protected Set(value As String)
      _INVERT_FREQ_STR = value
    End Set
  End Property

  <[ReadOnly](True)>
  Property INVERT_FREQ As NullableBool Implements IHasAssignmentFrequency.INVERT_FREQ
    Get
      Return Enums.EdmFunctions.ConvertNullableBool(INVERT_FREQ_STR)
    End Get
    Set(value As NullableBool)
      INVERT_FREQ_STR = value.GetDescription()
    End Set
  End Property

  Property LAST_SCHED As DateTimeOffset? Implements IHasAssignmentFrequency.LAST_SCHED
  Property LAST_CNT As Decimal Implements IHasAssignmentFrequency.LAST_CNT
  Property LAST_VAL As String Implements IHasAssignmentFrequency.LAST_VAL

  Private _INHERIT_AU_STR As String

  <Obsolete()>
  Public Property INHERIT_AU_STR As String
    Get
      Return _INHERIT_AU_STR
    End Get
    Protected Set(value As String)
      _INHERIT_AU_STR = value
    End Set
  End Property

  <[ReadOnly](True)>
  Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
    Get
      Return Enums.EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
    End Get
    Set(value As ThreeState)
      INHERIT_AU_STR = value.GetDescription()
    End Set
  End Property

  Private _IS_PROTECTED_STR As String

  <Obsolete()>
  Public Property IS_PROTECTED_STR As String
    Get
      Return _IS_PROTECTED_STR
    End Get
    Protected Set(value As String)
      _IS_PROTECTED_STR = value
    End Set
  End Property

  Public Property IS_PROTECTED As ThreeState
    Get
      Return Enums.EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
    End Get
    Set(value As ThreeState)
      IS_PROTECTED_STR = value.GetDescription()
    End Set
  End Property

  Private _HIDDEN_STR As String

  <Obsolete()>
  Public Property HIDDEN_STR As String
    Get
      Return _HIDDEN_STR
    End Get
    Protected Set(value As String)
      _HIDDEN_STR = value
    End Set
  End Property

  Public Property HIDDEN As ThreeState
    Get
      Return Enums.EdmFunctions.ConvertThreeState(HIDDEN_STR)
    End Get
    Set(value As ThreeState)
      HIDDEN_STR = value.GetDescription()
    End Set
  End Property
  Public Property IMG_LINK() As String

  Private _DSP_TITLE_COMPUTED As String

  <Obsolete()>
  Public Property DSP_TITLE_COMPUTED As String
    Get
      Return _DSP_TITLE_COMPUTED
    End Get
    Protected Set(value As String)
      _DSP_TITLE_COMPUTED = value
    End Set
  End Property

  Private _DSP_TITLE_MAIN As String

  <Obsolete>
  Public Property DSP_TITLE_MAIN As String
    Get
      Return _DSP_TITLE_MAIN
    End Get
    Protected Set(value As String)
      _DSP_TITLE_MAIN = value
    End Set
  End Property

  Public Property POSITION As Decimal

  Private Property mWHAT As String

  <[ReadOnly](True)>
  Property WHAT As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(value As String)
      ' The same sticky Deleted rule as RndvStIp: after a deletion is recorded, later writes to
      ' WHAT are ignored.
      If mWHAT = Global.RnD.Common.Enums.What.Deleted.GetDescription() Then Return

      mWHAT = value
    End Set
  End Property

  Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

  ''' <summary>
  ''' History is on by default for each new RndvRtIp.
  ''' </summary>
  Public Property EnableHistory() As Boolean = True Implements IAuditable.EnableHistory

  Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property

  ''' <summary>
  ''' Initialized empty so the language members never meet a Nothing collection on a fresh instance.
  ''' </summary>
  Public Overridable Property RndvRtIpLang() As ICollection(Of RndvRtIpLang) = New HashSet(Of RndvRtIpLang)

  Public Overrides Function ToString() As String
    ' Formatting is delegated to RnDConnection.GetStringFunction, as in RndvStIp.
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class
