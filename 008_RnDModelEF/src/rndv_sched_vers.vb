' Defines per-language text rows for several parent entities, each class mapping a composite key
' made of its parent's key columns plus a language id. Each class exposes its language column
' through LanguageId and its owning row through ParentEntity, which is typed as IAuditable.
' Classes that implement ILanguageEntityHasValue also expose one text column under the shared
' Value member, and their AuditableEntity points at the parent. RndvPltLang is the exception: it
' implements IAuditable itself, carries its own history attributes and audit fields, and reports
' itself as the auditable entity. Every ToString delegates to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Enums

Partial Public Class RndvSchtAuLang
  Inherits BaseEntity
  Implements Common.Interfaces.ILanguageEntityHasValue
  Implements Common.Interfaces.IHasAuditableEntity
  Implements IEntity


  Public Sub New()
  End Sub

  ''' <summary>
  ''' Language property
  ''' </summary>
  ''' <remarks>Implements <seealso cref="Common.Interfaces.ILanguageEntity"/></remarks>
  Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
    Get
      ' LanguageId reads and writes LANG_ID directly, so code that uses the interface and code
      ' that uses the mapped column always see the same value.
      Return LANG_ID
    End Get
    Set(ByVal Value As Decimal)
      LANG_ID = Value
    End Set
  End Property

  ''' <summary>Get <seealso cref="RnD.Common.History.IAuditable"/> parent entity.</summary>
  ''' <remarks>This property is used in combination with the interface <seealso cref="Common.Interfaces.ILanguageEntity"/></remarks>
  Public ReadOnly Property ParentEntity() As RnD.Common.History.IAuditable Implements RnD.Common.Interfaces.ILanguageEntity.ParentEntity
    Get
      ' Returns the navigation property as IAuditable, so the result is Nothing until RndvSchtAu
      ' has been set or loaded.
      Return Me.RndvSchtAu
    End Get
  End Property

  ''' <summary>
  ''' VB names are case-insensitive, so this member cannot be called Value next to the VALUE column
  ''' property; the Implements clause still binds it to the interface's Value.
  ''' </summary>
  Public Property LanguageValue As String Implements RnD.Common.Interfaces.ILanguageEntityHasValue.Value
    Get
      Return VALUE
    End Get
    Set(ByVal newValue As String)
      VALUE = newValue
    End Set
  End Property

  ''' <summary>Get <seealso cref="RnD.Common.History.IAuditable"/> parent entity.</summary>
  ''' <remarks>This property is used in combination with the interface <seealso cref="Common.Interfaces.ILanguageEntity"/></remarks>
  Public ReadOnly Property AuditableEntity() As RnD.Common.History.IAuditable Implements RnD.Common.Interfaces.IHasAuditableEntity.AuditableEntity
    Get
      ' Forwards to ParentEntity, so audit handling done through IHasAuditableEntity is credited
      ' to the parent RndvSchtAu row and not to this language row.
      Return ParentEntity
    End Get
  End Property

  ''' <summary>
  ''' The EntityKey numbers give each column's position in the composite key, SCHT first and LANG_ID
  ''' fifth. One parent key combination can therefore have one row per language.
  ''' </summary>
  <Attributes.EntityKey(1)> _
    Public Property SCHT As Decimal

  <Attributes.EntityKey(2)> _
    Public Property VERSION As Decimal

  <Attributes.EntityKey(3)> _
    Public Property AU As Decimal

  <Attributes.EntityKey(4)> _
    Public Property AUSEQ As Decimal

  <Attributes.EntityKey(5)> _
  Public Property LANG_ID As Decimal

  Public Property VALUE As String

  ''' <summary>
  ''' Because this property is Overridable, a derived proxy type can override it, which is how
  ''' Entity Framework supplies lazy-loaded navigations.
  ''' </summary>
  Public Overridable Property RndvSchtAu As RndvSchtAu


  Public Overrides Function ToString() As String
    ' Text formatting is delegated to RnDConnection.GetStringFunction, so every class in this file
    ' builds its text the same way.
    Return RnDConnection.GetStringFunction(Me)

  End Function

End Class

