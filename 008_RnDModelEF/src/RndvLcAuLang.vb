' Holds one language's text VALUE for an RndvLcAu row, keyed by LC, VERSION, AU, AUSEQ and
' LANG_ID, and exposes it through the language-entity interfaces. The row is auditable in its own
' right: AuditableEntity returns the row itself, and the attributes name RndvLcHs and
' RndvLcAuHsDetails as its history types. ParentEntity hands back the RndvLcAu navigation.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Enums

<HistoryTable(GetType(RndvLcHs)),
HistoryDetails(GetType(RndvLcAuHsDetails))>
Partial Public Class RndvLcAuLang
    Inherits BaseEntity
    Implements ILanguageEntityHasValue
    Implements IHasAuditableEntity
    Implements IEntity
    Implements IAuditable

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
            Return RndvLcAu
        End Get
    End Property

    ''' <summary>
    ''' This is a private, explicit implementation, so callers reach VALUE only through
    ''' ILanguageEntityHasValue.Value, which reads and writes the same column.
    ''' </summary>
    Private Property ILanguageEntityHasValue_Value() As String Implements ILanguageEntityHasValue.Value
        Get
            Return VALUE
        End Get
        Set(value As String)
            Me.VALUE = value
        End Set
    End Property

    ''' <summary>
    ''' The EntityKey numbers set each column's position in the composite key, with LC first and
    ''' LANG_ID fifth.
    ''' </summary>
    <EntityKey(1)>
    Public Property LC() As Decimal
    <EntityKey(2)>
    Public Property VERSION() As Decimal
    <EntityKey(3)>
    Public Property AU() As Decimal
    <EntityKey(4)>
    Public Property AUSEQ() As Decimal
    <EntityKey(5)>
    Public Property LANG_ID() As Decimal
    Public Property VALUE() As String

    Private Property mWHAT() As String
    Public Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT equals the description of What._Do, later assignments are ignored, so
            ' that marker cannot be overwritten; any other value can still be replaced.
            If mWHAT <> EnumExtensions.GetDescription(RnD.Common.Enums.What._Do) Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory() As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' This is Overridable so Entity Framework can override it in a proxy type for lazy loading,
    ''' and ParentEntity returns Nothing while it is unset.
    ''' </summary>
    Public Overridable Property RndvLcAu() As RndvLcAu

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
