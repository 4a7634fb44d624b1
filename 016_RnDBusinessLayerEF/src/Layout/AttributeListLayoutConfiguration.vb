Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the attribute list: the standard columns of AttributeDTO, in its declaration order.
    ''' </summary>
    Public Class AttributeListLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO)

        ''' <summary>
        ''' Passes the session unchanged to the base constructor; nothing else is initialised here,
        ''' and all column data comes from PropertyMetadata.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Fixed key identifying this layout when the object is handled through its base type; it
        ''' does not vary by instance or session.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.AttributeList
            End Get
        End Property

        ''' <summary>
        ''' Constant True; no check of session or data is made before reporting it.
        ''' </summary>
        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Constant True, unlike the test plan assignment layout, which reports False for the same
        ''' flag.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The first read builds the list and stores it in the inherited mPropertyMetadata; later
        ''' reads skip the build and return the stored list, so the 31 entries are created once per
        ''' instance.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                ' Any non-Nothing value already in the field wins, so if the field was set before
                ' this read the list below is never built.
                If mPropertyMetadata Is Nothing Then
                    ' Order here is the order of the resulting list: ParentVersion is entry 1,
                    ' StatusStyle1 entry 16 and ParentNode entry 31. Each lambda names an
                    ' AttributeDTO property through LayoutSource and is checked by the compiler,
                    ' so a removed or renamed DTO property stops the build.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.ParentVersion),
                        GetPropertyMetadata(Function() LayoutSource.SecondaryParentVersion),
                        GetPropertyMetadata(Function() LayoutSource.Value),
                        GetPropertyMetadata(Function() LayoutSource.OriginalValue),
                        GetPropertyMetadata(Function() LayoutSource.SecondaryParentSequence),
                        GetPropertyMetadata(Function() LayoutSource.ParameterGroup),
                        GetPropertyMetadata(Function() LayoutSource.ParameterGroupNode),
                        GetPropertyMetadata(Function() LayoutSource.Parameter),
                        GetPropertyMetadata(Function() LayoutSource.ParameterNode),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.ShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.IsStoredInDb),
                        GetPropertyMetadata(Function() LayoutSource.RunMode),
                        GetPropertyMetadata(Function() LayoutSource.Service),
                        GetPropertyMetadata(Function() LayoutSource.CfValue),
                        GetPropertyMetadata(Function() LayoutSource.StatusStyle1),
                        GetPropertyMetadata(Function() LayoutSource.DefaultValue),
                        GetPropertyMetadata(Function() LayoutSource.EffectiveFrom),
                        GetPropertyMetadata(Function() LayoutSource.EffectiveTill),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycle),
                        GetPropertyMetadata(Function() LayoutSource.LifecycleVersion),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycleDescription),
                        GetPropertyMetadata(Function() LayoutSource.Unit),
                        GetPropertyMetadata(Function() LayoutSource.Format),
                        GetPropertyMetadata(Function() LayoutSource.LookUpPtr),
                        GetPropertyMetadata(Function() LayoutSource.SqlValue),
                        GetPropertyMetadata(Function() LayoutSource.Comment),
                        GetPropertyMetadata(Function() LayoutSource.LastComment),
                        GetPropertyMetadata(Function() LayoutSource.Status),
                        GetPropertyMetadata(Function() LayoutSource.StatusDescription),
                        GetPropertyMetadata(Function() LayoutSource.ParentNode)
                    }
                End If
                ' Returns the cached instance itself, not a copy, so changes made by a caller
                ' persist for this configuration object and show up in every later read.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
