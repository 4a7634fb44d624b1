' Five translation rows hold per-language text for parent entities: RndvEq, RndvEqAu, RndvEqInt,
' RndvEqCt and RndvEqTp. Each row is identified by a composite key whose last part is LANG_ID.
' LanguageId simply wraps LANG_ID, and ParentEntity returns the row's navigation property, so
' callers working through the language interfaces reach the owning record without knowing the
' concrete type. Four of the classes are also IAuditable, record their history in RndvEqHs through
' their own details type, and report themselves as their AuditableEntity. RndvEqTpLang carries no
' audit fields.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

''' <summary>
''' History rows go to RndvEqHs, the same table named by the next three classes; only the details
''' type differs from class to class.
''' </summary>
<HistoryTable(GetType(RndvEqHs))>
<HistoryDetails(GetType(RndvEqHsDetails))>
Public Class RndvEqLang
    Inherits BaseEntity
    Implements ILanguageEntity, IAuditable
    Implements IHasAuditableEntity


    ''' <summary>
    ''' Reads and writes LANG_ID directly, so the interface view and the key column always agree.
    ''' </summary>
    Public Property LanguageId() As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing until RndvEq has been assigned or loaded, so callers of ParentEntity must
    ''' allow for an absent parent.
    ''' </summary>
    Public ReadOnly Property ParentEntity() As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvEq
        End Get
    End Property

    ''' <summary>
    ''' The EntityKey numbers set the key order (EQ, VERSION, LANG_ID), giving one text row per
    ''' equipment version per language.
    ''' </summary>
    <EntityKey(1)>
    Public Property EQ As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property LANG_ID As Decimal

    Public Property SHORT_DESC As String

    Public Property DESCRIPTION As String

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT holds the description of What.None, every later assignment is ignored, so
            ' a row marked None keeps that mark whatever the save path writes afterwards.
            If mWHAT <> Global.RnD.Common.Enums.What.None.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' History is on by default; set this to False on an instance to keep that row out of auditing.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The row is its own auditable entity, so audit code that goes through IHasAuditableEntity
    ''' handles this row itself and not RndvEq.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvEq As RndvEq

    Public Overrides Function ToString() As String
        ' The text is built by the shared RnDConnection helper, so every class here formats the
        ' same way.
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class

''' <summary>
''' A translated attribute value rather than a description; history details go to RndvEqAuHsDetails.
''' </summary>
<HistoryTable(GetType(RndvEqHs))>
<HistoryDetails(GetType(RndvEqAuHsDetails))>
Public Class RndvEqAuLang
    Inherits BaseEntity
    Implements ILanguageEntityHasValue, IHasAuditableEntity, IAuditable

    Public Property LanguageId() As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity() As IAuditable Implements ILanguageEntityHasValue.ParentEntity
        Get
            Return Me.RndvEqAu
        End Get
    End Property

    ''' <summary>
    ''' The five-part key (EQ, VERSION, AU, AUSEQ, LANG_ID) allows one VALUE per attribute sequence
    ''' entry per language. For example, AU 3 with AUSEQ 1 and AUSEQ 2 are separate rows in each
    ''' language.
    ''' </summary>
    <EntityKey(1)>
    Public Property EQ As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property AU As Decimal
    <EntityKey(4)>
    Public Property AUSEQ As Decimal
    <EntityKey(5)>
    Public Property LANG_ID As Decimal

    ''' <summary>
    ''' This column property implements ILanguageEntityHasValue.Value directly, unlike RndvEqCtLang,
    ''' which maps Value onto VALUE_S.
    ''' </summary>
    Public Property VALUE As String Implements ILanguageEntityHasValue.Value

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Same sticky None rule as in RndvEqLang.
            If mWHAT <> Global.RnD.Common.Enums.What.None.GetDescription Then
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

    Public Overridable Property RndvEqAu As RndvEqAu
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Part of the key is a string, INTERVENTION, so each intervention code of an equipment version has
''' its own description per language.
''' </summary>
<HistoryTable(GetType(RndvEqHs))>
<HistoryDetails(GetType(RndvEqIntHsDetails))>
Public Class RndvEqIntLang
    Inherits BaseEntity
    Implements ILanguageEntity, IAuditable
    Implements IHasAuditableEntity

    Public Property LanguageId() As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity() As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvEqInt
        End Get
    End Property

    <EntityKey(1)>
    Public Property EQ As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property INTERVENTION As String

    <EntityKey(4)>
    Public Property LANG_ID As Decimal

    Public Property DESCRIPTION As String

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> Global.RnD.Common.Enums.What.None.GetDescription Then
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

    Public Overridable Property RndvEqInt As RndvEqInt
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' Holds translated values keyed by the string CT, with history details in RndvEqCtHsDetails.
''' </summary>
<HistoryTable(GetType(RndvEqHs))>
<HistoryDetails(GetType(RndvEqCtHsDetails))>
Public Class RndvEqCtLang
    Inherits BaseEntity
    Implements ILanguageEntityHasValue, IHasAuditableEntity, IAuditable


    Public Property LanguageId() As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity() As IAuditable Implements ILanguageEntityHasValue.ParentEntity
        Get
            Return Me.RndvEqCt
        End Get
    End Property

    ''' <summary>
    ''' Wraps VALUE_S, so setting Value or VALUE_S changes the same stored text.
    ''' </summary>
    Public Property Value As String Implements ILanguageEntityHasValue.Value
        Get
            Return VALUE_S
        End Get
        Set(value As String)
            VALUE_S = value
        End Set
    End Property

    <EntityKey(1)>
    Public Property EQ As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property CT As String
    <EntityKey(4)>
    Public Property LANG_ID As Decimal

    Public Property VALUE_S As String

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Same sticky None rule as in the other auditable classes.
            If mWHAT <> Global.RnD.Common.Enums.What.None.GetDescription Then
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

    ''' <summary>
    ''' ParentEntity returns this property directly, so it is Nothing until the parent is set or
    ''' loaded.
    ''' </summary>
    Public Overridable Property RndvEqCt As RndvEqCt

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Not auditable and has no history attributes, so changes to these rows are not recorded in
''' RndvEqHs.
''' </summary>
Public Class RndvEqTpLang
    Inherits BaseEntity
    Implements ILanguageEntity


    Public Property LanguageId() As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity() As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            ' TryCast yields Nothing when the parent type is not IAuditable or is not loaded, so
            ' ParentEntity can be Nothing here even when a parent exists.
            Return TryCast(RndvEqTp, IAuditable)
        End Get
    End Property

    ''' <summary>
    ''' Keyed only by equipment type and language, with no version, so each type has one text per
    ''' language.
    ''' </summary>
    <EntityKey(1)>
    Public Property EQ_TP As Decimal

    <EntityKey(2)>
    Public Property LANG_ID As Decimal

    Public Property SHORT_DESC As String

    Public Property DESCRIPTION As String

    Public Overridable Property RndvEqTp As RndvEqTp

    Public Overrides Function ToString() As String
        ' Formatted by the same shared helper as the other classes.
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
