Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the bill of material item list: the standard columns of BillOfMaterialItemHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class BomItemListLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.Model.BillOfMaterialItemHeaderDTO)

        ''' <summary>
        ''' Hands the session to the base constructor unchanged; no other setup happens.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Fixed key for the bill of material item list.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.BomItemList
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
        ''' Constant True, unlike the bill of material header layout, which reports False.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Built on first read and cached in the inherited mPropertyMetadata; later reads return
        ''' the same five-entry list.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                If mPropertyMetadata Is Nothing Then
                    ' Only five DTO properties are listed, Location first and IsNewEntity last;
                    ' each lambda must name an existing BillOfMaterialItemHeaderDTO member or the
                    ' build fails.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.Location),
                        GetPropertyMetadata(Function() LayoutSource.InfoCardNodeNumber),
                        GetPropertyMetadata(Function() LayoutSource.InfoFieldNodeNumber),
                        GetPropertyMetadata(Function() LayoutSource.Notes),
                        GetPropertyMetadata(Function() LayoutSource.IsNewEntity)
                    }
                End If
                ' Hands back the cached instance, not a copy.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
