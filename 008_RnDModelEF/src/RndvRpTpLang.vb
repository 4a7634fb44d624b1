''' <summary>
''' Stores a language-specific DESCRIPTION keyed first by RP_TP and then by LANG_ID, in the order
''' the EntityKey attributes set. The LanguageId property that ILanguageEntity requires passes
''' straight through to LANG_ID, so setting either one changes the same value. ParentEntity returns
''' the RndvRpTp navigation property typed as IAuditable. ToString hands the whole entity to
''' RnDConnection.GetStringFunction for its text.
''' </summary>
Public Class RndvRpTpLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntity, Common.IEntity

#Region " Public Properties "
    <Attributes.EntityKey(1)>
    Public Property RP_TP() As String
    <Attributes.EntityKey(2)>
    Public Property LANG_ID() As Decimal
    Public Property DESCRIPTION() As String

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
    Public Overridable Property RndvRpTp() As RndvRpTp
#End Region

#Region " Parent Entities "
    Public ReadOnly Property ParentEntity() As Common.History.IAuditable _
		Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return Me.RndvRpTp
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
