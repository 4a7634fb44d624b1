' Holds one language's text for a RndvScMeAu parent, identified by ten decimal key parts ending in
' LANG_ID. The interface members expose LANG_ID, VALUE and the parent under shared names, so
' generic language code can edit the text and reach the audited parent.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Public Class RndvScMeAuLang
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
	''' The brackets are required because ME is a reserved word in Visual Basic.
	''' </summary>
	<EntityKey(6)> Public Property [ME] As Decimal
	<EntityKey(7)> Public Property MENODE As Decimal
	<EntityKey(8)> Public Property AU As Decimal
	<EntityKey(9)> Public Property AUSEQ As Decimal
	<EntityKey(10)> Public Property LANG_ID As Decimal
	Public Property VALUE As String
	Public Overridable Property RndvScMeAu() As RndvScMeAu
		Get
			Return m_RndvScMeAu
		End Get
		Set
		    m_RndvScMeAu = Value
		End Set
	End Property
	Private m_RndvScMeAu As RndvScMeAu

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
    ''' Answers both interface members with one property, and returns Nothing until the parent is
    ''' assigned or loaded.
    ''' </summary>
    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity, ILanguageEntityHasValue.ParentEntity
        Get
            Return RndvScMeAu
        End Get
    End Property

    ''' <summary>
    ''' Named Value1 because Visual Basic names ignore case, so Value would clash with VALUE; Me. is
    ''' needed because the setter's parameter hides that property.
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
