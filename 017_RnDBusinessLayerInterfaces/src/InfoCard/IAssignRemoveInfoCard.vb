' Declares listing an object's configured info profiles, adding info cards from profile keys, and
' deleting one card. The version defaults to 0 when omitted.
Imports System.Collections.Generic
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Namespace InfoCard

    Public Interface IAssignRemoveInfoCard

        Function GetConfiguredInfoProfiles(aID As Decimal, Optional aVersion As Decimal = 0) As List(Of InfoProfileHeaderDTO)
        Function AddInfoCards(aInfoProfiles As List(Of GenericDTOKeys), aId As Decimal, Optional aVersion As Decimal = 0) As AssignInfoCardResponseDTO

        Sub DeleteInfoCard(aInfoCard As InfoCardHeaderDTO)

    End Interface

End Namespace
