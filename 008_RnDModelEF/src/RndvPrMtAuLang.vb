' Stores one language's VALUE text for a RndvPrMtAu parent, keyed in EntityKey order by PR,
' VERSION, MT, SEQ, AU, AUSEQ and LANG_ID. The object acts as its own IAuditable, holding WHAT and
' the sequence fields, and its attributes pair the RndvPrHs history table with RndvPrMtAuHsDetails
' details. The constructor enables history.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvPrHs))>
<HistoryDetails(GetType(RndvPrMtAuHsDetails))>
Public Class RndvPrMtAuLang
    Inherits EF.BaseEntity
    Implements ILanguageEntityHasValue, IHasAuditableEntity, IEntity, IAuditable

    Sub New()
        MyBase.New()
        Me.EnableHistory = True
    End Sub

    <EntityKey(1)>
    Public Property PR As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property MT As Decimal
    <EntityKey(4)>
    Public Property SEQ As Decimal
    <EntityKey(5)>
    Public Property AU As Decimal
    <EntityKey(6)>
    Public Property AUSEQ As Decimal
    <EntityKey(7)>
    Public Property LANG_ID As Decimal Implements ILanguageEntityHasValue.LanguageId
    Public Property VALUE As String Implements ILanguageEntityHasValue.VALUE

#Region "WHAT"
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(Value As String)
            ' Keeps the NORMALIZE_VIOLATION marker: once mWHAT holds that description, every later
            ' value passed to WHAT is discarded.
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
    ''' <summary>
    ''' ParentEntity reads this property directly, so it yields Nothing when the parent has not been
    ''' set or loaded.
    ''' </summary>
    Public Overridable Property RndvPrMtAu As RndvPrMtAu

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvPrMtAu
        End Get
    End Property
End Class
