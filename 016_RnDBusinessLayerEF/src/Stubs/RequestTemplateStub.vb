' Holds the fields of a request template as a plain property bag that implements IBaseStub and has
' no behaviour of its own, apart from access-right conversion. Several values come in pairs of an
' identifier and a version, such as ID with Version and LifeCycleID with LifeCycleVersion. Flags
' use NullableBool or ThreeState rather than Boolean. Non-nullable Decimal properties read 0 until
' they are set.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Enums

Namespace Stubs
    Public Class RequestTemplateStub
        Implements IBaseStub

        ''' <summary>
        ''' Because the constructor is Friend, only code in this assembly can create instances;
        ''' other assemblies can receive stubs but cannot construct them.
        ''' </summary>
        Friend Sub New()
        End Sub

        Public Property ID As Decimal
        Public Property Version As Decimal

        Public Property EffectiveFrom As System.Nullable(Of DateTimeOffset)
        Public Property EffectiveTill As System.Nullable(Of DateTimeOffset)

        Public Property Description As String
        Public Property DescriptionDocument As String
        Public Property DescriptionDocumentVersion As System.Nullable(Of Decimal)
        Public Property IsTemplate As NullableBool
        Public Property ConfirmUserId As String
        Public Property FrequencyType As FrequencyType
        Public Property FrequencyValue As Decimal
        Public Property FrequencyUnit As String
        Public Property InvertFrequency As NullableBool

        Public Property LastScheduled As System.Nullable(Of DateTimeOffset)
        Public Property LastCount As Decimal
        Public Property LastValue As String
        Public Property Priority As System.Nullable(Of Decimal)
        Public Property LabelFormat As String
        Public Property AllowAnySampleType As String
        Public Property AllowNewSample As String
        Public Property AddSampleTypeParameterProfile As ThreeState
        Public Property PlannedResponsible As System.Nullable(Of Decimal)
        Public Property RequestLifeCycle As System.Nullable(Of Decimal)
        Public Property RequestLifeCycleVersion As System.Nullable(Of Decimal)
        Public Property InheritAttribute As ThreeState
        Public Property InheritGroupKey As String

        Public Property RequestTemplateClass As String
        Public Property RequestTemplateType As String
        Public Property LogHistory As NullableBool
        Public Property HasFormulaWorkbench As NullableBool
        Public Property NumberOfPlannedRequests As System.Nullable(Of Decimal)

        Public Property AllowModify As AllowModify
        Public Property IsActive As NullableBool
        Public Property LifeCycleID As System.Nullable(Of Decimal)
        Public Property LifeCycleVersion As System.Nullable(Of Decimal)
        Public Property Status As System.Nullable(Of Decimal)
        Public Property ModifyReason As String
        Public Property ShortDescription As String

        ''' <summary>
        ''' This text is the only storage behind AccessRight, so setting either property changes
        ''' what the other returns; subclasses can reach the raw value.
        ''' </summary>
        Protected Property AccessRight_STR As String
        Public Property AccessRight As Global.RnD.Common.Enums.AccessRight
            Get
                ' Every read converts the stored text again through ConvertAccessRight, so an
                ' unset or unrecognised string yields whatever that function returns for it.
                Return EdmFunctions.ConvertAccessRight(AccessRight_STR)
            End Get
            Set(value As Global.RnD.Common.Enums.AccessRight)
                ' Writes store the text from GetDescription, so reading the value back only gives
                ' the same enum value if ConvertAccessRight accepts that text.
                AccessRight_STR = value.GetDescription
            End Set
        End Property
    End Class
End Namespace
