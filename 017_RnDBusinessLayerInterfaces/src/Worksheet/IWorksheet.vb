Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid

Namespace Worksheet
    ''' <summary>
    ''' Implementers must also satisfy InfoCard.IAssignRemoveInfoCard.
    ''' </summary>
    Public Interface IWorksheet
        Inherits InfoCard.IAssignRemoveInfoCard

        ''' <summary>
        ''' Creates a new Wo intance which is then available for use
        ''' </summary>
        ''' <param name="aWorksheetType">Identifier of Worksheet Type (Template)</param>
        ''' <param name="aWorksheetTypeVersion">Identifier of Worksheet Type (Template) Release</param>
        ''' <param name="taskFilterDtos">Identifier of all task filters.</param>
        ''' <returns>Returns a WorksheetFullDTO</returns>
        Function CreateWorksheet(aWorksheetType As Decimal?, aWorksheetTypeVersion As Decimal?, taskType As String, task As String, taskFilterDtos As List(Of TaskFilterDTO)) As WorksheetFullDTO

        ''' <summary>
        ''' Returns all Worksheet object informations to requested Worksheet.
        ''' </summary>
        ''' <param name="aWorksheetId">Identifier of the requested Worksheet.</param>
        ''' <returns>Returns all Worksheet object informations to requested Worksheet (does not fetch information details).</returns>
        Function GetFull(aWorksheetId As Decimal?) As WorksheetFullDTO


        ''' <summary>
        ''' Returns all Worksheet object details informations to requested Worksheet.
        ''' </summary>
        ''' <param name="aWorksheetId">Identifier of the requested Worksheet.</param>
        ''' <returns>Returns all Worksheet object informations to requested Worksheet.</returns>
        Function GetInfoDetailsLazy(aWorksheetId As Decimal) As WorksheetFullDTO

        ''' <summary>
        ''' Returns a collection of free row numbers for new given samples.
        ''' </summary>
        ''' <param name="aWorksheetId">Identifier of the Worksheet to check for free rows.</param>
        Function GetWorksheetFreeRows(aWorksheetId As Decimal) As List(Of Decimal)


        ''' <summary>
        ''' Non-nullable id, unlike GetFull, which takes Decimal?.
        ''' </summary>
        Function GetHeader(ByVal aWorksheetId As Decimal) As WorksheetHeaderDTO

        ''' <summary>
        ''' Elements are Decimal?, so a caller enumerating the sample ids must handle Nothing
        ''' entries.
        ''' </summary>
        Function GetSamples(ByVal aWorksheetId As Decimal?) As IQueryable(Of Decimal?)
        ''' <summary>
        ''' Both ids are required, and there is no row argument.
        ''' </summary>
        Function FindSample(aWorksheetId As Decimal, aSampleId As Decimal) As WorksheetDetailsRowDTO

        ''' <summary>
        ''' Assigns an existing Sample to a Worksheet in a given Row.
        ''' </summary>
        ''' <param name="aWorksheetId">Identifier of the Worksheet to assign the Sample to.</param>
        ''' <param name="aRowNr">Intended row number to insert the sample. If the row number is already in use, it will be moved down. If set to 0, the Sample will be inserted in the first free row below the maximum row number.</param>
        ''' <param name="aSampleId">Identifier of the Sample Object to assign to the Worksheet.</param>
        Sub AssignSample(ByVal aWorksheetId As Decimal?, ByVal aRowNr As Decimal, ByVal aSampleId As Decimal)

        ''' <summary>
        ''' Assigns one or more methods to all rows.
        ''' </summary>
        ''' <param name="aWorksheetId">Identifier of the Worksheet to assign the methods to each row.</param>
        ''' <param name="aMethods"> collection of methods which should be assigned to whole Worksheet.</param>
        Sub AssignMethods(aWorksheetId As Decimal, aMethods As List(Of MethodKeys))

        ''' <summary>
        ''' Assigns one Method to a row in a Worksheet.
        ''' rownr = Nothing to assign method to all rows
        ''' </summary>
        ''' <param name="aWorksheetId">Identifier of the Worksheet to assign the method to.</param>
        ''' <param name="aRowNr">Id of the to be updated row. If set to Nothing, the method will be assigned to all rows.</param>
        ''' <param name="aMethod">Identifier of the Method Object consisting of DatabaseKey, Version and ObjectType to assign to the Worksheet.</param>
        ''' <param name="aDefaultFixedPosition">If set to true, the method will be assigned as 'FixedmMethod' otherwise as 'MovedMethod'. If the Method should be assigned to the whole column, the Method will not be marked as fixed. Default value is true.</param>
        Sub AssignMethod(ByVal aWorksheetId As Decimal?, ByVal aRowNr As Decimal, ByVal aMethod As MethodKeys, Optional aDefaultFixedPosition As NullableBool = NullableBool.True)

        ''' <summary>
        ''' Sets the flag for FixedPosition of the requested column or row.
        ''' If a Method is passed, only the rows ColumnsMethods will be updated.
        ''' </summary>
        ''' <param name="aWorksheetId">Identifier of the Worksheet to assign the method to.</param>
        ''' <param name="aFixedPosition">Parameter to determine whether changes of the position should be allowed.</param>
        ''' <param name="aMethod">The to be updated MethodKeys</param>
        Sub SetFixedPosition(aWorksheetId As Decimal?, aFixedPosition As NullableBool, Optional aMethod As MethodKeys = Nothing)

        ''' <summary>
        ''' Removes one or more existing Method from a Worksheet.
        ''' </summary>
        ''' <param name="aWorksheetId">Identifier of the Worksheet to remove the methods from.</param>
        ''' <param name="aMethod">Identifier of the Method Object consisting of DatabaseKey, Version and ObjectType to remove from the Worksheet.</param>
        Sub RemoveMethod(ByVal aWorksheetId As Decimal?, ByVal aMethod As MethodKeys)

        ''' <summary>
        ''' Updates the Worksheet by applying the incoming DTO’s and setting the DB entries accordingly.
        ''' It will not update the collection informationDetails. The collection will be updated by WorksheetDetails controller.
        ''' </summary>
        ''' <param name="aNewWorksheet">The to be updated Worksheet</param>
        ''' <param name="aOldWorksheet">Worksheet as it existed before the update</param>
        Sub UpdateWorksheet(aNewWorksheet As WorksheetFullDTO, aOldWorksheet As WorksheetFullDTO)

        ''' <summary>
        ''' The worksheet id is passed separately from the savable data DTO.
        ''' </summary>
        Sub UpdateWorksheetDetails(ByVal aWorksheetId As Decimal, aWorksheetDetailsSavableDataDTO As WorksheetDetailsSavableDataDTO)

        Sub CompleteWorksheet(aId As Decimal)

        Function GetWorksheetDetailsHeader(aWorksheetId As Decimal) As RnDSuiteGridHeaderDTO
        ''' <summary>
        ''' aSkip = 50 with aTake = 50 returns rows 51 to 100 of the detail grid.
        ''' </summary>
        Function GetWorksheetDetailsData(aWorksheetId As Decimal, aSkip As Integer, aTake As Integer) As WorksheetDetailsDataDTO
        ''' <summary>
        ''' Takes a list of method key sets and returns one WorksheetsWorksheetTypes result.
        ''' </summary>
        Function GetWorksheetsForMethodAssignment(ByVal aMethodIdSets As List(Of MethodKeys)) As WorksheetsWorksheetTypes

        ''' <summary>
        ''' The worksheet id is nullable, separate from the DTO.
        ''' </summary>
        Sub CheckRequiredComments(ByVal aNewWorksheet As WorksheetFullDTO, aWsId As Decimal?)
        ''' <summary>
        ''' Needs the sample id and the row number together. All three arguments are Decimal.
        ''' </summary>
        Sub RemoveRow(aWorksheetId As Decimal, aSampleId As Decimal, aRow As Decimal)
    End Interface
End Namespace
