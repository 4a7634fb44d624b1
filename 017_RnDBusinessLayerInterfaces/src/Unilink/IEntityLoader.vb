' Declares loaders that resolve one entity from string property filters, plus attribute filters
' for samples and requests. Each step down the chain of sample, parameter group, parameter, method
' and method cell adds the id and node pair of the enclosing level. Intermediate pairs are
' nullable, while the sample id, and for method cells the method pair, are required.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Unilink
    Public Interface IEntityLoader
        Function LoadSample(ByVal aPropertyFilters As Dictionary(Of String, String), aAttributeFilters As Dictionary(Of String, String)) As SampleFullDTO
        ''' <summary>
        ''' This overload also takes the parent RequestFullDTO.
        ''' </summary>
        Function LoadSample(ByVal aPropertyFilters As Dictionary(Of String, String), aAtttributeFilters As Dictionary(Of String, String), aParent As RequestFullDTO) As SampleFullDTO
        Function LoadParameterGroup(ByVal aPropertyFilters As Dictionary(Of String, String), ByVal aSampleId As Decimal) As ParameterGroupFullDTO
        Function LoadParameter(ByVal aPropertyFilters As Dictionary(Of String, String), ByVal aSampleId As Decimal, ByVal aParameterGroupId As Decimal?, ByVal aParameterGroupNode As Decimal?) As ParameterFullDTO
        Function LoadMethod(ByVal aPropertyFilters As Dictionary(Of String, String), ByVal aSampleId As Decimal, ByVal aParameterGroupId As Decimal?, ByVal aParameterGroupNode As Decimal?, aParameterId As Decimal?, aParameterNode As Decimal?) As MethodFullDTO
        Function LoadMethodCell(ByVal aPropertyFilters As Dictionary(Of String, String), ByVal aSampleId As Decimal, ByVal aParameterGroupId As Decimal?, ByVal aParameterGroupNode As Decimal?, aParameterId As Decimal?, aParameterNode As Decimal?, aMethodId As Decimal, aMethodNode As Decimal) As MethodCellHeaderDTO

        ''' <summary>
        ''' Info cards and info fields each come in a sample variant and a request variant. The
        ''' field loaders take an optional info card id and node.
        ''' </summary>
        Function LoadInfoCardOfSample(ByVal aPropertyFilters As Dictionary(Of String, String), aSampleId As Decimal) As InfoCardFullDTO
        Function LoadInfoCardOfRequest(ByVal aPropertyFilters As Dictionary(Of String, String), aRequestId As Decimal) As InfoCardFullDTO

        Function LoadInfoFieldOfSample(ByVal aPropertyFilters As Dictionary(Of String, String), aSampleId As Decimal, aInfoCardId As Decimal?, aInfoCardNode As Decimal?) As InfoFieldFullDTO
        Function LoadInfoFieldOfRequest(ByVal aPropertyFilters As Dictionary(Of String, String), aRequestId As Decimal, aInfoCardId As Decimal?, aInfoCardNode As Decimal?) As InfoFieldFullDTO
        Function LoadRequest(ByVal aPropertyFilters As Dictionary(Of String, String), aAttributeFilters As Dictionary(Of String, String)) As RequestFullDTO
    End Interface
End Namespace
