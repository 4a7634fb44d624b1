Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the formulation list: the standard columns of FormulationMaterialHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class FormulationListLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialHeaderDTO)

        ''' <summary>
        ''' Only passes the session to the base class; no other state is set up.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Fixed to FormulationList, for a FormulationMaterialHeaderDTO from the FWB model
        ''' namespace.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.FormulationList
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
        ''' A constant True; the node configuration for formulations differs here.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Lazily built. Seventeen GetPropertyMetadata calls run on the first read, and the result
        ''' is reused for the life of the instance unless the field is cleared.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                If mPropertyMetadata Is Nothing Then
                    ' Quantity, RescaledQuantity, RelativeQuantity and RolledupQuantity are four
                    ' distinct properties, each listed once, with Unit after them. The solver
                    ' bounds precede them, giving 17 entries in written order.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.Request),
                        GetPropertyMetadata(Function() LayoutSource.Level),
                        GetPropertyMetadata(Function() LayoutSource.Specification),
                        GetPropertyMetadata(Function() LayoutSource.SpecificationVersion),
                        GetPropertyMetadata(Function() LayoutSource.SpecificationStatus),
                        GetPropertyMetadata(Function() LayoutSource.SpecificationStatusColor),
                        GetPropertyMetadata(Function() LayoutSource.MaterialValue),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.MinQuantityForSolver),
                        GetPropertyMetadata(Function() LayoutSource.MaxQuantityForSolver),
                        GetPropertyMetadata(Function() LayoutSource.Quantity),
                        GetPropertyMetadata(Function() LayoutSource.RescaledQuantity),
                        GetPropertyMetadata(Function() LayoutSource.RelativeQuantity),
                        GetPropertyMetadata(Function() LayoutSource.RolledupQuantity),
                        GetPropertyMetadata(Function() LayoutSource.Unit),
                        GetPropertyMetadata(Function() LayoutSource.AddedByUser),
                        GetPropertyMetadata(Function() LayoutSource.RefreshedByUser)
                    }
                End If
                ' Callers share this one list.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
