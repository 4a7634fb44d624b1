' Declares header and full reads of one method definition, both keyed by a String id and version
' rather than Decimal.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace SampleType
    Public Interface ISampleTypeMethodDefinition


        Function [GetHeader](aMethodDefinitionId As String, aMethodDefinitonVersion As String) As MethodDefinitionHeaderDTO

        Function [GetFull](aMethodDefinitionId As String, aMethodDefinitionVersion As String) As MethodDefinitionFullDTO

    End Interface
End Namespace
