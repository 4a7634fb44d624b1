Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes

Namespace Model
    ''' <summary>
    ''' Used to identify an PROFILE
    ''' </summary>
    ''' <remarks>
    ''' Do not extend this object, it is used by both the PROFILE 
    ''' Header and by the PROFILE relationships (Profile SETS, Profiles CHILDs, Profiles TEMPLATEs)
    ''' </remarks>
    Public Class UserProfileIdentificationDTO
        Inherits BaseDTO

        ''' <summary>
        ''' A non-nullable Decimal cannot be null, so Required passes even when ID is left at 0; the
        ''' same holds for Version.
        ''' </summary>
        <Required>
        <MaxRangeDecimal(5)>
        Public Property ID() As Decimal

        <Required>
        <MaxRangeDecimal(12, 4)>
        Public Property Version() As Decimal

        ''' <summary>
        ''' A description for the Template
        ''' </summary>
        <MaxLength(80)>
        Public Property Description() As String

    End Class

End Namespace
