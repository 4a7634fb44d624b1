' Holds one language's VALUE text for a RndvPrAu parent, keyed by PR, VERSION, AU, AUSEQ and
' LANG_ID in EntityKey order 1 to 5. Audit data lives on the same object, which returns itself as
' AuditableEntity, and its attributes link it to the RndvPrHs history table and RndvPrAuHsDetails
' details.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
<HistoryTable(GetType(RndvPrHs))>
<HistoryDetails(GetType(RndvPrAuHsDetails))>
Public Class RndvPrAuLang
    Inherits EF.BaseEntity
    Implements ILanguageEntityHasValue, IHasAuditableEntity, IEntity, IAuditable

    ''' <summary>
    ''' History is on by default here; a new instance would otherwise start with EnableHistory
    ''' False.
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
    Public Property AU As Decimal
    <EntityKey(4)>
    Public Property AUSEQ As Decimal
    <EntityKey(5)>
    Public Property LANG_ID As Decimal Implements ILanguageEntityHasValue.LanguageId
    Public Property VALUE As String Implements ILanguageEntityHasValue.VALUE

#Region "WHAT"
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(Value As String)
            ' The NORMALIZE_VIOLATION marker is sticky: after WHAT holds its description, no
            ' assignment replaces it.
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
    Public Overridable Property RndvPrAu As RndvPrAu

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' Gives the parent as currently held, or Nothing; it is the ILanguageEntity member that
    ''' ILanguageEntityHasValue brings in.
    ''' </summary>
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvPrAu
        End Get
    End Property
End Class
