' Recalculates the quantities of a bill-of-materials explosion tree, top-down, from a base
' quantity given for the root item. CalculateQuantities keeps that base quantity and starts
' RecalculateQuantityForExplosionItem on the root. Each item is checked for access, version and
' recursion, then treated as a mix when a BOM header exists at its location, or otherwise as a raw
' material. For a mix, the proportion between the incoming quantity and the header's base quantity
' scales every child through RecalculateChildQuantities, which calls back into the same method.
' Failures write an error on the item and clear its quantities, usually including its whole
' subtree.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Model.EF
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.EF.Exceptions

Namespace CalculationStrategy
    Partial Public Class PreorderQuantityCalculationStrategy
        Inherits BaseQuantityCalculationStrategy

        ''' <summary>
        ''' What ExecuteExplosionItemActions tells the explosion to do next.
        ''' </summary>
        Public Enum ItemActionResult
            ''' <summary>
            ''' Go on as usual.
            ''' </summary>
            None
            ''' <summary>
            ''' Stop here: the item's children are not recalculated.
            ''' </summary>
            StopCalculation
            ''' <summary>
            ''' The explosion goes on into the item's children (None under 020's names).
            ''' </summary>
            SubDeep = None
            ''' <summary>
            ''' Aliases share the underlying values, so a result compared against StopCalculation
            ''' also matches [Continue] and StopExplosion.
            ''' </summary>
            ContinueExplosion = None
            ''' <summary>
            ''' The item's children are not walked (StopCalculation under 020's names).
            ''' </summary>
            [Continue] = StopCalculation
            StopExplosion = StopCalculation
        End Enum

        ''' <summary>
        ''' Contribution passed to every child, whatever the parent's contribution was.
        ''' </summary>
        Protected Const mStandardContribution As Decimal = 100
        ''' <summary>
        ''' Written into ComponentSpVersion for items the user cannot see; it is not Nothing, so the
        ''' version check further down still passes.
        ''' </summary>
        Protected Const MINUS_ONE As Decimal = -1D
        Protected Const DECIMAL_ZERO As Decimal = 0D

        ''' <summary>
        ''' Set only by CalculateQuantities to the root's base quantity and never recalculated
        ''' afterwards.
        ''' </summary>
        Private mTotalQuantity As QuantityDTO

        Public Sub New(ByVal aSession As ISession(Of RnDConnection), Optional ByVal aQuantityFormat As String = "F.3")
            MyBase.New(aSession, aQuantityFormat)
        End Sub

        ''' <summary>
        ''' The root always starts with a contribution of 100, and the base quantity's unit becomes
        ''' the explosion unit for the whole tree.
        ''' </summary>
        Public Overrides Sub CalculateQuantities(ByVal aRootExplosionItem As BillOfMaterialExplosionItemDTO, ByVal aBaseQuantity As QuantityDTO)
            mTotalQuantity = aBaseQuantity
            RecalculateQuantityForExplosionItem(aRootExplosionItem, aBaseQuantity, 100, aBaseQuantity.Unit)
        End Sub

        Public ReadOnly Property TotalQuantity() As QuantityDTO
            Get
                Return mTotalQuantity
            End Get
        End Property

        ''' <summary>
        ''' Called first for the root, then once for each child through RecalculateChildQuantities.
        ''' The explosion unit is handed down the tree unchanged.
        ''' </summary>
        Protected Sub RecalculateQuantityForExplosionItem(ByVal aBomExplosionItem As BillOfMaterialExplosionItemDTO, ByVal aExplosionQuantity As QuantityDTO, ByVal aContributionOfItem As Decimal?, ByVal aExplosionUnit As String)
            ' Or does not short-circuit, so IsAccessible is always parsed and must hold integer
            ' text. An unknown SP or a value of 0 only adds a warning; quantities stay as they
            ' are.
            If Not Session.Context.RndvSp.Any(Function(x) x.SP = aBomExplosionItem.ComponentSp) Or Integer.Parse(aBomExplosionItem.IsAccessible) = 0 Then
                aBomExplosionItem.ComponentSpVersion = MINUS_ONE
                SetExplosionWarning(aBomExplosionItem, GetTranslatedException("LimitedAccess"))
            End If

            Dim spVersion = aBomExplosionItem.ComponentSpVersion
            If Not spVersion.HasValue Then
                Dim errorTxt = String.Format(GetTranslatedException("BomExplosionCannotDetermineVersion"))
                SetExplosionError(aBomExplosionItem, errorTxt)
                Return
            End If

            ' The error keeps the children's quantities because the last argument is False.
            If aBomExplosionItem.IsRecursive Then
                Dim errorTxt = String.Format(GetTranslatedException("BomIsRecursive"))
                SetExplosionError(aBomExplosionItem, errorTxt, False)
                Return
            End If

            ' Headers are read for this exact SP and version, then narrowed to the component's
            ' location. A match makes the item a mix; with no match, control falls through to the
            ' raw-material path.
            Dim childHeader = Session.Context.RndvBomHeader.Where(Function(x) x.SP = aBomExplosionItem.ComponentSp AndAlso x.SP_VERSION = aBomExplosionItem.ComponentSpVersion.Value).ToList()
            If childHeader.Any(Function(x) x.LO = aBomExplosionItem.ComponentLocation) Then
                Dim bomHeader = childHeader.Where(Function(x) x.LO = aBomExplosionItem.ComponentLocation).FirstOrDefault()
                ' The quantity is stored before the hook runs so the hook can read it. A later
                ' error on this item clears it again.
                SetQuantity(aBomExplosionItem, aExplosionQuantity)
                If ExecuteExplosionItemActions(aBomExplosionItem, ExplosionItemType.Mix, aExplosionQuantity, aContributionOfItem) = ItemActionResult.StopCalculation Then
                    Exit Sub
                End If

                ' A zero header base quantity cannot serve as the basis of a proportion, so the
                ' item and its subtree are cleared.
                If bomHeader.BASE_QUANTITY = DECIMAL_ZERO Then
                    Dim errorTxt = GetTranslatedException("BomExpHeaderBaseUomIsZero")
                    SetExplosionError(aBomExplosionItem, errorTxt, True)
                    Return
                End If

                Dim actualQuantityProportion As Decimal?
                Try
                    ' The header's own conversion factor and alternative unit go along, so
                    ' GetProportion can convert between the explosion unit and the header unit.
                    Dim explosionQuantity = New QuantityDTO() With {.Value = bomHeader.BASE_QUANTITY, .Unit = bomHeader.UOM, .ConversionFactor = bomHeader.CONV_FACTOR, .AlternativeUnit = bomHeader.TO_UNIT}
                    actualQuantityProportion = GetProportion(aExplosionQuantity, explosionQuantity)
                Catch ex As UnitConversionException
                    ' The exception message serves as the translation key, and its two
                    ' placeholders get the from and to units.
                    Dim errorTxt = String.Format(GetTranslatedException(ex.Message), ex.FromUnit, ex.ToUnit)
                    SetExplosionError(aBomExplosionItem, errorTxt)
                    Return
                End Try

                ' The explosion unit is passed on, not this item's unit, and children are only
                ' reached when none of the checks above returned.
                RecalculateChildQuantities(aBomExplosionItem.Items, aExplosionUnit, actualQuantityProportion, aContributionOfItem)
                Return
            End If

            Dim material = GetMaterial(aBomExplosionItem.ComponentSp, aBomExplosionItem.ComponentSpVersion)
            ' Materials without a unit skip the conversion check and always get the quantity.
            If HasUnit(material) Then
                If Not CanConverToMaterialUnit(aExplosionQuantity, material) Then
                    Dim errorTxt = String.Format(GetTranslatedException("BomExpCannotConvertUnit"), aExplosionQuantity.Unit, material.BASE_UOM)
                    SetExplosionError(aBomExplosionItem, errorTxt)
                    Return
                End If
            End If

            SetQuantity(aBomExplosionItem, aExplosionQuantity)
            ' The hook's result is ignored here because a raw material has no children to skip.
            ExecuteExplosionItemActions(aBomExplosionItem, ExplosionItemType.RawMaterial, aExplosionQuantity, aContributionOfItem)
        End Sub

        ''' <summary>
        ''' Quantity must have a value, or .Value throws. The item's quantity is converted into the
        ''' explosion unit only when the units differ, and conversion errors reach the caller.
        ''' </summary>
        Protected Function GetContributionQuantity(ByVal aItem As BillOfMaterialExplosionItemDTO, ByVal aExplotionUnit As String) As Decimal
            Dim itemQuantity As Decimal? = aItem.Quantity
            Dim contributionQuantity As Decimal = itemQuantity.Value

            If aItem.Unit <> aExplotionUnit Then
                Dim fromQuantity = New QuantityDTO() With {.Unit = aItem.Unit, .Value = aItem.Quantity, .AlternativeUnit = aItem.ToUnit, .ConversionFactor = aItem.ConversionFactor}
                Try
                    itemQuantity = ConvertToOtherUnit(fromQuantity, aExplotionUnit).Value
                    contributionQuantity = itemQuantity.Value
                Catch e As UnitConversionException
                    Throw
                End Try
            End If

            Return contributionQuantity
        End Function

        ''' <summary>
        ''' Adds up each item's quantity in the explosion unit. An empty list gives 0, and one
        ''' failing conversion aborts the whole sum.
        ''' </summary>
        Protected Overridable Function GetSumOfBomItems(ByVal aItems As List(Of BillOfMaterialExplosionItemDTO), ByVal aExplotionUnit As String) As Decimal
            Dim sum As Decimal = DECIMAL_ZERO
            For Each item In aItems
                Dim quantity = GetContributionQuantity(item, aExplotionUnit)
                sum += quantity
            Next

            Return sum
        End Function

        ''' <summary>
        ''' First tries converting the explosion quantity into the material's base unit. If that
        ''' fails and the material has a manual conversion rule, it tries the reverse direction: the
        ''' material's base quantity, with its own factor, into the explosion unit. Either success
        ''' returns True.
        ''' </summary>
        Private Function CanConverToMaterialUnit(ByVal aExplosionQuantity As QuantityDTO, ByVal aMaterial As RndvMaterial) As Boolean
            Try
                ConvertToOtherUnit(aExplosionQuantity, aMaterial.BASE_UOM)
            Catch ex As UnitConversionException
                If HasManualConversionRule(aMaterial) Then
                    Try
                        Dim baseQuantity = New QuantityDTO() With {.Value = aMaterial.BASE_QUANTITY, .Unit = aMaterial.BASE_UOM, .ConversionFactor = aMaterial.BASE_CONV_FACTOR, .AlternativeUnit = aMaterial.BASE_TO_UNIT}
                        ConvertToOtherUnit(baseQuantity, aExplosionQuantity.Unit)
                    Catch e As UnitConversionException
                        Return False
                    End Try
                Else
                    Return False
                End If
            End Try

            Return True
        End Function

        Protected Sub SetQuantity(ByVal aBomExplosionItem As BillOfMaterialExplosionItemDTO, ByVal aQuantityToSet As QuantityDTO)
            aBomExplosionItem.Quantity = aQuantityToSet.Value
            aBomExplosionItem.Unit = aQuantityToSet.Unit

            ' A Nothing value leaves StringQuantity and QuantityFormat as they were, while
            ' Quantity and Unit are still overwritten.
            Dim quantity = aQuantityToSet.Value
            If quantity.HasValue Then
                aBomExplosionItem.StringQuantity = ValueFormatter.FormatResult(aBomExplosionItem.Quantity, String.Empty, QuantityFormat).StringValue
                aBomExplosionItem.QuantityFormat = QuantityFormat
            End If
        End Sub

        ''' <summary>
        ''' Default hook that never stops the explosion. On mix items an override can return
        ''' StopCalculation to keep the children from being recalculated.
        ''' </summary>
        Protected Overridable Function ExecuteExplosionItemActions(ByVal aBomExplosionItem As BillOfMaterialExplosionItemDTO, ByVal aItemType As ExplosionItemType, ByVal aExplosionQuantity As QuantityDTO, ByVal aContributionOfItem As Decimal?) As ItemActionResult
            Return ItemActionResult.None
        End Function

        ''' <summary>
        ''' Each child's quantity is scaled by the proportion, read as a percentage. For example, a
        ''' child of 40 with a proportion of 250 gets 40 × 250 / 100 = 100. A Nothing proportion
        ''' gives a Nothing quantity.
        ''' </summary>
        Protected Overridable Sub RecalculateChildQuantities(ByVal aChilds As List(Of BillOfMaterialExplosionItemDTO), ByVal aUnit As String, ByVal aActualQuantityProportion As Decimal?, ByVal aContributionOfItem As Decimal?)
            For Each childItem In aChilds
                Dim quantity = New QuantityDTO With {
                        .Value = childItem.Quantity * aActualQuantityProportion / 100D,
                        .Unit = childItem.Unit
                    }

                ' The child's conversion factor and alternative unit are only carried when it has
                ' a manual rule. Otherwise the new quantity has unit and value alone.
                If HasManualConversionRule(childItem) Then
                    quantity.ConversionFactor = childItem.ConversionFactor
                    quantity.AlternativeUnit = childItem.ToUnit
                End If

                RecalculateQuantityForExplosionItem(childItem, quantity, mStandardContribution, aUnit)
            Next
        End Sub

        ''' <summary>
        ''' By default the whole subtree below the item loses its quantities as well.
        ''' </summary>
        Private Sub SetExplosionError(ByVal aBomExplosionItem As BillOfMaterialExplosionItemDTO,
                                      ByVal aErrorMsg As String,
                                      Optional ByVal aResetChildQuantities As Boolean = True)
            aBomExplosionItem.ExplosionError = aErrorMsg

            ResetQuantities(aBomExplosionItem, aResetChildQuantities)
        End Sub

        Private Sub SetExplosionWarning(ByVal aBomExplosionItem As BillOfMaterialExplosionItemDTO, ByVal aMesage As String)
            aBomExplosionItem.ExplosionWarning = aMesage
        End Sub

        ''' <summary>
        ''' Clears value, text, format and unit, and with the flag set does the same for every
        ''' descendant. Error and warning texts stay untouched.
        ''' </summary>
        Private Sub ResetQuantities(ByVal aBomExplosionItem As BillOfMaterialExplosionItemDTO, ByVal aResetChildQuantities As Boolean)
            aBomExplosionItem.Quantity = Nothing
            aBomExplosionItem.StringQuantity = Nothing
            aBomExplosionItem.QuantityFormat = Nothing
            aBomExplosionItem.Unit = Nothing
            If aResetChildQuantities AndAlso aBomExplosionItem.Items.Any Then
                For Each childItem In aBomExplosionItem.Items
                    ResetQuantities(childItem, aResetChildQuantities)
                Next
            End If
        End Sub
    End Class
End Namespace
