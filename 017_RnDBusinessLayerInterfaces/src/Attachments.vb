' Defines data-transfer objects for two kinds of link record, each as a header class with
' validated scalar fields and a full class that adds child collections. One links the PR/Version
' pair to the MT/MT_Version pair. The other links the RT/Version pair to the IP/IP_Version pair.
' Validation uses DataAnnotations Required and MaxLength together with the project's
' MaxRangeDecimal attribute. Each header overrides GetIdentifier to build a readable key from its
' own fields.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes

Public Class ParameterDefinitionMethodDefinitionHeaderDTO
    Inherits Global.RnD.Common.Interfaces.BaseDTO
    Implements BusinessLayer.Interfaces.Model.Interfaces.IDTOWithPositionAndSequence

    ''' <summary>
    ''' Required only rejects Nothing, so it is enforced through the nullable Decimal? keys. On
    ''' non-nullable Decimal fields such as NrMeasure, the default 0 always passes Required.
    ''' </summary>
    <Required>
    <MaxRangeDecimal(12)>
    Public Property PR As Decimal?
    <Required>
    <MaxRangeDecimal(12, 4)>
    Public Property Version As Decimal?

    Public Property Sequence As Decimal? Implements Model.Interfaces.IDTOWithPositionAndSequence.Sequence
    Public Property Position As Decimal Implements Model.Interfaces.IDTOWithPositionAndSequence.Position
    <Required>
    <MaxRangeDecimal(3)>
    Public Property NrMeasure As Decimal

    <MaxLength(80)>
    Public Property Unit As String
    <MaxLength(40)>
    Public Property Format As String
    <MaxRangeDecimal(3)>
    Public Property Delay As String
    Public Property DelayUnit As String
    ''' <summary>
    ''' AllowAdd starts as NullableBool.False, while the other NullableBool and enum properties
    ''' start at their enum's zero value.
    ''' </summary>
    Public Property AllowAdd As Enums.NullableBool = Enums.NullableBool.False
    Public Property IsPP As Enums.NullableBool
    Public Property FrequencyType As Enums.FrequencyType
    <Required>
    <MaxRangeDecimal(5)>
    Public Property FrequencyValue As Decimal
    <MaxLength(20)>
    Public Property FrequencyUnit As String
    Public Property InvertFrequency As Enums.NullableBool
    Public Property LastScheduled As Nullable(Of DateTimeOffset)
    <Required>
    <MaxRangeDecimal(5)>
    Public Property LastCount As Decimal
    <MaxLength(40)>
    Public Property LastValue As String
    Public Property InheritAttributes As Enums.ThreeState

    <Required>
    <MaxRangeDecimal(12)>
    Public Property MT As Decimal?
    <Required>
    <MaxRangeDecimal(12, 4)>
    Public Property MT_Version As Decimal?

    <Required>
    <MaxRangeDecimal(3)>
    Public Property MTNrMeasure As Decimal
    Public Property IgnoreOther As Enums.NullableBool
    Public Property Accuracy As Double?
    <MaxLength(80)>
    Public Property Description As String
    <MaxLength(20)>
    Public Property ShortDescription As String
    Public Property UseCurrentVersion As Boolean

    Public Overrides Function GetIdentifier() As String
        ' The slot labelled MT is filled with ShortDescription, not the MT number. For example, PR
        ' 5, Version 1, Sequence Nothing and ShortDescription "pH" give "PR: 5 Version: 1
        ' Sequence:  MT: pH.", because String.Format writes a null argument as an empty string.
        Return String.Format("PR: {0} Version: {1} Sequence: {2} MT: {3}.", Me.PR, Me.Version, Me.Sequence, Me.ShortDescription)
    End Function
