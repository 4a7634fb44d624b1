' Groups the values passed into and out of a bill-of-materials header quantity calculation: a
' request header with a calculation flag, source and target units and a list of items, each item
' holding optional quantities, a yield and its own units, plus a result object. None of the three
' classes holds logic; they only carry values between the caller and the code that does the
' computing. Input quantities are nullable, so an item can arrive without a value. Result
' quantities are plain Double, so the Calculated flags, not the numbers, tell whether a value was
' produced.
Namespace Model
Public Class BomHeaderCalculationDTO
    Private _CalculationFlag As String
    Private _Unit As String
    Private _ToUnit As String
    ''' <summary>
    ''' Stays Nothing after construction because the empty constructor creates no list, so a list
    ''' must be assigned before items are added.
    ''' </summary>
    Private _BomItems As List(Of BomHeaderCalculationItemDTO)

    Public Property CalculationFlag() As String
        Get
            Return _CalculationFlag
        End Get
        Set(value As String)
            _CalculationFlag = Value
        End Set
    End Property

    Public Property Unit() As String
        Get
            Return _Unit
        End Get
        Set(value As String)
            _Unit = Value
        End Set
    End Property

    Public Property ToUnit() As String
        Get
            Return _ToUnit
        End Get
        Set(value As String)
            _ToUnit = Value
        End Set
    End Property

    Public Property BomItems() As List(Of BomHeaderCalculationItemDTO)
        Get
            Return _BomItems
        End Get
        Set(value As List(Of BomHeaderCalculationItemDTO))
            _BomItems = Value
        End Set
    End Property

    Public Sub New()
    End Sub
End Class

''' <summary>
''' One line of the request; its two Calculated flags start False and each belongs with the quantity
''' property that follows it.
''' </summary>
Public Class BomHeaderCalculationItemDTO
    Private _QuantityCalculated As Boolean
    ''' <summary>
    ''' Nothing means no quantity was given for this item, a case a zero could not express.
    ''' </summary>
    Private _Quantity As Nullable(Of Double)
    Private _ConvQuantityCalculated As Boolean
    Private _ConvQuantity As Nullable(Of Double)
    ''' <summary>
    ''' Yield is Decimal while the quantities are Double, so combining them needs an explicit
    ''' conversion in one direction.
    ''' </summary>
    Private _Yield As Decimal
    Private _Unit As String
    Private _ToUnit As String

    Public Sub New()
        QuantityCalculated = False
        ConvQuantityCalculated = False
    End Sub

    Public Property QuantityCalculated() As Boolean
        Get
            Return _QuantityCalculated
        End Get
        Set(value As Boolean)
            _QuantityCalculated = Value
        End Set
    End Property

    Public Property Quantity As Nullable(Of Double)
        Get
            Return _Quantity
        End Get
        Set(value As Nullable(Of Double))
            _Quantity = Value
        End Set
    End Property

    Public Property ConvQuantityCalculated() As Boolean
        Get
            Return _ConvQuantityCalculated
        End Get
        Set(value As Boolean)
            _ConvQuantityCalculated = Value
        End Set
    End Property

    Public Property ConvQuantity As Nullable(Of Double)
        Get
            Return _ConvQuantity
        End Get
        Set(value As Nullable(Of Double))
            _ConvQuantity = Value
        End Set
    End Property

    Public Property Yield() As Decimal
        Get
            Return _Yield
        End Get
        Set(value As Decimal)
            _Yield = Value
        End Set
    End Property

    Public Property Unit() As String
        Get
            Return _Unit
        End Get
        Set(value As String)
            _Unit = Value
        End Set
    End Property

    Public Property ToUnit() As String
        Get
            Return _ToUnit
        End Get
        Set(value As String)
            _ToUnit = Value
        End Set
    End Property
End Class

''' <summary>
''' A new result has no quantity marked as calculated and no error: CalculationError is False and
''' CalculationErrorCode is 0. Quantity and ConvQuantity read 0 until set, so check
''' QuantityCalculated and ConvQuantityCalculated before using either value.
''' </summary>
Public Class BomHeaderCalculationResultDTO
    Private _QuantityCalculated As Boolean
    Private _Quantity As Double
    Private _ConvQuantityCalculated As Boolean
    Private _ConvQuantity As Double
    ''' <summary>
    ''' CalculationError, CalculationErrorCode and ErrorMessage are independent fields and nothing
    ''' here keeps them in step, so whoever sets the flag also has to set the code and message.
    ''' </summary>
    Private _CalculationError As Boolean
    Private _CalculationErrorCode As Integer
    Private _ErrorMessage As String

    Public Sub New()
        QuantityCalculated = False
        ConvQuantityCalculated = False
        CalculationError = False
        CalculationErrorCode = 0
        ErrorMessage = ""
    End Sub

    Public Property QuantityCalculated() As Boolean
        Get
            Return _QuantityCalculated
        End Get
        Set(value As Boolean)
            _QuantityCalculated = Value
        End Set
    End Property

    Public Property Quantity As Double
        Get
            Return _Quantity
        End Get
        Set(value As Double)
            _Quantity = Value
        End Set
    End Property

    Public Property ConvQuantityCalculated() As Boolean
        Get
            Return _ConvQuantityCalculated
        End Get
        Set(value As Boolean)
            _ConvQuantityCalculated = Value
        End Set
    End Property

    Public Property ConvQuantity As Double
        Get
            Return _ConvQuantity
        End Get
        Set(value As Double)
            _ConvQuantity = Value
        End Set
    End Property

    Public Property CalculationError() As Boolean
        Get
            Return _CalculationError
        End Get
        Set(value As Boolean)
            _CalculationError = Value
        End Set
    End Property

    Public Property CalculationErrorCode() As Integer
        Get
            Return _CalculationErrorCode
        End Get
        Set(value As Integer)
            _CalculationErrorCode = Value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            Return _ErrorMessage
        End Get
        Set(value As String)
            _ErrorMessage = Value
        End Set
    End Property
End Class
End Namespace
