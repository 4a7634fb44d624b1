' Represents a formulation material row whose Quantity, RelativeQuantity and RescaledQuantity are
' linked through a quantity calculator obtained from the base class. Each setter runs calculator
' methods only when a calculator exists and no calculation is in process; otherwise it just stores
' the value. On an object with a Parent, the relative and rescaled setters convert the new value
' into a new Quantity or RelativeQuantity, so one assignment can cascade: rescaled, then relative,
' then Quantity, then parameter, roll-up and price recalculation. The special-copy pair detaches
' Parent before a copy and reattaches it afterwards.
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation

Namespace FWB.Model
    Public Class FormulationMaterialHeaderDTO
        Inherits FWBQuantityCalculatorHandlerWithBase
        Implements IHasCalculatedQuantities,
                   RnD.Common.Interfaces.IHasSpecialCopy,
                   IHasSpecificationInfo,
                   IHasQuantitiesIdentifiersAndParent(Of FormulationMaterialDTO)

        ''' <summary>
        ''' Backing fields for the three linked quantities; writing them directly skips every
        ''' calculator side effect.
        ''' </summary>
        Private mQuantity As Double
        Private mRescaledQuantity As Double
        Private mRelativeQuantity As Double

        <Global.RnD.Common.Attributes.IgnoreCompare>
        <Validation.Attributes.MaxRangeDecimal(12)>
        Public Property Request As Decimal
        Public Property MaterialUniqueID As Decimal Implements IHasQuantitiesIdentifiers.MaterialUniqueID
        <Global.RnD.Common.Attributes.IgnoreCompare>
        <Validation.Attributes.MaxRangeDecimal(4)>
        Public Property [Order] As Decimal
        <Validation.Attributes.MaxRangeDecimal(38)>
        Public Property ParentUniqueId As Decimal Implements IHasQuantitiesIdentifiers.ParentUniqueId
        ''' <summary>
        ''' Kept out of JSON so the back reference to the parent is not serialized; a non-null
        ''' Parent is also what sends the relative and rescaled setters into their child branch.
        ''' </summary>
        <Newtonsoft.Json.JsonIgnore>
        Public Property Parent As FormulationMaterialDTO Implements IHasQuantitiesIdentifiersAndParent(Of FormulationMaterialDTO).Parent
        <Validation.Attributes.MaxRangeDecimal(3)>
        Public Property Level As Decimal
        Public Property Specification As Decimal Implements IHasSpecificationInfo.Specification
        Public Property SpecificationUniqueId As Decimal

        Public Property SpecificationVersion As Decimal Implements IHasSpecificationInfo.SpecificationVersion
        Public Property SpecificationStatus As String Implements IHasSpecificationInfo.SpecificationStatus
        Public Property SpecificationStatusColor As String Implements IHasSpecificationInfo.SpecificationStatusColor
        <System.ComponentModel.DataAnnotations.MaxLength(20)>
        Public Property MaterialValue As String
        <System.ComponentModel.DataAnnotations.MaxLength(80)>
        Public Property Description As String
        ''' <summary>
        ''' Nullable, so either solver limit can be left unset.
        ''' </summary>
        Public Property MinQuantityForSolver As Double?
        Public Property MaxQuantityForSolver As Double?
        Public Property Quantity As Double Implements IHasCalculatedQuantities.Quantity
            Get
                Return mQuantity
            End Get
            Set(aNewQuantity As Double)
                mQuantity = aNewQuantity
                ' The field is stored before the calculator is consulted, so the recalculations
                ' read the new value; when no calculator exists, one is in process, or the object
                ' is not a FormulationMaterialDTO, only the field changes.
                Dim calculator = GetQuantityCalculator()
                If calculator IsNot Nothing AndAlso Not calculator.CalculationInProcess AndAlso TypeOf Me Is FormulationMaterialDTO Then
                    ' Runs in this order: material-change handling, parameter quantities, the
                    ' rolled-up component list, then prices for the identifier with PriceType 1
                    ' and PlantLO 0, passing Nothing as the last argument.
                    calculator.OnAfterChangeMaterialQuantity(DirectCast(Me, FormulationMaterialDTO))
                    calculator.CalculateParameterQuantities(DirectCast(Me, FormulationMaterialDTO))
                    calculator.BuildRolledupFormulationComponentList(DirectCast(Me, FormulationMaterialDTO))
                    calculator.CalculatePriceQuantities(New FormulationPriceIdentifier With {.PriceType = 1, .PlantLO = 0}, DirectCast(Me, FormulationMaterialDTO), Nothing)
                End If
            End Set
        End Property
        Public Property RescaledQuantity As Double Implements IHasCalculatedQuantities.RescaledQuantity
            Get
                Return mRescaledQuantity
            End Get
            Set(aNewRescaledQuantity As Double)
                Dim calculator = GetQuantityCalculator()
                ' For a child, the new rescaled value is turned by the calculator into a new
                ' relative quantity against the parent, and that assignment cascades through the
                ' RelativeQuantity setter; mRescaledQuantity is not assigned here.
                If calculator IsNot Nothing AndAlso Not calculator.CalculationInProcess AndAlso Me.Parent IsNot Nothing Then
                    Me.RelativeQuantity = calculator.GetNewMaterialRelativeQtyFromNewRescaledQty(Me.RelativeQuantity, aNewRescaledQuantity, Me.Parent)
                Else
                    If calculator IsNot Nothing AndAlso Not calculator.CalculationInProcess AndAlso TypeOf Me Is FormulationMaterialDTO Then
                        'Set the RescaledQuantity for the parent only if the object is formulation material and not a parameter
                        mRescaledQuantity = aNewRescaledQuantity
                        ' The field is set before the rescale so CalculateReScaledQuantities works
                        ' from the new value; the calculation runs between SuspendCalculations and
                        ' ResumeCalculations.
                        calculator.SuspendCalculations()
                        calculator.CalculateReScaledQuantities(DirectCast(Me, FormulationMaterialDTO))
                        calculator.ResumeCalculations()
                    Else
                        ' With no calculator, with a calculation in process, or for a non-material
                        ' object, the value is stored as given, so writes made during a
                        ' calculation do not start another cascade.
                        mRescaledQuantity = aNewRescaledQuantity
                    End If
                End If
            End Set
        End Property

        Public Property RelativeQuantity As Double Implements IHasCalculatedQuantities.RelativeQuantity
            Get
                Return mRelativeQuantity
            End Get
            Set(aNewRelativeQuantity As Double)
                Dim calculator = GetQuantityCalculator()
                ' For a child, the calculator converts the new relative value into a new Quantity
                ' against the parent, and that Quantity assignment triggers the full recalculation
                ' chain; mRelativeQuantity is not assigned here.
                If calculator IsNot Nothing AndAlso Not calculator.CalculationInProcess AndAlso Me.Parent IsNot Nothing Then
                    Me.Quantity = calculator.GetNewMaterialQtyFromNewRelativeQty(Me.Quantity, aNewRelativeQuantity, Me.Parent)
                Else
                    ' For a material without a parent, the value passed is ignored and 100 is
                    ' stored.
                    If calculator IsNot Nothing AndAlso Not calculator.CalculationInProcess AndAlso TypeOf Me Is FormulationMaterialDTO Then
                        'Set the RelativeQuantity for the parent only if the object is formulation material and not a parameter
                        mRelativeQuantity = 100
                    Else
                        mRelativeQuantity = aNewRelativeQuantity
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Plain auto property: unlike the three quantities above, setting it triggers no
        ''' calculation.
        ''' </summary>
        Public Property RolledupQuantity As Double Implements IHasCalculatedQuantities.RolledupQuantity
        <System.ComponentModel.DataAnnotations.MaxLength(80)>
        Public Property Unit As String
        Public Property IsMakeUp As Global.RnD.Common.Enums.NullableBool
        Public Property IsPinned As Global.RnD.Common.Enums.NullableBool
        Public Property ItemChanged As Global.RnD.Common.Enums.NullableBool
        Public Property LogHistory As Global.RnD.Common.Enums.NullableBool

        <Global.RnD.Common.Attributes.PreventCustomExport>
        <Global.RnD.Common.Attributes.IgnoreCompare>
        Public Property AddedByUser As Boolean
        Public Property RefreshedByUser As Boolean

        ''' <summary>
        ''' Stores Parent under the property's name and then clears it, so a copy made while it is
        ''' cleared carries no parent reference; RestoreDataAfterCopy looks for the same key.
        ''' </summary>
        Public Function ClearDataBeforeCopy() As Dictionary(Of String, Object) Implements RnD.Common.Interfaces.IHasSpecialCopy.ClearDataBeforeCopy
            Dim data As New Dictionary(Of String, Object)
            data.Add(Global.RnD.Common.Utils.GetPropertyName(Of FormulationMaterialDTO)(Function() Me.Parent), Me.Parent)
            Me.Parent = Nothing
            Return data
        End Function

        ''' <summary>
        ''' Only the Parent key is read. With null or empty data, Parent stays as it is.
        ''' </summary>
        Public Sub RestoreDataAfterCopy(aData As Dictionary(Of String, Object)) Implements RnD.Common.Interfaces.IHasSpecialCopy.RestoreDataAfterCopy
            If aData IsNot Nothing AndAlso aData.Any Then
                For Each key In aData.Keys
                    ' The key name is recomputed for each entry and other keys are ignored; a
                    ' stored Nothing leaves Parent cleared.
                    If key = Global.RnD.Common.Utils.GetPropertyName(Of FormulationMaterialDTO)(Function() Me.Parent) Then
                        Me.Parent = CType(aData(key), FormulationMaterialDTO)
                    End If
                Next
            End If
        End Sub

    End Class
End Namespace
