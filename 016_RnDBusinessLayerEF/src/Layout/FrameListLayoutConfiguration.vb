Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the frame list: the standard columns of FrameHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class FrameListLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.Belmebex.Model.FrameHeaderDTO)

        ''' <summary>
        ''' Forwards the session to the base constructor unchanged.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Fixed to FrameList; LayoutSource is a FrameHeaderDTO from the Belmebex model namespace.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.FrameList
            End Get
        End Property

        ''' <summary>
        ''' A constant True.
        ''' </summary>
        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' A constant True.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The first read builds 23 entries and stores them in mPropertyMetadata. A second read
        ''' returns that stored list without evaluating any lambda.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                If mPropertyMetadata Is Nothing Then
                    ' The frame's own lifecycle fields (LifeCycleDescription, LifecycleVersion,
                    ' LifeCycle) and the specification's (SpecificationLifeCycleDescription,
                    ' SpecificationLifeCycleVersion) are separate entries. CreatedBy and
                    ' CreatedByUsername are also both listed.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.FrameValue),
                        GetPropertyMetadata(Function() LayoutSource.Version),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.CreatedBy),
                        GetPropertyMetadata(Function() LayoutSource.CreatedByUsername),
                        GetPropertyMetadata(Function() LayoutSource.CreatedOn),
                        GetPropertyMetadata(Function() LayoutSource.SpecificationType),
                        GetPropertyMetadata(Function() LayoutSource.SpecificationTypeDescription),
                        GetPropertyMetadata(Function() LayoutSource.StatusStyle1),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycleDescription),
                        GetPropertyMetadata(Function() LayoutSource.SpecificationLifeCycleDescription),
                        GetPropertyMetadata(Function() LayoutSource.SpecificationLifeCycleVersion),
                        GetPropertyMetadata(Function() LayoutSource.FrameContext),
                        GetPropertyMetadata(Function() LayoutSource.FrameContextDescription),
                        GetPropertyMetadata(Function() LayoutSource.EffectiveFrom),
                        GetPropertyMetadata(Function() LayoutSource.EffectiveTill),
                        GetPropertyMetadata(Function() LayoutSource.Context),
                        GetPropertyMetadata(Function() LayoutSource.ImageLink),
                        GetPropertyMetadata(Function() LayoutSource.ModifyReason),
                        GetPropertyMetadata(Function() LayoutSource.LifecycleVersion),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycle),
                        GetPropertyMetadata(Function() LayoutSource.StatusDescription),
                        GetPropertyMetadata(Function() LayoutSource.Status)
                    }
                End If
                ' Returns the cached list by reference.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
