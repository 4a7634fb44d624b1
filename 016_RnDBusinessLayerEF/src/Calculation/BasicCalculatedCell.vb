' Stores the outcome of one formula cell. SetResult saves a result as a decimal or as text,
' depending on the value type that the injected getter derives from the format. A failure clears
' both results. The Failed and FailedAfterRecalculate flags let a cell whose formula mentions
' isnull ask for a retry, and stop asking once it fails again while that retry is pending.
Imports System.Globalization
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.Common.Interfaces

Namespace Calculation

  Public Class BasicCalculatedCell
    Implements ICalculatedCell

    Private mCellValueTypeGetter As ICellValueTypeGetter

    Private Property NumericResult As Decimal?
    Private Property TextResult As String

    Private ReadOnly Property Format As String
    Public ReadOnly Property Formula As String Implements IHasFormula.Formula
    Public ReadOnly Property Id As String Implements ICanBeCalculated.Id

    Private mResolved As Boolean
    Public ReadOnly Property Resolved As Boolean Implements ICanBeCalculated.Resolved
      Get
        Return mResolved
      End Get
    End Property

    Public Property Failed As Boolean = False Implements ICanBeCalculated.Failed
    Private Property FailedAfterRecalculate As Boolean = False Implements ICanBeCalculated.FailedAfterRecalculate

    Public Sub New(aId As String, aFormula As String, aFormat As String, aCellValueTypeGetter As ICellValueTypeGetter)
      Format = aFormat
      Id = aId
      Formula = aFormula
      mCellValueTypeGetter = aCellValueTypeGetter
    End Sub

    Public ReadOnly Property RecalculationNeeded As Boolean Implements ICanBeCalculated.RecalculationNeeded
      Get
        ' True only between a first and a second failure of an isnull formula. Lowercasing means
        ' IsNull or ISNULL also count.
        Return Not Resolved AndAlso Failed AndAlso Not FailedAfterRecalculate AndAlso
               Not String.IsNullOrEmpty(Formula) AndAlso Formula.ToLower().Contains("isnull")
      End Get
    End Property

    Public Sub CalculationFailed() Implements ICanBeCalculated.CalculationFailed
      ' mResolved is cleared before the check. On a first failure Failed is still False, so
      ' nothing is flagged. A second failure sets FailedAfterRecalculate, which is never reset.
      Me.mResolved = False
      If Me.RecalculationNeeded Then
        Me.FailedAfterRecalculate = True
      End If
      Me.Failed = True
      Me.NumericResult = Nothing
      Me.TextResult = Nothing
    End Sub

    Public Sub SetResult(aResult As IValueType) Implements ICanBeCalculated.SetResult
      ' Stays true unless a branch calls CalculationFailed. A value type other than Numeric or
      ' Text leaves the earlier results untouched.
      Me.mResolved = True
      Select Case CellValueType
      Case CellValueType.Numeric
        If aResult.ValueType = ValueTypes.NumericValue Or aResult.ValueType = ValueTypes.DecimalValue Then
          If aResult.ValueType = ValueTypes.NumericValue Then
            ' The value goes through Double, so CDec throws OverflowException for a double outside
            ' Decimal's range.
            Me.NumericResult = CDec(Convert.ToDouble(aResult.GetValue(), CultureInfo.InvariantCulture))
          Else
            Me.NumericResult = Convert.ToDecimal(aResult.GetValue(), CultureInfo.InvariantCulture)
          End If
          Me.TextResult = Nothing
        Else
          CalculationFailed()
        End If

      Case CellValueType.Text
          If aResult.IsEmpty Then
            CalculationFailed()
          Else
            Me.TextResult = Convert.ToString(aResult.GetValue(), Constants.CustomConstants.Culture)
            Me.NumericResult = Nothing
          End If
      End Select
      ' A failing branch has reset mResolved, so Failed is cleared only on success.
      If Me.mResolved Then Me.Failed = False
    End Sub

    Public Function GetNumericValue() As Decimal? Implements ICalculatedCell.GetNumericValue
      Return NumericResult
    End Function

    Public Function GetStringValue() As String Implements ICalculatedCell.GetStringValue
      Return TextResult
    End Function

    Public Function GetCellDTO() As BaseDTO Implements ICalculatedCell.GetCellDTO
      Return Nothing
    End Function

    Protected ReadOnly Property CellValueType() As CellValueType
      Get
        ' Derived again from Format on every access.
        Return mCellValueTypeGetter.GetCellValueType(Format)
      End Get
    End Property

  End Class

End Namespace
