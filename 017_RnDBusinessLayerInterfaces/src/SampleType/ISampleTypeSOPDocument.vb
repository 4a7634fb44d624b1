' Declares reading and replacing the SOP document header for one sample type id and version.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace SampleType
    Public Interface ISampleTypeSOPDocument


        Function [GetSOPDocument](aSampleTypeId As [Decimal], aSampleTypeVersion As [Decimal]) As DocumentHeaderDTO

        Sub UpdateSOPDocument(aSampleTypeId As Decimal, aSampleTypeVersion As Decimal, aNewSOPDocument As DocumentHeaderDTO)

    End Interface
End Namespace
