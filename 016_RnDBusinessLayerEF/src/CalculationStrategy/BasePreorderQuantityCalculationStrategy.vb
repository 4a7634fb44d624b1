' Splits a parent's contribution among its bill-of-material children by yield. Children whose spec
' type matches a stored preference value are left out. The rest have their quantities scaled, and
' each then gets a yield-weighted share of the parent's contribution. RecalculateChildQuantities
' drives this: it filters, sums and then calls the base class's per-item recalculation, and the
' preference is read from the session context on each call.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Globalization
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common.Enums
Imports PostSharp.Patterns.Contracts
Imports PostSharp.Patterns.Diagnostics


Namespace CalculationStrategy
    Public Class BasePreorderQuantityCalculationStrategy
        Inherits PreorderQuantityCalculationStrategy

        Public Sub New(<Required> aSession As ISession(Of RnDConnection), Optional aQuantityFormat As String = "F.3")
            MyBase.New(aSession, aQuantityFormat)
        End Sub

        Protected Overrides Function GetSumOfBomItems(<Required> aItems As List(Of BillOfMaterialExplosionItemDTO), <Required> aExplotionUnit As String) As Decimal
            Dim result As Decimal = 0

            For Each item In aItems
                Dim quantity = GetContributionQuantity(item, aExplotionUnit)
                ' Yield is a percentage, so an item contributing 10 at yield 80 adds 8.
                result += (quantity * item.Yield) / 100
            Next

            Return result
        End Function

        <Log>
        Protected Overrides Sub RecalculateChildQuantities(
            <Required> aChilds As List(Of BillOfMaterialExplosionItemDTO),
            <Required> aUnit As String,
            aActualQuantityProportion As Decimal?,
            aContributionOfItem As Decimal?)

            ' Filtering comes first so excluded children neither get rescaled nor count toward the
            ' total.
            Dim specsForCalculation = GetNonPackagingSpecificationsForCalculation(aChilds)

            For Each i In specsForCalculation
                ' The proportion is a percentage of the current quantity, for example 200 at 50
                ' becomes 100.
                i.Quantity = (i.Quantity * aActualQuantityProportion) / 100
            Next

            ' The total uses the already scaled quantities, matching the per-item contributions
            ' computed below.
            Dim totalSum As Decimal = GetSumOfBomItems(specsForCalculation, aUnit)

            For Each bomItem In specsForCalculation
                Dim contributionOfItem As Decimal
                ' A zero total gives every item a zero share instead of dividing by zero.
                If totalSum <> 0 Then
                    contributionOfItem = GetContributionQuantity(bomItem, aUnit) * bomItem.Yield / totalSum
                Else
                    contributionOfItem = 0
                End If

                ' The shares sum to 1 when the total is nonzero. For example, weighted
                ' contributions of 10 and 30 give shares 0.25 and 0.75, and a parent contribution
                ' of 80 yields 20 and 60.
                Dim contributionPercentage As Decimal? = (contributionOfItem * aContributionOfItem) / 100
                Dim actualComponentQuantity As New QuantityDTO With {.Value = (bomItem.Quantity * bomItem.Yield) / 100, .Unit = bomItem.Unit}
                ' The conversion factor and alternative unit are copied only when a manual or
                ' automatic conversion rule exists.
                If HasManualConversionRule(bomItem) OrElse HasAutomaticConversionRule(bomItem) Then
                    actualComponentQuantity.ConversionFactor = bomItem.ConversionFactor
                    actualComponentQuantity.AlternativeUnit = bomItem.ToUnit
                End If
                RecalculateQuantityForExplosionItem(bomItem, actualComponentQuantity, contributionPercentage, aUnit)
            Next

        End Sub

    Private Function GetPackagingSTypesFromPreference() As Decimal
        Dim SPEC_TYPE_PREF As String = "PERCENT_CALCULATION_DESELECTED_SPEC_TYPE_IDS"
        ' If the preference row is absent, the Decimal default is returned.
        Dim packagingSTypes As Decimal = Nothing
        Dim pref = Session.Context.RndvPref.FirstOrDefault(Function(x) x.PREF_TP = SPEC_TYPE_PREF)

        If pref IsNot Nothing Then
            packagingSTypes = Convert.ToDecimal(pref.PREF_VALUE, CultureInfo.InvariantCulture)
        End If

        Return packagingSTypes
    End Function
    Private Function GetNonPackagingSpecificationsForCalculation(<Required> aChilds As List(Of BillOfMaterialExplosionItemDTO)) As List(Of BillOfMaterialExplosionItemDTO)
        Dim result = New List(Of BillOfMaterialExplosionItemDTO)()

        Dim packagingSTypes As Decimal = GetPackagingSTypesFromPreference()

        For Each BomItem In aChilds
            ' Each child is compared against a single spec type value.
            If packagingSTypes <> BomItem.ComponentSpSType Then
                result.Add(BomItem)
            End If
        Next

        Return result
    End Function

    End Class
End Namespace
