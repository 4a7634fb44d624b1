' Renders an equality test between an aliased entity-set property and a decimal constant, for use
' inside a text entity query.
Imports System.Globalization

Namespace DataReader.EntityQueryFilters
	Friend Class DecimalEqualityFilter
		Implements IEntityQueryFilter

		Private ReadOnly mEntitySetName As String
		Private ReadOnly mPropertyName As String
		Private ReadOnly mValue As Decimal

		Friend Sub New(aEntitySetName As String, aPropertyName As String, aValue As Decimal)
			mEntitySetName = aEntitySetName
			mPropertyName = aPropertyName
			mValue = aValue
		End Sub
		''' <summary>
		''' The value is converted with the invariant culture, so the string "1.5" reads as one and
		''' a half on any machine; an unconvertible value throws here, at construction.
		''' </summary>
		Friend Sub New(aEntitySetName As String, aPropertyName As String, aValue As Object)
			Me.New(aEntitySetName, aPropertyName, Convert.ToDecimal(aValue, CultureInfo.InvariantCulture))
		End Sub

		Public Function BuildString(aEntitySetAliasProvider As IEntitySetAliasProvider) As String Implements IEntityQueryFilter.BuildString
			' Invariant formatting always writes a dot separator, so 12.5 renders as "alias.Prop =
			' 12.5" even under a comma culture.
			Return $"{aEntitySetAliasProvider.GetEntitySetAlias(mEntitySetName)}.{mPropertyName} = {mValue.ToString(CultureInfo.InvariantCulture)}"
		End Function
	End Class
End Namespace
