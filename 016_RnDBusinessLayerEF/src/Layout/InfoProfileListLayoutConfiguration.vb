Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the info profile list: the standard columns of InfoProfileHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class InfoProfileListLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.InfoProfileHeaderDTO)

        ''' <summary>
        ''' Passes the session straight to the base class.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Fixed to InfoProfileList, for InfoProfileHeaderDTO taken directly from the Interfaces
        ''' namespace.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.InfoProfileList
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
        ''' Lazily created with 18 entries on the first read and then reused, so GetPropertyMetadata
        ''' is not called again for this instance.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                If mPropertyMetadata Is Nothing Then
                    ' WinSizeX and WinSizeY are two separate entries. StepStatus,
                    ' StatusDescription and Status close the list in that order.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.EffectiveFrom),
                        GetPropertyMetadata(Function() LayoutSource.EffectiveTill),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.WinSizeX),
                        GetPropertyMetadata(Function() LayoutSource.WinSizeY),
                        GetPropertyMetadata(Function() LayoutSource.InfoProfileClass),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycle),
                        GetPropertyMetadata(Function() LayoutSource.LifecycleVersion),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycleDescription),
                        GetPropertyMetadata(Function() LayoutSource.StatusStyle1),
                        GetPropertyMetadata(Function() LayoutSource.ShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.IsCreatedAfterFixRendering),
                        GetPropertyMetadata(Function() LayoutSource.ImageLink),
                        GetPropertyMetadata(Function() LayoutSource.LastComment),
                        GetPropertyMetadata(Function() LayoutSource.DisplayTitle),
                        GetPropertyMetadata(Function() LayoutSource.StepStatus),
                        GetPropertyMetadata(Function() LayoutSource.StatusDescription),
                        GetPropertyMetadata(Function() LayoutSource.Status)
                    }
                End If
                ' The same stored list is returned to every caller.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
