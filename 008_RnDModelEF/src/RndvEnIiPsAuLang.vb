' Adapts this language row to the shared language interfaces. LanguageId reads and writes LANG_ID,
' LanguageValue reads and writes VALUE, and ParentEntity returns the linked RndvEnIiPsAu as the
' auditable owner. None of these properties holds state of its own, so setting one changes the
' mapped column directly.
Partial Public Class RndvEnIiPsAuLang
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

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntityHasValue.ParentEntity
        Get
            Return Me.RndvEnIiPsAu
        End Get
    End Property

    Public Property LanguageValue As String Implements Common.Interfaces.ILanguageEntityHasValue.Value
        Get
            Return Me.VALUE
        End Get
        Set(newValue As String)
            Me.VALUE = newValue
        End Set
    End Property

End Class
