' Data-transfer classes with no logic for plate layouts, well grids and sample-to-plate
' assignment. A plate's grid nests as PlateDetailsDataDTO, then rows, then wells keyed by string,
' then the objects and layout fields assigned to each well. For assignment, plate types carry
' their plates and SamplesToAssign carries candidate samples. SampleToPlateAssignmentValidation
' returns a message with the sample ids that were assigned. The only computed member is
' WellTypeDTO.ObjectType.
Imports System
Imports System.Collections.Generic
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Namespace Model
    ''' <summary>
    ''' One position in a plate type's grid. Its nullable members can stay Nothing when a well has
    ''' no type, method or sample type.
    ''' </summary>
    Public Class PlateTypeWellGridDTO

        Public Property RowNumber As Decimal
        Public Property ColumnNumber As Decimal
        Public Property WellType As Decimal?
        Public Property Style As String
        Public Property Identification As Decimal?

        ''' <summary>
        ''' The id, version and sequence are separate nullables, so any one of them can be missing
        ''' without the others.
        ''' </summary>
        Public Property MethodDefinitionId As Decimal?
        Public Property MethodDefinitionVersion As Decimal?
        Public Property MethodSequence As Decimal?

        Public Property SampleTypeId As Decimal?
        Public Property SampleTypeVersion As Decimal?

        Public Property FixedPosition As NullableBool
        Public Property AssignedCells As IEnumerable(Of PlateTypeWellGridCellDTO)
        Public Property MethodDefinitionShortDescription As String
        Public Property SampleTypeShortDescription As String
    End Class

    Public Class PlateDetailsDataDTO
        Inherits BaseDTO
        ''' <summary>
        ''' Total is a separate value that nothing here keeps equal to Rows.Count.
        ''' </summary>
        Public Property Rows As List(Of PlateDetailsRowDTO)
        Public Property Total As Integer
    End Class

    Public Class PlateDetailsRowDTO
        Inherits BaseDTO

        Public Property RowHeaderPlate As String
        Public Property RowSeqNumber As Integer
        ''' <summary>
        ''' Cells are found by a string key, not by ColumnNo. The key and each cell's own RowNo and
        ''' ColumnNo agree only if the caller fills them consistently.
        ''' </summary>
        Public Property Cells As Dictionary(Of String, PlateWellDto)
    End Class

    Public Class PlateWellDto
        Inherits BaseDTO

        Public Property Status As RnDSuiteGrid.RnDSuiteGridCellStatus
        Public Property AssignedObjects As List(Of PlateAssignedObject)
        Public Property ColumnNo As Decimal
        Public Property RowNo As Decimal
        Public Property FixedPosition As NullableBool
        Public Property WellLayoutFields As List(Of WellLayoutField)
        Public Property Style As String
        Public Property Icon As String
        ''' <summary>
        ''' An open bag of extra values typed Object, so readers must cast each entry.
        ''' </summary>
        Public Property ExtProps As Dictionary(Of String, Object)
        ''' <summary>
        ''' This is a plain Decimal, unlike the grid DTO's Decimal?, so an unset value reads as 0.
        ''' </summary>
        Public Property WellType As Decimal
    End Class

    Public Class PlateAssignedObject
        ''' <summary>
        ''' Ids is typed Object so that keys of different shapes fit. ObjectType tells readers how
        ''' to interpret it.
        ''' </summary>
        Public Property Ids As Object
        Public Property ObjectType As ObjectType
    End Class

    Public Class WellLayoutField
        Public Property Value As String
        Public Property Editable As Boolean
        Public Property EntityType As String
        Public Property PropertyName As String
        ''' <summary>
        ''' Keys are kept as a list of strings, which lets one field point at an entity with a
        ''' composite key.
        ''' </summary>
        Public Property EntityPrimaryKeys As List(Of String)
        Public Property CellName As String
    End Class

    Public Class PlateForSampleAssignmentDTO
        Public Property Id As Decimal
        Public Property ShortDescription As String
        Public Property PlateTypeShortDescription As String
        Public Property Status As String
        Public Property FreeWellsNr As Integer
    End Class

    Public Class SampleForPlateAssignmentDTO
        Public Property Id As Decimal
        Public Property ShortDescription As String
        Public Property SampleTypeShortDescription As String
        Public Property Description As String
        Public Property Status As String
    End Class

    Public Class PlateKeys
        Public Property PlateId As Decimal?
    End Class

    Public Class PlatesPlateTypes
        Public Property PlateTypes As List(Of PlateTypeForAssignmentDTO)
    End Class

    Public Class SamplesToAssign
        Public Property Samples As List(Of SampleForPlateAssignmentDTO)
    End Class

    Public Class SampleToPlateAssignmentValidation
        Public Property Message As String
        Public Property AssignedSampleIds As List(Of Decimal)
    End Class

    Public Class PlateTypeForAssignmentDTO
        Public Property Id As Decimal
        Public Property Version As Decimal
        Public Property ShortDescription As String
        Public Property Description As String
        Public Property Plates As List(Of PlateForSampleAssignmentDTO)
    End Class

    Public Class WellTypeDTO
        Inherits BaseDTO

        Public Property ID As Decimal
        Public Property Description As String
        Public Property Style As String

        Public Property AssignmentObjectType As String

        Public Property LogHistory As NullableBool

        ''' <summary>
        ''' This property always returns ObjectType.WellType. It has no setter, and Overloads hides
        ''' any inherited ObjectType with the same signature.
        ''' </summary>
        Public Overloads ReadOnly Property ObjectType As Global.RnD.Common.Enums.ObjectType
            Get
                Return Global.RnD.Common.Enums.ObjectType.WellType
            End Get
        End Property
    End Class

End Namespace
