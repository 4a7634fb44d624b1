' Holds one language's VALUE for an RndvLoAu row, keyed by LO, AU, AUSEQ and LANG_ID. Unlike the
' auditable language rows, it has no WHAT fields or history attributes, and auditing goes to the
' parent through ParentEntity.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Enums

Partial Public Class RndvLoAuLang
    Inherits BaseEntity
    Implements ILanguageEntityHasValue
    Implements IHasAuditableEntity
    Implements IEntity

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
            ' TryCast yields Nothing instead of throwing when the navigation is unloaded or when
            ' RndvLoAu does not implement IAuditable.
            Return TryCast(RndvLoAu, IAuditable)
        End Get
    End Property

    Private Property ILanguageEntityHasValue_Value() As String Implements ILanguageEntityHasValue.Value
        Get
            Return VALUE
        End Get
        Set(value As String)
            Me.VALUE = value
        End Set
    End Property

    ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' Audit tracking goes to the parent row, so this property carries over ParentEntity's
            ' Nothing case.
            Return ParentEntity
        End Get
    End Property

    <EntityKey(1)>
    Public Property LO() As Decimal
    <EntityKey(2)>
    Public Property AU() As Decimal
    <EntityKey(3)>
    Public Property AUSEQ() As Decimal
    <EntityKey(4)>
    Public Property LANG_ID() As Decimal
    Public Property VALUE() As String

    Public Overridable Property RndvLoAu() As RndvLoAu

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
