''' <summary>
''' Holds one language-specific TEXT under a three-part key, ordered by the EntityKey attributes as
''' LABEL, LANGUAGE and then LANG_ID. LanguageId reads and writes LANG_ID, not LANGUAGE, so
''' ILanguageEntity callers see only the third key part. ParentEntity exposes the RndvRpLabel
''' navigation property as the auditable owner. ToString leaves its formatting to
''' RnDConnection.GetStringFunction.
''' </summary>
Public Class RndvRpLabelLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntity, Common.IEntity

#Region " Public Properties "
    <Attributes.EntityKey(1)>
    Public Property LABEL() As String
    <Attributes.EntityKey(2)>
    Public Property LANGUAGE() As Decimal
    <Attributes.EntityKey(3)>
    Public Property LANG_ID() As Decimal
    Public Property TEXT() As String

    Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property
#End Region

#Region " Public Child Properties "
    Public Overridable Property RndvRpLabel() As RndvRpLabel
#End Region

#Region " Parent Entities "
    Public ReadOnly Property ParentEntity() As Common.History.IAuditable _
		Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return Me.RndvRpLabel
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
