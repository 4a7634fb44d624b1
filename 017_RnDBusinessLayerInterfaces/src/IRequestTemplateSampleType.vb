' Fetches one sample type entry of a request template in full by both ids, the version and the
' sequence.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IRequestTemplateSampleType


    Function GetFull(aRequestTemplateId As Decimal, aRequestTemplateVersion As Decimal, aSampleTypeId As Decimal, aSeq As Decimal) As RequestTemplateSampleTypeFullDTO

End Interface
