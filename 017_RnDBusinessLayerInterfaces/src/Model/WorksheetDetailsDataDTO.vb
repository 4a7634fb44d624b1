Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid
Imports System.Collections.Generic
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums

Namespace Model

    ''' <summary>
    ''' Display counterpart of WorksheetDetailsSavableDataDTO. Its cells carry Style, Format and
    ''' ExtProps instead of typed values, equipment or comments.
    ''' </summary>
    Public Class WorksheetDetailsDataDTO
        Inherits RnDSuiteGridDataBaseDTO(Of CellDto, RowDto)

        Public Property HasCalculatedMethodCells As Boolean

        ' DTO for worksheetdetails rows data.
        Public Class RowDto
            Inherits RnDSuiteGridDataRowBaseDTO(Of CellDto)

            Public Property SampleId As Decimal
            Public Property FixedPosition As NullableBool
        End Class

        ''' <summary>This DTO represents the data for a cell. It contains the essential fields needed to display the data in the UI.</summary>
        ''' <remarks>One of the fields is Format (as string) which holds the string representation of the format. The field ShouldApplyFormat is an instruction if the returned format should be applied or not.</remarks>
        Public Class CellDto
            Inherits RnDSuiteGridDataCellBaseDTO

            ''' <summary> Each composite key of the cell, for example (ETR_TR_SEQ, ...)</summary>
            ''' <remarks>The ID will contain everything that is needed in order to point to the non composite key. For example, for cell data, the ETR_TR_SEQ will be split in two values - ETR_SAM_ID and ETR_TS_SEQ.</remarks>
            Public Property Id As Dictionary(Of String, Decimal)
            Public Property ObjectType As ObjectType
            ''' <summary>
            ''' Should be applied in range S007[FORMAT]
            ''' </summary>
            Public Property Style As String
            ''' <summary>
            ''' Should be applied in range S007[FORMAT]
            ''' </summary>
            Public Property Format As String

            ''' <summary>
            ''' Values are typed Object. When read back with Json.NET, nested objects arrive as
            ''' JObject or JArray rather than their original types.
            ''' </summary>
            Public Property ExtProps As Dictionary(Of String, Object)
            Public Property ShouldApplyFormat As Boolean
        End Class
    End Class
End Namespace
