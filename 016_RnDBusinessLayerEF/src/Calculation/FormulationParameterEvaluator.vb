' Wraps one parameter row of a formulation material as the last named step of a calculation path
' before a primitive value. GetProperty maps a fixed set of member names onto primitive
' evaluators. Text fields come back as StringValue and quantity fields as NumericValue. Indexing,
' string-property access and reading a value directly all throw, so a caller must ask for one of
' the listed properties to reach a number or text.
Imports RnD.BusinessLayer.Interfaces.FWB.Model

Namespace Calculation
    Public Class FormulationParameterEvaluator
        Implements IVariableCell

        Private ReadOnly mMaterialDTO As FormulationMaterialDTO
        Private ReadOnly mParameterDTO As FormulationParameterDTO

        Public Sub New(ByVal aMaterial As FormulationMaterialDTO, ByVal aParameter As FormulationParameterDTO)
            mMaterialDTO = aMaterial
            mParameterDTO = aParameter
            ' The Id carries the material unique ID, the parameter ID and the header. Two rows
            ' that share an ID but differ in header therefore get distinct Ids.
            mId = $"Material_{mMaterialDTO.MaterialUniqueID}].Parameters[{mParameterDTO.ParameterID}].{mParameterDTO.Header}"
        End Sub

        Public ReadOnly Property ObjectType() As CalculationObject Implements IVariableCell.ObjectType
            Get
                Return CalculationObject.FormulationParameter
            End Get
        End Property

        Private ReadOnly mId As String
        Public ReadOnly Property Id As String Implements IVariableCell.Id
            Get
                Return mId
            End Get
        End Property

        ''' <summary>
        ''' Unlike the collection and header evaluators, this returns the parameter row itself
        ''' rather than the owning material.
        ''' </summary>
        Public Function GetCellDTO() As RnD.Common.Interfaces.BaseDTO Implements IVariableCell.GetCellDTO
            Return mParameterDTO
        End Function

        Public Function AtIndex(ByVal aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex
            Throw New NoIndexOperatorException()
        End Function

        Public Function GetProperty(ByVal aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty
            ' Each case label is the member's bare name produced by NameOf, for example "Quantity"
            ' or "RolledupQuantity". The string a caller passes must equal one of those names to
            ' be matched.
            Select Case aProperty
                Case NameOf(mParameterDTO.ShortDescription)
                    Return New PrimitiveCellEvaluator(New StringValue(mParameterDTO.ShortDescription))
                Case NameOf(mParameterDTO.Unit)
                    Return New PrimitiveCellEvaluator(New StringValue(mParameterDTO.Unit))
                Case NameOf(mParameterDTO.Format)
                    Return New PrimitiveCellEvaluator(New StringValue(mParameterDTO.Format))
                Case NameOf(mParameterDTO.Quantity)
                    ' The four quantity variants, Quantity, ContributedQuantity, ResolvedQuantity
                    ' and RolledupQuantity, are each exposed separately as numeric values. No
                    ' conversion happens between them here.
                    Return New PrimitiveCellEvaluator(New NumericValue(mParameterDTO.Quantity))
                Case NameOf(mParameterDTO.ContributedQuantity)
                    Return New PrimitiveCellEvaluator(New NumericValue(mParameterDTO.ContributedQuantity))
                Case NameOf(mParameterDTO.ResolvedQuantity)
                    Return New PrimitiveCellEvaluator(New NumericValue(mParameterDTO.ResolvedQuantity))
                Case NameOf(mParameterDTO.RolledupQuantity)
                    Return New PrimitiveCellEvaluator(New NumericValue(mParameterDTO.RolledupQuantity))
            End Select
            ' Any name not handled above falls out of the Select and ends here, carrying the
            ' requested name.
            Throw New NoSpecificPropertyException(aProperty)
        End Function

        Public Overridable Function GetStringProperty(ByVal aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetStringProperty
            Throw New NoPropertyOperatorException()
        End Function

        Public Function GetValue() As IValueType Implements IVariableEvaluator.GetValue
            Throw New NoTerminalValueException()
        End Function
    End Class
End Namespace
