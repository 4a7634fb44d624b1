' Holds one bill-of-materials header as nullable Decimal ids and quantities plus string fields.
' All values are filled in one positional constructor call and can still be changed afterwards.
' Many parameters share the Nullable(Of Decimal) type, so two swapped arguments still compile;
' callers must follow the declared parameter order.
Namespace Model.Belmebex
Public Class BomHeader

    ''' <summary>
    ''' Parameters arrive in a different order from the assignments below. minimumQuantity and
    ''' maximumQuantity go into MinQuantity and MaxQuantity, and sp_version goes into SP_Version.
    ''' </summary>
    Public Sub New(sp As Nullable(Of Decimal), materialValue As String, sp_version As Nullable(Of Decimal), alternative As Nullable(Of Decimal), bomUsage As Nullable(Of Decimal), infoCardId As Nullable(Of Decimal), infoCardNodeNumber As Nullable(Of Decimal), infoFieldId As Nullable(Of Decimal), infoFieldNodeNumber As Nullable(Of Decimal), minimumQuantity As Nullable(Of Decimal), maximumQuantity As Nullable(Of Decimal), unit As String, conversionFactor As Nullable(Of Decimal), toUnit As String, calculationFlag As String, plant As Nullable(Of Decimal), description As String, baseQuantity As Nullable(Of Decimal))
        Me.SP = sp
        Me.MaterialValue = materialValue
        Me.SP_Version = sp_version
        Me.Alternative = alternative
        Me.BomUsage = bomUsage
        Me.InfoCardId = infoCardId
        Me.InfoCardNodeNumber = infoCardNodeNumber
        Me.InfoFieldId = infoFieldId
        Me.InfoFieldNodeNumber = infoFieldNodeNumber
        Me.Plant = plant
        Me.BomUsage = bomUsage
        Me.Description = description
        Me.BaseQuantity = baseQuantity
        Me.Unit = unit
        Me.ConversionFactor = conversionFactor
        Me.ToUnit = toUnit
        Me.CalculationFlag = calculationFlag
        Me.MinQuantity = minimumQuantity
        Me.MaxQuantity = maximumQuantity
    End Sub

    ''' <summary>
    ''' Specification Parameter Id
    ''' </summary>
    ''' <returns></returns>
    Public Property SP As Nullable(Of Decimal)

    ''' <summary>
    ''' Material value
    ''' </summary>
    ''' <returns></returns>
    Public Property MaterialValue As String

    ''' <summary>
    ''' Specification parameter version
    ''' </summary>
    ''' <returns></returns>
    Public Property SP_Version As Nullable(Of Decimal)

    ''' <summary>
    ''' Constituent-Info-card ID
    ''' </summary>
    ''' <returns></returns>
    Public Property InfoCardId As Nullable(Of Decimal)

    ''' <summary>
    ''' Constituent-Info-field node number
    ''' </summary>
    ''' <returns></returns>
    Public Property InfoCardNodeNumber As Nullable(Of Decimal)

    ''' <summary>
    ''' Constituent-Info-field ID
    ''' </summary>
    ''' <returns></returns>
    Public Property InfoFieldId As Nullable(Of Decimal)

    ''' <summary>
    ''' Constituent-Info-field parameter node number
    ''' </summary>
    ''' <returns></returns>
    Public Property InfoFieldNodeNumber As Nullable(Of Decimal)

    ''' <summary>
    ''' Constituent-variant ID
    ''' </summary>
    ''' <returns></returns>
    Public Property Alternative As Nullable(Of Decimal)

    ''' <summary>
    ''' Regulatory Usage ID for which the Material is created
    ''' </summary>
    ''' <returns></returns>
    Public Property BomUsage As Nullable(Of Decimal)

    ''' <summary>
    ''' Plant, like every other nullable field here, stays Nothing when the caller passes Nothing;
    ''' the class applies no defaults.
    ''' </summary>
    Public Property Plant As System.Nullable(Of Decimal)

    Public Property Description As String

    ''' <summary>
    ''' BaseQuantity is stored as given; nothing in this class checks it against MinQuantity or
    ''' MaxQuantity.
    ''' </summary>
    Public Property BaseQuantity As System.Nullable(Of Decimal)

    Public Property Unit As String
    ''' <summary>
    ''' Unit, ConversionFactor and ToUnit are only stored side by side; this class computes no
    ''' conversion from them.
    ''' </summary>
    Public Property ConversionFactor As System.Nullable(Of Decimal)

    Public Property ToUnit As String

    ''' <summary>
    ''' CalculationFlag is free text, and the class does not check its content.
    ''' </summary>
    Public Property CalculationFlag As String

    Public Property MinQuantity As System.Nullable(Of Decimal)

    Public Property MaxQuantity As System.Nullable(Of Decimal)

End Class

End Namespace
