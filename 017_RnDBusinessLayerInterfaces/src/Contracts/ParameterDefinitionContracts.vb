' Abstract contract class for IParameterDefinition covering reading, updating, creating and
' versioning parameter definitions, listing the method definitions a parameter definition is
' assigned to, and reading its attribute value lists. Each body throws instead of working.
' CreateParameterDefinition and GetEditableVersion are the only members marked OperationContract.
Imports RnD.BusinessLayer.Interfaces.ParameterDefinition
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.ServiceModel

Namespace Contracts
    Public MustInherit Class ParameterDefinitionContracts
        Implements IParameterDefinition


        ''' <summary>
        ''' No access modifier, so VB makes this and UpdateParameterDefinition Public.
        ''' </summary>
        Function GetFull(aParameterDefinitionId As Decimal, aParameterDefinitionVersion As Decimal) As ParameterDefinitionFullDTO Implements IParameterDefinition.GetFull
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Updates a parameter definition
        ''' </summary>
        ''' <param name="aNewParameterDefinition">The parameter definition which needs to be saved</param>
        Sub UpdateParameterDefinition(aNewParameterDefinition As ParameterDefinitionFullDTO, aOldParameterDefinition As ParameterDefinitionFullDTO) Implements IParameterDefinition.UpdateParameterDefinition
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")

        End Sub

        ''' <summary>
        ''' Id and version are both nullable here, unlike GetFull, so a caller may pass Nothing; the
        ''' result is a List of method definition headers, not full DTOs.
        ''' </summary>
        Public Function GetAssignedMethodDefinitions(aId As Decimal?, aVersion As Decimal?) As List(Of MethodDefinitionHeaderDTO) Implements IParameterDefinition.GetAssignedMethodDefinitions
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Create function
        ''' </summary>
        <OperationContract()>
        Public Function CreateParameterDefinition() As ParameterDefinitionFullDTO Implements IParameterDefinition.CreateParameterDefinition
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As ParameterDefinitionFullDTO Implements IParameterDefinition.CreateNewVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        <OperationContract()>
        Public Function GetEditableVersion(aId As Decimal?) As ParameterDefinitionFullDTO Implements IParameterDefinition.GetEditableVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Private, so it is reachable only through an IParameterDefinition reference, never by
        ''' name on this class or a derived one. It throws NotImplementedException rather than the
        ''' NotSupportedException its siblings use, so a handler that catches only the latter will
        ''' not catch this one.
        ''' </summary>
        Private Function GetParameterDefinitionAttributes(id As Decimal, version As Decimal) As IEnumerable(Of AttributeValueListDTO) Implements IParameterDefinition.GetParameterDefinitionAttributes
            Throw New NotImplementedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

    End Class
End Namespace
