' Renders an equality test between an aliased entity-set property and a quoted string literal.
Namespace DataReader.EntityQueryFilters
	Friend Class StringEqualityFilter
		Implements IEntityQueryFilter

		Private ReadOnly mEntitySetName As String
		Private ReadOnly mPropertyName As String
		Private ReadOnly mValue As String

		Friend Sub New(aEntitySetName As String, aPropertyName As String, aValue As String)
			mEntitySetName = aEntitySetName
			mPropertyName = aPropertyName
			mValue = aValue
		End Sub

		Public Function BuildString(aEntitySetAliasProvider As IEntitySetAliasProvider) As String Implements IEntityQueryFilter.BuildString
			' Nothing becomes an empty literal, and single quotes are doubled, so it's renders as
			' 'it''s' and cannot end the literal early.
			Return $"{aEntitySetAliasProvider.GetEntitySetAlias(mEntitySetName)}.{mPropertyName} = '{If(mValue, "").Replace("'", "''")}'"
		End Function
	End Class
End Namespace
