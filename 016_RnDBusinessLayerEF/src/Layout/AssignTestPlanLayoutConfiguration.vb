Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the test plan assignment: the standard columns of TestPlanItemDTO, in its declaration order.
    ''' </summary>
    Public Class AssignTestPlanLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.Model.TestPlanItemDTO)

        ''' <summary>
        ''' Takes the session for the RnD connection and hands it straight to the base class; this
        ''' class keeps no state of its own apart from the inherited cache that PropertyMetadata
        ''' fills.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Fixed key for this layout, the same for every instance; callers that hold the object
        ''' only as its base type read this override to tell it apart from the other layout classes.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.AssignTestPlan
            End Get
        End Property

        ''' <summary>
        ''' Constant True, independent of the session and of any row.
        ''' </summary>
        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Constant False, unlike the attribute list layout, which reports True for the same flag.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Built lazily and cached in the inherited field mPropertyMetadata, so each instance
        ''' assembles the list once and every later read returns that same List object; a caller
        ''' that edits the returned list changes what later readers see.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                If mPropertyMetadata Is Nothing Then
                    ' 21 entries, kept in the order written, with ShortDescription first and
                    ' IsConfigChild last; each lambda only names a TestPlanItemDTO property
                    ' through LayoutSource, so renaming or removing that property breaks the build
                    ' here rather than at run time.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.ShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.Version),
                        GetPropertyMetadata(Function() LayoutSource.HasChildren),
                        GetPropertyMetadata(Function() LayoutSource.IsDefinition),
                        GetPropertyMetadata(Function() LayoutSource.ParameterProfileSeq),
                        GetPropertyMetadata(Function() LayoutSource.ParameterGroupNode),
                        GetPropertyMetadata(Function() LayoutSource.Context),
                        GetPropertyMetadata(Function() LayoutSource.ContextDescription),
                        GetPropertyMetadata(Function() LayoutSource.ContextKey1),
                        GetPropertyMetadata(Function() LayoutSource.ContextKey2),
                        GetPropertyMetadata(Function() LayoutSource.ContextKey3),
                        GetPropertyMetadata(Function() LayoutSource.ContextKey4),
                        GetPropertyMetadata(Function() LayoutSource.ContextKey5),
                        GetPropertyMetadata(Function() LayoutSource.ParameterDefinitionSeq),
                        GetPropertyMetadata(Function() LayoutSource.ParameterDefinitionPosition),
                        GetPropertyMetadata(Function() LayoutSource.ParameterNode),
                        GetPropertyMetadata(Function() LayoutSource.MethodDefinitionSeq),
                        GetPropertyMetadata(Function() LayoutSource.MethodNode),
                        GetPropertyMetadata(Function() LayoutSource.Loaded),
                        GetPropertyMetadata(Function() LayoutSource.IsConfigChild)
                    }
                End If
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
