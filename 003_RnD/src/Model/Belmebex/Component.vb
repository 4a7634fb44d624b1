' Describes a component with an identifier, id, descriptions and version, all fixed when it is
' built. It also has status, quantity, order number and parent id, which stay writable. It keeps
' the attribute list it was given, and ParentComponentId lets components be linked into a tree.
Namespace Model.Belmebex
	Public Class Component
		Private _Id As Decimal?
		Private _ShortDescription As String
		Private _Description As String
		Private _Version As Decimal?
		Private _Attributes As List(Of IAttribute)
		Private _Identifier As Decimal?

		''' <summary>
		''' aStatus is assigned before aQuantity, and aOrderNumber is assigned last, unlike the
		''' parameter order; the order has no effect because each property is stored on its own.
		''' </summary>
		Public Sub New(ByVal aIdentifier As Decimal?, ByVal aId As Decimal?, ByVal aShortDescription As String, ByVal aDescription As String, ByVal aVersion As Decimal?, ByVal aStatus As Decimal?, ByVal aQuantity As Decimal?, ByVal aOrderNumber As Decimal?, ByVal aParentComponentId As Decimal?, ByVal aAttributes As List(Of IAttribute))
			Me._Identifier = aIdentifier
			Me._Id = aId
			Me._ShortDescription = aShortDescription
			Me._Description = aDescription
			Me._Version = aVersion
			Me.Status = aStatus
			Me.Quantity = aQuantity
			Me.ParentComponentId = aParentComponentId
			' The caller's list is kept as it is, not copied, so later changes to it by the caller
			' show up through Attributes.
			Me._Attributes = aAttributes
			Me.OrderNumber = aOrderNumber
		End Sub

		Public ReadOnly Property Id As Decimal?
			Get
				Return Me._Id
			End Get
		End Property

		Public ReadOnly Property ShortDescription As String
			Get
				Return Me._ShortDescription
			End Get
		End Property

		Public ReadOnly Property Description As String
			Get
				Return Me._Description
			End Get
		End Property

		Public ReadOnly Property Version As Decimal?
			Get
				Return Me._Version
			End Get
		End Property

		Public Property Quantity As Decimal?
		Public Property Status As Decimal?
		Public Property OrderNumber As Decimal?
		Public Property ParentComponentId As Decimal?

		''' <summary>
		''' Read-only only in that the reference cannot be replaced; callers can still add or remove
		''' items in the returned list.
		''' </summary>
		Public ReadOnly Property Attributes As List(Of IAttribute)
			Get
				Return Me._Attributes
			End Get
		End Property

		Public ReadOnly Property Identifier As Decimal?
			Get
				Return Me._Identifier
			End Get
		End Property
	End Class
End Namespace
