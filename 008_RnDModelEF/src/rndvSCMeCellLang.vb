' Holds one language's display title and text for a RndvScMeCell parent, identified by nine
' decimal key parts ending in LANG_ID. Only VALUE_S is exposed as the interface Value, so
' DSP_TITLE is reachable only through its own property.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Public Class RndvScMeCellLang
    Inherits BaseEntity
	Implements IEntity, IHasAuditableEntity, ILanguageEntityHasValue

#Region "Partial Methods"

#End Region

	<EntityKey(1)> Public Property SC As Decimal
	<EntityKey(2)> Public Property PG As Decimal
	<EntityKey(3)> Public Property PGNODE As Decimal
	<EntityKey(4)> Public Property PA As Decimal
	<EntityKey(5)> Public Property PANODE As Decimal
	''' <summary>
	''' Brackets let the reserved word ME serve as a property name.
	''' </summary>
	<EntityKey(6)> Public Property [ME] As Decimal
	<EntityKey(7)> Public Property MENODE As Decimal
	<EntityKey(8)> Public Property CELL As Decimal
	<EntityKey(9)> Public Property LANG_ID As Decimal
	Public Property DSP_TITLE As String
	Public Property VALUE_S As String
	''' <summary>
	''' Overridable so an Entity Framework proxy can override it for lazy loading; the backing field
	''' stays Nothing until set or loaded.
	''' </summary>
	Public Overridable Property RndvScMeCell() As RndvScMeCell
		Get
			Return m_RndvScMeCell
		End Get
		Set
		    m_RndvScMeCell = Value
		End Set
	End Property
	Private m_RndvScMeCell As RndvScMeCell

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#Region "ILanguageEntityHasValue Interface"

    ''' <summary>
    ''' Shares storage with LANG_ID, so assigning it changes the ninth key part, e.g. LanguageId = 2
    ''' writes LANG_ID = 2.
    ''' </summary>
    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity, ILanguageEntityHasValue.ParentEntity
        Get
            Return RndvScMeCell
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