Partial Public Class RndvSchLang
  Inherits BaseEntity
  Implements Common.Interfaces.ILanguageEntity
  Implements IEntity

  Public Sub New()

  End Sub

  ''' <summary>
  ''' Language property
  ''' </summary>
  ''' <remarks>Implements <seealso cref="Common.Interfaces.ILanguageEntity"/></remarks>
  Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
    Get
      Return LANG_ID
    End Get
    Set(ByVal Value As Decimal)
      LANG_ID = Value
    End Set
  End Property

  ''' <summary>Get <seealso cref="RnD.Common.History.IAuditable"/> parent entity.</summary>
  ''' <remarks>This property is used in combination with the interface <seealso cref="Common.Interfaces.ILanguageEntity"/></remarks>
  Public ReadOnly Property ParentEntity() As RnD.Common.History.IAuditable Implements RnD.Common.Interfaces.ILanguageEntity.ParentEntity
    Get
      ' Unlike the Value-carrying classes, this class implements only ILanguageEntity. It exposes
      ' no AuditableEntity, and its text is split across SHORT_DESC and DESCRIPTION.
      Return Me.RndvSch
    End Get
  End Property

  ''' <summary>
  ''' The two-part key is SCH followed by LANG_ID, which gives at most one row per SCH and language.
  ''' </summary>
  <Attributes.EntityKey(1)> _
    Public Property SCH As Decimal

  <Attributes.EntityKey(2)> _
  Public Property LANG_ID As Decimal

  Public Property SHORT_DESC As String

  Public Property DESCRIPTION As String

  Public Overridable Property RndvSch As RndvSch

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)

  End Function

End Class


Partial Public Class RndvSchEvIcLang
  Inherits BaseEntity
  Implements Common.Interfaces.ILanguageEntity
  Implements IEntity

  Public Sub New()

  End Sub

  ''' <summary>
  ''' Language property
  ''' </summary>
  ''' <remarks>Implements <seealso cref="Common.Interfaces.ILanguageEntity"/></remarks>
  Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
    Get
      Return LANG_ID
    End Get
    Set(ByVal Value As Decimal)
      LANG_ID = Value
    End Set
  End Property

  ''' <summary>Get <seealso cref="RnD.Common.History.IAuditable"/> parent entity.</summary>
  ''' <remarks>This property is used in combination with the interface <seealso cref="Common.Interfaces.ILanguageEntity"/></remarks>
  Public ReadOnly Property ParentEntity() As RnD.Common.History.IAuditable Implements RnD.Common.Interfaces.ILanguageEntity.ParentEntity
    Get
      ' Returns the RndvSchEvIc navigation as IAuditable. The key columns EV, IC and ICNODE below,
      ' together with LANG_ID, identify that parent plus a language.
      Return Me.RndvSchEvIc
    End Get
  End Property

  <Attributes.EntityKey(1)> _
    Public Property EV As Decimal

  <Attributes.EntityKey(2)> _
    Public Property IC As Decimal

  <Attributes.EntityKey(3)> _
    Public Property ICNODE As Decimal

  <Attributes.EntityKey(4)> _
  Public Property LANG_ID As Decimal

  ''' <summary>
  ''' IC_SHORT_DESC, DESCRIPTION and DSP_TITLE are plain mapped strings, and no interface member
  ''' exposes them.
  ''' </summary>
  Public Property IC_SHORT_DESC As String

  Public Property DESCRIPTION As String

  Public Property DSP_TITLE As String

  Public Overridable Property RndvSchEvIc As RndvSchEvIc


  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)

  End Function

End Class

Partial Public Class RndvSchEvIiLang
  Inherits BaseEntity
  Implements Common.Interfaces.ILanguageEntityHasValue
  Implements Common.Interfaces.IHasAuditableEntity
  Implements IEntity


  Public Sub New()
  End Sub

  ''' <summary>
  ''' Language property
  ''' </summary>
  ''' <remarks>Implements <seealso cref="Common.Interfaces.ILanguageEntity"/></remarks>
  Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
    Get
      Return LANG_ID
    End Get
    Set(ByVal Value As Decimal)
      LANG_ID = Value
    End Set
  End Property

  ''' <summary>Get <seealso cref="RnD.Common.History.IAuditable"/> parent entity.</summary>
  ''' <remarks>This property is used in combination with the interface <seealso cref="Common.Interfaces.ILanguageEntity"/></remarks>
  Public ReadOnly Property ParentEntity() As RnD.Common.History.IAuditable Implements RnD.Common.Interfaces.ILanguageEntity.ParentEntity
    Get
      ' Returns the RndvSchEvIi navigation as IAuditable, and AuditableEntity below forwards to it
      ' as well.
      Return Me.RndvSchEvIi
    End Get
  End Property

  ''' <summary>
  ''' The column here is named IIVALUE, so this property can take the interface name Value without a
  ''' case-insensitive clash. Reads and writes go straight through to IIVALUE.
  ''' </summary>
  Public Property Value As String Implements RnD.Common.Interfaces.ILanguageEntityHasValue.Value
    Get
      Return IIVALUE
    End Get
    Set(ByVal Value As String)
      IIVALUE = Value
    End Set
  End Property

  ''' <summary>Get <seealso cref="RnD.Common.History.IAuditable"/> parent entity.</summary>
  ''' <remarks>This property is used in combination with the interface <seealso cref="Common.Interfaces.ILanguageEntity"/></remarks>
  Public ReadOnly Property AuditableEntity() As RnD.Common.History.IAuditable Implements RnD.Common.Interfaces.IHasAuditableEntity.AuditableEntity
    Get
      Return ParentEntity
    End Get
  End Property

  <Attributes.EntityKey(1)> _
    Public Property EV As Decimal

  <Attributes.EntityKey(2)> _
    Public Property IC As Decimal

  <Attributes.EntityKey(3)> _
    Public Property ICNODE As Decimal

  ''' <summary>
  ''' IINODE extends the RndvSchEvIcLang key EV, IC, ICNODE by one more position, and LANG_ID moves
  ''' to fifth place.
  ''' </summary>
  <Attributes.EntityKey(4)> _
    Public Property IINODE As Decimal

  <Attributes.EntityKey(5)> _
    Public Property LANG_ID As Decimal

  Public Property II_SHORT_DESC As String

  Public Property IIVALUE As String

  Public Property DSP_TITLE As String

  Public Overridable Property RndvSchEvIi As RndvSchEvIi


  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)

  End Function

End Class

Partial Public Class RndvSchAuLang
  Inherits BaseEntity
  Implements Common.Interfaces.ILanguageEntityHasValue
  Implements Common.Interfaces.IHasAuditableEntity
  Implements IEntity

  Public Sub New()

  End Sub

  ''' <summary>
  ''' Language property
  ''' </summary>
  ''' <remarks>Implements <seealso cref="Common.Interfaces.ILanguageEntity"/></remarks>
  Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
    Get
      Return LANG_ID
    End Get
    Set(ByVal Value As Decimal)
      LANG_ID = Value
    End Set
  End Property

  ''' <summary>Get <seealso cref="RnD.Common.History.IAuditable"/> parent entity.</summary>
  ''' <remarks>This property is used in combination with the interface <seealso cref="Common.Interfaces.ILanguageEntity"/></remarks>
  Public ReadOnly Property ParentEntity() As RnD.Common.History.IAuditable Implements RnD.Common.Interfaces.ILanguageEntity.ParentEntity
    Get
      ' Returns the RndvSchAu navigation typed as IAuditable.
      Return Me.RndvSchAu
    End Get
  End Property

  Public Property LanguageValue As String Implements RnD.Common.Interfaces.ILanguageEntityHasValue.Value
    Get
      Return VALUE
    End Get
    Set(ByVal newValue As String)
      VALUE = newValue
    End Set
  End Property

  ''' <summary>Get <seealso cref="RnD.Common.History.IAuditable"/> parent entity.</summary>
  ''' <remarks>This property is used in combination with the interface <seealso cref="Common.Interfaces.ILanguageEntity"/></remarks>
  Public ReadOnly Property AuditableEntity() As RnD.Common.History.IAuditable Implements RnD.Common.Interfaces.IHasAuditableEntity.AuditableEntity
    Get
      ' Same forwarding as in RndvSchtAuLang, so audit handling targets the RndvSchAu parent.
      Return ParentEntity
    End Get
  End Property

  ''' <summary>
  ''' The key is SCH, AU, AUSEQ and then LANG_ID. It matches RndvSchtAuLang without its SCHT and
  ''' VERSION columns and with SCH added at the front.
  ''' </summary>
  <Attributes.EntityKey(1)> _
    Public Property SCH As Decimal

  <Attributes.EntityKey(2)> _
    Public Property AU As Decimal

  <Attributes.EntityKey(3)> _
    Public Property AUSEQ As Decimal

  <Attributes.EntityKey(4)> _
    Public Property LANG_ID As Decimal


  ''' <summary>
  ''' Exposed to interface callers through LanguageValue above.
  ''' </summary>
  Public Property VALUE As String

  Public Overridable Property RndvSchAu As RndvSchAu


  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)

  End Function

