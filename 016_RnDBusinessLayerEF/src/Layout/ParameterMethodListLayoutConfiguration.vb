Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the methods of the parameter list: the standard columns of MethodHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class ParameterMethodListLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.Model.MethodHeaderDTO)

        ''' <summary>
        ''' Hands the session straight to the GenericLayoutConfiguration base. This class stores
        ''' nothing of its own; everything else it adds is either a constant or the column list
        ''' built below.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Each layout class in this folder returns its own constant here. This one returns
        ''' ParameterMethodList for the MethodHeaderDTO columns listed below.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.ParameterMethodList
            End Get
        End Property

        ''' <summary>
        ''' Constant True, like the reanalysis and plate layouts and unlike the two pivot table
        ''' headers, which return False.
        ''' </summary>
        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Constant True. Among these layout classes, only this one and the plate list report a
        ''' default sort.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The list is built on first read and kept in mPropertyMetadata. This class does not
        ''' declare that field, so the inherited field is what holds the cached list.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                ' Only the first read builds the list. Once the field is set, later reads skip the
                ' forty GetPropertyMetadata calls and return the same list instance, so any change
                ' a caller makes to that list is seen by every later read on this object.
                If mPropertyMetadata Is Nothing Then
                    ' Each entry passes a lambda that reads one LayoutSource member, so renaming
                    ' or removing a member on MethodHeaderDTO breaks the build here rather than
                    ' failing at run time. The collection initializer completes all forty Adds
                    ' before the assignment, so if any GetPropertyMetadata call throws, the field
                    ' stays Nothing and the next read starts over. The list keeps insertion order,
                    ' from ParameterGroup first to Status last.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.ParameterGroup),
                        GetPropertyMetadata(Function() LayoutSource.ParameterGroupNode),
                        GetPropertyMetadata(Function() LayoutSource.Parameter),
                        GetPropertyMetadata(Function() LayoutSource.ParameterNode),
                        GetPropertyMetadata(Function() LayoutSource.MethodNode),
                        GetPropertyMetadata(Function() LayoutSource.ShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.Reanalysis),
                        GetPropertyMetadata(Function() LayoutSource.ReanalysisAllowed),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.ExecutionStartDate),
                        GetPropertyMetadata(Function() LayoutSource.ExecutionEndDate),
                        GetPropertyMetadata(Function() LayoutSource.StatusStyle1),
                        GetPropertyMetadata(Function() LayoutSource.Unit),
                        GetPropertyMetadata(Function() LayoutSource.Format),
                        GetPropertyMetadata(Function() LayoutSource.ValueF),
                        GetPropertyMetadata(Function() LayoutSource.ValueS),
                        GetPropertyMetadata(Function() LayoutSource.Version),
                        GetPropertyMetadata(Function() LayoutSource.Equipment),
                        GetPropertyMetadata(Function() LayoutSource.EquipmentVersion),
                        GetPropertyMetadata(Function() LayoutSource.EquipmentShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.EquipmentDescription),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycle),
                        GetPropertyMetadata(Function() LayoutSource.LifecycleVersion),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycleDescription),
                        GetPropertyMetadata(Function() LayoutSource.IsMethodCellsGenerated),
                        GetPropertyMetadata(Function() LayoutSource.Completed),
                        GetPropertyMetadata(Function() LayoutSource.SampleShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.Comment),
                        GetPropertyMetadata(Function() LayoutSource.AssignDate),
                        GetPropertyMetadata(Function() LayoutSource.AssignedBy),
                        GetPropertyMetadata(Function() LayoutSource.AssignedByUsername),
                        GetPropertyMetadata(Function() LayoutSource.Executor),
                        GetPropertyMetadata(Function() LayoutSource.PlannedExecutor),
                        GetPropertyMetadata(Function() LayoutSource.ExecutorUsername),
                        GetPropertyMetadata(Function() LayoutSource.PlannedExecutorUsername),
                        GetPropertyMetadata(Function() LayoutSource.MtEffectiveDateTime),
                        GetPropertyMetadata(Function() LayoutSource.LastComment),
                        GetPropertyMetadata(Function() LayoutSource.IsCreatedAfterFixRendering),
                        GetPropertyMetadata(Function() LayoutSource.StatusDescription),
                        GetPropertyMetadata(Function() LayoutSource.Status)
                    }
                End If
                ' Returns the cached reference, not a copy. It cannot be Nothing here, because
                ' reaching this line means the branch above either found the list or just assigned
                ' it.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
