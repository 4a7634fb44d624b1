' Defines the per-language text rows for several entities, each with a composite key made of its
' parent's key columns followed by LANG_ID (order set by EntityKey), the translatable text
' columns, and a navigation property to its parent. LanguageId aliases LANG_ID and ParentEntity
' returns the navigation property, so code working through ILanguageEntity reaches both without
' knowing the concrete class. Four of the five classes also implement IAuditable and
' IHasAuditableEntity, turn history on in their constructor and name their history table and
' detail types through attributes; RndvFmLyDetailsLang has none of these auditing members.
' ToString always delegates to RnDConnection.GetStringFunction.
Imports RnD.Model.EF.Attributes
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History

#Region "LYA"

''' <summary>
''' History for this row goes to the RndvLyHs table with RndvLyHsDetails details;
''' RndvLyBomHeaderDetailsLang below names the same two types.
''' </summary>
<HistoryTable(GetType(RndvLyHs))>
<HistoryDetails(GetType(RndvLyHsDetails))>
Public Class RndvLyDetailsLang
    Inherits BaseEntity
    Implements ILanguageEntity, IAuditable, IHasAuditableEntity


    Public Sub New()
        ' History starts enabled for every new instance, so a caller that must not be audited has
        ' to set EnableHistory to False after construction.
        EnableHistory = True
    End Sub


    ''' <summary>
    ''' Reads and writes LANG_ID directly, so the interface member and the key column can never hold
    ''' different values.
    ''' </summary>
    Public Overloads Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property


    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements ILanguageEntity.ParentEntity
        Get
            ' Returns whatever the navigation property holds, which is Nothing until the parent
            ' row has been set or loaded.
            Return RndvLyDetails
        End Get
    End Property


    ''' <summary>
    ''' Key order is LY, VERSION, SEQ, then LANG_ID, which allows one text row per language for each
    ''' parent line.
    ''' </summary>
    <EntityKey(1)>
    Public Property LY As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property SEQ As Decimal


    <EntityKey(4)>
    Public Property LANG_ID As Decimal


    Public Property DISP_TITLE As String


    Private Property mWHAT As String

    Public Overloads Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT holds the description of What.Header, every later assignment is ignored,
            ' so a header marking cannot be replaced; for example, setting it to the Header
            ' description and then to any other text leaves it at the Header description.
            If mWHAT <> GetDescription(Common.Enums.What.Header) Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ


    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The row audits itself rather than handing auditing on to its parent entity.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    Public Overridable Property RndvLyDetails As RndvLyDetails


    Public Overrides Function ToString() As String
        ' Text output is built by the shared RnDConnection helper, not from the fields here.
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class


''' <summary>
''' Same shape as RndvLyDetailsLang, differing only in its parent navigation; both write history
''' into the same RndvLyHs types.
''' </summary>
<HistoryTable(GetType(RndvLyHs))>
<HistoryDetails(GetType(RndvLyHsDetails))>
Public Class RndvLyBomHeaderDetailsLang
    Inherits BaseEntity
    Implements ILanguageEntity, IAuditable, IHasAuditableEntity


    Public Sub New()
        EnableHistory = True
    End Sub


    Public Overloads Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvLyBomHeaderDetails
        End Get
    End Property


    <EntityKey(1)>
    Public Property LY As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property SEQ As Decimal


    <EntityKey(4)>
    Public Property LANG_ID As Decimal


    Public Property DISP_TITLE As String


    Private Property mWHAT As String

    Public Overloads Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Same guard as the other WHAT setters: a value equal to the Header description is
            ' kept for good.
            If mWHAT <> GetDescription(Common.Enums.What.Header) Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ


    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    Public Overridable Property RndvLyBomHeaderDetails As RndvLyBomHeaderDetails



    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class

