Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the parameter list: the standard columns of ParameterHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class ParameterListLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.Model.ParameterHeaderDTO)

        ''' <summary>
        ''' The session is handed to the base constructor unchanged, and this class stores nothing
        ''' else.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' This is the single layout type this configuration reports, and the value does not depend
        ''' on the session.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.ParameterList
            End Get
        End Property

        ''' <summary>
        ''' This is a constant True, so parameter list layouts are always reported as editable.
        ''' </summary>
        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' This is a constant True, as in the material and parameter group list configurations.
        ''' Only the method reanalysis configuration returns False.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' This is the longest of these four lists, and it is built lazily and kept for the
        ''' lifetime of the instance.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                ' The list is built only while mPropertyMetadata is Nothing, so the seventy-two
                ' lambdas below are turned into metadata once rather than on every read.
                If mPropertyMetadata Is Nothing Then
                    ' There are seventy-two entries, in the order written here. ExecutionEndDate
                    ' comes before ExecutionStartDate, which reverses the order used by the
                    ' parameter group and method reanalysis lists. The three warning sets, A, B
                    ' and C, each list Limit, Spec and Target. After Status, each of the letters
                    ' A, B and C has eight entries in the same order: LowLimit, HighLimit,
                    ' LowSpec, HighSpec, LowDeviation, HighDeviation, RelativeLowDeviation and
                    ' RelativeHighDeviation. TargetA, TargetB and TargetC close the list. A new
                    ' letter block should follow the same eight-entry pattern to keep the groups
                    ' aligned.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.ParameterGroup),
                        GetPropertyMetadata(Function() LayoutSource.ParameterGroupNode),
                        GetPropertyMetadata(Function() LayoutSource.Parameter),
                        GetPropertyMetadata(Function() LayoutSource.Version),
                        GetPropertyMetadata(Function() LayoutSource.ParameterNode),
                        GetPropertyMetadata(Function() LayoutSource.ShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.ParameterGroupShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.Comment),
                        GetPropertyMetadata(Function() LayoutSource.Executor),
                        GetPropertyMetadata(Function() LayoutSource.PlannedExecutor),
                        GetPropertyMetadata(Function() LayoutSource.ExecutorUsername),
                        GetPropertyMetadata(Function() LayoutSource.PlannedExecutorUsername),
                        GetPropertyMetadata(Function() LayoutSource.ExecutionEndDate),
                        GetPropertyMetadata(Function() LayoutSource.ExecutionStartDate),
                        GetPropertyMetadata(Function() LayoutSource.ValueF),
                        GetPropertyMetadata(Function() LayoutSource.ValueS),
                        GetPropertyMetadata(Function() LayoutSource.WarningLimitA),
                        GetPropertyMetadata(Function() LayoutSource.WarningSpecA),
                        GetPropertyMetadata(Function() LayoutSource.WarningTargetA),
                        GetPropertyMetadata(Function() LayoutSource.WarningLimitB),
                        GetPropertyMetadata(Function() LayoutSource.WarningSpecB),
                        GetPropertyMetadata(Function() LayoutSource.WarningTargetB),
                        GetPropertyMetadata(Function() LayoutSource.WarningLimitC),
                        GetPropertyMetadata(Function() LayoutSource.WarningSpecC),
                        GetPropertyMetadata(Function() LayoutSource.WarningTargetC),
                        GetPropertyMetadata(Function() LayoutSource.StatusStyle1),
                        GetPropertyMetadata(Function() LayoutSource.Unit),
                        GetPropertyMetadata(Function() LayoutSource.MinimumNrOfResults),
                        GetPropertyMetadata(Function() LayoutSource.AssignDate),
                        GetPropertyMetadata(Function() LayoutSource.AssignedBy),
                        GetPropertyMetadata(Function() LayoutSource.AssignedByUsername),
                        GetPropertyMetadata(Function() LayoutSource.IsChanged),
                        GetPropertyMetadata(Function() LayoutSource.Format),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycle),
                        GetPropertyMetadata(Function() LayoutSource.LifecycleVersion),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycleDescription),
                        GetPropertyMetadata(Function() LayoutSource.Reanalysis),
                        GetPropertyMetadata(Function() LayoutSource.ReanalysisAllowed),
                        GetPropertyMetadata(Function() LayoutSource.CalculationFunction),
                        GetPropertyMetadata(Function() LayoutSource.AlarmOrder),
                        GetPropertyMetadata(Function() LayoutSource.LastComment),
                        GetPropertyMetadata(Function() LayoutSource.Position),
                        GetPropertyMetadata(Function() LayoutSource.StatusDescription),
                        GetPropertyMetadata(Function() LayoutSource.Status),
                        GetPropertyMetadata(Function() LayoutSource.LowLimitA),
                        GetPropertyMetadata(Function() LayoutSource.HighLimitA),
                        GetPropertyMetadata(Function() LayoutSource.LowSpecA),
                        GetPropertyMetadata(Function() LayoutSource.HighSpecA),
                        GetPropertyMetadata(Function() LayoutSource.LowDeviationA),
                        GetPropertyMetadata(Function() LayoutSource.HighDeviationA),
                        GetPropertyMetadata(Function() LayoutSource.RelativeLowDeviationA),
                        GetPropertyMetadata(Function() LayoutSource.RelativeHighDeviationA),
                        GetPropertyMetadata(Function() LayoutSource.LowLimitB),
                        GetPropertyMetadata(Function() LayoutSource.HighLimitB),
                        GetPropertyMetadata(Function() LayoutSource.LowSpecB),
                        GetPropertyMetadata(Function() LayoutSource.HighSpecB),
                        GetPropertyMetadata(Function() LayoutSource.LowDeviationB),
                        GetPropertyMetadata(Function() LayoutSource.HighDeviationB),
                        GetPropertyMetadata(Function() LayoutSource.RelativeLowDeviationB),
                        GetPropertyMetadata(Function() LayoutSource.RelativeHighDeviationB),
                        GetPropertyMetadata(Function() LayoutSource.LowLimitC),
                        GetPropertyMetadata(Function() LayoutSource.HighLimitC),
                        GetPropertyMetadata(Function() LayoutSource.LowSpecC),
                        GetPropertyMetadata(Function() LayoutSource.HighSpecC),
                        GetPropertyMetadata(Function() LayoutSource.LowDeviationC),
                        GetPropertyMetadata(Function() LayoutSource.HighDeviationC),
                        GetPropertyMetadata(Function() LayoutSource.RelativeLowDeviationC),
                        GetPropertyMetadata(Function() LayoutSource.RelativeHighDeviationC),
                        GetPropertyMetadata(Function() LayoutSource.TargetA),
                        GetPropertyMetadata(Function() LayoutSource.TargetB),
                        GetPropertyMetadata(Function() LayoutSource.TargetC)
                    }
                End If
                ' The cached list is returned by reference rather than copied, so a caller that
                ' adds, removes or reorders entries changes the metadata that every later read on
                ' this instance returns.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
