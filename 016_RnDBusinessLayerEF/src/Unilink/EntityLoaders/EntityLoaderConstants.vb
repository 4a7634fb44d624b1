' String constants shared by the entity loaders and their filters: query aliases, filter and
' parameter names, and a nested set of object names. Private constructors keep either class from
' being instantiated.
Namespace Unilink.EntityLoaders
	Friend NotInheritable Class EntityLoaderConstants

		Friend Const IndexFilterName As String = "Index"
		Friend Const SkipQueryParameterName As String = "pSkip"
		''' <summary>
		''' The attribute filters correlate their EXISTS subqueries to the main entity through this
		''' alias, so the loader's query must name its main entity set the same way.
		''' </summary>
		Friend Const MainEntitySetAlias As String = "entity"
		Friend Const AttributeEntityAlias As String = "attrEntity"
		Friend Const EnumPropertySufix As String = "_STR"

		Private Sub New()
			' do not create instances
		End Sub

		Public Class ObjectNames

			Public Const Sample As String = "Sample"
			Public Const ParameterGroup As String = "ParameterGroup"
			Public Const Parameter As String = "Parameter"
			Public Const Method As String = "Method"
			Public Const MethodCell As String = "MethodCell"
			Public Const InfoCard As String = "InfoCard"
			Public Const InfoField As String = "InfoField"
			Public Const Request As String = "Request"

			Private Sub New()
				' do not create instances
			End Sub

		End Class

	End Class

End Namespace
