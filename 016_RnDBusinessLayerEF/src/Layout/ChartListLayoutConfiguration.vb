Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the chart list: the standard columns of ChartHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class ChartListLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.Model.ChartHeaderDTO)

        ''' <summary>
        ''' Forwards the session to the base class; no other setup happens here, and all column data
        ''' comes from the list in PropertyMetadata.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Fixed ChartList key; the chart statistics layout is built on the same ChartHeaderDTO but
        ''' returns a different key.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.ChartList
            End Get
        End Property

        ''' <summary>
        ''' Constant True; the chart statistics layout over the same DTO returns False instead.
        ''' </summary>
        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Constant True; the statistics layout returns False here as well.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The first read assembles 48 entries into the inherited mPropertyMetadata, and every
        ''' later read on the same instance skips the build and returns that cached list. Because
        ''' the list lives on the instance, two ChartListLayoutConfiguration objects each build
        ''' their own.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                ' A field that is already non-Nothing is returned as is, so whatever was stored
                ' first is kept.
                If mPropertyMetadata Is Nothing Then
                    ' Entry order is line order: ShortDescription is 1, the five ContextKey
                    ' entries are 4 to 8, ValidSqcRule1 to ValidSqcRule7 are 29 to 35, and Status
                    ' is 48. The list is written out in full here and again in the statistics
                    ' layout, so adding a ChartHeaderDTO column to one does not add it to the
                    ' other. Each lambda is checked by the compiler against ChartHeaderDTO.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.ShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.ChartTypeVersion),
                        GetPropertyMetadata(Function() LayoutSource.Context),
                        GetPropertyMetadata(Function() LayoutSource.ContextKey1),
                        GetPropertyMetadata(Function() LayoutSource.ContextKey2),
                        GetPropertyMetadata(Function() LayoutSource.ContextKey3),
                        GetPropertyMetadata(Function() LayoutSource.ContextKey4),
                        GetPropertyMetadata(Function() LayoutSource.ContextKey5),
                        GetPropertyMetadata(Function() LayoutSource.ObjectShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.ChartTitle),
                        GetPropertyMetadata(Function() LayoutSource.XAxisTitle),
                        GetPropertyMetadata(Function() LayoutSource.YAxisTitle),
                        GetPropertyMetadata(Function() LayoutSource.YAxisUnit),
                        GetPropertyMetadata(Function() LayoutSource.CreationDate),
                        GetPropertyMetadata(Function() LayoutSource.DatapointCount),
                        GetPropertyMetadata(Function() LayoutSource.DatapointUnit),
                        GetPropertyMetadata(Function() LayoutSource.XrMeasurements),
                        GetPropertyMetadata(Function() LayoutSource.XrMaxCharts),
                        GetPropertyMetadata(Function() LayoutSource.SqcAverage),
                        GetPropertyMetadata(Function() LayoutSource.SqcStandardDeviation),
                        GetPropertyMetadata(Function() LayoutSource.SqcAverageRange),
                        GetPropertyMetadata(Function() LayoutSource.SqcStandardDeviationRange),
                        GetPropertyMetadata(Function() LayoutSource.ExecutionStartDate),
                        GetPropertyMetadata(Function() LayoutSource.ExecutionEndDate),
                        GetPropertyMetadata(Function() LayoutSource.AssignmentCustomFunction),
                        GetPropertyMetadata(Function() LayoutSource.ValidationCustomFunction),
                        GetPropertyMetadata(Function() LayoutSource.VisualizationCustomFunction),
                        GetPropertyMetadata(Function() LayoutSource.ValidSqcRule1),
                        GetPropertyMetadata(Function() LayoutSource.ValidSqcRule2),
                        GetPropertyMetadata(Function() LayoutSource.ValidSqcRule3),
                        GetPropertyMetadata(Function() LayoutSource.ValidSqcRule4),
                        GetPropertyMetadata(Function() LayoutSource.ValidSqcRule5),
                        GetPropertyMetadata(Function() LayoutSource.ValidSqcRule6),
                        GetPropertyMetadata(Function() LayoutSource.ValidSqcRule7),
                        GetPropertyMetadata(Function() LayoutSource.XrSerieSequence),
                        GetPropertyMetadata(Function() LayoutSource.LastComment),
                        GetPropertyMetadata(Function() LayoutSource.ChartClass),
                        GetPropertyMetadata(Function() LayoutSource.Comment),
                        GetPropertyMetadata(Function() LayoutSource.LifecycleVersion),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycleDescription),
                        GetPropertyMetadata(Function() LayoutSource.ModifyReason),
                        GetPropertyMetadata(Function() LayoutSource.StatusStyle1),
                        GetPropertyMetadata(Function() LayoutSource.SqcMin),
                        GetPropertyMetadata(Function() LayoutSource.SqcMax),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycle),
                        GetPropertyMetadata(Function() LayoutSource.StatusDescription),
                        GetPropertyMetadata(Function() LayoutSource.Status)
                    }
                End If
                ' Returns the cached list itself; changes a caller makes remain visible to later
                ' reads of this instance.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
