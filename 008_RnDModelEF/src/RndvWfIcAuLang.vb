' Holds the per-language VALUE text for one RndvWfIcAu entry, keyed by WF, IC, ICNODE, AU, AUSEQ
' and the language id. The row is not auditable itself: it has no history attributes, its
' constructor sets nothing, and AuditableEntity hands auditing to the parent.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvWfIcAuLang
    Inherits BaseEntity
    Implements IHasAuditableEntity
    Implements ILanguageEntityHasValue

    Public Sub New()

    End Sub

    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

#Region "Auditable Stuff"
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntityHasValue.ParentEntity
        Get
            Return RndvWfIcAu
        End Get
    End Property

    ''' <summary>
    ''' Maps the interface's Value onto the VALUE column. The setter needs Me because Visual Basic
    ''' names are case-insensitive, so a bare VALUE would mean the parameter itself.
    ''' </summary>
    Public Property LanguageValue As String Implements ILanguageEntityHasValue.Value
        Get
            Return VALUE
        End Get
        Set(value As String)
            Me.VALUE = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the RndvWfIcAu parent, so a change to this text is audited against that parent, and
    ''' the result is Nothing while RndvWfIcAu is Nothing.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return ParentEntity
        End Get
    End Property

#End Region

#Region "EntityKeys In Order"
    <EntityKey(1)>
    Public Property WF As Decimal

    <EntityKey(2)>
    Public Property IC As Decimal

    <EntityKey(3)>
    Public Property ICNODE As Decimal

    <EntityKey(4)>
    Public Property AU As Decimal

    <EntityKey(5)>
    Public Property AUSEQ As Decimal

    <EntityKey(6)>
    Public Property LANG_ID As Decimal

#End Region

#Region "Non Key Properties"
    Public Property VALUE As String

#End Region

#Region "Navigation Properties"

    Public Overridable Property RndvWfIcAu As RndvWfIcAu

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
