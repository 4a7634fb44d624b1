' Carries the fields of a sample planned under a request template as a plain property bag
' implementing IBaseStub. Identifiers are paired with versions, as with SampleType, Protocol and
' RequestTemplate. Nullable Decimal properties read Nothing when unset, while plain Decimal ones
' read 0.
Imports RnD.Common.Interfaces

Namespace Stubs
    Public Class SampleStub
        Implements IBaseStub

        ''' <summary>
        ''' Because the constructor is Friend, instances can only be created inside this assembly.
        ''' </summary>
        Friend Sub New()
        End Sub

        Public Property SampleType As System.Nullable(Of Decimal)
        Public Property SampleTypeVersion As System.Nullable(Of Decimal)
        Public Property SampleId As Decimal
        Public Property Delay As Decimal
        Public Property DelayUnit As Global.RnD.Common.Enums.DelayUnit
        Public Property InheritAttributes As Global.RnD.Common.Enums.ThreeState
        Public Property NumberOfPlannedSamples As Decimal
        Public Property AllowModify As Global.RnD.Common.Enums.AllowModify
        Public Property LogHistory As Global.RnD.Common.Enums.NullableBool
        Public Property LifeCycle As System.Nullable(Of Decimal)
        Public Property LifeCycleVersion As System.Nullable(Of Decimal)
        Public Property IsIntervention As Global.RnD.Common.Enums.NullableBool
        Public Property Status As System.Nullable(Of Decimal)
        Public Property Active As Global.RnD.Common.Enums.NullableBool
        Public Property Study As System.Nullable(Of Decimal)
        Public Property Protocol As String
        Public Property ProtocolVersion As Decimal
        ''' <summary>
        ''' RequestId may be Nothing, whereas the template reference below is always a number and
        ''' reads 0 when unset.
        ''' </summary>
        Public Property RequestId As System.Nullable(Of Decimal)
        Public Property RequestTemplate As Decimal
        Public Property RequestTemplateVersion As Decimal
        Public Property Sequence As Decimal
    End Class
End Namespace
