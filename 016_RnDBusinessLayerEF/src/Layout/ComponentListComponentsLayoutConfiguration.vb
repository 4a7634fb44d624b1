Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the components of a component list: the standard columns of ComponentHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class ComponentListComponentsLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.Belmebex.Model.ComponentHeaderDTO)

        ''' <summary>
        ''' Forwards the session to the base class; nothing else is set up.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Fixed key for this layout. The DTO comes from the Belmebex model namespace rather than
        ''' the Model namespace that the other layouts in this folder use.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.ComponentListComponents
            End Get
        End Property

        ''' <summary>
        ''' Constant True, with no per-row or per-session check.
        ''' </summary>
        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Constant False, regardless of session or data.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' On first read the 25 entries are created and stored in the inherited mPropertyMetadata;
        ''' every later read on the same instance returns that stored list.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                If mPropertyMetadata Is Nothing Then
                    ' Line order sets entry order, ShortDescription first and EffectiveTill 25th.
                    ' Quantity sits beside StringQuantity and AbsoluteQuantity, so each gets its
                    ' own entry. Each lambda must name an existing ComponentHeaderDTO member, so a
                    ' renamed DTO property fails the build here.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.ShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.Quantity),
                        GetPropertyMetadata(Function() LayoutSource.StringQuantity),
                        GetPropertyMetadata(Function() LayoutSource.AbsoluteQuantity),
                        GetPropertyMetadata(Function() LayoutSource.Format),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.Identifier),
                        GetPropertyMetadata(Function() LayoutSource.ParentIdentifier),
                        GetPropertyMetadata(Function() LayoutSource.LifecycleVersion),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycleDescription),
                        GetPropertyMetadata(Function() LayoutSource.Declared),
                        GetPropertyMetadata(Function() LayoutSource.SourceComponentVersion),
                        GetPropertyMetadata(Function() LayoutSource.SourceComponentShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.ReconstitutionComponentVersion),
                        GetPropertyMetadata(Function() LayoutSource.ReconstitutionComponentShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.ReconstitutionFactor),
                        GetPropertyMetadata(Function() LayoutSource.SynonymDescription),
                        GetPropertyMetadata(Function() LayoutSource.GroupName),
                        GetPropertyMetadata(Function() LayoutSource.FunctionName),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycle),
                        GetPropertyMetadata(Function() LayoutSource.Status),
                        GetPropertyMetadata(Function() LayoutSource.StatusDescription),
                        GetPropertyMetadata(Function() LayoutSource.StatusStyle1),
                        GetPropertyMetadata(Function() LayoutSource.EffectiveFrom),
                        GetPropertyMetadata(Function() LayoutSource.EffectiveTill)
                    }
                End If
                ' Returns the cached object itself; changes a caller makes to it remain for later
                ' reads.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
