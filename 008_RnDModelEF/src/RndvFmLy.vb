Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnD.Common.Enums

	''' <summary>
	''' FORMULATION_LAYOUTS - get information about the screen view in formCut-outs
	''' </summary>
Public Class RndvFmLy
	Inherits BaseEntity
	Implements IEventRules
	Implements RnD.Common.IEntity

	Private _LY_TP_STR As String

	Public Sub New()
		' Start with an empty set so RndvFmLyDetails is never Nothing on a new layout, even before
		' anything is loaded.
		Me.RndvFmLyDetails = New HashSet(Of RndvFmLyDetails)
	End Sub

	''' <summary>
	''' A layout is identified by all three keys together, in this order: RQ, LY, LY_VERSION.
	''' </summary>
	<EntityKey(1)>
	Public Property RQ As Decimal

	<EntityKey(2)>
	Public Property LY As Decimal

	<EntityKey(3)>
	Public Property LY_VERSION As Decimal

	<Obsolete>
	Public Property LY_TP_STR As String
		Get
			Return _LY_TP_STR
		End Get
		Protected Set(value As String)
			_LY_TP_STR = value
		End Set
	End Property

	''' <summary>
	''' The stored value is the text in LY_TP_STR. Each read converts that text, and each write
	''' stores the enum's description.
	''' </summary>
	Public Property LY_TP As LayoutType
		Get
			Return EdmFunctions.ConvertLayoutType(LY_TP_STR)
		End Get
		Set(value As LayoutType)
			LY_TP_STR = value.GetDescription()
		End Set
	End Property


	Public Overridable Property RndvRq As RndvRq
	Public Overridable Property RndvFmLyDetails As ICollection(Of RndvFmLyDetails)

#Region "Extensions"

#End Region

	''' <summary>
	''' Returns formulation number RQ.LT.LY, and the layout's version
	''' </summary>
	''' <returns>String formatted as RQ.LT.LY.VERSION (e.g 100000.1(A).2.3)</returns>
	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

End Class
