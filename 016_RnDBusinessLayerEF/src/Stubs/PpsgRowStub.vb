' Plain data holder for one row with decimal keys, unit and format text, optional limits, specs,
' deviations and target, descriptive text, and a list of dynamic attributes; it has no logic, so
' callers set and read the properties directly.
Imports RnD.Common.Enums

Namespace Stubs
    Public Class PpsgRowStub

        ''' <summary>
        ''' Key fields are non-nullable Decimal, so an unset key reads as 0.
        ''' </summary>
        Public Property IC As Decimal
        Public Property ICNODE As Decimal
        Public Property IINODE As Decimal
        Public Property PR As Decimal
        Public Property PR_VERSION As Decimal
        Public Property PR_SEQ As Decimal

        Public Property UNIT As String
        Public Property FORMAT As String

        ''' <summary>
        ''' Nullable Double lets a missing limit, spec, deviation or target stay Nothing rather than
        ''' read as zero.
        ''' </summary>
        Public Property LOW_LIMIT As Double?
        Public Property HIGH_LIMIT As Double?
        Public Property LOW_SPEC As Double?
        Public Property HIGH_SPEC As Double?
        Public Property LOW_DEV As Double?
        Public Property REL_LOW_DEV As String
        Public Property TARGET As Double?
        Public Property HIGH_DEV As Double?
        Public Property REL_HIGH_DEV As String
        Public Property ORDER_NUMBER As Decimal?

        Public Property VALUE_S As String
        Public Property FREQ_TP As FrequencyType
        Public Property SHORT_DESC As String
        Public Property DESCRIPTION As String

        ''' <summary>
        ''' Each new instance starts with an empty list, so attributes can be added without creating
        ''' one first.
        ''' </summary>
        Public Property DYNAMIC_ATTRIBUTES As List(Of PPSGDynamicAttributeStub) = New List(Of PPSGDynamicAttributeStub)

        Public Property What As What

    End Class
End Namespace
