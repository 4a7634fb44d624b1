' Declares operations on a single sample type, mostly keyed by id and version. They cover full and
' header reads, lookup by short description, sub-sample relations, updates, creation of a new type
' or version, and an info-profile check.
Namespace SampleType
    Public Interface ISampleType

        Function [GetFull](aSampleTypeId As Decimal, aSampleTypeVersion As Decimal) As Model.SampleTypeFullDTO

        Function [GetHeader](aSampleTypeId As Decimal, aSampleTypeVersion As Decimal) As Model.SampleTypeHeaderDTO

        ''' <summary>
        ''' Overloads GetHeader with a String short description in place of the Decimal id; a String
        ''' first argument selects this overload.
        ''' </summary>
        Function GetHeader(aSampleTypeShortDescription As String, aSampleTypeVersion As Decimal) As Model.SampleTypeHeaderDTO

        Function GetSampleTypeSubSamples(aSampleTypeId As Decimal, aVersion As Decimal) As List(Of SampleTypeSampleTypeFullDTO)

        Sub UpdateSampleType(aNewSampleType As Model.SampleTypeFullDTO, aOldSampleType As Model.SampleTypeFullDTO)

        Sub UpdateLastScheduled(aSampleTypeId As Decimal, aSampleTypeVersion As Decimal, aLastScheduled As DateTimeOffset?)

        Function CreateSampleType() As Model.SampleTypeFullDTO

        Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As Model.SampleTypeFullDTO

        Function GetEditableVersion(aId As Decimal?) As Model.SampleTypeFullDTO

        Function HasInfoProfileAssigned(aInfoProfileId As Decimal?) As Boolean

        Function GetSampleTypeIdByShortDescription(aShortDesc As String) As Decimal?
    End Interface
End Namespace
