' Holds one translated VALUE of an RndvPcAu row for one language, keyed by PC, AU, AUSEQ and
' LANG_ID. Its interface members are thin aliases: LanguageId and LanguageValue read and write
' LANG_ID and VALUE, and ParentEntity returns the RndvPcAu navigation property.
Imports RnD.Common.Interfaces
Imports RnD.Common.History

Public Class RndvPcAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.IHasAuditableEntity
    Implements ILanguageEntityHasValue

    Public Sub New()

    End Sub

#Region "Property() Overrides"

    Public Property LanguageId() As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(ByVal value As Decimal)
            LANG_ID = value
        End Set
    End Property

    ''' <summary>
    ''' One property implements both AuditableEntity and ParentEntity, so audit history and language
    ''' handling reach the same parent object.
    ''' </summary>
    Public ReadOnly Property ParentEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity, ILanguageEntity.ParentEntity
        Get
            Return RndvPcAu
        End Get
    End Property

    ''' <summary>
    ''' Value of ILanguageEntityHasValue under another name: a property named Value would clash
    ''' with the VALUE property, since Visual Basic names ignore case.
    ''' </summary>
    Public Property LanguageValue As String Implements ILanguageEntityHasValue.Value
        Get
            Return VALUE
        End Get
        Set(value As String)
            Me.VALUE = value
        End Set
    End Property

#End Region

#Region "Properties"

    ''' <summary>
    ''' The EntityKey numbers order the four columns of the composite key, with LANG_ID last.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property PC As Decimal
    <Attributes.EntityKey(2)>
    Public Property AU As Decimal
    <Attributes.EntityKey(3)>
    Public Property AUSEQ As Decimal
    <Attributes.EntityKey(4)>
    Public Property LANG_ID As Decimal
    Public Property VALUE As String

#End Region

#Region "Navigation Properties"

    Public Overridable Property RndvPcAu As RndvPcAu

#End Region

#Region "Methods"

    ''' <summary>
    ''' The text form comes from RnDConnection.GetStringFunction, not from the fields of this class.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class
