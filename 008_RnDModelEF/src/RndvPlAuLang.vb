' Per-language text value row keyed by PL, AU, AUSEQ and the language id, with no audit fields of
' its own. Auditing is routed upward: AuditableEntity returns ParentEntity, which returns the
' RndvPlAu navigation property. Both therefore yield Nothing until that property is set or loaded.
Imports RnD.Common
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.IfDependent
Imports RnD.Model.EF.Attributes

Public Class RndvPlAuLang : Inherits BaseEntity : Implements ILanguageEntityHasValue : Implements IHasAuditableEntity : Implements IEntity
    <EntityKey(1)>
    Public Property PL As Decimal
    <EntityKey(2)>
    Public Property AU As Decimal
    <EntityKey(3)>
    Public Property AUSEQ As Decimal
    <EntityKey(4)>
    Public Property LANG_ID As Decimal Implements ILanguageEntityHasValue.LanguageId
    Public Property VALUE As String Implements ILanguageEntityHasValue.Value


    Public Overloads ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvPlAu
        End Get
    End Property

    ''' <summary>
    ''' The text form comes from the shared RnDConnection.GetStringFunction hook rather than from
    ''' the fields here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' Passes through ParentEntity, so callers asking for this row's auditable get the owning
    ''' RndvPlAu.
    ''' </summary>
    Public Overloads ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return ParentEntity
        End Get
    End Property

    Public Overridable Property RndvPlAu As RndvPlAu

End Class
