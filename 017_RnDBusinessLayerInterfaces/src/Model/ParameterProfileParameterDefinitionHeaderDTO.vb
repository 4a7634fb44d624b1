Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
    ''' <summary>
    ''' Header of one parameter definition inside a parameter profile. It is keyed by PP and Version
    ''' together with the product release PR and PR_Version. Sequence is nullable and can be left
    ''' unset. Position is a plain Decimal, so an omitted value arrives as 0. NrMeasure, Delay,
    ''' FrequencyValue and LastCount are non-nullable Decimals. Their Required attribute therefore
    ''' always has a value to see, and an omitted field reaches validation as 0 under the range
    ''' check only. The nullable MT, MT_Version and MT_Nr_Measure fields describe the template and
    ''' carry no Required attribute, so they may be absent. Description and ShortDescription hold
    ''' product release text, not parameter text.
    ''' </summary>
    Public Class ParameterProfileParameterDefinitionHeaderDTO
        Inherits ContextKeysDTO
        Implements IDTOWithSequence,
            IDTOWithPositionAndSequence


#Region "Public Property"

        ''' <summary>
        ''' Parameter Profile ID
        ''' </summary>
        ''' <value>decimal</value>
        ''' <returns>decimal</returns>
        <Required>
        <MaxRangeDecimal(12)>
        Public Property PP As Decimal?

        ''' <summary>
        ''' Parameter Profile Version
        ''' </summary>
        ''' <value>decimal</value>
        ''' <returns>decimal</returns>
        <Required>
        <MaxRangeDecimal(12, 4)>
        Public Property Version As Decimal?

        ''' <summary>
        ''' Prdeuct Relase
        ''' </summary>
        ''' <value>decimal</value>
        ''' <returns>decimal</returns>
        <Required>
        <MaxRangeDecimal(12)>
        Public Property PR As Decimal?

        ''' <summary>
        ''' Product Release Version
        ''' </summary>
        ''' <value>decimal</value>
        ''' <returns>decimal</returns>
        <Required>
        <MaxRangeDecimal(12, 4)>
        Public Property PR_Version As Decimal?

        ''' <summary>
        ''' Associate the sequence number 
        ''' </summary>
        Public Property Sequence As Decimal? Implements IDTOWithSequence.Sequence

        ''' <summary>
        ''' Also, when deleting, the screen moves across the relative property set must provide each 
        ''' component with the final position of each component.
        ''' </summary>
        Public Property Position As Decimal Implements IDTOWithPositionAndSequence.Position

        ''' <summary>
        ''' Parameter Profile Parameter NrMeasure
        ''' </summary>
        ''' <returns>Decimal</returns>
        <Required>
        <MaxRangeDecimal(13)>
        Public Property NrMeasure As Decimal

        ''' <summary>
        ''' Unit of measure code
        ''' </summary>
        ''' <value>String</value>
        ''' <returns>String</returns>
        <MaxLength(80)>
        Public Property Unit As String

        ''' <summary>
        ''' Format of the entry
        ''' </summary>
        ''' <value>String</value>
        ''' <returns>String</returns>
        <MaxLength(40)>
        Public Property Format As String

        ''' <summary>
        ''' Number of minutes before the test can proceeed following the test selection
        ''' </summary>
        ''' <value>decimal</value>
        ''' <returns>decimal</returns>
        <Required>
        <MaxRangeDecimal(3)>
        Public Property Delay As Decimal

        ''' <summary>
        ''' Application of the unit of measure to the delay number
        ''' </summary>
        ''' <value>DelayUnit</value>
        ''' <returns>DelayUnit</returns>
        Public Property DelayUnit As DelayUnit

        ''' <summary>
        ''' Permission to add the test if it does not exist
        ''' </summary>
        ''' <value>NullableBool</value>
        ''' <returns>NullableBool</returns>
        Public Property AllowAdd As NullableBool

        ''' <summary>
        ''' Minimum Product iteration to execute the test
        ''' </summary>
        ''' <value>String</value>
        ''' <returns>String</returns>
        <MaxLength(1)>
        Public Property IsPP As String

        ''' <summary>
        ''' Frequency Type
        ''' </summary>
        ''' <value>FrequencyType</value>
        ''' <returns>FrequencyType</returns>
        Public Property FrequencyType As FrequencyType

        ''' <summary>
        ''' Frequency Value
        ''' </summary>
        ''' <value>decimal</value>
        ''' <returns>decimal</returns>
        <Required>
        <MaxRangeDecimal(5)>
        Public Property FrequencyValue As Decimal

        ''' <summary>
        ''' Frequency Unit
        ''' </summary>
        ''' <value>String</value>
        ''' <returns>String</returns>
        <MaxLength(40)>
        Public Property FrequencyUnit As String

        ''' <summary>
        ''' Invert Frequency
        ''' </summary>
        ''' <value>NullableBool</value>
        ''' <returns>NullableBool</returns>
        Public Property InvertFrequency As NullableBool

        ''' <summary>
        ''' Last Scheduled DateTimeOffset
        ''' </summary>
        ''' <value>DateTimeOffset</value>
        ''' <returns>DateTimeOffset</returns>
        Public Property LastScheduled As DateTimeOffset?

        ''' <summary>
        ''' Last Count
        ''' </summary>
        ''' <value>decimal</value>
        ''' <returns>decimal</returns>
        <Required>
        <MaxRangeDecimal(5)>
        Public Property LastCount As Decimal

        ''' <summary>
        ''' Last Value
        ''' </summary>
        ''' <value>String</value>
        ''' <returns>String</returns>
        <MaxLength(40)>
        Public Property LastValue As String

        ''' <summary>
        ''' Indicates whether to inherit the attributes of the template
        ''' </summary>
        ''' <value>ThreeState</value>
        ''' <returns>ThreeState</returns>
        Public Property InheritAttributes As ThreeState

        ''' <summary>
        ''' Parameter Profile Template 
        ''' </summary>
        ''' <value>Decimal</value>
        ''' <returns>Decimal</returns>
        <MaxRangeDecimal(12)>
        Public Property MT As Decimal?

        ''' <summary>
        ''' Parameter Profile Template Version
        ''' </summary>
        ''' <value>Decimal</value>
        ''' <returns>Decimal</returns>
        <MaxRangeDecimal(12, 4)>
        Public Property MT_Version As Decimal?

        ''' <summary>
        ''' Template number of measures
        ''' </summary>
        ''' <value>Decimal</value>
        ''' <returns>Decimal</returns>
        <MaxRangeDecimal(3)>
        Public Property MT_Nr_Measure As Decimal?

