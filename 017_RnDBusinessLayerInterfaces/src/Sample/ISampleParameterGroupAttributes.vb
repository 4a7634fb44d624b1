' Declares the attribute operations for one parameter group inside a sample, addressed by sample
' id, parameter group id and group node: listing, assigning, updating and deleting.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model
Namespace Sample
    Public Interface ISampleParameterGroupAttributes


        Function [GetAll](aSampleId As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal) As IEnumerable(Of AttributeDTO)

        Function AssignAttribute(aAttributeDTO As AttributeDTO) As AttributeDTO

        Sub DeleteAttribute(aAttributeDTO As AttributeDTO)

        Sub UpdateAttribute(aAttributeDTO As AttributeDTO)

    End Interface
End Namespace
