' Plain data carrier for one nutritional calculation result, with settable auto-properties behind
' INutritionalCalculationResult and no logic, so callers fill it and read it directly.
Namespace Model.Belmebex
Public Class NutritionalCalculationResult
    Implements INutritionalCalculationResult

    Public Property InfoCard As Decimal? Implements INutritionalCalculationResult.InfoCard
    Public Property InfoCardNodeNumber As Decimal? Implements INutritionalCalculationResult.InfoCardNodeNumber
    ''' <summary>
    ''' Unlike InfoCard and its node number, InfoField and InfoFieldNodeNumber are not nullable, so
    ''' a result that was never filled in reads zero for both rather than Nothing.
    ''' </summary>
    Public Property InfoField As Decimal Implements INutritionalCalculationResult.InfoField
    Public Property InfoFieldNodeNumber As Decimal Implements INutritionalCalculationResult.InfoFieldNodeNumber
    Public Property SP As Decimal? Implements INutritionalCalculationResult.SP
    Public Property SpValue As String Implements INutritionalCalculationResult.SpValue
    Public Property SpVersion As Decimal? Implements INutritionalCalculationResult.SpVersion
    Public Property ValuePropertyName As String Implements INutritionalCalculationResult.ValuePropertyName
    Public Property ExplosionIsValid As Boolean Implements INutritionalCalculationResult.ExplosionIsValid
    ''' <summary>
    ''' Starts as Nothing, so callers must assign a list before adding parameters.
    ''' </summary>
    Public Property Parameters As List(Of INutritionalParameter) Implements INutritionalCalculationResult.Parameters

End Class
End Namespace
