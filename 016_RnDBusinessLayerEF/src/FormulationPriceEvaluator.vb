' Exposes a material's price list as a calculation cell that supports only indexing. An integer
' index picks a price type and hands off to a FormulationPricePlantEvaluator, which carries the
' same material and BOM header location forward. Property lookups and reading a terminal value
' throw, so an expression must index this cell before anything else.
Imports RnD.BusinessLayer.Interfaces.FWB.Model



Public Class FormulationPriceEvaluator
    Implements Calculation.IVariableCell

    Private ReadOnly mMaterialDTO As FormulationMaterialDTO
    Private ReadOnly mFormulationBomHeaderLocation As Decimal


    ''' <summary>
    ''' The Id is fixed at construction from MaterialUniqueID. For example, an ID of 42 gives
    ''' "Material_42].Prices", and the plant evaluator extends that text with the price type.
    ''' </summary>
    Sub New(ByVal aMaterialDTO As FormulationMaterialDTO, ByVal aFormulationBomHeaderLocation As Decimal)
        Me.mMaterialDTO = aMaterialDTO
        Me.mFormulationBomHeaderLocation = aFormulationBomHeaderLocation


        Me._Id = $"Material_{Me.mMaterialDTO.MaterialUniqueID}].Prices"
    End Sub


    Private _Id As String
    Public ReadOnly Property Id As String Implements Calculation.IVariableCell.Id
        Get
            Return Me._Id
        End Get
    End Property


    Public ReadOnly Property ObjectType As Calculation.CalculationObject Implements Calculation.IVariableCell.ObjectType
        Get
            Return Calculation.CalculationObject.FormulationPrice
        End Get
    End Property


    ''' <summary>
    ''' The integer index becomes a Decimal price-type key through its string form, so 3 becomes 3D.
    ''' The key is accepted only when Prices exists and holds an entry whose PriceType equals it. A
    ''' null list or no match throws IndexNotFoundException rather than returning Nothing.
    ''' </summary>
    Public Overloads Function AtIndex(aIndex As Integer) As Calculation.IVariableEvaluator Implements Calculation.IVariableCell.AtIndex
        Dim PriceTypeKey = 0D
        If Me.mMaterialDTO.Prices IsNot Nothing AndAlso Decimal.TryParse(aIndex.ToString, PriceTypeKey) AndAlso Me.mMaterialDTO.Prices.FirstOrDefault(Function(x) x.PriceType.Equals(PriceTypeKey)) IsNot Nothing Then
            Return New FormulationPricePlantEvaluator(Me.mMaterialDTO, PriceTypeKey, Me.mFormulationBomHeaderLocation)
        Else
            Throw New Calculation.IndexNotFoundException(aIndex)
        End If
    End Function

    Public Overloads Function GetCellDTO() As Global.RnD.Common.Interfaces.BaseDTO Implements Calculation.IVariableCell.GetCellDTO
        Return Me.mMaterialDTO
    End Function

    Public Overloads Function GetProperty(aProperty As String) As Calculation.IVariableEvaluator Implements Calculation.IVariableCell.GetProperty
        Throw New Calculation.NoPropertyOperatorException
    End Function

    Public Overloads Function GetStringProperty(aProperty As String) As Calculation.IVariableEvaluator Implements Calculation.IVariableCell.GetStringProperty
        Throw New Calculation.NoPropertyOperatorException
    End Function

    Public Overloads Function GetValue() As IValueType Implements Calculation.IVariableCell.GetValue
        Throw New Calculation.NoTerminalValueException
    End Function
End Class
