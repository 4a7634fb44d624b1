''' <summary>
''' Translated VALUE for one RndvRqIcAu row in one language. RQ, IC, ICNODE, AU, AUSEQ and LANG_ID
''' together form the key.
''' </summary>
Public Class RndvRqIcAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue,
               Common.Interfaces.IHasAuditableEntity,
               Common.IEntity

#Region " Public Properties "
    <Attributes.EntityKey(1)>
    Public Property RQ As Decimal
    <Attributes.EntityKey(2)>
    Public Property IC As Decimal
    <Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal
    <Attributes.EntityKey(4)>
    Public Property AU As Decimal
    <Attributes.EntityKey(5)>
    Public Property AUSEQ As Decimal
    <Attributes.EntityKey(6)>
    Public Property LANG_ID As Decimal
    Public Property VALUE As String Implements Common.Interfaces.ILanguageEntityHasValue.Value

    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property
#End Region

#Region " Public Child Properties "
    Public Overridable Property RndvRqIcAu() As RndvRqIcAu
#End Region

#Region " Parent Entities "
    ''' <summary>
    ''' One property serves as both ParentEntity and TextEntity, so text handling and language
    ''' lookups reach the same RndvRqIcAu.
    ''' </summary>
    Public ReadOnly Property ParentEntity() As Common.History.IAuditable _
        Implements Common.Interfaces.ILanguageEntity.ParentEntity, 
                   Common.Interfaces.ILanguageEntityHasValue.TextEntity
        Get
            Return Me.RndvRqIcAu
        End Get
    End Property

    ''' <summary>
    ''' Auditing is routed to the parent row, not this language row. It is Nothing when the parent
    ''' is not set.
    ''' </summary>
    Public ReadOnly Property AuditableEntity() As Common.History.IAuditable _
        Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return ParentEntity
        End Get
    End Property
#End Region

#Region " Child Entities "
#End Region

#Region " Public Function's "
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region

#Region " Private Methods and Functions "
#End Region

End Class
