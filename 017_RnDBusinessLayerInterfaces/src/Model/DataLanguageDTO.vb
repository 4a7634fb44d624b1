Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation
Imports RnD.Common.Enums

Namespace Model
	''' <summary>
	''' Data-language transfer object whose attributes declare its rules: ID is required, the key,
	''' and bounded by MaxRangeDecimal(12).
	''' </summary>
	Public Class DataLanguageDTO
		''' <summary>
		''' ID and ShortDescription are marked IgnoreCompare; Description and IsSelected are not.
		''' </summary>
		<RnD.Common.Attributes.IgnoreCompare()>
		<Required()>
		<Validation.Attributes.MaxRangeDecimal(12)>
		<Key()>
		Property ID As System.Nullable(Of Decimal)

		''' <summary>
		''' MaxLength caps ShortDescription at 20 characters and Description at 80.
		''' </summary>
		<RnD.Common.Attributes.IgnoreCompare()>
		<MaxLength(20)>
		Property ShortDescription As String
		<MaxLength(80)>
		Property Description As String

		Property IsSelected As Boolean

		''' <summary>
		''' Always returns DataLanguage, and the setter discards any assigned value.
		''' </summary>
		Property ObjectType As Global.RnD.Common.Enums.ObjectType
			Get
				Return Global.RnD.Common.Enums.ObjectType.DataLanguage
			End Get
			Set(ByVal value As Global.RnD.Common.Enums.ObjectType)
			End Set
		End Property
	End Class
End Namespace
