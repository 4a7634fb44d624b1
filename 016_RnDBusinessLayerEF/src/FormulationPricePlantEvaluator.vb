' Represents one price type of a material in a calculation, reached by indexing a
' FormulationPriceEvaluator. The only step it supports is a property: "Plant" or "Dynamic" builds
' a FormulationPricePlantContextEvaluator with the same material, price type and BOM header
' location. The two cases differ only in the final boolean flag. Indexing, string properties and
' terminal values all throw, so this cell is never an end value itself.
Imports RnD.BusinessLayer.Interfaces.FWB.Model


Public Class FormulationPricePlantEvaluator
    Implements Calculation.IVariableCell

    Private ReadOnly mMaterialDTO As FormulationMaterialDTO
    Private ReadOnly mPriceType As Decimal
    Private ReadOnly mFormulationBomHeaderLocation As Decimal

    Sub New(ByVal aMaterialDTO As FormulationMaterialDTO, ByVal aPriceType As Decimal, ByVal aFormulationBomHeaderLocation As Decimal)
        Me.mMaterialDTO = aMaterialDTO
        Me.mPriceType = aPriceType
        Me.mFormulationBomHeaderLocation = aFormulationBomHeaderLocation


        ' Appends the price type to the parent's Id form. For example, material 42 with price type
        ' 3 gives "Material_42].Prices[3]".
        Me._Id = $"Material_{Me.mMaterialDTO.MaterialUniqueID}].Prices[{Me.mPriceType}]"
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
    ''' The index was already used to choose the price type, so a further index is rejected.
    ''' </summary>
    Public Overloads Function AtIndex(aIndex As Integer) As Calculation.IVariableEvaluator Implements Calculation.IVariableCell.AtIndex
        Throw New Calculation.NoIndexOperatorException
    End Function

    Public Overloads Function GetCellDTO() As Global.RnD.Common.Interfaces.BaseDTO Implements Calculation.IVariableCell.GetCellDTO
        Return Me.mMaterialDTO
    End Function

    Public Overloads Function GetProperty(aProperty As String) As Calculation.IVariableEvaluator Implements Calculation.IVariableCell.GetProperty
        ' Only these two names are accepted, and any other name throws
        ' NoPropertyOperatorException.
        Select Case aProperty
            Case "Plant"
                Return New FormulationPricePlantContextEvaluator(Me.mMaterialDTO, Me.mPriceType, Me.mFormulationBomHeaderLocation, False)
            Case "Dynamic"
                Return New FormulationPricePlantContextEvaluator(Me.mMaterialDTO, Me.mPriceType, Me.mFormulationBomHeaderLocation, True)
            Case Else
                Throw New Calculation.NoPropertyOperatorException
        End Select
    End Function

    ''' <summary>
    ''' Unlike the parent price cell, this cell passes the rejected name into the exception.
    ''' </summary>
    Public Overloads Function GetStringProperty(aProperty As String) As Calculation.IVariableEvaluator Implements Calculation.IVariableCell.GetStringProperty
        Throw New Calculation.NoSpecificPropertyException(aProperty)
    End Function

    Public Overloads Function GetValue() As IValueType Implements Calculation.IVariableCell.GetValue
        Throw New Calculation.NoTerminalValueException
    End Function
End Class
