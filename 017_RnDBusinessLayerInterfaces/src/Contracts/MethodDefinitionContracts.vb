' Abstract contract class for IMethodDefinition that declares reading, creating, versioning and
' updating method definitions, plus a check for method cells, with every body throwing
' NotSupportedException. Only GetEditableVersion carries OperationContract here; the other members
' are plain interface implementations, so a change to what is exposed as a service operation must
' be made member by member.
Imports RnD.BusinessLayer.Interfaces.MethodDefinition
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.ServiceModel

Namespace Contracts
    Public MustInherit Class MethodDefinitionContracts
        Implements IMethodDefinition

        Public Function GetFull(aMethodDefinitionId As Decimal, aMethodDefinitionVersion As Decimal) As MethodDefinitionFullDTO Implements IMethodDefinition.GetFull
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Updates a method definition
        ''' </summary>
        ''' <param name="aNewMethodDefinition">The method definition which needs to be saved</param>
        Public Sub UpdateMethodDefinition(ByVal aNewMethodDefinition As MethodDefinitionFullDTO, ByVal aOldMethodDefinition As MethodDefinitionFullDTO) Implements IMethodDefinition.UpdateMethodDefinition
            ' New and old definitions share one type, so swapped arguments still compile; new
            ' comes first.
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        Public Function CreateMethodDefinition() As MethodDefinitionFullDTO Implements IMethodDefinition.CreateMethodDefinition
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Declared without an access modifier, which VB treats as Public, like GetEditableVersion
        ''' below; both nullable ids let a caller pass Nothing.
        ''' </summary>
        Function CreateNewVersion(aMethodDefinitionId As Decimal?, aMethodDefinitionVersion As Decimal?) As MethodDefinitionFullDTO Implements IMethodDefinition.CreateNewVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        <OperationContract()>
        Function GetEditableVersion(aId As Decimal?) As MethodDefinitionFullDTO Implements IMethodDefinition.GetEditableVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")

        End Function

        ''' <summary>
        ''' Takes the whole definition DTO rather than its id, plus string cell identifiers, and
        ''' answers with one Boolean for the whole list rather than one per identifier.
        ''' </summary>
        Public Function HasMethodCells(aMethodDefinition As MethodDefinitionFullDTO, aCellIdentifiers As List(Of String)) As Boolean Implements IMethodDefinition.HasMethodCells
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
    End Class
End Namespace
