' Stores one language's VALUE text as an entity keyed by thirteen numbered EntityKey fields, the
' last being LANG_ID, and reaches its parent through the RndvPpPrAu navigation property. The same
' object fills every audit role: it returns itself as AuditableEntity, carries WHAT,
' WHAT_DESCRIPTION, TR_SEQ and EV_SEQ, and names its history classes in the class attributes.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
<HistoryTable(GetType(RndvPpHs))>
<HistoryDetails(GetType(RndvPpPrAuHsDetails))>
Public Class RndvPpPrAuLang
    Inherits EF.BaseEntity
    Implements ILanguageEntityHasValue, IHasAuditableEntity, IEntity, IAuditable

    ''' <summary>
    ''' Without this assignment EnableHistory would start as False, the Boolean default; callers can
    ''' still change it after construction.
    ''' </summary>
    Sub New()
        MyBase.New()
        Me.EnableHistory = True
    End Sub

    <EntityKey(1)>
    Public Property PP As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property CONTEXT As Decimal
    <EntityKey(4)>
    Public Property CONTEXT_KEY1 As String
    <EntityKey(5)>
    Public Property CONTEXT_KEY2 As String
    <EntityKey(6)>
    Public Property CONTEXT_KEY3 As String
    <EntityKey(7)>
    Public Property CONTEXT_KEY4 As String
    <EntityKey(8)>
    Public Property CONTEXT_KEY5 As String
    <EntityKey(9)>
    Public Property PR As Decimal
    <EntityKey(10)>
    Public Property SEQ As Decimal
    <EntityKey(11)>
    Public Property AU As Decimal
    <EntityKey(12)>
    Public Property AUSEQ As Decimal
    <EntityKey(13)>
    Public Property LANG_ID As Decimal Implements ILanguageEntityHasValue.LanguageId
    Public Property VALUE As String Implements ILanguageEntityHasValue.VALUE

#Region "WHAT"
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(Value As String)
            ' Once WHAT holds the NORMALIZE_VIOLATION description, every later assignment is
            ' silently dropped, so that marker stays in place; setting WHAT to another value
            ' afterwards leaves it unchanged.
            If Me.mWHAT <> RnD.Common.Enums.What.NORMALIZE_VIOLATION.GetDescription Then Me.mWHAT = Value
        End Set
    End Property

#End Region

#Region "WHAT_DESCRIPTION"
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
#End Region
#Region "TR_SEQ"
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
#End Region
#Region "EV_SEQ"
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
#End Region
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overridable Property RndvPpPrAu As RndvPpPrAu

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' Returns the navigation property as is, so it is Nothing until RndvPpPrAu is set or loaded;
    ''' this is the ILanguageEntity member that ILanguageEntityHasValue brings in.
    ''' </summary>
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvPpPrAu
        End Get
    End Property
End Class
