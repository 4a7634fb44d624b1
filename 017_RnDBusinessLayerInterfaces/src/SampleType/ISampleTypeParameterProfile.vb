' Declares full, header and assignable reads of one parameter profile. Each is keyed by the same
' eight Decimal values: id, version, context and five keys. The five keys are Decimal here but
' String in ISampleTypeParameterDefinitions, so values passed between the two change type.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace SampleType
    Public Interface ISampleTypeParameterProfile

        Function [GetFull](aParameterProfileId As [Decimal], aVersion As [Decimal], aParameterProfileContext As [Decimal], aParameterProfileKey1 As [Decimal], aParameterProfileKey2 As [Decimal], aParameterProfileKey3 As [Decimal], aParameterProfileKey4 As [Decimal], aParameterProfileKey5 As [Decimal]) As ParameterProfileFullDTO

        Function [GetHeader](aParameterProfileId As [Decimal], aVersion As [Decimal], aParameterProfileContext As [Decimal], aParameterProfileKey1 As [Decimal], aParameterProfileKey2 As [Decimal], aParameterProfileKey3 As [Decimal], aParameterProfileKey4 As [Decimal], aParameterProfileKey5 As [Decimal]) As ParameterProfileHeaderDTO


        ''' <summary>
        ''' Returns MixedParameterGroupDTO, the same type that ISampleTypeParameterProfiles returns
        ''' for assignable profiles.
        ''' </summary>
        Function [GetAssignableParameterProfile](aParameterProfileId As [Decimal], aVersion As [Decimal], aParameterProfileContext As [Decimal], aParameterProfileKey1 As [Decimal], aParameterProfileKey2 As [Decimal], aParameterProfileKey3 As [Decimal], aParameterProfileKey4 As [Decimal], aParameterProfileKey5 As [Decimal]) As MixedParameterGroupDTO

    End Interface
End Namespace
