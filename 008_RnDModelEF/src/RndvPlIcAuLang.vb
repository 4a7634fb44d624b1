' Per-language text value row keyed by PL, IC, ICNODE, AU, AUSEQ and the language id, with no
' audit fields of its own. AuditableEntity defers to ParentEntity, which returns the RndvPlIcAu
' navigation property. Audit lookups from this row therefore land on that parent, and both members
' yield Nothing while the parent is unset.
Imports RnD.Common
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.IfDependent
Imports RnD.Model.EF.Attributes

Public Class RndvPlIcAuLang : Inherits BaseEntity : Implements ILanguageEntityHasValue : Implements IHasAuditableEntity : Implements IEntity
    <EntityKey(1)>
    Public Property PL As Decimal
    <EntityKey(2)>
    Public Property IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal
    <EntityKey(4)>
    Public Property AU As Decimal
    ''' <summary>
    ''' EntityKey numbers fix each key part's position, one to six, with the language id last.
    ''' </summary>
    <EntityKey(5)>
    Public Property AUSEQ As Decimal
    <EntityKey(6)>
    Public Property LANG_ID As Decimal Implements ILanguageEntityHasValue.LanguageId
    Public Property VALUE As String Implements ILanguageEntityHasValue.Value


    Public Overloads ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvPlIcAu
        End Get
    End Property

    Public Overridable Property RndvPlIcAu As RndvPlIcAu

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' Delegates to ParentEntity rather than returning Me, because this class does not implement
    ''' IAuditable itself.
    ''' </summary>
    Public Overloads ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return ParentEntity
        End Get
    End Property

End Class
