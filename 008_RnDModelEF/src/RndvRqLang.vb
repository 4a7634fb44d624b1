''' <summary>
''' Keeps the language-specific RT_SHORT_DESC and DESCRIPTION for one RQ value, keyed by RQ and then
''' LANG_ID in the order the EntityKey attributes give. Through LanguageId, ILanguageEntity callers
''' read and change LANG_ID itself, which is also the second key part. ParentEntity yields the
''' RndvRq navigation property as the IAuditable owner. ToString delegates to
''' RnDConnection.GetStringFunction.
''' </summary>
Public Class RndvRqLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntity, Common.IEntity

#Region " Public Properties "
    <Attributes.EntityKey(1)>
    Public Property RQ As Decimal
    <Attributes.EntityKey(2)>
    Public Property LANG_ID As Decimal
    Public Property RT_SHORT_DESC As String
    Public Property DESCRIPTION As String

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
    Public Overridable Property RndvRq() As RndvRq
#End Region

#Region " Parent Entities "
    Public ReadOnly Property ParentEntity() As Common.History.IAuditable _
		          Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return Me.RndvRq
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
