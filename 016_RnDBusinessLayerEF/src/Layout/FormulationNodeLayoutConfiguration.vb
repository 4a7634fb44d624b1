Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of a formulation node: the standard columns of FormulationComponentHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class FormulationNodeLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.FWB.Model.FormulationComponentHeaderDTO)

        ''' <summary>
        ''' Passes the session on unchanged.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Fixed to FormulationNode, for FormulationComponentHeaderDTO from the FWB model
        ''' namespace.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.FormulationNode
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
        ''' The only configuration in this folder that returns False here; every other one returns
        ''' True.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Built on the first read with 10 entries and returned from mPropertyMetadata afterwards.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                If mPropertyMetadata Is Nothing Then
                    ' Identifier and ParentIdentifier are both columns, as are InfoCard,
                    ' InfoCardNode and InfoFieldNode, in the order written.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.ShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.Identifier),
                        GetPropertyMetadata(Function() LayoutSource.ParentIdentifier),
                        GetPropertyMetadata(Function() LayoutSource.Format),
                        GetPropertyMetadata(Function() LayoutSource.Declared),
                        GetPropertyMetadata(Function() LayoutSource.InfoCard),
                        GetPropertyMetadata(Function() LayoutSource.InfoCardNode),
                        GetPropertyMetadata(Function() LayoutSource.InfoFieldNode),
                        GetPropertyMetadata(Function() LayoutSource.AddedByUser)
                    }
                End If
                ' The stored list instance is returned, not a copy.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
