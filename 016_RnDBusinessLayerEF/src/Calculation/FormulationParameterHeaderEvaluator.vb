' Stands between the parameter collection and a single parameter row. It holds a material and a
' parameter ID that the collection evaluator has already confirmed exists. A property name given
' to GetProperty is matched against each row's Header within that ID, and the matching row is
' handed to FormulationParameterEvaluator. That is how a path of the form Parameters, then an
' index, then a header, then a field resolves step by step.
Imports RnD.BusinessLayer.Interfaces.FWB.Model

Namespace Calculation
    Public Class FormulationParameterHeaderEvaluator
        Implements IVariableCell

        Private ReadOnly mMaterialDTO As FormulationMaterialDTO
        Private ReadOnly mParameterId As Integer

        Public Sub New(ByVal aMaterial As FormulationMaterialDTO, ByVal aParameter As Integer)
            mMaterialDTO = aMaterial
            mParameterId = aParameter
            ' The Id has no header part, since at this step only the parameter ID is fixed.
            mId = $"Material_{mMaterialDTO.MaterialUniqueID}].Parameters[{mParameterId}]"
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

        Public Function GetCellDTO() As RnD.Common.Interfaces.BaseDTO Implements IVariableCell.GetCellDTO
            ' No single parameter row is chosen yet, so the material is returned as the cell's
            ' DTO.
            Return mMaterialDTO
        End Function

        Public Function AtIndex(ByVal aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex
            Throw New NoIndexOperatorException()
        End Function

        Public Function GetProperty(ByVal aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty
            If (mMaterialDTO.Parameters IsNot Nothing) Then
                ' The property name is compared against Header, not against a member name. For
                ' example, with rows (ID 3, "pH") and (ID 3, "Temp") and this evaluator holding ID
                ' 3, GetProperty("Temp") selects the second row. If headers repeat under one ID,
                ' the first row wins.
                Dim params As FormulationParameterDTO = mMaterialDTO.Parameters.FirstOrDefault(Function(x) x.ParameterID = mParameterId AndAlso x.Header = aProperty)
                If (params IsNot Nothing) Then
                    Return New FormulationParameterEvaluator(mMaterialDTO, params)
                Else
                    Throw New NoSpecificPropertyException(aProperty)
                End If
            Else
                ' A missing Parameters list is reported the same way as an unknown header.
                Throw New NoSpecificPropertyException(aProperty)
            End If
        End Function

        Public Overridable Function GetStringProperty(ByVal aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetStringProperty
            Throw New NoPropertyOperatorException()
        End Function

        Public Function GetValue() As IValueType Implements IVariableEvaluator.GetValue
            Throw New NoTerminalValueException()
        End Function
    End Class
End Namespace
