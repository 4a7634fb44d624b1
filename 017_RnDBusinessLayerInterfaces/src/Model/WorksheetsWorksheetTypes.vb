' Groups worksheet types, each carrying id, version and slot total with its list of worksheets
' shaped for method assignment.
Imports System
Imports System.Collections.Generic

Namespace Model
Public Class WorksheetsWorksheetTypes
    Public Property WorksheetTypes As List(Of WorksheetTypeForWorklistDTO)
End Class

Public Class WorksheetTypeForWorklistDTO
    Public Property Id As Decimal

    Public Property Version As Decimal

    Public Property ShortDescription As String

    Public Property TotalSlots As Decimal

    Public Property WorkSheets As List(Of WorksheetForMethodAssignmentDTO)
End Class
End Namespace
