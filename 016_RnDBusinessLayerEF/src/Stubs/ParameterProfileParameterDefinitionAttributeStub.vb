' Holds one VALUE string keyed by nine non-nullable Decimal fields, so any key left unset reads as
' 0 rather than Nothing.
Imports RnD.Common.Interfaces

Namespace Stubs
    Public Class ParameterProfileParameterDefinitionAttributeStub
        Implements IBaseStub


        Property PR As Decimal

        Property PR_VERSION As Decimal

        Property AU As Decimal

        Property AU_VERSION As Decimal

        Property AUSEQ As Decimal

        Property PPPR_PR As Decimal

        Property PPPR_PR_VERSION As Decimal

        ''' <summary>
        ''' The Rndv-prefixed versions are separate fields from PR_VERSION and AU_VERSION, so the
        ''' two pairs can differ.
        ''' </summary>
        Property RndvPR_VERSION As Decimal

        Property RndvAU_VERSION As Decimal

        Property VALUE As String


    End Class
End Namespace
