' Data-transfer shapes for an entity scoped by a numeric CONTEXT and up to five string keys, each
' key paired with a description and a nullable numeric type. ContextKeysDTO and
' ContextKeysWithAllowModifyDTO carry identical members on different bases (BaseDTO versus
' HasComputedAllowModify), so a change to one must be repeated by hand in the other.
' ParameterDefinitionChartTypeDTO reuses the first shape and adds parameter-definition and
' chart-type identifiers. Validation comes only from the DataAnnotations length limits and the
' project's MaxRangeDecimal attribute, not from code in the setters.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Interfaces


Namespace Model
	''' <summary>
	''' Only the five keys have backing fields with guarded setters; the descriptions and types are
	''' plain auto-properties.
	''' </summary>
	Public Class ContextKeysDTO
		Inherits BaseDTO
		Implements IConfigurationalEntityWithContext


		''' <summary>
		''' Auto-property for the interface with no validation attribute, so it defaults to zero
		''' until set.
		''' </summary>
		Property CONTEXT As Decimal Implements IConfigurationalEntityWithContext.CONTEXT

		''' <summary>
		''' Starts as String.Empty so an unset key reads as an empty string rather than Nothing;
		''' keys 2 to 5 follow the same pattern.
		''' </summary>
		Private mContextKey1 As String = String.Empty
		<MaxLength(40)>
		Public Property CONTEXT_KEY1 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY1
			Get
				Return mContextKey1
			End Get
			Set(ByVal value As String)
				' String.Compare here is culture-sensitive and case-sensitive, so a value the
				' current culture treats as equal to the stored one is not written. No event is
				' raised, so the guard only skips redundant writes.
				If (String.Compare(value, mContextKey1) <> 0) Then
					mContextKey1 = value
				End If
			End Set
		End Property

		Private mContextKey2 As String = String.Empty
		<MaxLength(40)>
		Public Property CONTEXT_KEY2 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY2
			Get
				Return mContextKey2
			End Get
			Set(ByVal value As String)
				If (String.Compare(value, mContextKey2) <> 0) Then
					mContextKey2 = value
				End If
			End Set
		End Property

		Private mContextKey3 As String = String.Empty
		<MaxLength(40)>
		Public Property CONTEXT_KEY3 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY3
			Get
				Return mContextKey3
			End Get
			Set(ByVal value As String)
				If (String.Compare(value, mContextKey3) <> 0) Then
					mContextKey3 = value
				End If
			End Set
		End Property

		Private mContextKey4 As String = String.Empty
		<MaxLength(40)>
		Public Property CONTEXT_KEY4 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY4
			Get
				Return mContextKey4
			End Get
			Set(ByVal value As String)
				If (String.Compare(value, mContextKey4) <> 0) Then
					mContextKey4 = value
				End If
			End Set
		End Property

		Private mContextKey5 As String = String.Empty
		<MaxLength(40)>
		Public Property CONTEXT_KEY5 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY5
			Get
				Return mContextKey5
			End Get
			Set(ByVal value As String)
				If (String.Compare(value, mContextKey5) <> 0) Then
					mContextKey5 = value
				End If
			End Set
		End Property

		''' <summary>
		''' The context description allows 80 characters, twice the 40 allowed for each key and each
		''' key description.
		''' </summary>
		<MaxLength(80)>
		Public Property ContextDescription As String

		<MaxLength(40)>
		Public Property ContextKey1Description As String

		<MaxLength(40)>
		Public Property ContextKey2Description As String

		<MaxLength(40)>
		Public Property ContextKey3Description As String

		<MaxLength(40)>
		Public Property ContextKey4Description As String

		<MaxLength(40)>
		Public Property ContextKey5Description As String

		''' <summary>
		''' Each key type is optional and checked by MaxRangeDecimal with argument 12; the bound's
		''' meaning lives in that attribute.
		''' </summary>
		<Validation.Attributes.MaxRangeDecimal(12)>
		Public Property ContextKey1Type As System.Nullable(Of Decimal)

		<Validation.Attributes.MaxRangeDecimal(12)>
		Public Property ContextKey2Type As System.Nullable(Of Decimal)

		<Validation.Attributes.MaxRangeDecimal(12)>
		Public Property ContextKey3Type As System.Nullable(Of Decimal)

		<Validation.Attributes.MaxRangeDecimal(12)>
		Public Property ContextKey4Type As System.Nullable(Of Decimal)

		<Validation.Attributes.MaxRangeDecimal(12)>
		Public Property ContextKey5Type As System.Nullable(Of Decimal)
	End Class


	''' <summary>
	''' Same members as ContextKeysDTO but on the HasComputedAllowModify base instead of BaseDTO.
	''' </summary>
	Public Class ContextKeysWithAllowModifyDTO
		Inherits HasComputedAllowModify
		Implements IConfigurationalEntityWithContext


		''' <summary>
		''' Marked YAXDontSerialize, so YAXLib output of this DTO omits the context value, unlike
		''' ContextKeysDTO.
		''' </summary>
		<YAXLib.YAXDontSerialize>
		Property CONTEXT As Decimal Implements IConfigurationalEntityWithContext.CONTEXT

		Private mContextKey1 As String = String.Empty
		<MaxLength(40)>
		Public Property CONTEXT_KEY1 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY1
			Get
				Return mContextKey1
			End Get
			Set(ByVal value As String)
				If (String.Compare(value, mContextKey1) <> 0) Then
					mContextKey1 = value
				End If
			End Set
		End Property

		Private mContextKey2 As String = String.Empty
		<MaxLength(40)>
		Public Property CONTEXT_KEY2 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY2
			Get
				Return mContextKey2
			End Get
			Set(ByVal value As String)
				If (String.Compare(value, mContextKey2) <> 0) Then
					mContextKey2 = value
				End If
			End Set
		End Property

		Private mContextKey3 As String = String.Empty
		<MaxLength(40)>
		Public Property CONTEXT_KEY3 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY3
			Get
				Return mContextKey3
			End Get
			Set(ByVal value As String)
				If (String.Compare(value, mContextKey3) <> 0) Then
					mContextKey3 = value
				End If
			End Set
		End Property

		Private mContextKey4 As String = String.Empty
		<MaxLength(40)>
		Public Property CONTEXT_KEY4 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY4
			Get
				Return mContextKey4
			End Get
			Set(ByVal value As String)
				If (String.Compare(value, mContextKey4) <> 0) Then
					mContextKey4 = value
				End If
			End Set
		End Property

		Private mContextKey5 As String = String.Empty
		<MaxLength(40)>
		Public Property CONTEXT_KEY5 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY5
			Get
				Return mContextKey5
			End Get
			Set(ByVal value As String)
				If (String.Compare(value, mContextKey5) <> 0) Then
					mContextKey5 = value
				End If
			End Set
		End Property

		<MaxLength(80)>
		Public Property ContextDescription As String

		<MaxLength(40)>
		Public Property ContextKey1Description As String

		<MaxLength(40)>
		Public Property ContextKey2Description As String

		<MaxLength(40)>
		Public Property ContextKey3Description As String

		<MaxLength(40)>
		Public Property ContextKey4Description As String

		<MaxLength(40)>
		Public Property ContextKey5Description As String

		<Validation.Attributes.MaxRangeDecimal(12)>
		Public Property ContextKey1Type As System.Nullable(Of Decimal)

		<Validation.Attributes.MaxRangeDecimal(12)>
		Public Property ContextKey2Type As System.Nullable(Of Decimal)

		<Validation.Attributes.MaxRangeDecimal(12)>
		Public Property ContextKey3Type As System.Nullable(Of Decimal)

		<Validation.Attributes.MaxRangeDecimal(12)>
		Public Property ContextKey4Type As System.Nullable(Of Decimal)

		<Validation.Attributes.MaxRangeDecimal(12)>
		Public Property ContextKey5Type As System.Nullable(Of Decimal)
	End Class


	''' <summary>
	''' Links a versioned parameter definition to a versioned chart type, inheriting every key field
	''' and limit from ContextKeysDTO.
	''' </summary>
	Public Class ParameterDefinitionChartTypeDTO
		Inherits ContextKeysDTO

		Public Property ParameterDefinition As Decimal

		Public Property Version As Decimal

		Public Property ChartTypeId As Decimal

		Public Property ChartTypeVersion As Decimal

		''' <summary>
		''' Nothing here ties this header to ChartTypeId and ChartTypeVersion, so callers must keep
		''' them consistent.
		''' </summary>
		Public Property ChartType As ChartTypeHeaderDTO

	End Class
End Namespace
