' Exposes this language row through the plain language interface, with no text value. LanguageId
' passes straight through to LANG_ID, and ParentEntity returns the linked RndvSpIc as its
' auditable owner.
Partial Public Class RndvSpIcLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntity, Common.Interfaces.IEntityWithLastComment

    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return Me.RndvSpIc
        End Get
    End Property

End Class
