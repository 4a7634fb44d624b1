' Holds one language's string for an RndvLu row, keyed by the string LU, then SEQ, then LANG_ID.
' The text is stored in STRING_VAL and exposed publicly as Value, and auditing is handed to the
' parent RndvLu through ParentEntity.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Partial Public Class RndvLuLang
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
            Return TryCast(RndvLu, IAuditable)
        End Get
    End Property

    ''' <summary>
    ''' This is a public wrapper over STRING_VAL, so interface callers and the mapped column always
    ''' see the same text.
    ''' </summary>
    Public Property Value() As String Implements ILanguageEntityHasValue.Value
        Get
            Return STRING_VAL
        End Get
        Set(value As String)
            STRING_VAL = value
        End Set
    End Property

    ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The row has no audit fields of its own, so tracking goes to the parent, or to
            ' Nothing when the TryCast in ParentEntity fails.
            Return ParentEntity
        End Get
    End Property

    <EntityKey(1)>
    Public Property LU() As String
    <EntityKey(2)>
    Public Property SEQ() As Decimal
    <EntityKey(3)>
    Public Property LANG_ID() As Decimal
    Public Property STRING_VAL() As String

    Public Overridable Property RndvLu() As RndvLu

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
