Namespace Validation.Attributes
	''' <summary>
	''' Names the lookup that a property's values come from. It carries its argument and nothing else.
	''' </summary>
	<AttributeUsage(AttributeTargets.Property)>
	Public Class LookupReferenceAttribute
		Inherits Attribute

		Public Sub New(aLookupType As ReferenceLookupTypeEnum)
			LookupType = aLookupType
		End Sub

		Public ReadOnly Property LookupType As ReferenceLookupTypeEnum
	End Class

	''' <summary>
	''' The lookups a LookupReference can name.
	''' </summary>
	Public Enum ReferenceLookupTypeEnum
		NullableBool
	End Enum
End Namespace
