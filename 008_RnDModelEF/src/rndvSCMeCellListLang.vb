' Holds one language's text for one element of a RndvScMeCellList parent, identified by eleven
' decimal key parts: the CELL parts, then the INDEX_X and INDEX_Y position, then LANG_ID. The
' interface members rename LANG_ID, VALUE_S and the parent so shared language code can handle this
' row like the other language rows.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Public Class RndvScMeCellListLang
    Inherits BaseEntity
	Implements IEntity, IHasAuditableEntity, ILanguageEntityHasValue

#Region "Partial Methods"

#End Region

	<EntityKey(1)> Public Property SC As Decimal
	<EntityKey(2)> Public Property PG As Decimal
	<EntityKey(3)> Public Property PGNODE As Decimal
	<EntityKey(4)> Public Property PA As Decimal
	<EntityKey(5)> Public Property PANODE As Decimal
	<EntityKey(6)> Public Property [ME] As Decimal
	<EntityKey(7)> Public Property MENODE As Decimal
	<EntityKey(8)> Public Property CELL As Decimal
	''' <summary>
	''' INDEX_X and INDEX_Y are key parts 9 and 10, so rows with the same CELL but different indexes
	''' are separate rows.
	''' </summary>
	<EntityKey(9)> Public Property INDEX_X As Decimal
	<EntityKey(10)> Public Property INDEX_Y As Decimal
	<EntityKey(11)> Public Property LANG_ID As Decimal
	Public Property VALUE_S As String
	Public Overridable Property RndvScMeCellList() As RndvScMeCellList
		Get
			Return m_RndvScMeCellList
		End Get
		Set
		    m_RndvScMeCellList = Value
		End Set
	End Property
	Private m_RndvScMeCellList As RndvScMeCellList

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#Region "ILanguageEntityHasValue Interface"

    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Serves both IHasAuditableEntity.AuditableEntity and ILanguageEntityHasValue.ParentEntity;
    ''' Nothing until the parent is set or loaded.
    ''' </summary>
    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity, ILanguageEntityHasValue.ParentEntity
        Get
            Return RndvScMeCellList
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
