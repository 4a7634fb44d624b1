' Plain data carriers for formulation-builder calculations: parameter classes carry the inputs for
' recalculations triggered by an edit, a removal or a material move, and result classes carry the
' outputs back. The outputs include per-material parameter values, prices and rolled-up component
' changes. CalculationsResult keeps no values of its own: every property reads from and writes to
' a FormulationBuilderQuantitiesAndIdentifiers instance. CalculationsData extends it with Parent
' and Children links so the same values can be arranged as a tree.
Imports System.ComponentModel.DataAnnotations
Imports Newtonsoft.Json
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes

Public Class FormulationParameterCalculationResultDTO
    Implements IHasCalculatedValues

    ''' <summary>
    ''' MaxRangeDecimal(38) is a validation attribute and is placed only on MaterialUniqueID; the
    ''' other decimal identifiers in these classes carry no such constraint.
    ''' </summary>
    <MaxRangeDecimal(38)>
    Public Property MaterialUniqueID As Decimal
    Public Property ParameterID As Decimal
    Public Property Header As String
    ''' <summary>
    ''' The three nullable values come from IHasCalculatedValues, so code written against that
    ''' interface can read them from this class.
    ''' </summary>
    Public Property ContributedValue As Double? Implements IHasCalculatedValues.ContributedValue
    Public Property RolledupValue As Double? Implements IHasCalculatedValues.RolledupValue
    Public Property ResolvedValue As Double? Implements IHasCalculatedValues.ResolvedValue
End Class

Public Class FormulationPriceCalculationResultDTO
    Implements IHasCalculatedPrices
    <MaxRangeDecimal(38)>
    Public Property MaterialUniqueID As Decimal
    Public Property PlantLO As Decimal
    Public Property PriceType As Decimal
    Public Property IsDynamic As Boolean
    Public Property DynamicPlant As Decimal?
    ''' <summary>
    ''' These mirror the value trio above for prices, through IHasCalculatedPrices.
    ''' </summary>
    Public Property ContributedPrice As Double? Implements IHasCalculatedPrices.ContributedPrice
    Public Property RolledupPrice As Double? Implements IHasCalculatedPrices.RolledupPrice
    Public Property ResolvedPrice As Double? Implements IHasCalculatedPrices.ResolvedPrice
End Class

Public Class FormulationRolledupComponentCalculationResultDTO
    Public Property MaterialUniqueID As Decimal
    ''' <summary>
    ''' All three lists start empty rather than Nothing, so a calculation can append to them
    ''' straight away and a consumer can loop over them without a null check.
    ''' </summary>
    Public Property ToAdd As List(Of FormulationRolledupComponentDTO) = New List(Of FormulationRolledupComponentDTO)()
    Public Property ToRemove As List(Of Decimal) = New List(Of Decimal)()
    Public Property ToUpdate As List(Of RolledupComponentCalculationResultDTO) = New List(Of RolledupComponentCalculationResultDTO)()
    ''' <summary>
    ''' Defaults to False; it is set only when a caller assigns it.
    ''' </summary>
    Public Property RemoveEverything As Boolean = False
End Class

Public Class RolledupComponentCalculationResultDTO
    Public Property ID As Decimal
    Public Property RolledupQuantity As Double?
    Public Property Identifier As Decimal
    Public Property ParentIdentifier As Decimal?
    Public Property OldIdentifier As Decimal
End Class

Public Class FormulationBuilderLoadResultDTO
    Inherits FormulationBuilderResultDTO

    Public Property Materials As List(Of FormulationBuilderRowDTO)
    Public Property FormulationId As Decimal
    Public Property FormulationMaterialUniqueId As Decimal
    Public Property RQ As Decimal
    Public Property CellsIds As List(Of Decimal)
End Class

Public Class FormulationBuilderResultDTO
    ''' <summary>
    ''' Starts as an empty list, so a result that has produced nothing still serialises as an empty
    ''' collection instead of null.
    ''' </summary>
    Public Property Results As IEnumerable(Of CalculationsResult) = New List(Of CalculationsResult)()
End Class

Public Class FormulationBuilderResultForAllDTO
    ''' <summary>
    ''' Each tuple pairs a decimal key with its own sequence of CalculationsResult, letting one
    ''' response carry several result sets.
    ''' </summary>
    Public Property Results As List(Of Tuple(Of Decimal, IEnumerable(Of CalculationsResult))) = New List(Of Tuple(Of Decimal, IEnumerable(Of CalculationsResult)))
End Class

Public Class NewFormulationResultDTO
    ''' <summary>
    ''' These are public fields, not properties; Newtonsoft.Json still serialises public fields by
    ''' default.
    ''' </summary>
    Public Formulation As FormulationBuilderColumnDTO
    Public CellsIds As List(Of Decimal)
End Class