End Class


<Attributes.HistoryTable(GetType(RndvPltHs))>
<Attributes.HistoryDetails(GetType(RndvPltHsDetails))>
Partial Public Class RndvPltLang
  Inherits BaseEntity
  Implements Common.Interfaces.ILanguageEntity
  Implements IEntity
  Implements Common.History.IAuditable
  Implements Common.Interfaces.IHasAuditableEntity


  Public Sub New()

  End Sub


  ''' <summary>
  ''' Language property
  ''' </summary>
  ''' <remarks>Implements <seealso cref="Common.Interfaces.ILanguageEntity"/></remarks>
  Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
    Get
      Return LANG_ID
    End Get
    Set(ByVal Value As Decimal)
      LANG_ID = Value
    End Set
  End Property

  ''' <summary>Get <seealso cref="RnD.Common.History.IAuditable"/> parent entity.</summary>
  ''' <remarks>This property is used in combination with the interface <seealso cref="Common.Interfaces.ILanguageEntity"/></remarks>
  Public ReadOnly Property ParentEntity() As RnD.Common.History.IAuditable Implements RnD.Common.Interfaces.ILanguageEntity.ParentEntity
    Get
      ' ParentEntity still points at RndvPlt, but AuditableEntity below returns this row itself,
      ' because this class implements IAuditable directly.
      Return Me.RndvPlt
    End Get
  End Property


