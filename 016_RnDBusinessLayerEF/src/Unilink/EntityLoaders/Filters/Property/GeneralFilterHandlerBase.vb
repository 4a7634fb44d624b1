' Maps filter names, taken from InfoCardHeaderDTO property names, onto columns of the main entity
' itself, so no join is needed. Apply checks the subclass's dictionary and invokes the matching
' action with the loader and the raw value. That action then calls HandleStringParameter or
' HandleDecimalParameter for the corresponding column. Two subclasses cover sample info cards
' (RndvScIc) and request info cards (RndvRqIc) with the same four filter names.
Namespace Unilink.EntityLoaders.Filters.Property
	Friend MustInherit Class GeneralFilterHandlerBase(Of T As {Class, RnD.Common.IEntity})
		Implements IFilter(Of T)

		''' <summary>
		''' Each action receives the loader only as IEntityLoaderWithLoaders, together with the raw
		''' filter string, and converts that string itself as needed.
		''' </summary>
		Protected MustOverride ReadOnly Property FilterExpressions As Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String))

		''' <summary>
		''' Handles a filter whose name has an expression here; any other name is left to the next handler.
		''' </summary>
		Public Function Apply(aEntityLoader As EntityLoaderBase(Of T), aFilterName As String, aFilterValue As String) As Boolean Implements IFilter(Of T).Apply
			' The dictionaries use the default string comparer, which is ordinal and
			' case-sensitive, so a filter name must exactly match the resolved DTO property name.
			If Not FilterExpressions.ContainsKey(aFilterName) Then
				Return False
			End If
			' Any exception thrown by the action, such as a parse failure, passes straight out of
			' Apply.
			FilterExpressions(aFilterName).Invoke(aEntityLoader, aFilterValue)
			Return True
		End Function

	End Class

	Friend Class InfoCardOfSamplePropertyFilter
		Inherits GeneralFilterHandlerBase(Of RnD.Model.EF.RndvScIc)

		''' <summary>
		''' The decimal entries use Decimal.Parse with the current culture. For example, "12"
		''' becomes 12. An empty or non-numeric value throws FormatException and Nothing throws
		''' ArgumentNullException, rather than being treated as no filter. ICNODE is a plain Decimal
		''' and IP_VERSION a nullable one, but both receive the parsed value.
		''' </summary>
		Private Shared ReadOnly _sFilterExpressions As Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String)) = New Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String)) From {
		  {RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.BusinessLayer.Interfaces.Model.InfoCardHeaderDTO, String)(Function(aValue) aValue.ShortDescription), Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) aEntityLoader.HandleStringParameter(RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvScIc, String)(Function(y) y.IC_SHORT_DESC), aValue)},
		  {RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.BusinessLayer.Interfaces.Model.InfoCardHeaderDTO, Nullable(Of Decimal))(Function(aValue) aValue.InfoCardNodeNumber), Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) aEntityLoader.HandleDecimalParameter(RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvScIc, Decimal)(Function(y) y.ICNODE), Decimal.Parse(aValue))},
		  {RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.BusinessLayer.Interfaces.Model.InfoCardHeaderDTO, String)(Function(aValue) aValue.Description), Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) aEntityLoader.HandleStringParameter(RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvScIc, String)(Function(y) y.DESCRIPTION), aValue)},
		  {RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.BusinessLayer.Interfaces.Model.InfoCardHeaderDTO, Nullable(Of Decimal))(Function(aValue) aValue.InfoProfileVersion), Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) aEntityLoader.HandleDecimalParameter(RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvScIc, Nullable(Of Decimal))(Function(y) y.IP_VERSION), Decimal.Parse(aValue))}
	 }

		''' <summary>
		''' A single Shared ReadOnly dictionary serves every instance; only the reference is
		''' read-only, not the entries.
		''' </summary>
		Protected Overrides ReadOnly Property FilterExpressions As Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String))
			Get
				Return _sFilterExpressions
			End Get
		End Property

	End Class

	''' <summary>
	''' The keys are the same as in the sample version, so identical filter names work against
	''' RndvRqIc columns.
	''' </summary>
	Friend Class InfoCardOfRequestPropertyFilter
		Inherits GeneralFilterHandlerBase(Of RnD.Model.EF.RndvRqIc)

		Private Shared ReadOnly _sFilterExpressions As Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String)) = New Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String)) From {
		  {RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.BusinessLayer.Interfaces.Model.InfoCardHeaderDTO, String)(Function(aValue) aValue.ShortDescription), Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) aEntityLoader.HandleStringParameter(RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvRqIc, String)(Function(y) y.IC_SHORT_DESC), aValue)},
		  {RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.BusinessLayer.Interfaces.Model.InfoCardHeaderDTO, Nullable(Of Decimal))(Function(aValue) aValue.InfoCardNodeNumber), Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) aEntityLoader.HandleDecimalParameter(RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvRqIc, Decimal)(Function(y) y.ICNODE), Decimal.Parse(aValue))},
		  {RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.BusinessLayer.Interfaces.Model.InfoCardHeaderDTO, String)(Function(aValue) aValue.Description), Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) aEntityLoader.HandleStringParameter(RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvRqIc, String)(Function(y) y.DESCRIPTION), aValue)},
		  {RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.BusinessLayer.Interfaces.Model.InfoCardHeaderDTO, Nullable(Of Decimal))(Function(aValue) aValue.InfoProfileVersion), Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) aEntityLoader.HandleDecimalParameter(RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvRqIc, Nullable(Of Decimal))(Function(y) y.IP_VERSION), Decimal.Parse(aValue))}
	 }

		Protected Overrides ReadOnly Property FilterExpressions As Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String))
			Get
				Return _sFilterExpressions
			End Get
		End Property

	End Class

End Namespace
