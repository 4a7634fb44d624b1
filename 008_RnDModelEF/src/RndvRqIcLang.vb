''' <summary>
''' Carries three language-specific strings, IC_SHORT_DESC, DESCRIPTION and DSP_TITLE, under a
''' four-part key that the EntityKey attributes order as RQ, IC, ICNODE and LANG_ID. Two rows that
''' differ only in language are therefore still distinct. LanguageId simply reads and writes LANG_ID
''' for ILanguageEntity. ParentEntity hands back the RndvRqIc navigation property as an IAuditable,
''' which is Nothing until that related entity is set or loaded. ToString defers to
''' RnDConnection.GetStringFunction.
''' </summary>
Public Class RndvRqIcLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntity, Common.IEntity

#Region " Public Properties "
    <Attributes.EntityKey(1)>
    Public Property RQ As Decimal
    <Attributes.EntityKey(2)>
    Public Property IC As Decimal
    <Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal
    <Attributes.EntityKey(4)>
    Public Property LANG_ID As Decimal
    Public Property IC_SHORT_DESC As String
    Public Property DESCRIPTION As String
    Public Property DSP_TITLE As String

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
    Public Overridable Property RndvRqIc() As RndvRqIc
#End Region

#Region " Parent Entities "
    Public ReadOnly Property ParentEntity() As Common.History.IAuditable _
		          Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return Me.RndvRqIc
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
