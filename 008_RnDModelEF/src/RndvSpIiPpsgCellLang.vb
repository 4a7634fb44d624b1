' Adapts this per-cell language row to the shared language and audit interfaces. LanguageId maps
' to LANG_ID, and the interface Value maps to the VALUE_S column. AuditableEntity delegates to
' ParentEntity, so audit records and language lookups both resolve to the linked RndvSpIiPpsgCell.
' Changing the parent navigation therefore changes both results together.
Partial Public Class RndvSpIiPpsgCellLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue, Common.Interfaces.IHasAuditableEntity

    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public Property Value As String Implements Common.Interfaces.ILanguageEntityHasValue.Value
        Get
            Return VALUE_S
        End Get
        Set(value As String)
            VALUE_S = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntityHasValue.ParentEntity
        Get
            Return Me.RndvSpIiPpsgCell
        End Get
    End Property

    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return ParentEntity
        End Get
    End Property

End Class
