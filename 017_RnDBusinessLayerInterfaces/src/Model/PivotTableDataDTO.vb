' Shapes pivot-table grid data with no logic of its own: the outer class closes the generic grid
' base over its nested CellDto and RowDto, rows carry CellDto cells, and each cell can carry a
' list of SpecDto entries.
Namespace Model
    Public Class PivotTableDataDTO
        Inherits RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid.RnDSuiteGridDataBaseDTO(Of PivotTableDataDTO.CellDto, PivotTableDataDTO.RowDto)

        ''' <summary>
        ''' The base is closed over CellDto, so a row's cells are typed as this file's CellDto.
        ''' </summary>
        Public Class RowDto
            Inherits RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid.RnDSuiteGridDataRowBaseDTO(Of CellDto)
            Public Property ParameterGroupDescription As String
            Public Property ParameterGroupId As Decimal
            Public Property ParameterDescription As String
            Public Property ParameterId As Decimal
            Public Property Format As String
        End Class
        Public Class CellDto
            Inherits RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid.RnDSuiteGridDataCellBaseDTO

            ''' <summary>
            ''' Ids and nodes are nullable, so Nothing marks an absent value rather than zero.
            ''' </summary>
            Public Property SampleId As Decimal?
            Public Property ParameterGroupNode As Decimal?
            Public Property ParameterNode As Decimal?
            Public Property NumericValue As Double?
            Public Property Style As String
            ''' <summary>
            ''' Has no initializer, so Specs is Nothing until assigned; check it before enumerating.
            ''' </summary>
            Public Property Specs As List(Of PivotTableDataDTO.SpecDto)
            Public Property Unit As String
            Public Property Format As String
            Public Property HasAttributes As Boolean
            Public Property StatusID As Decimal?
            Public Property LifeCycleID As Decimal?
            Public Property LifeCycleDescription As String
            Public Property ReanalysisAllowed As Boolean
        End Class
        ''' <summary>
        ''' Limits, specs, deviations and target are nullable numbers, while the relative deviations
        ''' and warning fields are held as text.
        ''' </summary>
        Public Class SpecDto
            Public Property LowLimit As Double?
            Public Property HighLimit As Double?
            Public Property LowSpec As Double?
            Public Property HighSpec As Double?
            Public Property LowDeviation As Double?
            Public Property HighDeviation As Double?
            Public Property Target As Double?
            Public Property RelativeLowDeviation As String
            Public Property RelativeHighDeviation As String
            Public Property Type As String
            Public Property WarningLimit As String
            Public Property WarningSpec As String
            Public Property WarningTarget As String
        End Class
    End Class
End Namespace
