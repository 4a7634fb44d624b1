' Holds the text VALUE of one RndvSpIiCompAu entry in one language, keyed in order by UNIQUE_ID,
' AU, AUSEQ and LANG_ID. It has no audit fields or history attributes of its own. AuditableEntity
' forwards to the parent RndvSpIiCompAu, so changes are audited on that row.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvSpIiCompAuLang
    Inherits BaseEntity
    Implements ILanguageEntityHasValue, IHasAuditableEntity, IEntity
    <EntityKey(1)>
    Public Property UNIQUE_ID As Decimal

    <EntityKey(2)>
    Public Property AU As Decimal

    <EntityKey(3)>
    Public Property AUSEQ As Decimal

    <EntityKey(4)>
    Public Property LANG_ID As Decimal Implements ILanguageEntityHasValue.LanguageId

    Public Property VALUE As String Implements ILanguageEntityHasValue.Value
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntityHasValue.ParentEntity
        Get
            Return RndvSpIiCompAu
        End Get
    End Property
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' Returns Nothing when the parent navigation is neither loaded nor set.
            Return ParentEntity
        End Get
    End Property
    Public Overridable Property RndvSpIiCompAu As RndvSpIiCompAu

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
