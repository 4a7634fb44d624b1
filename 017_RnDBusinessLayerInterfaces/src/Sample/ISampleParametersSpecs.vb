' Declares reading the spec sets of one parameter in a sample, and saving new specs against the
' old ones in a single AddOrUpdate call.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Sample
    Public Interface ISampleParametersSpecs


        Function GetSpecHeaders(aSampleCode As [Decimal]?, aParameterGroup As [Decimal]?, aParameterGroupNode As [Decimal]?, aParameter As [Decimal]?, aParameterNode As [Decimal]?) As List(Of SpecSetDTO)


        Sub AddOrUpdate(aNewSpecs As IEnumerable(Of SpecSetDTO), aOldSpecs As IEnumerable(Of SpecSetDTO))

    End Interface
End Namespace
