''' <summary>
''' Translated VALUE for one RndvRqAu row in one language, keyed by RQ, AU, AUSEQ and LANG_ID.
''' </summary>
Public Class RndvRqAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue,
               Common.Interfaces.IHasAuditableEntity, 
               Common.IEntity

#Region " Public Properties "
    <Attributes.EntityKey(1)>
    Public Property RQ As Decimal
    <Attributes.EntityKey(2)>
    Public Property AU As Decimal
    <Attributes.EntityKey(3)>
    Public Property AUSEQ As Decimal
    <Attributes.EntityKey(4)>
    Public Property LANG_ID As Decimal
    ''' <summary>
    ''' VALUE implements the interface Value directly, so no mapping sits between them.
    ''' </summary>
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
    Public Overridable Property RndvRqAu() As RndvRqAu
#End Region

#Region " Parent Entities "
    ''' <summary>
    ''' The same object serves as ParentEntity and TextEntity. It is Nothing when RndvRqAu is not
    ''' set.
    ''' </summary>
    Public ReadOnly Property ParentEntity() As Common.History.IAuditable _
        Implements Common.Interfaces.ILanguageEntity.ParentEntity,
                   Common.Interfaces.ILanguageEntityHasValue.TextEntity
        Get
            Return Me.RndvRqAu
        End Get
    End Property

    ''' <summary>
    ''' Auditing goes to the parent row, not this language row.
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
