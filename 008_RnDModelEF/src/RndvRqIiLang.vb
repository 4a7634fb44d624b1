''' <summary>
''' Per-language texts for one RndvRqIi row, keyed by RQ, IC, ICNODE, II, IINODE and LANG_ID.
''' </summary>
Public Class RndvRqIiLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue,
                  Common.Interfaces.IHasAuditableEntity,
               Common.IEntity

#Region " Public Properties "
    <Attributes.EntityKey(1)>
    Public Property RQ() As Decimal
    <Attributes.EntityKey(2)>
    Public Property IC() As Decimal
    <Attributes.EntityKey(3)>
    Public Property ICNODE() As Decimal
    <Attributes.EntityKey(4)>
    Public Property II() As Decimal
    <Attributes.EntityKey(5)>
    Public Property IINODE() As Decimal
    <Attributes.EntityKey(6)>
    Public Property LANG_ID() As Decimal
    Public Property II_SHORT_DESC() As String
    Public Property IIVALUE() As String
    Public Property DSP_TITLE() As String

    Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    ''' <summary>
    ''' The interface Value is IIVALUE only. II_SHORT_DESC and DSP_TITLE cannot be reached through
    ''' it.
    ''' </summary>
    Public Property Value() As String Implements Common.Interfaces.ILanguageEntityHasValue.Value
        Get
            Return IIVALUE
        End Get
        Set(value As String)
            IIVALUE = value
        End Set
    End Property
#End Region

#Region " Public Child Properties "
    Public Overridable Property RndvRqIi() As RndvRqIi
#End Region

#Region " Parent Entities "
    ''' <summary>
    ''' Serves as both ParentEntity and TextEntity, so both return the same RndvRqIi, or Nothing
    ''' when it is unset.
    ''' </summary>
    Public ReadOnly Property ParentEntity() As Common.History.IAuditable _
        Implements Common.Interfaces.ILanguageEntity.ParentEntity,
                   Common.Interfaces.ILanguageEntityHasValue.TextEntity
        Get
            Return Me.RndvRqIi
        End Get
    End Property

    ''' <summary>
    ''' Audit records land on the parent row rather than on this language row.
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