#End Region

#Region "ProductRelease Property"

        ''' <summary>
        ''' Product Release Description
        ''' </summary>
        ''' <value>String</value>
        ''' <returns>String</returns>
        <MaxLength(80)>
        Public Property Description As String

        ''' <summary>
        ''' Product Release Short Description
        ''' </summary>
        ''' <value>String</value>
        ''' <returns>String</returns>
        <MaxLength(20)>
        Public Property ShortDescription As String

#End Region


        ''' <summary>
        ''' Defaults to False. It carries no validation attribute and is not part of GetIdentifier.
        ''' </summary>
        Public Property UseCurrentVersion As Boolean

        ''' <summary>
        ''' Builds a readable identifier from PP, Version, Sequence, ShortDescription and
        ''' PR_Version, in that order. The "PR" label is filled from ShortDescription rather than
        ''' the PR number, and PR itself does not appear. Null values print as empty text. Decimals
        ''' are formatted with the current culture, so the decimal separator can vary. For example,
        ''' PP 5, Version 1.5, Sequence 2, ShortDescription "R1" and PR_Version 3 give "PP: 5
        ''' Version: 1.5 Sequence: 2 PR: R1 PRVersion: 3." with the trailing period.
        ''' </summary>
        Public Overrides Function GetIdentifier() As String
            Return String.Format("PP: {0} Version: {1} Sequence: {2} PR: {3} PRVersion: {4}.",
                                    PP, Version, Me.Sequence, Me.ShortDescription, PR_Version)
        End Function
    End Class
End Namespace
