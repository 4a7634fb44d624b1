' Adapts this language row to the shared language and audit interfaces. LanguageId maps to
' LANG_ID, and the interface Value maps to the IIVALUE column rather than to a column named for
' it. AuditableEntity delegates to ParentEntity, so audit handling and language lookup both reach
' the same linked RndvSpIi, and that can be null when no parent is loaded.
Partial Public Class RndvSpIiLang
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
            Return IIVALUE
        End Get
        Set(value As String)
            IIVALUE = value
        End Set
    End Property

    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return ParentEntity
        End Get
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntityHasValue.ParentEntity
        Get
            Return Me.RndvSpIi
        End Get
    End Property

End Class
