' Holds one language's text for a RndvScPaAu parent, identified by eight decimal key parts ending
' in LANG_ID; it mirrors RndvScMeAuLang without the ME and MENODE parts. The interface members map
' LANG_ID, VALUE and the parent to the shared names used by language-handling code.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Public Class RndvScPaAuLang
    Inherits BaseEntity
	Implements IEntity, IHasAuditableEntity, ILanguageEntityHasValue

#Region "Partial Methods"

#End Region

	<EntityKey(1)> Public Property SC As Decimal
	<EntityKey(2)> Public Property PG As Decimal
	<EntityKey(3)> Public Property PGNODE As Decimal
	<EntityKey(4)> Public Property PA As Decimal
	<EntityKey(5)> Public Property PANODE As Decimal
	<EntityKey(6)> Public Property AU As Decimal
	<EntityKey(7)> Public Property AUSEQ As Decimal
	<EntityKey(8)> Public Property LANG_ID As Decimal
	Public Property VALUE As String
	''' <summary>
	''' Overridable so an Entity Framework proxy can override it; ParentEntity returns this, which
	''' is Nothing until set or loaded.
	''' </summary>
	Public Overridable Property RndvScPaAu() As RndvScPaAu
		Get
			Return m_RndvScPaAu
		End Get
		Set
		    m_RndvScPaAu = Value
		End Set
	End Property
	Private m_RndvScPaAu As RndvScPaAu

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

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity, ILanguageEntityHasValue.ParentEntity
        Get
            Return RndvScPaAu
        End Get
    End Property

    ''' <summary>
    ''' Value1 avoids a case-insensitive clash with VALUE; Me.VALUE reaches the property past the
    ''' same-named parameter.
    ''' </summary>
    Public Property Value1 As String Implements ILanguageEntityHasValue.Value
        Get
            Return Me.VALUE
        End Get
        Set(value As String)
            Me.VALUE = value
        End Set
    End Property

#End Region

End Class
