' Describes one standard property: its name and type, column identifiers and selectors, display
' type and whether it is mandatory. It also carries a nullable sequence exposed through
' IDTOWithSequence. InfoFieldMetadataDTO extends this with flags for whether an info field has a
' post action or validation.
#Region "Imports"

Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

#End Region

Namespace Model

    <Serializable>
    Public Class PropertyMetadataDTO
        Inherits BaseDTO
        Implements IDTOWithSequence

        Public Property Sequence As Decimal? Implements IDTOWithSequence.Sequence
        Public Property Name As String
        Public Property Type As String
        Public Property ColumnId As String
        Public Property ColumnIdSelector As String
        Public Property ColumnType As String
        Public Property ColumnTypeSelector As String
        Public Property DisplayType As DisplayType
        Public Property Mandatory As Boolean

    End Class

    <Serializable>
    Public Class InfoFieldMetadataDTO
        Inherits PropertyMetadataDTO

        Public Property HasPostAction As Boolean
        Public Property HasValidation As Boolean


    End Class

End Namespace
