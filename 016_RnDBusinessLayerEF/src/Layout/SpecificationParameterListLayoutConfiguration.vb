' Describes the columns of a specification-parameter list layout over ParameterSpecSetDTO rows,
' which is editable and has no default sort. Column metadata comes from three sources: a cached
' fixed set of standard properties, one attribute column for each active header in Me.Attributes,
' and a single generic dynamic-attribute column. Each metadata method builds an in-memory list and
' returns it as a queryable.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Validation
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Layout

Namespace Layout
Public Class SpecificationParameterListLayoutConfiguration
    Inherits GenericLayoutConfiguration(Of ParameterSpecSetDTO)
	Implements IHasAttributesInLayout, IHasDynamicAttributesInLayout

#Region "Constructor(s)"

    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

#End Region

#Region "Properties"

	Public Overrides ReadOnly Property LayoutType As LayoutType
        Get
			Return LayoutType.SpecificationParameterList
        End Get
	End Property

	Public Overrides ReadOnly Property Editable As Boolean
		Get
			Return True
		End Get
	End Property

    Public Overrides ReadOnly Property HasDefaultSort As Boolean
        Get
            Return False
        End Get
    End Property

	''' <summary>
	''' Returns an empty array, so no fixed attribute types are declared, unlike
	''' DynamicAttributeTypes, which lists Any.
	''' </summary>
	Public ReadOnly Property AttributeTypes As LayoutAttributes() Implements IHasAttributesInLayout.AttributeTypes
		Get
			Return New LayoutAttributes() {}
		End Get
	End Property

	Public ReadOnly Property DynamicAttributeTypes As LayoutAttributes() Implements IHasDynamicAttributesInLayout.DynamicAttributeTypes
		Get
			Return New LayoutAttributes() {LayoutAttributes.Any}
		End Get
	End Property

#End Region

#Region "Methods"

	Public Function GetAttributesMetadata() As IQueryable(Of PropertyMetadataDTO) Implements IHasAttributesInLayout.GetAttributesMetadata

		Dim lActiveAttributes As List(Of AttributeDTO) = Me.Attributes.GetActiveHeaders().ToList()
		' Each active header becomes one optional column. Every such column shares the AnyTp
		' column id, so only ColumnTypeSelector, the attribute ID as text (ID 42 gives "42"),
		' tells them apart. ID must hold a value, because .Value on an empty nullable throws.
		Dim lAttributeMetaData As List(Of PropertyMetadataDTO) = lActiveAttributes.Select(Function(activeAttr)
																							  Return New PropertyMetadataDTO() With {
																								  .Name = activeAttr.ShortDescription,
																								  .Type = "Attribute",
																								  .Mandatory = False,
																								  .ColumnId = LayoutColumnId.AnyTp.GetDescription(),
																								  .ColumnType = LayoutColumnType.Attribute.GetDescription(),
																								  .ColumnTypeSelector = CStr(activeAttr.ID.Value)
																							  }
																						  End Function).ToList()

		' Called on the same DTO objects that are returned, so any sequence values the calculator
		' assigns show up in the result.
		SequenceCalculator.VerifyAndUpdateSequences(lAttributeMetaData.AsEnumerable(), True)

		Return lAttributeMetaData.AsQueryable()
	End Function

	Public Function GetDynamicAttributesMetadata() As IQueryable(Of PropertyMetadataDTO) Implements IHasDynamicAttributesInLayout.GetDynamicAttributesMetadata
		' A single placeholder column with no ColumnTypeSelector, standing for any dynamic
		' attribute rather than one per attribute.
		Dim lDynamicAttributeMetaData As List(Of PropertyMetadataDTO) = New List(Of PropertyMetadataDTO)(
		{
			New PropertyMetadataDTO() With {.Name = "Dynamic Attribute", .Type = "DynamicAttribute", .Mandatory = False, .ColumnId = LayoutColumnId.AnyTp.GetDescription(), .ColumnType = LayoutColumnType.DynamicAttribute.GetDescription()}
		})

		Return lDynamicAttributeMetaData.AsQueryable()
	End Function

#End Region

#Region "GenericLayoutConfiguration(Of ParameterSpecSetDTO)"

	Protected Overrides ReadOnly Property PropertyMetadata() As List(Of PropertyMetadataDTO)
		Get
			' Built once per instance and kept in the inherited mPropertyMetadata field, so later
			' calls return the same list object and any change made to it persists.
			If mPropertyMetadata Is Nothing Then

				' Unit is the only entry given an explicit StandardProperty column type; the rest
				' rely on the default inside GetPropertyMetadata.
				mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
										GetPropertyMetadata(Function() LayoutSource.ParameterDefinitionVersion),
										GetPropertyMetadata(Function() LayoutSource.ShortDescription),
										GetPropertyMetadata(Function() LayoutSource.Description),
										GetPropertyMetadata(Function() LayoutSource.Unit, columnType:=LayoutColumnType.StandardProperty),
										GetPropertyMetadata(Function() LayoutSource.LowLimit),
										GetPropertyMetadata(Function() LayoutSource.HighLimit),
										GetPropertyMetadata(Function() LayoutSource.LowSpec),
										GetPropertyMetadata(Function() LayoutSource.HighSpec),
										GetPropertyMetadata(Function() LayoutSource.LowDeviation),
										GetPropertyMetadata(Function() LayoutSource.HighDeviation),
										GetPropertyMetadata(Function() LayoutSource.Target),
										GetPropertyMetadata(Function() LayoutSource.ValueS),
										GetPropertyMetadata(Function() LayoutSource.Sequence)
									}
			End If

			Return mPropertyMetadata
		End Get
	End Property

#End Region


End Class
End Namespace