Public Class CalculationsResult
    Implements IHasQuantitiesAndIdentifiers
    Implements IHasPriceValuesAndCalculatedValues

    ''' <summary>
    ''' Holds every value this class exposes; the class itself stores nothing else.
    ''' </summary>
    Private mBase As FormulationBuilderQuantitiesAndIdentifiers

    ''' <summary>
    ''' Uses the supplied object as the backing store, so later reads and writes go to aBase.
    ''' </summary>
    Public Sub New(aBase As FormulationBuilderQuantitiesAndIdentifiers)
        mBase = aBase
    End Sub

    ''' <summary>
    ''' Newtonsoft.Json calls this constructor during deserialisation; it creates a fresh, empty
    ''' backing object so the property setters have something to write to.
    ''' </summary>
    <JsonConstructor>
    Public Sub New()
        mBase = New FormulationBuilderQuantitiesAndIdentifiers()
    End Sub

    Public Property MaterialUniqueId As Decimal Implements IHasQuantitiesAndIdentifiers.MaterialUniqueId
        Get
            Return mBase.MaterialUniqueId
        End Get
        Set(value As Decimal)
            mBase.MaterialUniqueId = value
        End Set
    End Property

    Public Property ParentUniqueId As Decimal Implements IHasQuantitiesAndIdentifiers.ParentUniqueId
        Get
            Return mBase.ParentUniqueId
        End Get
        Set(value As Decimal)
            mBase.ParentUniqueId = value
        End Set
    End Property

    Public Property Quantity As Double Implements IHasQuantitiesAndIdentifiers.Quantity
        Get
            ' The backing quantity is nullable but this property is not. If mBase.Quantity is
            ' Nothing, Quantity returns 0.0, so a missing value cannot be told apart from zero
            ' through this class. The same applies to the three quantity properties below.
            Return mBase.Quantity.GetValueOrDefault
        End Get
        Set(value As Double)
            ' Assigning always stores a non-null value; a quantity cannot be cleared back to
            ' Nothing through this class.
            mBase.Quantity = value
        End Set
    End Property

    Public Property RelativeQuantity As Double Implements IHasQuantitiesAndIdentifiers.RelativeQuantity
        Get
            Return mBase.RelativeQuantity.GetValueOrDefault
        End Get
        Set(value As Double)
            mBase.RelativeQuantity = value
        End Set
    End Property

    Public Property RolledupQuantity As Double Implements IHasQuantitiesAndIdentifiers.RolledupQuantity
        Get
            Return mBase.RolledupQuantity.GetValueOrDefault
        End Get
        Set(value As Double)
            mBase.RolledupQuantity = value
        End Set
    End Property

    Public Property RescaledQuantity As Double Implements IHasQuantitiesAndIdentifiers.RescaledQuantity
        Get
            Return mBase.RescaledQuantity.GetValueOrDefault
        End Get
        Set(value As Double)
            mBase.RescaledQuantity = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the quantities, the price-related properties keep their nullability in both
    ''' directions.
    ''' </summary>
    Public Property Discount As Decimal? Implements IHasPriceValues.Discount
        Get
            Return mBase.Discount
        End Get
        Set(value As Decimal?)
            mBase.Discount = value
        End Set
    End Property

    Public Property Price As Double? Implements IHasPriceValues.Price
        Get
            Return mBase.Price
        End Get
        Set(value As Double?)
            mBase.Price = value
        End Set
    End Property

    Public Property ContributedPrice As Double? Implements IHasPriceValuesAndCalculatedValues.ContributedPrice
        Get
            Return mBase.ContributedPrice
        End Get
        Set(value As Double?)
            mBase.ContributedPrice = value
        End Set
    End Property

    Public Property RolledupPrice As Double? Implements IHasPriceValuesAndCalculatedValues.RolledupPrice
        Get
            Return mBase.RolledupPrice
        End Get
        Set(value As Double?)
            mBase.RolledupPrice = value
        End Set
    End Property

    Public Property ResolvedPrice As Double? Implements IHasPriceValuesAndCalculatedValues.ResolvedPrice
        Get
            Return mBase.ResolvedPrice
        End Get
        Set(value As Double?)
            mBase.ResolvedPrice = value
        End Set
    End Property
End Class

Public Class CalculationsData
    Inherits CalculationsResult
    Implements IHasQuantitiesIdentifiersParentAndChildren(Of CalculationsData, CalculationsData)

    Public Sub New(aBase As FormulationBuilderQuantitiesAndIdentifiers)
        MyBase.New(aBase)
    End Sub

    <JsonConstructor>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Children is not initialised, so it stays Nothing until a list is assigned.
    ''' </summary>
    Public Property Children As List(Of CalculationsData) Implements IHasQuantitiesIdentifiersParentAndChildren(Of CalculationsData, CalculationsData).Children
    ''' <summary>
    ''' Parent and Children are independent properties; setting one does not update the other.
    ''' </summary>
    Public Property Parent As CalculationsData Implements IHasQuantitiesIdentifiersParentAndChildren(Of CalculationsData, CalculationsData).Parent
End Class

Public Class FormulationBuilderTriggerCalculationsParameters
    ''' <summary>
    ''' Each entry in Cells is a backing object of the kind that CalculationsResult wraps.
    ''' </summary>
    Public Property Cells As List(Of FormulationBuilderQuantitiesAndIdentifiers)
    Public Property MaterialUniqueId As Decimal
    Public Property NewValue As Double
End Class

Public Class FormulationBuilderTriggerCalculationsOnRemoveParameters
    Public Property Materials As List(Of FormulationBuilderRowDTO)
    ''' <summary>
    ''' RemovedValues is a list of doubles kept beside the Materials and Formulations lists.
    ''' </summary>
    Public Property RemovedValues As List(Of Double)
    Public Property Formulations As List(Of FormulationBuilderColumnDTO)
    Public Property RemovedMaterial As FormulationBuilderRowDTO
End Class

Public Class FormulationBuilderTriggerCalculationsOnMaterialMoveParameters
    Public Property Materials As List(Of FormulationBuilderRowDTO)
    Public Property Formulations As List(Of FormulationBuilderColumnDTO)
End Class

Public Class FormulationBuilderTriggerCalculationsOnRemoveSingleParameters
    Public Property Cells As List(Of FormulationBuilderQuantitiesAndIdentifiers)
    Public Property OldValue As Double
    ''' <summary>
    ''' The removed material arrives as CalculationsData, so its tree links and values come with it.
    ''' </summary>
    Public Property RemovedMaterial As CalculationsData
End Class