End Class
Public Class ParameterDefinitionMethodDefinitionFullDTO
    Inherits ParameterDefinitionMethodDefinitionHeaderDTO
    Implements Global.RnD.Common.Interfaces.IEnumeratorEvaluator


    ''' <summary>
    ''' Marked as a child object so the attribute rows travel with this record rather than as scalar
    ''' fields.
    ''' </summary>
    <Global.RnD.Common.Attributes.ChildObject>
    Public Property Attributes As IEnumerable(Of RnD.BusinessLayer.Interfaces.Model.AttributeDTO)


    ''' <summary>
    ''' Replaces a possibly deferred sequence with a materialized List, so later reads do not re-run
    ''' the query. When Attributes is Nothing, it stays Nothing.
    ''' </summary>
    Public Sub EvaluateNestedTypes() Implements Global.RnD.Common.Interfaces.IEnumeratorEvaluator.EvaluateNestedTypes
        If Attributes IsNot Nothing Then Attributes = Attributes.ToList
    End Sub

End Class

<Global.RnD.Common.Attributes.HasUpshotModel("Validation.InfoProfile")>
Public Class RequestTemplateInfoProfileHeaderDTO
    Inherits Global.RnD.Common.Interfaces.BaseDTO
    Implements BusinessLayer.Interfaces.Model.Interfaces.IDTOWithPositionAndSequence
    <Required>
    <MaxRangeDecimal(12)>
    Public Property RT As Decimal?
    <Required>
    <MaxRangeDecimal(12, 4)>
    Public Property Version As Decimal?
    <Required>
    <MaxRangeDecimal(12)>
    Public Property IP As Decimal?
    <Required>
    <MaxRangeDecimal(12, 4)>
    Public Property IP_Version As Decimal?
    Public Property Sequence As Decimal? Implements Model.Interfaces.IDTOWithPositionAndSequence.Sequence
    Public Property Position As Decimal Implements Model.Interfaces.IDTOWithPositionAndSequence.Position

    Public Property IsProtected As Enums.ThreeState
    Public Property IsHidden As Enums.ThreeState
    Public Property FrequencyType As Enums.FrequencyType
    <Required>
    <MaxRangeDecimal(5)>
    Public Property FrequencyValue As Decimal
    <MaxLength(20)>
    Public Property FrequencyUnit As String
    Public Property InvertFrequency As Enums.NullableBool
    Public Property LastScheduled As Nullable(Of DateTimeOffset)
    <Required>
    <MaxRangeDecimal(5)>
    Public Property LastCount As Decimal
    <MaxLength(40)>
    Public Property LastValue As String
    Public Property InheritAttributes As Enums.ThreeState
    <MaxLength(80)>
    Public Property [Description] As String
    <MaxLength(20)>
    Public Property ShortDescription As String
    Public Property UseCurrentVersion As Boolean
    Public Property ImageLink As String
    <MaxLength(80)>
    Public Property DisplayTitle As String
    Public Overrides Function GetIdentifier() As String
        ' As in the other header, the IP label shows ShortDescription rather than the IP number,
        ' and a null Sequence prints as an empty string.
        Return String.Format("RT: {0} Version: {1} Sequence: {2} IP: {3}.", Me.RT, Me.Version, Me.Sequence, Me.ShortDescription)
    End Function

End Class
''' <summary>
''' Adds attributes, translations and localizable properties. Unlike the parameter-method full
''' class, it has no EvaluateNestedTypes, so Attributes is stored in whatever sequence type was
''' assigned.
''' </summary>
Public Class RequestTemplateInfoProfileFullDTO
    Inherits RequestTemplateInfoProfileHeaderDTO
    Implements Model.Interfaces.IConfigurationalDTOWithTranslations
    <Global.RnD.Common.Attributes.ChildObject>
    Public Property Attributes As IEnumerable(Of RnD.BusinessLayer.Interfaces.Model.AttributeDTO)

    ''' <summary>
    ''' With no access modifier, this class property is Public in VB, the same as its neighbours.
    ''' </summary>
    Property Translations As List(Of Model.TranslationDTO) Implements Model.Interfaces.IConfigurationalDTOWithTranslations.Translations
    ''' <summary>
    ''' String key/value pairs taken through the translations interface, alongside Translations.
    ''' </summary>
    Public Property LocalizableProperties As List(Of Global.RnD.Common.Utilities.CustomKeyValuePair(Of String, String)) Implements Model.Interfaces.IConfigurationalDTOWithTranslations.LocalizableProperties
End Class
