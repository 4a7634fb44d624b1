' Holds one language's short description, description and text for a RndvScPa parent, identified
' by six decimal key parts ending in LANG_ID. The interface exposes only VALUE_S as Value, so
' PA_SHORT_DESC and DESCRIPTION are read and written only through their own properties.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Public Class RndvScPaLang
    Inherits BaseEntity
	Implements IEntity, IHasAuditableEntity, ILanguageEntityHasValue

#Region "Partial Methods"

#End Region

	<EntityKey(1)> Public Property SC As Decimal
	<EntityKey(2)> Public Property PG As Decimal
	<EntityKey(3)> Public Property PGNODE As Decimal
	<EntityKey(4)> Public Property PA As Decimal
	<EntityKey(5)> Public Property PANODE As Decimal
	<EntityKey(6)> Public Property LANG_ID As Decimal
	Public Property PA_SHORT_DESC As String
	Public Property DESCRIPTION As String
	Public Property VALUE_S As String
	Public Overridable Property RndvScPa() As RndvScPa
		Get
			Return m_RndvScPa
		End Get
		Set
		    m_RndvScPa = Value
		End Set
	End Property
	Private m_RndvScPa As RndvScPa

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#Region "ILanguageEntityHasValue Interface"

    ''' <summary>
    ''' Shares storage with LANG_ID, the sixth key part, so assigning it changes the row's key.
    ''' </summary>
    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the navigation property, so it is Nothing until the parent is set or loaded.
    ''' </summary>
    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity, ILanguageEntityHasValue.ParentEntity
        Get
            Return RndvScPa
        End Get
    End Property

    Public Property Value As String Implements ILanguageEntityHasValue.Value
        Get
            Return VALUE_S
        End Get
        Set(value As String)
            VALUE_S = value
        End Set
    End Property

#End Region

End Class
