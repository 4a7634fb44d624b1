' Base for filters that join child conditions with an operator chosen by the subclass; children
' are rendered in the order they were passed and blank results are dropped.
Namespace DataReader.EntityQueryFilters
	Friend MustInherit Class CompositeFilterBase
		Implements IEntityQueryFilter

		Private ReadOnly mFilters As IEntityQueryFilter()

		Protected MustOverride ReadOnly Property OperatorBetween As String

		Friend Sub New(ParamArray aFilters As IEntityQueryFilter())
			mFilters = aFilters
		End Sub

		Friend Function BuildString(aEntitySetAliasProvider As IEntitySetAliasProvider) As String Implements IEntityQueryFilter.BuildString
			Dim lResult As String = String.Join(OperatorBetween, mFilters.Select(Function(x) x.BuildString(aEntitySetAliasProvider)).Where(Function(s) Not String.IsNullOrWhiteSpace(s)))
			' No children, or only blank ones, give an empty string, so an enclosing composite
			' skips it; "a = 1" and "b = 2" under AND give "(a = 1 AND b = 2)".
			If Not String.IsNullOrWhiteSpace(lResult) Then Return $"({lResult})" Else Return ""
		End Function
	End Class
End Namespace
