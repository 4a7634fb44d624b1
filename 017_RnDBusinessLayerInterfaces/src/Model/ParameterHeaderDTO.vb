Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports YAXLib

Namespace Model
    ''' <summary>
    ''' Test-parameter record for one sample. Numeric bounds come in three levels, A, B and C. Each
    ''' level has its own limits, specifications, deviations, target, validation rules and warning
    ''' texts. The AllowModify state comes from the base class.
    ''' </summary>
    <HasUpshotModel("Validation.Parameter")>
    Public Class ParameterHeaderDTO

        Inherits HasComputedAllowModify

        Implements Interfaces.IDTOWithLifecycle
        Implements Interfaces.IHasSample
        Implements RnD.Common.Interfaces.IHasValues
        Implements Interfaces.IDTOWithExecDates
        Implements RnD.Common.Interfaces.IHasComment
        Implements Global.RnD.Common.Interfaces.IEntityWithChartAssignment
        Implements Interfaces.IHasParent

        ''' <summary>
        ''' Sample number
        ''' </summary>
        <IgnoreCompare>
        <Required>
        <MaxRangeDecimal(12)>
        Public Property SampleId As Nullable(Of Decimal) Implements Interfaces.IHasSample.SampleId
        ''' <summary>
        ''' Parameter group number
        ''' </summary>
        <IgnoreCompare>
        <Required>
        <MaxRangeDecimal(12)>
        Public Property ParameterGroup As Nullable(Of Decimal)
        ''' <summary>
        ''' Parameter group node
        ''' </summary>
        <Required>
        <MaxRangeDecimal(9)>
        Public Property ParameterGroupNode As Nullable(Of Decimal)

        ''' <summary>
        ''' Parameter
        ''' </summary>
        <IgnoreCompare>
        <Required>
        <MaxRangeDecimal(12)>
        Public Property Parameter As Nullable(Of Decimal)
        ''' <summary>
        ''' Version. Decimal number of  (x.0000) format with 0000 max value of 9999
        ''' </summary>
        <MaxRangeDecimal(12, 4)>
        Public Property Version As Nullable(Of Decimal)
        ''' <summary>
        ''' Parameter Node
        ''' </summary>
        <Required>
        <MaxRangeDecimal(9)>
        Public Property ParameterNode As Nullable(Of Decimal)
        ''' <summary>
        ''' Indicates if the parameter can be measured with another Unique Identifier
        ''' </summary>
        Public Property ConfirmUid As NullableBool
        ''' <summary>
        ''' Parameter short description
        ''' </summary>
        <MaxLength(20)>
        Public Property ShortDescription As String
        ''' <summary>
        ''' Parameter group short description
        ''' </summary>
        <MaxLength(20)>
        Public Property ParameterGroupShortDescription As String
        ''' <summary>
        ''' Parameter description
        ''' </summary>
        <MaxLength(80)>
        Public Property Description As String
        ''' <summary>
        ''' Comment
        ''' </summary>
        Public Property Comment As String Implements Global.RnD.Common.Interfaces.IHasComment.Comment
        ''' <summary>
        ''' Employee AD-User 
        ''' </summary>
        <MaxRangeDecimal(12)>
        Public Property Executor As Nullable(Of Decimal)
        ''' <summary>
        ''' Planned Employee AD-User 
        ''' </summary>
        <MaxRangeDecimal(12)>
        Public Property PlannedExecutor As Nullable(Of Decimal)
        ''' <summary>
        ''' Employee AD-Username 
        ''' </summary>
        <UserName>
        Public Property ExecutorUsername As String

        ''' <summary>
        ''' Planned Employee AD-Username 
        ''' </summary>
        <UserName>
        Public Property PlannedExecutorUsername As String
        ''' <summary>
        ''' Execution end date
        ''' </summary>
        Public Property ExecutionEndDate As Nullable(Of DateTimeOffset) Implements Interfaces.IDTOWithExecDates.ExecutionEndDate
        ''' <summary>
        ''' Execution start date
        ''' </summary>
        Public Property ExecutionStartDate As Nullable(Of DateTimeOffset) Implements Interfaces.IDTOWithExecDates.ExecutionStartDate
        ''' <summary>
        ''' Value in case of float number
        ''' </summary>
        Public Property ValueF As Nullable(Of Double) Implements RnD.Common.Interfaces.IHasValues.ValueF
        ''' <summary>
        ''' Value in case of string
        ''' </summary>
        Public Property ValueS As String Implements RnD.Common.Interfaces.IHasValues.ValueS
        ''' <summary>
        ''' Validation rule for A Specifications
        ''' </summary>
        Public Property ValidSpecsA As ValidationType
        ''' <summary>
        ''' Validation rule for B Specifications
        ''' </summary>
        Public Property ValidSpecsB As ValidationType
        ''' <summary>
        ''' Validation rule for C Specifications
        ''' </summary>
        Public Property ValidSpecsC As ValidationType
        ''' <summary>
        ''' Validation rule for A Limits
        ''' </summary>
        Public Property ValidLimitsA As ValidationType
        ''' <summary>
        ''' Validation rule for B Limits
        ''' </summary>
        Public Property ValidLimitsB As ValidationType
        ''' <summary>
        ''' Validation rule for C Limits
        ''' </summary>
        Public Property ValidLimitsC As ValidationType
        ''' <summary>
        ''' Validation rule for A Targets
        ''' </summary>
        Public Property ValidTargetA As ValidationType
        ''' <summary>
        ''' Validation rule for B Targets
        ''' </summary>
        Public Property ValidTargetB As ValidationType
        ''' <summary>
        ''' Validation rule for C Targets
        ''' </summary>
        Public Property ValidTargetC As ValidationType
        ''' <summary>
        ''' A Limits warning
        ''' </summary>
        Public Property WarningLimitA As String
        ''' <summary>
        ''' A Specifications warning
        ''' </summary>
        Public Property WarningSpecA As String
        ''' <summary>
        ''' A Targets warning
        ''' </summary>
        Public Property WarningTargetA As String
        ''' <summary>
        ''' B Limits warning
        ''' </summary>
        Public Property WarningLimitB As String
        ''' <summary>
        ''' B Specifications warning
        ''' </summary>
        Public Property WarningSpecB As String
        ''' <summary>
        ''' B Targets warning
        ''' </summary>
        Public Property WarningTargetB As String
        ''' <summary>
        ''' C Limits warning
        ''' </summary>
        Public Property WarningLimitC As String
        ''' <summary>
        ''' C Specifications warning
        ''' </summary>
        Public Property WarningSpecC As String
        ''' <summary>
        ''' C Targets warning
        ''' </summary>
        Public Property WarningTargetC As String
        ''' <summary>
        ''' Parameter status style config
        ''' </summary>
        <MaxLength(255)>
        Public Property StatusStyle1 As String
        ''' <summary>
        ''' Unit text
        ''' </summary>
        Public Property Unit As String Implements RnD.Common.Interfaces.IHasUnitAndFormat.Unit
        ''' <summary>
        ''' Can be measured with any method. Used only for manually entered parameters.
        ''' </summary>
        Public Property AllowAnyMethod As NullableBool
        ''' <summary>
        ''' Values already entered in SampleChecklist
        ''' </summary>
        Public Property ManuallyEntered As NullableBool
        ''' <summary>
        ''' values have been added using the interface. When deleting the last value, parameters like
        ''' Automatically assigned must not be readded.
        ''' </summary>
        Public Property ManuallyAdded As NullableBool
        ''' <summary>
        ''' Minimum number of results
        ''' </summary>
        <MaxRangeDecimal(3)>
        Public Property MinimumNrOfResults As Nullable(Of Decimal)
        ''' <summary>
        ''' Assignment date
        ''' </summary>
        Public Property AssignDate As Nullable(Of DateTimeOffset)
        ''' <summary>
        ''' Employee AD-User which assigned the parameter
        ''' </summary>
        <MaxRangeDecimal(12)>
        Public Property AssignedBy As Nullable(Of Decimal)
        ''' <summary>
        ''' Employee AD-Username which assigned the parameter cast as version
        ''' </summary>
        <UserName>
        Public Property AssignedByUsername As String
        ''' <summary>
        ''' Indicator that values have been changed and the changes have not yet been applied to the database
        ''' Only with true a handler is raised
        ''' </summary>
        <YaxDontSerialize>
        Public Property IsChanged As Boolean = False
        ''' <summary>
        ''' Format generated using PPMask 
        ''' </summary>
        Public Property Format As String Implements RnD.Common.Interfaces.IHasUnitAndFormat.Format
        ''' <summary>
        ''' Lifecycle
        ''' </summary>
        Public Property LifeCycle As Nullable(Of Decimal)
        ''' <summary>
        ''' Lifecycle version
        ''' </summary>
        <MaxRangeDecimal(12, 4)>
        Public Property LifecycleVersion As Nullable(Of Decimal) Implements Interfaces.IDTOWithLifecycle.LifecycleVersion
        ''' <summary>
        ''' Lifecycle description of Lifecccle and LifecycleVersion
        ''' </summary>
        Public Property LifeCycleDescription As String
        ''' <summary>
        ''' Count of times Parameter is reanalysed at execution
        ''' </summary>
        <MaxRangeDecimal(3)>
        Public Property Reanalysis As Nullable(Of Decimal)
        ''' <summary>
        ''' Indicator that reanalysis is allowed
        ''' </summary>
        <YaxDontSerialize>
        Public Property ReanalysisAllowed As Boolean
        ''' <summary>
        ''' Calculation method
        ''' </summary>
        Public Property CalculationMethod As CalculationMethod
        ''' <summary>
        ''' Script calculation configuration
        ''' </summary>
        <MaxLength(20)>
        Public Property CalculationFunction As String
        ''' <summary>
        ''' Log history configuration. Default value is specified by Parameter in Lims Admin.
        ''' </summary>
        <PreventCustomExport>
        Public Property LogHistory As NullableBool
        ''' <summary>
        ''' Alarming order
        ''' </summary>
        Public Property AlarmOrder As String

        ''' <summary>
        ''' Latest comment text. It alone drives HasComments; the Comment property is not consulted.
        ''' </summary>
        Public Property LastComment As String

        Public ReadOnly Property HasComments As Boolean
            Get
                ' Null and empty both count as no comments, so a LastComment of "" reports False.
                Return Not String.IsNullOrEmpty(LastComment)
            End Get
        End Property

        ''' <summary>
        ''' This record always reports itself as a Parameter to comment handling.
        ''' </summary>
        Public Property ObjectType As ObjectType
            Get
                ' Values passed to the setter are discarded, so this getter's result never
                ' changes.
                Return Global.RnD.Common.Enums.ObjectType.Parameter
            End Get
            Set(value As ObjectType)

            End Set
        End Property

        ''' <summary>
        ''' Display text is ShortDescription passed through String.Format.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0}", Me.ShortDescription)
        End Function

        <YaxDontSerialize>
        <PreventCustomExport>
        Public Property TransactionId As Long
        ''' <summary>
        ''' Position. Applies only to ListDTO
        ''' </summary>
        <YaxDontSerialize>
        Public Property Position As Integer

        ''' <summary>
        ''' Readable key for messages and logs. It shows the parameter by ShortDescription, not by
        ''' the Parameter number.
        ''' </summary>
        Public Overrides Function GetIdentifier() As String
            ' With SampleId 5, ParameterGroup 3, ParameterGroupNode 1, ShortDescription "pH" and
            ' Version 2, this gives "SC: 5 PG: 3 PGNode: 1 PA: pH PAVersion: 2." A null field
            ' leaves its label followed by nothing.
            Return String.Format("SC: {0} PG: {1} PGNode: {2} PA: {3} PAVersion: {4}.", SampleId, ParameterGroup, ParameterGroupNode, ShortDescription, Version)
        End Function

        ''' <summary>
        ''' Used for UI binding only. Not persisted.
        ''' </summary>
        Public Property StatusDescription As String
        ''' <summary>
        ''' Indicates if the parameter is available for edit
        ''' </summary>
        Public Property Active As NullableBool
        ''' <summary>
        ''' Dynamically computed Allow Modify. Computation is based on dynamic properties like
        ''' object status, user roles and permissions or currently logged user.
        ''' Used for UI binding only.
        ''' </summary>
        Public Overloads Property AllowModify() As AllowModify
            Get
                ' Reads and writes go straight to the base value, so the base and this class
                ' always see the same AllowModify.
                Return MyBase.AllowModify
            End Get
            Set(value As AllowModify)
                MyBase.AllowModify = value
            End Set
        End Property
        ''' <summary>
        ''' Lifecyle status
        ''' </summary>
        Public Property Status As Nullable(Of Decimal) Implements Interfaces.IDTOWithLifecycle.Status

        ''' <summary>
        ''' A-level bounds. Null means the bound is not set.
        ''' </summary>
        Public Property LowLimitA As Nullable(Of Double)
        Public Property HighLimitA As Nullable(Of Double)
        Public Property LowSpecA As Nullable(Of Double)
        Public Property HighSpecA As Nullable(Of Double)
        Public Property LowDeviationA As Nullable(Of Double)
        Public Property HighDeviationA As Nullable(Of Double)
        ''' <summary>
        ''' A relative flag of "1" shows the matching deviation as a percentage. Any other text,
        ''' including "0", null or "true", shows it as an absolute number. The default "0" keeps
        ''' deviations absolute until the flag is set.
        ''' </summary>
        Public Property RelativeLowDeviationA As String = "0"
        Public Property RelativeHighDeviationA As String = "0"

        ''' <summary>
        ''' Display text for LowDeviationA. The result is empty when there is no value, whatever the
        ''' flag holds.
        ''' </summary>
        Public ReadOnly Property LowDeviationADispValue() As String
            Get
                If LowDeviationA.HasValue Then
                    ' The comparison is ordinal and case-sensitive, and only the exact text "1"
                    ' selects the percentage form. The null check stops Equals from running on a
                    ' missing flag.
                    If RelativeLowDeviationA IsNot Nothing AndAlso RelativeLowDeviationA.Equals("1") Then
                        ' The percentage form formats with the current culture. With LowDeviationA
                        ' 2.5 and flag "1", it gives "2.5%" under an invariant culture, but may
                        ' give "2,5%" under a culture that uses a comma.
                        Return String.Concat(LowDeviationA.ToString(), "", "%")
                    Else
                        ' The absolute form always uses the invariant culture, so 2.5 gives "2.5"
                        ' in every locale.
                        Return Convert.ToString(LowDeviationA, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' Display text for HighDeviationA, with the same rules as LowDeviationADispValue.
        ''' </summary>
        Public ReadOnly Property HighDeviationADispValue() As String
            Get
                If HighDeviationA.HasValue Then
                    ' Only the exact text "1" selects the percentage form.
                    If RelativeHighDeviationA IsNot Nothing AndAlso RelativeHighDeviationA.Equals("1") Then
                        Return String.Concat(HighDeviationA.ToString(), "", "%")
                    Else
                        Return Convert.ToString(HighDeviationA, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' B-level bounds. Null means not set, and the relative flags follow the same
        ''' "1"-means-percent rule as level A.
        ''' </summary>
        Public Property LowLimitB As Nullable(Of Double)
        Public Property HighLimitB As Nullable(Of Double)
        Public Property LowSpecB As Nullable(Of Double)
        Public Property HighSpecB As Nullable(Of Double)
        Public Property LowDeviationB As Nullable(Of Double)
        Public Property HighDeviationB As Nullable(Of Double)
        Public Property RelativeLowDeviationB As String = "0"
        Public Property RelativeHighDeviationB As String = "0"
        ''' <summary>
        ''' Display text for LowDeviationB. It is empty when there is no value; with flag "1" it
        ''' gives "&lt;value&gt;%" in the current culture, and otherwise the invariant-culture
        ''' number.
        ''' </summary>
        Public ReadOnly Property LowDeviationBDispValue() As String
            Get
                If LowDeviationB.HasValue Then
                    If RelativeLowDeviationB IsNot Nothing AndAlso RelativeLowDeviationB.Equals("1") Then
                        Return String.Concat(LowDeviationB.ToString(), "", "%")
                    Else
                        Return Convert.ToString(LowDeviationB, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' Display text for HighDeviationB, with the same rules as LowDeviationBDispValue.
        ''' </summary>
        Public ReadOnly Property HighDeviationBDispValue() As String
            Get
                If HighDeviationB.HasValue Then
                    If RelativeHighDeviationB IsNot Nothing AndAlso RelativeHighDeviationB.Equals("1") Then
                        Return String.Concat(HighDeviationB.ToString(), "", "%")
                    Else
                        Return Convert.ToString(HighDeviationB, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' These backing fields hold the C limits. The accessors only read and write them, so the C
        ''' limits behave like the A and B limits.
        ''' </summary>
        Private _LowLimitC As Nullable(Of Double)
        Private _HighLimitC As Nullable(Of Double)

        Public Property LowLimitC As Nullable(Of Double)
            Get
                Return _LowLimitC
            End Get
            Set
                _LowLimitC = Value
            End Set
        End Property

        Public Property HighLimitC As Nullable(Of Double)
            Get
                Return _HighLimitC
            End Get
            Set
                _HighLimitC = Value
            End Set
        End Property

        ''' <summary>
        ''' C-level specifications and deviations. The relative flags default to "0", which means
        ''' absolute display.
        ''' </summary>
        Public Property LowSpecC As Nullable(Of Double)
        Public Property HighSpecC As Nullable(Of Double)
        Public Property LowDeviationC As Nullable(Of Double)
        Public Property HighDeviationC As Nullable(Of Double)
        Public Property RelativeLowDeviationC As String = "0"
        Public Property RelativeHighDeviationC As String = "0"

        ''' <summary>
        ''' Display text for LowDeviationC. It is empty when there is no value; with flag "1" it
        ''' gives "&lt;value&gt;%" in the current culture, and otherwise the invariant-culture
        ''' number.
        ''' </summary>
        Public ReadOnly Property LowDeviationCDispValue() As String
            Get
                If LowDeviationC.HasValue Then
                    If RelativeLowDeviationC IsNot Nothing AndAlso RelativeLowDeviationC.Equals("1") Then
                        Return String.Concat(LowDeviationC.ToString(), "", "%")
                    Else
                        Return Convert.ToString(LowDeviationC, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' Display text for HighDeviationC, with the same rules as LowDeviationCDispValue.
        ''' </summary>
        Public ReadOnly Property HighDeviationCDispValue() As String
            Get
                If HighDeviationC.HasValue Then
                    If RelativeHighDeviationC IsNot Nothing AndAlso RelativeHighDeviationC.Equals("1") Then
                        Return String.Concat(HighDeviationC.ToString(), "", "%")
                    Else
                        Return Convert.ToString(HighDeviationC, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' Target value per level. Null means no target is set for that level.
        ''' </summary>
        Public Property TargetA As Nullable(Of Double)
        Public Property TargetB As Nullable(Of Double)
        Public Property TargetC As Nullable(Of Double)

    End Class
End Namespace
