Imports System.Collections.Generic
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid

Namespace Model
    ''' <summary>
    ''' DTO for worksheetdetails savable data
    ''' </summary>
    Public Class WorksheetDetailsSavableDataDTO
        Inherits RnDSuiteGridSavableDataBaseDTO(Of CellDTO, RowDTO)

        ''' <summary>
        ''' DTO for worksheetdetails row savable data
        ''' </summary>
        Public Class RowDTO
            Inherits RowBaseDTO(Of CellDTO)

            Public Property SampleId As Decimal
            Public Property RowOrderNumber As Int32
            Public Property RowSeqNumber As Int32

        End Class

        ''' <summary>
        ''' DTO for worksheetdetails cell savable data
        ''' </summary>
        Public Class CellDTO
            Inherits CellBaseDto

            Public Property Id As Dictionary(Of String, Decimal)
            Public Property ObjectType As ObjectType
            Public Property NumericValue As Double?
            Public Property RawValue As Double?
            Public Property IsHidden As ThreeState
            Public Property IsProtected As ThreeState
            Public Property Comment As String
            Public Property CommentRequired As NullableBool
            Public Property Equipment As Decimal?
            Public Property EquipmentVersion As Decimal?
            Public Property ValueListType As ValueListType
            ''' <summary>
            ''' Serializes with opt-in members, so only its Values array is written.
            ''' </summary>
            Public Property ValueList As ValueList(Of ValueListBaseDTO)
        End Class
    End Class

    ''' <summary>
    ''' DTO for rnd suite grid savable data
    ''' </summary>
    Public Class RnDSuiteGridSavableDataBaseDTO(Of TCell As CellBaseDto, TRow As RowBaseDTO(Of TCell))
        ''' <summary>
        ''' TRow is constrained to RowBaseDTO(Of TCell), so each row's Cells hold the grid's cell
        ''' type. Rows has no default and stays Nothing until assigned.
        ''' </summary>
        Public Property Rows As List(Of TRow)

        ''' <summary>
        ''' DTO for rnd suite grid rows savable data
        ''' </summary>
        Public Class RowBaseDTO(Of TCellNested)
            ''' <summary>
            ''' No default list, so Cells is Nothing until assigned.
            ''' </summary>
            Public Property Cells As List(Of TCellNested)

        End Class

        ''' <summary>
        ''' DTO for rnd suite grid cell savable data
        ''' </summary>
        Public Class CellBaseDto
            ''' <summary>
            ''' The base keeps the value as text. Derived cells add typed fields such as
            ''' NumericValue and RawValue.
            ''' </summary>
            Public Property Value As String
        End Class
    End Class
End Namespace
