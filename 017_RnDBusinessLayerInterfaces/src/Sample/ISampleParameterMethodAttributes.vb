' Declares the attribute operations for one method inside a sample, addressed by seven Decimal
' keys from sample down to method node; the shape matches the parameter-group attribute interface,
' one level deeper.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Sample
    Public Interface ISampleParameterMethodAttributes

        Function [GetAll](aSampleId As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal, aParameter As Decimal, aParameterNode As Decimal, aMethod As Decimal, aMethodNode As Decimal) As IEnumerable(Of AttributeDTO)

        ''' <summary>
        ''' Takes the same seven keys as GetAll plus a list of layout field names, which GetAll does
        ''' not take.
        ''' </summary>
        Function [GetAllFromLayout](aSampleId As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal, aParameter As Decimal, aParameterNode As Decimal, aMethod As Decimal, aMethodNode As Decimal, aLayoutFields As List(Of String)) As IEnumerable(Of AttributeDTO)

        Function AssignAttribute(aAttributeDTO As AttributeDTO) As AttributeDTO

        Sub UpdateAttribute(aAttributeDTO As AttributeDTO)

        Sub DeleteAttribute(aAttributeDTO As AttributeDTO)


    End Interface
End Namespace
