Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Sample
    Public Interface ISampleParameterMethodAccessRights


        ''' <summary>
        ''' A method is addressed by seven keys: sample, group and node, parameter and node, method
        ''' and node.
        ''' </summary>
        Function GetHeaders(aSampleId As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal, aParameter As Decimal, aParameterNode As Decimal, aMethod As Decimal, aMethodNode As Decimal) As IEnumerable(Of AccessRightDTO)


    End Interface
End Namespace
