' Keeps one language's SHORT_DESC, DESCRIPTION and DEF_VAL texts for a RndvPr parent, keyed by PR,
' VERSION and LANG_ID. Unlike the single-VALUE language rows, it implements ILanguageEntity
' directly. It is its own audit record and points at the RndvPrHs history table with
' RndvPrHsDetails details.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
<HistoryTable(GetType(RndvPrHs))>
<HistoryDetails(GetType(RndvPrHsDetails))>
Public Class RndvPrLang
    Inherits EF.BaseEntity
    Implements ILanguageEntity, IEntity, IAuditable, IHasAuditableEntity

    ''' <summary>
    ''' Turns history on for each new instance; a caller must clear EnableHistory explicitly to
    ''' change that.
    ''' </summary>
    Sub New()
        MyBase.New()
        Me.EnableHistory = True
    End Sub

    <EntityKey(1)>
    Public Property PR As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property LANG_ID As Decimal Implements ILanguageEntity.LanguageId
    Public Property SHORT_DESC As String
    Public Property DESCRIPTION As String
    Public Property DEF_VAL As String

#Region "WHAT"
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(Value As String)
            ' Assignments are ignored once WHAT already equals the NORMALIZE_VIOLATION
            ' description, so that value cannot be replaced by a later one.
            If Me.mWHAT <> RnD.Common.Enums.What.NORMALIZE_VIOLATION.GetDescription Then Me.mWHAT = Value
        End Set
    End Property

#End Region
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overridable Property RndvPr As RndvPr

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            ' Returns the RndvPr navigation value unchanged, Nothing while it is not set or
            ' loaded.
            Return Me.RndvPr
        End Get
    End Property
End Class
