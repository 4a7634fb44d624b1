' Exposes one attribute type of a formulation material as a step in a calculation variable path,
' reached only by an integer index. AtIndex looks up the material's attribute with that ID and
' this type and wraps it in a FormulationAttributeEvaluator for the next step of the path.
' Property access, string-property access and value access all throw, so a path must index this
' node before it can go on.
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Common.Enums

Namespace Calculation
    Public Class FormulationAttributesEvaluator
        Implements IVariableCell

        Private ReadOnly mMaterialDTO As FormulationMaterialDTO
        Private ReadOnly mAttributeType As FormulationAttributeType

        Public Sub New(ByVal aMaterial As FormulationMaterialDTO, ByVal aAttributeType As FormulationAttributeType)
            mMaterialDTO = aMaterial
            mAttributeType = aAttributeType
            ' The Id joins the material's unique ID with the attribute type's description, so two
            ' evaluators built for the same material and type report the same Id.
            mId = $"Material_{mMaterialDTO.MaterialUniqueID}].{aAttributeType.GetDescription()}"
        End Sub

        Public ReadOnly Property ObjectType() As CalculationObject Implements IVariableCell.ObjectType
            Get
                Return CalculationObject.FormulationAttribute
            End Get
        End Property

        Private ReadOnly mId As String
        Public ReadOnly Property Id As String Implements IVariableCell.Id
            Get
                Return mId
            End Get
        End Property

        ''' <summary>
        ''' Returns the whole material, not a single attribute, because no attribute has been chosen
        ''' yet at this level.
        ''' </summary>
        Public Function GetCellDTO() As RnD.Common.Interfaces.BaseDTO Implements IVariableCell.GetCellDTO
            Return mMaterialDTO
        End Function

        Public Function AtIndex(ByVal aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex
            ' Both the ID and the type must match, and the first such attribute wins. For example,
            ' index 5 with this evaluator's type picks the first attribute that has ID 5 and that
            ' type, and an ID 5 attribute of another type is skipped. A missing Attributes list
            ' makes the lookup Nothing.
            Dim FormulationAttributeDTO = mMaterialDTO.Attributes?.FirstOrDefault(Function(x) x.AttributeId = aIndex AndAlso x.Type = mAttributeType)
            If (mMaterialDTO.Attributes IsNot Nothing AndAlso FormulationAttributeDTO IsNot Nothing) Then
                Return New FormulationAttributeEvaluator(mMaterialDTO, FormulationAttributeDTO, mAttributeType)
            Else
                ' Reached when the list is missing or nothing matches, and the requested index
                ' travels with the exception.
                Throw New IndexNotFoundException(aIndex)
            End If
        End Function

        Public Function GetProperty(ByVal aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty
            Throw New NoSpecificPropertyException(aProperty)
        End Function

        Public Function GetValue() As IValueType Implements IVariableEvaluator.GetValue
            Throw New NoTerminalValueException()
        End Function

        Public Overridable Function GetStringProperty(ByVal aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetStringProperty
            Throw New NoPropertyOperatorException()
        End Function
    End Class
End Namespace
