' Derives a bill of materials header's base quantity, conversion quantity and conversion factor
' from its items. It either writes the results onto an info field's header or returns them in a
' result DTO. Both entry points dispatch on the header's calculation flag to summing functions.
' These convert each item's quantity or conversion quantity into a header unit through a lazily
' created UnitConverter and scale it by the item's yield. The summing functions mark which value
' of each item DTO they used, so when both totals run over one list, each item value feeds at most
' one total.
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Model
Imports RnD.Model.Belmebex

Namespace InfoCard
	Public Class BomAutoCalculation
		Inherits BusinessObject

		Public Sub New(ByVal aSession As ISession(Of RnD.Model.EF.RnDConnection))
			MyBase.New(aSession)
		End Sub

		Private WithEvents _converter As UnitConverter

		''' <summary>
		''' Created on first use with this object's session and reused for every later conversion by
		''' this instance.
		''' </summary>
		Private ReadOnly Property Converter As UnitConverter
			Get
				If _converter Is Nothing Then
					_converter = New UnitConverter(Session)
				End If

				Return _converter
			End Get
		End Property

		''' <summary>
		''' Only items whose CalculationFlag is set are copied into fresh DTOs, so their
		''' used-markers start cleared; CalculationException is not caught here and reaches the
		''' caller.
		''' </summary>
		Public Sub CalculateBomHeaderQuantities(ByVal aModifiedInfoField As IInfoField)
			Dim vBomHeader As ISpecificationBomHeader = aModifiedInfoField.BillOfMaterial.BomHeader

			If vBomHeader.CalculationFlag Is Nothing Then
				vBomHeader.BaseQuantity = 0
				vBomHeader.ConversionQuantity = 0
				Return
			End If

			Dim vBomItems As IReadOnlyCollection(Of ISpecificationBomItem) = aModifiedInfoField.BillOfMaterial.BomItems
			Dim vBomItemList = New List(Of BomHeaderCalculationItemDTO)
			For Each vBomItem In vBomItems
				If vBomItem.CalculationFlag Then
					vBomItemList.Add(New BomHeaderCalculationItemDTO() With {.ConvQuantity = vBomItem.ConversionQuantity, .Unit = vBomItem.Unit, .ToUnit = vBomItem.ToUnit, .Quantity = vBomItem.Quantity, .[Yield] = vBomItem.[Yield]})
				End If
			Next


			' With no flagged items the header keeps its values, and an unsupported flag raises no
			' error.
			If vBomItemList.Count <= 0 Then
				Return
			End If

			Select Case vBomHeader.CalculationFlag
				Case "B"
					Dim vQuantities = Me.CalculateQuantities(vBomHeader.Unit, vBomHeader.ToUnit, vBomItemList)
					vBomHeader.BaseQuantity = Convert.ToDecimal(vQuantities.Item1, System.Globalization.CultureInfo.InvariantCulture)
					vBomHeader.ConversionQuantity = Convert.ToDecimal(vQuantities.Item2, System.Globalization.CultureInfo.InvariantCulture)
					' ConversionQuantity and ConversionFactor are properties passed ByRef, so VB
					' writes the recomputed values back to the header after the call.
					CalculateConversionFactor(vBomHeader.BaseQuantity, vBomHeader.ConversionQuantity, vBomHeader.ConversionFactor)
				Case "Q"
					vBomHeader.BaseQuantity = Convert.ToDecimal(Me.CalculateBaseQuantity(vBomHeader.Unit, vBomItemList), System.Globalization.CultureInfo.InvariantCulture)
				Case "C"
					' The new conversion quantity goes through a local so
					' CalculateConversionFactor can replace it with base quantity times the
					' rounded factor before it is stored.
					Dim vConversionQuantity As Decimal? = Convert.ToDecimal(Me.CalculateConversionQuantity(vBomHeader.ToUnit, vBomItemList), System.Globalization.CultureInfo.InvariantCulture)
					CalculateConversionFactor(vBomHeader.BaseQuantity, vConversionQuantity, vBomHeader.ConversionFactor)
					vBomHeader.ConversionQuantity = vConversionQuantity
				' "N" leaves the header unchanged.
				Case "N"
				Case Else
					Throw New BusinessException(Me.GetTranslatedException("CalculationNotSupported"))
			End Select
		End Sub

		''' <summary>
		''' Items are used as given, without filtering. The total a flag does not compute is
		''' returned as 0, and the Calculated markers tell the caller which totals are real.
		''' </summary>
		Public Function CalculateBomHeaderQuantities(ByVal aBomHeader As BomHeaderCalculationDTO) As BomHeaderCalculationResultDTO
			Dim vBomHeaderResult = New BomHeaderCalculationResultDTO()
			If aBomHeader.CalculationFlag Is Nothing Then
				vBomHeaderResult.Quantity = 0
				vBomHeaderResult.ConvQuantity = 0
				Return vBomHeaderResult
			End If

			Try
				Select Case aBomHeader.CalculationFlag
					Case "B"
						Dim vQuantities = Me.CalculateQuantities(aBomHeader.Unit, aBomHeader.ToUnit, aBomHeader.BomItems)
						vBomHeaderResult.QuantityCalculated = True
						vBomHeaderResult.Quantity = vQuantities.Item1
						vBomHeaderResult.ConvQuantityCalculated = True
						vBomHeaderResult.ConvQuantity = vQuantities.Item2
					Case "Q"
						vBomHeaderResult.Quantity = Me.CalculateBaseQuantity(aBomHeader.Unit, aBomHeader.BomItems)
						vBomHeaderResult.QuantityCalculated = True
						vBomHeaderResult.ConvQuantity = 0
					Case "C"
						vBomHeaderResult.Quantity = 0
						vBomHeaderResult.ConvQuantity = Me.CalculateConversionQuantity(aBomHeader.ToUnit, aBomHeader.BomItems)
						vBomHeaderResult.ConvQuantityCalculated = True
					Case "N"
					Case Else
						Throw New BusinessException(Me.GetTranslatedException("CalculationNotSupported"))
				End Select
			Catch ex As CalculationException
				' Any CalculationException from the chosen branch becomes zero totals plus its
				' error code instead of propagating.
				vBomHeaderResult.Quantity = 0
				vBomHeaderResult.ConvQuantity = 0
				vBomHeaderResult.CalculationError = True
				vBomHeaderResult.CalculationErrorCode = ex.ErrorCode
			End Try

			Return vBomHeaderResult
		End Function

		Public Sub CalculateBomItemConversionQuantity(ByVal aModifiedBomItemNumber As Decimal, ByVal aModifiedInfoField As IInfoField)
			Dim vBomHeader As ISpecificationBomHeader = aModifiedInfoField.BillOfMaterial.BomHeader
			' First throws when no item carries the given id.
			Dim vBomItem As ISpecificationBomItem = aModifiedInfoField.BillOfMaterial.BomItems.First(Function(x) x.BomItemId.Value = aModifiedBomItemNumber)

			' Cleared first so a missing quantity or factor leaves the field empty rather than
			' holding an old product.
			vBomItem.ConversionQuantity = Nothing
			If vBomItem.Quantity.HasValue AndAlso vBomItem.ConversionFactor.HasValue Then
				vBomItem.ConversionQuantity = vBomItem.Quantity * vBomItem.ConversionFactor
			End If
		End Sub

		Public Sub CalculateBomHeaderConversionQuantity(ByVal aModifiedInfoField As IInfoField)
			Dim vBomHeader As ISpecificationBomHeader = aModifiedInfoField.BillOfMaterial.BomHeader
			' Only under flag "Q" is the header conversion quantity recomputed as base quantity
			' times factor; a null flag compares unequal here.
			If String.Equals(vBomHeader.CalculationFlag, "Q") AndAlso vBomHeader.BaseQuantity.HasValue AndAlso vBomHeader.ConversionFactor.HasValue Then
				vBomHeader.ConversionQuantity = vBomHeader.BaseQuantity * vBomHeader.ConversionFactor
			End If
		End Sub

		''' <summary>
		''' Each item adds its quantity when its unit converts to the header unit and that quantity
		''' is still unused. Otherwise it adds its conversion quantity when the item's to-unit
		''' converts and that value is unused. If neither applies, the whole sum fails.
		''' </summary>
		Public Function CalculateBaseQuantity(ByVal aBomHeaderUnit As String, ByVal aBomItems As List(Of BomHeaderCalculationItemDTO)) As Double
			Dim vBaseQty As Double = 0
			For Each vItem In aBomItems
				If Converter.CanConvert(vItem.Unit, aBomHeaderUnit) AndAlso Not vItem.QuantityCalculated Then
					' A convertible item must have a quantity; an empty one aborts the sum.
					If Not vItem.Quantity.HasValue Then
						Throw New CalculationException(CalculationErrorType.BaseQuantityCalculationError)
					End If

					vBaseQty = vBaseQty + Me.GetYieldedQuantity(vItem.Unit, aBomHeaderUnit, vItem)
					vItem.QuantityCalculated = True
				Else
					If Converter.CanConvert(vItem.ToUnit, aBomHeaderUnit) AndAlso Not vItem.ConvQuantityCalculated Then
						If Not vItem.ConvQuantity.HasValue Then
							' An empty conversion quantity is skipped silently and stays unmarked,
							' unlike an empty quantity.
							Continue For
						End If

						vBaseQty = vBaseQty + Me.GetYieldedConversionQuantity(vItem.ToUnit, aBomHeaderUnit, vItem)
						vItem.ConvQuantityCalculated = True
					Else
						Throw New CalculationException(CalculationErrorType.BaseQuantityCalculationError)
					End If
				End If
			Next

			Return Math.Round(vBaseQty, 6)
		End Function

		''' <summary>
		''' Mirror of CalculateBaseQuantity: the conversion quantity is tried first, with the
		''' quantity as fallback, against the header's to-unit.
		''' </summary>
		Public Function CalculateConversionQuantity(ByVal aBomHeaderToUnit As String, ByVal aBomItems As List(Of BomHeaderCalculationItemDTO)) As Double
			Dim vConvQty As Double = 0
			For Each vItem In aBomItems
				If Converter.CanConvert(vItem.ToUnit, aBomHeaderToUnit) AndAlso Not vItem.ConvQuantityCalculated Then
					If Not vItem.ConvQuantity.HasValue Then
						Continue For
					End If

					vConvQty = vConvQty + Me.GetYieldedConversionQuantity(vItem.ToUnit, aBomHeaderToUnit, vItem)
					vItem.ConvQuantityCalculated = True
				Else
					If Converter.CanConvert(vItem.Unit, aBomHeaderToUnit) AndAlso Not vItem.QuantityCalculated Then
						If Not vItem.Quantity.HasValue Then
							Throw New CalculationException(CalculationErrorType.ConversionQuantityCalculationError)
						End If

						vConvQty = vConvQty + Me.GetYieldedQuantity(vItem.Unit, aBomHeaderToUnit, vItem)
						vItem.QuantityCalculated = True
					Else
						Throw New CalculationException(CalculationErrorType.ConversionQuantityCalculationError)
					End If
				End If
			Next

			Return Math.Round(vConvQty, 6)
		End Function

		''' <summary>
		''' Both sums run over the same list, so values consumed by the base pass are unavailable to
		''' the conversion pass. A base-pass failure is held back so the conversion pass still runs.
		''' </summary>
		Public Function CalculateQuantities(ByVal aBomHeaderUnit As String, ByVal aBomHeaderToUnit As String, ByVal aBomItems As List(Of BomHeaderCalculationItemDTO)) As Tuple(Of Double, Double)
			Dim vBaseQty As Double = 0
			Dim vConvQty As Double = 0
			Dim vCalculationEx As CalculationException = Nothing
			Try
				vBaseQty = Me.CalculateBaseQuantity(aBomHeaderUnit, aBomItems)
			Catch ex As CalculationException
				vCalculationEx = ex
			End Try

			Try
				vConvQty = Me.CalculateConversionQuantity(aBomHeaderToUnit, aBomItems)
			Catch ex As CalculationException
				' When both passes failed, a single generic CalculationError replaces the two
				' specific ones.
				If vCalculationEx IsNot Nothing Then
					Throw New CalculationException(CalculationErrorType.CalculationError)
				End If

				Throw ex
			Catch complicatedUnitsEx As ConversionException
				' Only the conversion pass is guarded for ConversionException; one raised in the
				' base pass propagates unchanged.
				Throw New BusinessException(complicatedUnitsEx.Message)
			End Try

			' A base-pass failure alone is rethrown only after the conversion pass has succeeded.
			If vCalculationEx IsNot Nothing Then
				Throw vCalculationEx
			End If

			Return New Tuple(Of Double, Double)(Math.Round(vBaseQty, 6), Math.Round(vConvQty, 6))
		End Function

		''' <summary>
		''' Example: base 4, conversion 10, stored factor 2.5 gives 4 × 2.5 = 10, which matches, so
		''' the factor stays 10 / 4 = 2.5. With base 3, conversion 1 and stored factor 0.5, the
		''' product 1.5 differs. The factor becomes 0.333333 and the conversion quantity 0.999999.
		''' </summary>
		Private Sub CalculateConversionFactor(ByVal aBaseQuantity As Decimal?, ByRef aConversionQuantity As Decimal?, ByRef aConversionFactor As Decimal?)
			'This is just for excluding rounding issues, because if we calculate conv factor from calculated con quantity, then we will have changed conv factor to calculated one, whereas it should stay the same.
			' A zero base quantity gives no factor, so the stored factor is kept.
			If aBaseQuantity.HasValue AndAlso aBaseQuantity.Value = 0 Then
				Return
			End If
			' If base or conversion quantity is null, the quotient and the comparison below are
			' null. If treats a null comparison as false, so the factor is set to null.
			Dim vCalculatedConvFactor = aConversionQuantity / aBaseQuantity
			Dim vConvQty = aBaseQuantity * aConversionFactor
			If vConvQty <> aConversionQuantity Then
				aConversionFactor = Math.Round(vCalculatedConvFactor.Value, 6)
				aConversionQuantity = aBaseQuantity * aConversionFactor
			Else
				aConversionFactor = vCalculatedConvFactor
			End If
		End Sub

		Private Function GetYieldedQuantity(ByVal aSourceUnit As String, ByVal aDestinationUnit As String, ByVal aBomItem As BomHeaderCalculationItemDTO) As Double
			' A yield from 0 to 100 is a percentage: a converted 2.0 at yield 80 gives 1.6, and
			' yield 0 gives 0. Any other yield leaves the converted quantity unscaled.
			If aBomItem.[Yield] >= 0 AndAlso aBomItem.[Yield] <= 100 Then
				Return Me.Converter.Convert(aSourceUnit, aBomItem.Quantity.Value, aDestinationUnit) * Convert.ToDouble(aBomItem.[Yield]) / 100
			End If

			Return Me.Converter.Convert(aSourceUnit, aBomItem.Quantity.Value, aDestinationUnit)
		End Function

		Private Function GetYieldedConversionQuantity(ByVal aSourceUnit As String, ByVal aDestinationUnit As String, ByVal aBomItem As BomHeaderCalculationItemDTO) As Double
			Dim vResult As Double
			' Returns 0 when there is no conversion quantity; both callers skip that case before
			' calling.
			If aBomItem.ConvQuantity.HasValue Then
				vResult = Me.Converter.Convert(aSourceUnit, aBomItem.ConvQuantity.Value, aDestinationUnit)
				If aBomItem.[Yield] >= 0 AndAlso aBomItem.[Yield] <= 100 Then
					vResult = vResult * Convert.ToDouble(aBomItem.[Yield]) / 100
				End If
			End If

			Return vResult
		End Function
	End Class
End Namespace