#Region "Attribute"

  ''' <summary>
  ''' Composite key: PT, then VERSION, then LANG_ID.
  ''' </summary>
  <Attributes.EntityKey(1)> _
  Public Property PT As Decimal

  <Attributes.EntityKey(2)> _
      Public Property VERSION As Decimal

  <Attributes.EntityKey(3)> _
    Public Property LANG_ID As Decimal

  Public Property SHORT_DESC As String

  Public Property DESCRIPTION As String

  ''' <summary>
  ''' Private backing store for WHAT, kept separate so the setter below can decide whether to accept
  ''' a new value.
  ''' </summary>
  Private Property mWHAT As String
  Public Property WHAT As String Implements Common.History.IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(ByVal value As String)
      ' Once the stored value equals the description of What.POINT, it sticks. For example,
      ' setting "A" stores "A", then setting the POINT description stores that, and a later set to
      ' "B" is ignored. Any value other than the POINT description can be replaced freely.
      If mWHAT <> Common.Enums.What.POINT.GetDescription Then
        mWHAT = value
      End If
    End Set
  End Property

  ''' <summary>
  ''' WHAT_DESCRIPTION, TR_SEQ and EV_SEQ are plain auto-properties that satisfy IAuditable, with no
  ''' logic of their own.
  ''' </summary>
  Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

  Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ

  Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

#End Region

#Region "NoMapped"


  ''' <summary>
  ''' History is on by default for each new instance, and callers can set this to False to opt out.
  ''' </summary>
  Public Property EnableHistory As Boolean = True Implements RnD.Common.History.IAuditable.EnableHistory


  ''' <summary>Get <seealso cref="RnD.Common.History.IAuditable"/> parent entity.</summary>
  ''' <remarks>This property is used in combination with the interface <seealso cref="Common.Interfaces.ILanguageEntity"/></remarks>
  Public ReadOnly Property AuditableEntity() As RnD.Common.History.IAuditable Implements RnD.Common.Interfaces.IHasAuditableEntity.AuditableEntity
    Get
      ' Returns Me rather than the parent, so audit handling through IHasAuditableEntity works on
      ' this row and uses the history types named in the class attributes.
      Return Me
    End Get
  End Property

#End Region


  Public Overridable Property RndvPlt As RndvPlt


  Public Overrides Function ToString() As String
    ' Uses the same shared formatter as the other classes.
    Return RnDConnection.GetStringFunction(Me)

  End Function


End Class

Partial Public Class RndvPltIpLang
  Inherits BaseEntity
  Implements Common.Interfaces.ILanguageEntity
  Implements IEntity

  Public Sub New()

  End Sub

  ''' <summary>
  ''' Language property
  ''' </summary>
  ''' <remarks>Implements <seealso cref="Common.Interfaces.ILanguageEntity"/></remarks>
  Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
    Get
      Return LANG_ID
    End Get
    Set(ByVal Value As Decimal)
      LANG_ID = Value
    End Set
  End Property

  ''' <summary>Get <seealso cref="RnD.Common.History.IAuditable"/> parent entity.</summary>
  ''' <remarks>This property is used in combination with the interface <seealso cref="Common.Interfaces.ILanguageEntity"/></remarks>
  Public ReadOnly Property ParentEntity() As RnD.Common.History.IAuditable Implements RnD.Common.Interfaces.ILanguageEntity.ParentEntity
    Get
      ' Returns the RndvPltIp navigation typed as IAuditable. This class implements only
      ' ILanguageEntity, so it exposes no AuditableEntity.
      Return Me.RndvPltIp
    End Get
  End Property

  ''' <summary>
  ''' The five-part key PT, VERSION, IP, SEQ, LANG_ID gives one row per language for each parent key
  ''' combination.
  ''' </summary>
  <Attributes.EntityKey(1)> _
  Public Property PT As Decimal

  <Attributes.EntityKey(2)> _
    Public Property VERSION As Decimal

  <Attributes.EntityKey(3)> _
    Public Property IP As Decimal

  <Attributes.EntityKey(4)> _
    Public Property SEQ As Decimal

  <Attributes.EntityKey(5)> _
    Public Property LANG_ID As Decimal


  ''' <summary>
  ''' DSP_TITLE is the only text column here, and no interface member exposes it.
  ''' </summary>
  Public Property DSP_TITLE As String

  ''' <summary>
  ''' Overridable like the other navigations, so a derived proxy can supply it lazily.
  ''' </summary>
  Public Overridable Property RndvPltIp As RndvPltIp



  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)

  End Function

End Class
