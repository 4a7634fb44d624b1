' Per-language descriptive texts (short description, description and display title) keyed by PL,
' IC, ICNODE and the language id. It implements only ILanguageEntity, so it exposes no
' AuditableEntity. Its auditable parent is the RndvPlIc navigation property, returned through
' ParentEntity.
Imports RnD.Common
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.IfDependent
Imports RnD.Model.EF.Attributes

Public Class RndvPlIcLang : Inherits BaseEntity : Implements ILanguageEntity : Implements IEntity
    <EntityKey(1)>
    Public Property PL As Decimal
    <EntityKey(2)>
    Public Property IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal
    <EntityKey(4)>
    Public Property LANG_ID As Decimal Implements ILanguageEntity.LanguageId
    ''' <summary>
    ''' These three free-text columns replace the single VALUE that the value-style language rows
    ''' carry.
    ''' </summary>
    Public Property IC_SHORT_DESC As String
    Public Property DESCRIPTION As String
    Public Property DSP_TITLE As String

    ''' <summary>
    ''' Returns Nothing until RndvPlIc has been set or loaded.
    ''' </summary>
    Public Overloads ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvPlIc
        End Get
    End Property

    Public Overridable Property RndvPlIc As RndvPlIc


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