''' <summary>
''' Has no history attributes and no IAuditable members, so nothing here is written to a history
''' table, although ParentEntity still returns the parent as IAuditable.
''' </summary>
Public Class RndvFmLyDetailsLang
    Inherits BaseEntity
    Implements ILanguageEntity

    Public Overloads Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvFmLyDetails
        End Get
    End Property


    ''' <summary>
    ''' Five-part key: RQ, LY, LY_VERSION, SEQ and then LANG_ID.
    ''' </summary>
    <EntityKey(1)>
    Public Property RQ As Decimal

    <EntityKey(2)>
    Public Property LY As Decimal

    <EntityKey(3)>
    Public Property LY_VERSION As Decimal


    <EntityKey(4)>
    Public Property SEQ As Decimal


    <EntityKey(5)>
    Public Property LANG_ID As Decimal

    Public Property DISP_TITLE As String

    Public Overridable Property RndvFmLyDetails As RndvFmLyDetails


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
#End Region

#Region "MT"
''' <summary>
''' History for MT text rows is kept in RndvMtHs with RndvMtHsDetails details.
''' </summary>
<HistoryTable(GetType(RndvMtHs))>
<HistoryDetails(GetType(RndvMtHsDetails))>
Public Class RndvMtLang
    Inherits BaseEntity
    Implements ILanguageEntity, IAuditable, IHasAuditableEntity

    Public Sub New()
        EnableHistory = True
    End Sub


    Public Overloads Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvMt
        End Get
    End Property


    ''' <summary>
    ''' Key is MT, VERSION, then LANG_ID, giving one SHORT_DESC/DESCRIPTION pair per language for
    ''' each MT version.
    ''' </summary>
    <EntityKey(1)>
    Public Property MT As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal


    <EntityKey(3)>
    Public Property LANG_ID As Decimal


    Public Property SHORT_DESC As String

    Public Property DESCRIPTION As String


    Private Property mWHAT As String

    Public Overloads Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' The Header description, once stored, blocks any further change to WHAT.
            If mWHAT <> GetDescription(Common.Enums.What.Header) Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ


    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    Public Overridable Property RndvMt As RndvMt


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class

''' <summary>
''' Shares the RndvMtHs history table with RndvMtLang but records its details through
''' RndvMtAuHsDetails instead.
''' </summary>
<HistoryTable(GetType(RndvMtHs))>
<HistoryDetails(GetType(RndvMtAuHsDetails))>
Public Class RndvMtAuLang
    Inherits BaseEntity
    Implements ILanguageEntityHasValue, IHasAuditableEntity, IAuditable

    Public Sub New()
        EnableHistory = True
    End Sub


    Public Overloads Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property


    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvMtAu
        End Get
    End Property

    ''' <summary>
    ''' Exposes the VALUE column as ILanguageEntityHasValue.Value so generic language code can read
    ''' and write the translated text.
    ''' </summary>
    Public Property LanguageValue As String Implements ILanguageEntityHasValue.Value
        Get
            Return Me.VALUE
        End Get
        Set(value As String)
            ' Me is required because Visual Basic names are case-insensitive: the setter's value
            ' parameter hides the VALUE property, and without Me the line would assign the
            ' parameter to itself.
            Me.VALUE = value
        End Set
    End Property


    ''' <summary>
    ''' Key is MT, VERSION, AU, AUSEQ, then LANG_ID, so each AU sequence under an MT version carries
    ''' one value per language.
    ''' </summary>
    <EntityKey(1)>
    Public Property MT As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property AU As Decimal


    <EntityKey(4)>
    Public Property AUSEQ As Decimal

    <EntityKey(5)>
    Public Property LANG_ID As Decimal

    Public Property VALUE As String


    Private Property mWHAT As String

    Public Overloads Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Same rule as the other classes: after WHAT equals the Header description, further
            ' assignments have no effect.
            If mWHAT <> GetDescription(Common.Enums.What.Header) Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' As in the other audited classes, the language row itself is the auditable entity.
            Return Me
        End Get
    End Property


    Public Overridable Property RndvMtAu As RndvMtAu


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
#End Region
