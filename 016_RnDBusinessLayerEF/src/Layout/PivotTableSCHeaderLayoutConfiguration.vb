Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the sample header of a pivot table: the standard columns of SampleHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class PivotTableSCHeaderLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.Model.SampleHeaderDTO)

        ''' <summary>
        ''' Gives the session to the GenericLayoutConfiguration base. This class adds only constant
        ''' flags and the cached column list.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                ' PivotTableSCHeader identifies the sample-header side of the pivot table, paired
                ' with PivotTableRQHeader for the request header.
                Return Global.RnD.Common.Enums.LayoutType.PivotTableSCHeader
            End Get
        End Property

        ''' <summary>
        ''' Constant False, like the request-header pivot layout.
        ''' </summary>
        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Constant False; this layout reports no default sort.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Built once into the inherited mPropertyMetadata field, then reused for every later read
        ''' on this instance.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                ' Only the first read runs the thirty-seven GetPropertyMetadata calls. After that
                ' the same list object is returned, so changes made by a caller are kept for
                ' subsequent reads.
                If mPropertyMetadata Is Nothing Then
                    ' Each lambda reads a SampleHeaderDTO member through LayoutSource, which the
                    ' compiler checks by name. Unlike the request-header list, this one starts
                    ' with CodeMask and then Description, with no ShortDescription entry. It lists
                    ' SampleContext and SampleContextDescription next to Study. It places
                    ' StatusDescription before Status and ends with HasDocumentsInInfofield. If
                    ' any entry throws, the completed initializer is never assigned, so the field
                    ' stays Nothing and the next read retries the whole list.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.CodeMask),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.CreationDate),
                        GetPropertyMetadata(Function() LayoutSource.HasAssignableSample),
                        GetPropertyMetadata(Function() LayoutSource.HasChildSamples),
                        GetPropertyMetadata(Function() LayoutSource.StatusStyle1),
                        GetPropertyMetadata(Function() LayoutSource.TemplateShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.TemplateVersion),
                        GetPropertyMetadata(Function() LayoutSource.ShelfLifeValue),
                        GetPropertyMetadata(Function() LayoutSource.ShelfLifeUnit),
                        GetPropertyMetadata(Function() LayoutSource.SamplingDate),
                        GetPropertyMetadata(Function() LayoutSource.CreatedBy),
                        GetPropertyMetadata(Function() LayoutSource.CreatedByUsername),
                        GetPropertyMetadata(Function() LayoutSource.ExecutionStartDate),
                        GetPropertyMetadata(Function() LayoutSource.ExecutionEndDate),
                        GetPropertyMetadata(Function() LayoutSource.Priority),
                        GetPropertyMetadata(Function() LayoutSource.LabelFormat),
                        GetPropertyMetadata(Function() LayoutSource.DescriptionDocument),
                        GetPropertyMetadata(Function() LayoutSource.DescriptionDocumentVersion),
                        GetPropertyMetadata(Function() LayoutSource.SampleClass),
                        GetPropertyMetadata(Function() LayoutSource.Date1),
                        GetPropertyMetadata(Function() LayoutSource.Date2),
                        GetPropertyMetadata(Function() LayoutSource.Date3),
                        GetPropertyMetadata(Function() LayoutSource.Date4),
                        GetPropertyMetadata(Function() LayoutSource.Date5),
                        GetPropertyMetadata(Function() LayoutSource.Comment),
                        GetPropertyMetadata(Function() LayoutSource.LastComment),
                        GetPropertyMetadata(Function() LayoutSource.ModifyReason),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycleDescription),
                        GetPropertyMetadata(Function() LayoutSource.LifecycleVersion),
                        GetPropertyMetadata(Function() LayoutSource.Study),
                        GetPropertyMetadata(Function() LayoutSource.SampleContext),
                        GetPropertyMetadata(Function() LayoutSource.SampleContextDescription),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycle),
                        GetPropertyMetadata(Function() LayoutSource.StatusDescription),
                        GetPropertyMetadata(Function() LayoutSource.Status),
                        GetPropertyMetadata(Function() LayoutSource.HasDocumentsInInfofield)
                    }
                End If
                ' Hands back the cached list itself, which the branch above guarantees is set.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
