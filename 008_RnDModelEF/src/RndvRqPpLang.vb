''' <summary>
''' Holds a language-specific PP_SHORT_DESC under a ten-part key that the EntityKey attributes order
''' as RQ, PP, CONTEXT, CONTEXT_KEY1 through CONTEXT_KEY5, SEQ and finally LANG_ID. Because all five
''' context strings are key parts, each must match exactly for two instances to name the same row.
''' SEQ lets rows that agree on every other part still differ. LanguageId passes straight through to
''' LANG_ID for ILanguageEntity. ParentEntity returns the RndvRqPp navigation property as an
''' IAuditable. ToString defers to RnDConnection.GetStringFunction.
''' </summary>
Public Class RndvRqPpLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntity, Common.IEntity

#Region " Public Properties "
    <Attributes.EntityKey(1)>
    Public Property RQ As Decimal
    <Attributes.EntityKey(2)>
    Public Property PP As Decimal
    <Attributes.EntityKey(3)>
    Public Property CONTEXT As Decimal
    <Attributes.EntityKey(4)>
    Public Property CONTEXT_KEY1 As String
    <Attributes.EntityKey(5)>
    Public Property CONTEXT_KEY2 As String
    <Attributes.EntityKey(6)>
    Public Property CONTEXT_KEY3 As String
    <Attributes.EntityKey(7)>
    Public Property CONTEXT_KEY4 As String
    <Attributes.EntityKey(8)>
    Public Property CONTEXT_KEY5 As String
    <Attributes.EntityKey(9)>
    Public Property SEQ As Decimal
    <Attributes.EntityKey(10)>
    Public Property LANG_ID As Decimal
    Public Property PP_SHORT_DESC As String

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
    Public Overridable Property RndvRqPp() As RndvRqPp
#End Region

#Region " Parent Entities "
    Public ReadOnly Property ParentEntity() As Common.History.IAuditable _
		  Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return Me.RndvRqPp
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
