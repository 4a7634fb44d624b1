' Defines the data shapes for a plate's well layout and builds the column header of the grid that
' shows the plate. PlateHeader carries row and column labels, PlateWellLayoutDefinition pairs
' column definitions with named preferences, and PlateWellStyle pairs a style string with an icon.
' PlateDetailsHeaderSource.PopulateHeader turns a header's column labels into grid header cells,
' placing one fixed row-label cell first.
Imports System.Web.Http.OData.Properties
Imports AutoMapper
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Core
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.RnD
Imports LorriVio.Logger
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid
Imports RnD.BusinessLayer.Interfaces.Plate

Namespace Plate
   Public Class PlateHeader
      Implements IPlateHeader
      Public Property Rows As List(Of String) Implements IPlateHeader.Rows
      Public Property Columns As List(Of String) Implements IPlateHeader.Columns
   End Class

   Public Class PlateWellLayoutDefinition
      Public Property PlateWellColumnDefinitions() As List(Of PlateDetailsColumnDefinition)
      Public Property LayoutPreferences As List(Of WellLayoutPreference)
   End Class

   Public Class WellLayoutPreference
      Public Property PreferenceName As String
      Public Property PreferenceValue As String
   End Class

   Public Class PlateDetailsColumnDefinition
      Public Property ObjectType As ObjectType
      Public Property PropertyName As String
      Public Property DTOProperty As String
      Public Property Editable As Boolean
      Public Property ComputedIdSelector As String
      Public Property Title As String
      Public Property Hidden As NullableBool
      Public Property TitlePropertySelector As String
   End Class

   Class PlateDetailsHeaderSource

      ''' <summary>
      ''' Reads only aHeaderItems.Columns. An empty list yields just the fixed first cell, and a
      ''' Columns value of Nothing makes the For Each throw a NullReferenceException.
      ''' </summary>
      Friend Function PopulateHeader(aHeaderItems As Global.RnD.Model.IPlateHeader) As RnDSuiteMatrixHeaderDTO
         Dim HeaderItems As New RnDSuiteMatrixHeaderDTO()
         HeaderItems.Columns = New RnDSuiteGridHeaderDTO()
         HeaderItems.Columns.Cells = New List(Of RnDSuiteGridHeaderCellDTO)

         'It is RnDSuiteXtendGrid in RowsBased mode, so the columns represent the rows.
         'Hardcoded to avoid confusion, as it is a draft list.
         HeaderItems.Columns.Cells.Add(New RnDSuiteGridHeaderCellDTO() With {
                                       .CellRows = New List(Of String)({String.Empty}),
                                       .DataObject = "RowHeaderPlate",
                                       .Editable = False,
                                       .Hidden = NullableBool.Undefined,
                                       .Style = "color: #464646;"})
         ' i numbers the label cells from zero, separately from their position in Cells: labels A,
         ' B and C become Cells.Cell0, Cells.Cell1 and Cells.Cell2 at Cells indexes 1 to 3, behind
         ' RowHeaderPlate at index 0.
         Dim i As Integer = 0
         For Each column In aHeaderItems.Columns
            ' Each label becomes the only entry of CellRows, and every cell is read-only with the
            ' same fixed text colour as the first cell.
            HeaderItems.Columns.Cells.Add(New RnDSuiteGridHeaderCellDTO() With {
                                          .CellRows = New List(Of String)({column}),
                                          .DataObject = $"Cells.Cell{i}",
                                          .Editable = False,
                                          .Hidden = NullableBool.Undefined,
                                          .Style = "color: #464646;"})
            i += 1
         Next
         i = 0
         Return HeaderItems
      End Function

   End Class

   Friend Class PlateWellStyle
      Public Property Style As String
      Public Property Icon As String
   End Class


End Namespace
