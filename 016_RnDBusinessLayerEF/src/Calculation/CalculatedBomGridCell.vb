' Holds one formula-driven cell in a BOM grid row. The engine reports success through SetResult or
' failure through CalculationFailed, and each call writes the result, or Nothing, into the row
' evaluator under the column name. Reads go through GetValue, which defers to the column's
' property evaluator once the cell is resolved and otherwise returns an empty or unresolved
' marker. Resolved, Failed and FailedAfterRecalculate together allow one retry for formulas that
' mention isnull.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Types

Namespace Calculation
Public Class CalculatedBomGridCell
    Implements ICalculatedCell, IVariableEvaluator

    Dim PropertyName As String, BomItem As Global.RnD.BusinessLayer.Interfaces.Model.BillOfMaterialItemFullDTO, BomRowEvaluator As IBomGridRowEvaluator, PropertyEvaluator As IVariableEvaluator
    Dim mInfoFieldDto As Global.RnD.BusinessLayer.Interfaces.Model.InfoFieldFullDTO

    Sub New(aPropertyName As String, aIdentifier As String, aFormula As String, aBomItem As Global.RnD.BusinessLayer.Interfaces.Model.BillOfMaterialItemFullDTO, aBomRowEvaluator As IBomGridRowEvaluator, aPropertyEvaluator As IVariableEvaluator, aInfoField As Global.RnD.BusinessLayer.Interfaces.Model.InfoFieldFullDTO)
        Me.Formula = aFormula
        Me.Id = aIdentifier
        PropertyName = aPropertyName
        BomItem = aBomItem
        BomRowEvaluator = aBomRowEvaluator
        PropertyEvaluator = aPropertyEvaluator
        mInfoFieldDto = aInfoField
    End Sub

    Public ReadOnly Property Formula As String Implements IBaseCell.Formula
    Public ReadOnly Property Id As String Implements IBaseCell.Id
    Public Property Resolved As Boolean = False Implements ICalculatedCell.Resolved
    Public Property Failed As Boolean = False Implements ICalculatedCell.Failed
    ''' <summary>
    ''' Set only by CalculationFailed, once the isnull retry has also failed.
    ''' </summary>
    Private Property FailedAfterRecalculate As Boolean = False Implements ICanBeCalculated.FailedAfterRecalculate

    ReadOnly Property RecalculationNeeded As Boolean Implements ICanBeCalculated.RecalculationNeeded
        Get
            ' Trace for formula "IsNull(a)". Before any result, this is False because Failed is
            ' False. After the first failure it becomes True, so one retry is wanted. After the
            ' second failure, FailedAfterRecalculate is set and it returns to False. The match
            ' ignores case because of ToLower.
            Return Not Resolved AndAlso Failed AndAlso Not FailedAfterRecalculate AndAlso Not String.IsNullOrEmpty(Formula) AndAlso Formula.ToLower().Contains("isnull")
        End Get
    End Property

    Public Sub CalculationFailed() Implements ICalculatedCell.CalculationFailed
        Resolved = False

        ' This check must run before Failed is set. On the first failure it is still False here,
        ' so only a second failure marks the retry as used.
        If RecalculationNeeded Then
            FailedAfterRecalculate = True
        End If

        Failed = True
        ' Clears the row's value so that a result from an earlier run is not read after the
        ' failure.
        BomRowEvaluator.SetPropertyValue(PropertyName, Nothing)
    End Sub

    Public Sub SetResult(aResult As IValueType) Implements ICalculatedCell.SetResult
        Resolved = True
        Failed = False
        BomRowEvaluator.SetPropertyValue(PropertyName, aResult)
    End Sub

    Public Function AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex
        Throw New NoIndexOperatorException
    End Function

    Public Function GetProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty
        Throw New NoPropertyOperatorException
    End Function

    Overridable Function GetStringProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetStringProperty
        Throw New NoSpecificPropertyException(aProperty)
    End Function

    ''' <summary>
    ''' A failed cell with no retry pending reads as empty. A cell not yet calculated, or one
    ''' waiting for its isnull retry, reads as unresolved, so dependants can wait for it.
    ''' </summary>
    Public Function GetValue() As IValueType Implements IVariableEvaluator.GetValue
        If Resolved Then
            Return PropertyEvaluator.GetValue()
        Else
            If Failed AndAlso Not RecalculationNeeded Then
                Return EmptyValue.Instance
            Else
                Return UnresolvedValue.Instance
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing both when the cell is unresolved and when the resolved value is empty.
    ''' Otherwise the raw value goes through Convert.ToDecimal.
    ''' </summary>
    Public Function GetNumericValue() As Decimal? Implements ICalculatedCell.GetNumericValue
        If Resolved Then
            Dim vResultValue = GetValue()

            If Not vResultValue.IsEmpty Then
                Return Convert.ToDecimal(vResultValue.GetValue())
            End If

            Return Nothing
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Follows the same rules as GetNumericValue, but the raw value goes through Convert.ToString.
    ''' </summary>
    Public Function GetStringValue() As String Implements ICalculatedCell.GetStringValue
        If Resolved Then
            Dim vResultValue = GetValue()

            If Not vResultValue.IsEmpty Then
                Return Convert.ToString(vResultValue.GetValue())
            End If

            Return Nothing
        End If

        Return Nothing
    End Function

    Function GetCellDTO() As Global.RnD.Common.Interfaces.BaseDTO Implements ICalculatedCell.GetCellDTO
        Return mInfoFieldDto
    End Function

    ReadOnly Property ObjectType As CalculationObject
        Get
            Return CalculationObject.BomGridCell
        End Get
    End Property
End Class
End Namespace
