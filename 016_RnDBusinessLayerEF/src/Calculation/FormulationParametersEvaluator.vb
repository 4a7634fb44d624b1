' Acts as the entry point for a material's parameters in a calculation path. It owns only the
' material. AtIndex checks that at least one parameter row carries the requested ID and then
' returns a FormulationParameterHeaderEvaluator for that ID, which resolves the header next. Every
' other access throws, so indexing is the only valid next step from here.
Imports RnD.BusinessLayer.Interfaces.FWB.Model

Namespace Calculation
    Public Class FormulationParametersEvaluator
        Implements IVariableCell

        Private ReadOnly mMaterialDTO As FormulationMaterialDTO

        Public Sub New(ByVal aMaterial As FormulationMaterialDTO)
            mMaterialDTO = aMaterial
            mId = $"Material_{mMaterialDTO.MaterialUniqueID}].Parameters"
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
            Return mMaterialDTO
        End Function

        Public Function AtIndex(ByVal aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex
            ' The check only confirms that the ID exists without picking a row, because several
            ' rows can share one ID and differ by header.
            If (mMaterialDTO.Parameters IsNot Nothing) AndAlso (mMaterialDTO.Parameters.Any(Function(x) x.ParameterID = aIndex)) Then
                Return New FormulationParameterHeaderEvaluator(mMaterialDTO, aIndex)
            Else
                ' Raised both when Parameters is Nothing and when no row has this ID.
                Throw New IndexNotFoundException(aIndex)
            End If
        End Function

        Public Function GetProperty(ByVal aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty
            ' Named properties are refused outright here with NoPropertyOperatorException, rather
            ' than looked up and reported as missing.
            Throw New NoPropertyOperatorException()
        End Function

        Public Function GetValue() As IValueType Implements IVariableEvaluator.GetValue
            Throw New NoTerminalValueException()
        End Function

        Public Overridable Function GetStringProperty(ByVal aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetStringProperty
            Throw New NoPropertyOperatorException()
        End Function
    End Class
End Namespace
