' Renders an IN test that matches an aliased entity-set property against a list of quoted string
' literals.
Namespace DataReader.EntityQueryFilters
	Friend Class StringInFilter
		Implements IEntityQueryFilter

		Private ReadOnly mEntitySetName As String
		Private ReadOnly mPropertyName As String
		Private ReadOnly mPossibleValues As List(Of String)

		Public Sub New(aEntitySetName As String, aPropertyName As String, aPossibleValues As List(Of String))
			mEntitySetName = aEntitySetName
			mPropertyName = aPropertyName
			mPossibleValues = aPossibleValues
		End Sub

		Friend Function BuildString(aEntitySetAliasProvider As IEntitySetAliasProvider) As String Implements IEntityQueryFilter.BuildString
			' Each value is escaped the same way as in the equality filter, so the list a, b'c
			' renders as "alias.Prop IN ('a','b''c')", keeping the list's order.
			Return $"{aEntitySetAliasProvider.GetEntitySetAlias(mEntitySetName)}.{mPropertyName} IN ({String.Join(",", mPossibleValues.Select(Function(x) $"'{If(x, "").Replace("'", "''")}'"))})"
		End Function
	End Class
End Namespace
