''' <summary>
''' Entered price values together with the calculated prices.
''' </summary>
Public Interface IHasPriceValuesAndCalculatedValues
	Inherits IHasPriceValues, IHasCalculatedPrices

End Interface
