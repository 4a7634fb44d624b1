' Declares reading sample types in full, and the info-profile relations of one sample type id and
' version.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model

Namespace SampleType
    Public Interface ISampleTypeInfoProfiles

        Function GetFull() As IEnumerable(Of SampleTypeFullDTO)


        Function GetHeaderRelations(aSampleTypeId As Decimal, aSampleTypeVersion As Decimal) As IQueryable(Of SampleTypeInfoProfileHeaderDTO)

    End Interface
End Namespace
