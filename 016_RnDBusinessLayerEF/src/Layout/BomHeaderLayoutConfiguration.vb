Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the bill of material header: the standard columns of BillOfMaterialHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class BomHeaderLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.Model.BillOfMaterialHeaderDTO)

        ''' <summary>
        ''' Forwards the session to the base class; the class adds no fields, and its behaviour
        ''' comes from the overrides below together with the base class.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Returns the BomHeader key, fixed for every instance and independent of the session.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.BomHeader
            End Get
        End Property

        ''' <summary>
        ''' Constant True, whatever the session holds.
        ''' </summary>
        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Constant False; the bill of material item list layout, by contrast, reports True.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Lazily created: the first read fills the inherited mPropertyMetadata with 25 entries,
        ''' and every further read on the same instance returns that list without rebuilding it.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                If mPropertyMetadata Is Nothing Then
                    ' Each numeric quantity or factor is listed next to its String counterpart
                    ' (BaseQuantity then StringBaseQuantity, ConversionFactor then
                    ' StringConversionFactor, and so on), so both forms get their own entry. Entry
                    ' order follows the lines as written, MaterialValue first and Format 25th, and
                    ' each lambda is compile-checked against BillOfMaterialHeaderDTO.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.MaterialValue),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.LocationDescription),
                        GetPropertyMetadata(Function() LayoutSource.BomUsageDescription),
                        GetPropertyMetadata(Function() LayoutSource.BaseQuantity),
                        GetPropertyMetadata(Function() LayoutSource.StringBaseQuantity),
                        GetPropertyMetadata(Function() LayoutSource.Unit),
                        GetPropertyMetadata(Function() LayoutSource.ConversionFactor),
                        GetPropertyMetadata(Function() LayoutSource.StringConversionFactor),
                        GetPropertyMetadata(Function() LayoutSource.ToUnit),
                        GetPropertyMetadata(Function() LayoutSource.CalculationFlag),
                        GetPropertyMetadata(Function() LayoutSource.MinQuantity),
                        GetPropertyMetadata(Function() LayoutSource.StringMinQuantity),
                        GetPropertyMetadata(Function() LayoutSource.MaxQuantity),
                        GetPropertyMetadata(Function() LayoutSource.StringMaxQuantity),
                        GetPropertyMetadata(Function() LayoutSource.PlannedEffectiveDate),
                        GetPropertyMetadata(Function() LayoutSource.ConversionQuantity),
                        GetPropertyMetadata(Function() LayoutSource.StringConversionQuantity),
                        GetPropertyMetadata(Function() LayoutSource.DefaultLayout),
                        GetPropertyMetadata(Function() LayoutSource.DefaultLayoutVersion),
                        GetPropertyMetadata(Function() LayoutSource.EnableEditing),
                        GetPropertyMetadata(Function() LayoutSource.AllowPlantInitialization),
                        GetPropertyMetadata(Function() LayoutSource.InitialPlant),
                        GetPropertyMetadata(Function() LayoutSource.GridHeight),
                        GetPropertyMetadata(Function() LayoutSource.Format)
                    }
                End If
                ' The returned object is the cached list itself, so edits by a caller carry over
                ' to later reads on this instance.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
