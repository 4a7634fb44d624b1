' Nutritional calculation result for a specification version, with its parameters and a validity
' flag; InfoField and its node number are non-nullable, so unset reads zero.
Namespace Model.Belmebex

  Public Interface INutritionalCalculationResult
    Property SP As Decimal?
    Property SpValue As String
    Property SpVersion As Decimal?

    Property InfoCard As Decimal?
    Property InfoCardNodeNumber As Decimal?

    Property InfoField As Decimal
    Property InfoFieldNodeNumber As Decimal

    Property ValuePropertyName As String

    Property ExplosionIsValid As Boolean

    Property Parameters As List(Of INutritionalParameter)
  End Interface

End Namespace
