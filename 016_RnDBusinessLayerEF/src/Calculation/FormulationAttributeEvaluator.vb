' Exposes one attribute of a formulation material to the calculation engine as a leaf variable
' cell. The cell has no indexes or sub-properties, so those calls throw. Only GetValue yields
' data: the attribute's raw OriginalValue text, or the shared empty value when there is none.
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports PostSharp.Patterns.Diagnostics

Namespace Calculation

    Public Class FormulationAttributeEvaluator
        Implements IVariableCell

        Private ReadOnly mMaterialDTO As FormulationMaterialDTO
        Private ReadOnly mAttributeDTO As FormulationAttributeDTO
        Private ReadOnly mAttributeType As Global.RnD.Common.Enums.FormulationAttributeType

        Public Sub New(aMaterial As FormulationMaterialDTO, aAttribute As FormulationAttributeDTO, aAttributeType As Global.RnD.Common.Enums.FormulationAttributeType)
            mMaterialDTO = aMaterial
            mAttributeDTO = aAttribute
            mAttributeType = aAttributeType

            ' The Id combines the material's unique ID, the attribute type's description and the
            ' attribute ID. The same attribute ID under a different material or attribute type
            ' therefore gives a distinct cell.
            Id = String.Format("Material_{0}].{1}[{2}]", mMaterialDTO.MaterialUniqueID, mAttributeType.GetDescription(), mAttributeDTO.AttributeId)
        End Sub

        Public ReadOnly Property ObjectType As CalculationObject Implements IVariableCell.ObjectType
            Get
                Return CalculationObject.FormulationAttribute
            End Get

        End Property

        Public ReadOnly Property Id As String Implements IVariableCell.Id

        Public Function GetCellDTO() As BaseDTO Implements IVariableCell.GetCellDTO

            Return mAttributeDTO

        End Function

        Public Function AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableCell.AtIndex

            Throw New NoIndexOperatorException

        End Function

        Public Function GetProperty(aProperty As String) As IVariableEvaluator Implements IVariableCell.GetProperty

            Throw New NoSpecificPropertyException(aProperty)

        End Function

        Public Function GetValue() As IValueType Implements IVariableCell.GetValue
            ' Null and empty text are treated alike and map to EmptyValue.Instance rather than to
            ' an empty StringValue. Non-empty text is returned as is and is never parsed as a
            ' number.
            If Not String.IsNullOrEmpty(mAttributeDTO.OriginalValue) Then
                Return New StringValue(mAttributeDTO.OriginalValue)

            End If

            Return EmptyValue.Instance
        End Function


        Public Overridable Function GetStringProperty(aProperty As String) As IVariableEvaluator Implements IVariableCell.GetStringProperty

            Throw New NoPropertyOperatorException()

        End Function
    End Class

End Namespace
