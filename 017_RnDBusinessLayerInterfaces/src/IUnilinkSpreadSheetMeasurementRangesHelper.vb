' Maps values of a spreadsheet DTO and sets one cell by row and column from a string and two
' optional numbers.
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet

Public Interface IUnilinkSpreadSheetMeasurementRangesHelper

    Sub MapValues(aSs As SpreadSheetDTO)

    Sub SetValues(aValueS As String, aValueF As Double?, aValueR As Double?, aRow As Integer, aCol As Integer)

End Interface
