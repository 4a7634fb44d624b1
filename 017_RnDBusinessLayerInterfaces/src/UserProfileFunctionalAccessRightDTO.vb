' Holds one functional-access entry for a user profile, keyed by profile number, version and three
' text fields of at most 20 characters each. Its data-annotation attributes let validators check
' these limits, and FunctionalAccess is the only property without Required.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes

Public Class UserProfileFunctionalAccessRightDTO
    Inherits Global.RnD.Common.Interfaces.BaseDTO


    'RESLT.RSLTUSP
    <Required()>
    <MaxRangeDecimal(5, 0)>
    Public Property UserProfile As Decimal

    'RESLT.RSLTVER
    <Required()>
    <MaxRangeDecimal(12, 4)>
    Public Property Version As Decimal

    'RESLT.RSLTEAPP
    <Required()>
    <MaxLength(20)>
    Public Property Application As String

    'RESLT.RSLTEFEA
    <Required()>
    <MaxLength(20)>
    Public Property Feature As String

    'RESLT.RSLTEFEA
    <Required()>
    <MaxLength(20)>
    Public Property Topic As String

    'RESLT.RSLTCFUA 
    Public Property FunctionalAccess As Global.RnD.Common.Enums.NullableBool


End Class
